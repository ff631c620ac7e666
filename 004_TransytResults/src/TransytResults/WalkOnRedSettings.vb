' Holds the walk-on-red settings of one entry link: nine scalar setting nodes, a collection of
' walk-on-red conflicts and a demand set group, each created with this object as owner and bound
' to a child of the "WalkOnRedData" schema. An instance can be built with defaults, built empty,
' or built as an empty shell that shares another instance's schemas. Merge pairs that shell
' constructor with AddChild to produce a full copy under a new parent. Values come in from an XML
' node through WriteXml and go out as element text through WriteText, and both visit the children
' in the same order. Change events from every child are re-raised from this object, so listeners
' see a single source.
Option Strict Off
Imports System.Xml
Imports System.IO

Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes


Namespace TransytResults

    ''' <summary>
    ''' Each conflict is constructed with Me as its parent, so this object is the IConflictOwner
    ''' that the conflicts see, and the settings they read come from the properties below.
    ''' </summary>
    Public Class WalkOnRedSettings
        Implements IDisposable, IModelObject, IConflictOwner

        ''' <summary>
        ''' Raised only from OnChildDataChanged, carrying the child that changed as sender rather
        ''' than this object.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Not ReadOnly because Dispose clears it to Nothing to drop the back reference to the
        ''' entry link.
        ''' </summary>
        Private m_Parent As EntryLink
        ''' <summary>
        ''' Set once in each constructor: the default constructors look it up under the parent's
        ''' schema, and the clone constructor takes it from the source instance.
        ''' </summary>
        Private ReadOnly m_Schema As SchemaElement
        Private m_Disposed As Boolean

        ''' <summary>
        ''' Every child field is WithEvents so that the Handles clause on OnChildDataChanged
        ''' subscribes to it. Assigning Nothing in Dispose also unsubscribes that handler from the
        ''' old object.
        ''' </summary>
        Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
        Private WithEvents _PedestrianLookDirection As PedestrianLookSetting
        Private WithEvents _PedestrianCrossingStyle As PedestrianCrossingSetting
        Private WithEvents _NumberOfLanes As IntNode
        Private WithEvents _CrossingWidth As DistanceNode
        Private WithEvents _VehicleBunchingScalingFactor As IntNode
        Private WithEvents _PedestrianUnder18s As DoubleField
        Private WithEvents _PedestrianOver60 As DoubleField
        Private WithEvents _PedestrianImpaired As DoubleField
        Private WithEvents _Conflicts As DataCollection(Of EntryLinkWalkOnRedConflict)
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode

        ''' <summary>
        ''' Returns Nothing once the object has been disposed.
        ''' </summary>
        Public ReadOnly Property Parent As EntryLink
            Get
                Return m_Parent
            End Get
        End Property

        ''' <summary>
        ''' A private explicit implementation, so IHierarchyNode callers get the parent typed as
        ''' IModelObject while the public Parent keeps the EntryLink type.
        ''' </summary>
        Private ReadOnly Property NodeParent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_Parent
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_Schema
            End Get
        End Property

        ' Properties ===============================================================
        <CollectionItem(True, False)> Public ReadOnly Property PedestrianTrafficDirection As FirstVehicleDirectionSetting Implements IConflictOwner.PedestrianTrafficDirection
            Get
                Return _PedestrianTrafficDirection
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property PedestrianLookDirection As PedestrianLookSetting Implements IConflictOwner.PedestrianLookDirection
            Get
                Return _PedestrianLookDirection
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property PedestrianCrossingStyle As PedestrianCrossingSetting Implements IConflictOwner.PedestrianCrossingStyle
            Get
                Return _PedestrianCrossingStyle
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property NumberOfLanes As IntNode Implements IConflictOwner.NumberOfLanes
            Get
                Return _NumberOfLanes
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property CrossingWidth As DistanceNode Implements IConflictOwner.CrossingWidth
            Get
                Return _CrossingWidth
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property VehicleBunchingScalingFactor As IntNode Implements IConflictOwner.VehicleBunchingScalingFactor
            Get
                Return _VehicleBunchingScalingFactor
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property PedestrianUnder18s As DoubleField Implements IConflictOwner.PedestrianUnder18s
            Get
                Return _PedestrianUnder18s
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property PedestrianOver60 As DoubleField Implements IConflictOwner.PedestrianOver60
            Get
                Return _PedestrianOver60
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property PedestrianImpaired As DoubleField Implements IConflictOwner.PedestrianImpaired
            Get
                Return _PedestrianImpaired
            End Get
        End Property

        ''' <summary>
        ''' Returns the same collection object as Conflicts, but only through IConflictOwner and
        ''' typed by IWalkOnRedConflict, so interface callers do not reach the sortable list
        ''' members.
        ''' </summary>
        Private ReadOnly Property ConflictList As ISchemaEnumerable(Of IWalkOnRedConflict) Implements IConflictOwner.Conflict
            Get
                Return _Conflicts
            End Get
        End Property

        ''' <summary>
        ''' The public, concretely typed view of the conflict collection; changes made through it
        ''' are seen by ConflictList too, because both return _Conflicts.
        ''' </summary>
        <CollectionItem(True, True)> Public ReadOnly Property Conflicts As ISortableList(Of EntryLinkWalkOnRedConflict)
            Get
                Return _Conflicts
            End Get
        End Property

        <CollectionItem(True, False)> Public ReadOnly Property DemandSetDataGroup As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property
        ' ==========================================================================

        Public Sub New(parentIn As EntryLink)
            ' Delegates with defaults switched on, so a plain construction starts with one
            ' conflict and initialised field values.
            Me.New(parentIn, True)
        End Sub

        Public Sub New(parentIn As EntryLink, SetDefaults As Boolean)
            MyBase.New()

            m_Parent = parentIn
            ' Requires parentIn to be non-null, with a schema that has a "WalkOnRedData" child;
            ' the child nodes below are created by name under this object.
            m_Schema = m_Parent.Schema.Children("WalkOnRedData")

            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
            Me._PedestrianLookDirection = New PedestrianLookSetting(Me, "PedestrianLookDirection")
            Me._PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, "PedestrianCrossingStyle")

            Me._NumberOfLanes = New IntNode(Me, "NumberOfLanes")
            Me._CrossingWidth = New DistanceNode(Me, "CrossingWidth")
            Me._VehicleBunchingScalingFactor = New IntNode(Me, "VehicleBunchingScalingFactor")
            Me._PedestrianUnder18s = New DoubleField(Me, "PedestrianUnder18s")
            Me._PedestrianOver60 = New DoubleField(Me, "PedestrianOver60")
            Me._PedestrianImpaired = New DoubleField(Me, "PedestrianImpaired")
            ' Conflict items are held under the name "Conflict", the same element name that
            ' WriteXml reads them from.
            Me._Conflicts = New DataCollection(Of EntryLinkWalkOnRedConflict)(Me, "Conflict")

            Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")

            ' With SetDefaults False every child exists, but no field is initialised and the
            ' conflict list stays empty. WriteXml relies on this so that the loaded XML is the
            ' only source of conflict values.
            If SetDefaults Then
                ' Set Default values for sub-sections
                _Conflicts.Add(New EntryLinkWalkOnRedConflict(Me, SetDefaults))
                ' Set Default value for items
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianTrafficDirection)
                ' Each scalar setting gets its initial value in turn; the demand set group gets no
                ' initialisation call and is left as its constructor made it.
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianLookDirection)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianCrossingStyle)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfLanes)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CrossingWidth)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_VehicleBunchingScalingFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianUnder18s)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianOver60)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_PedestrianImpaired)
            End If
        End Sub

        ''' <summary>
        ''' Builds an empty copy: each child is created against the same schema object as the
        ''' matching child of itemToClone, but no values or conflicts are copied. The result is
        ''' complete only after AddChild, and Merge performs both steps.
        ''' </summary>
        Public Sub New(parentIn As EntryLink, itemToClone As WalkOnRedSettings)
            '--- Typical code for cloning data
            Me.m_Parent = parentIn
            ' Reuses the source's schema instead of looking up "WalkOnRedData" under parentIn, so
            ' this path never reads the new parent's schema.
            Me.m_Schema = itemToClone.Schema

            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
            Me._PedestrianLookDirection = New PedestrianLookSetting(Me, itemToClone._PedestrianLookDirection.Schema)
            Me._PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, itemToClone._PedestrianCrossingStyle.Schema)

            Me._NumberOfLanes = New IntNode(Me, itemToClone._NumberOfLanes.Schema)
            Me._CrossingWidth = New DistanceNode(Me, itemToClone._CrossingWidth.Schema)
            Me._VehicleBunchingScalingFactor = New IntNode(Me, itemToClone._VehicleBunchingScalingFactor.Schema)
            Me._PedestrianUnder18s = New DoubleField(Me, itemToClone._PedestrianUnder18s.Schema)
            Me._PedestrianOver60 = New DoubleField(Me, itemToClone._PedestrianOver60.Schema)
            Me._PedestrianImpaired = New DoubleField(Me, itemToClone._PedestrianImpaired.Schema)
            ' The conflict collection starts empty here; AddChild later fills it with merged
            ' copies of the source's conflicts.
            Me._Conflicts = New DataCollection(Of EntryLinkWalkOnRedConflict)(Me, itemToClone._Conflicts.Schema)
            Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)
            '--- Typical code for cloning data - end
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_Disposed
            End Get
        End Property

        ''' <summary>
        ''' Child nodes and conflicts are disposed only when called with disposing True, which
        ''' Dispose() does. Once m_Disposed is set, any later call skips all child work.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not m_Disposed Then
                If disposing Then
                    _PedestrianTrafficDirection.Dispose()
                    _PedestrianTrafficDirection = Nothing
                    _PedestrianLookDirection.Dispose()
                    _PedestrianLookDirection = Nothing
                    _PedestrianCrossingStyle.Dispose()
                    _PedestrianCrossingStyle = Nothing
                    _NumberOfLanes.Dispose()
                    _NumberOfLanes = Nothing
                    _CrossingWidth.Dispose()
                    _CrossingWidth = Nothing
                    _VehicleBunchingScalingFactor.Dispose()
                    _VehicleBunchingScalingFactor = Nothing
                    _PedestrianUnder18s.Dispose()
                    _PedestrianUnder18s = Nothing
                    _PedestrianOver60.Dispose()
                    _PedestrianOver60 = Nothing
                    _PedestrianImpaired.Dispose()
                    _PedestrianImpaired = Nothing
                    ' Each conflict is disposed before the list is cleared, because Clear only
                    ' removes the references.
                    For Each conflictsItem As EntryLinkWalkOnRedConflict In _Conflicts
                        conflictsItem.Dispose()
                    Next
                    _Conflicts.Clear()
                    _Conflicts = Nothing
                    _DemandSetDataGroup.Dispose()
                    _DemandSetDataGroup = Nothing
                    m_Parent = Nothing
                End If
            End If
            ' Set even when disposing is False, so IsDisposed reports True after any call.
            m_Disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new instance under parentIn holding a copy of this one's values, and leaves
        ''' this object unchanged. parentIn must be an EntryLink, otherwise the CType throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentLink As EntryLink = CType(parentIn, EntryLink)
            Dim newItem As New WalkOnRedSettings(parentLink, Me)
            newItem.AddChild(Me)
            Return newItem
        End Function

        ''' <summary>
        ''' Overwrites this object's values with those of itemToClone, which must be a
        ''' WalkOnRedSettings or the CType throws. Despite the name it replaces the contents rather
        ''' than adding to them.
        ''' </summary>
        Public Sub AddChild(itemToClone As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim itemTyped As WalkOnRedSettings = CType(itemToClone, WalkOnRedSettings)

            Me._PedestrianTrafficDirection.CopyFrom(itemTyped._PedestrianTrafficDirection)
            Me._PedestrianLookDirection.CopyFrom(itemTyped._PedestrianLookDirection)
            Me._PedestrianCrossingStyle.CopyFrom(itemTyped._PedestrianCrossingStyle)

            Me._NumberOfLanes.CopyFrom(itemTyped._NumberOfLanes)
            Me._CrossingWidth.CopyFrom(itemTyped._CrossingWidth)
            Me._VehicleBunchingScalingFactor.CopyFrom(itemTyped._VehicleBunchingScalingFactor)
            Me._PedestrianUnder18s.CopyFrom(itemTyped._PedestrianUnder18s)
            Me._PedestrianOver60.CopyFrom(itemTyped._PedestrianOver60)
            Me._PedestrianImpaired.CopyFrom(itemTyped._PedestrianImpaired)

            ' Existing conflicts are removed, then each source conflict is merged with Me as its
            ' new parent, so the copies belong to this object instead of sharing instances with
            ' the source. For example, a source with two conflicts leaves exactly two new
            ' conflicts here, whatever count was held before.
            _Conflicts.Clear()
            For Each item As EntryLinkWalkOnRedConflict In itemTyped._Conflicts
                _Conflicts.Add(CType(item.Merge(Me), EntryLinkWalkOnRedConflict))
            Next

            ' The demand set group is merged through its own AddChild rather than through CopyFrom
            ' like the scalar settings.
            Me._DemandSetDataGroup.AddChild(itemTyped._DemandSetDataGroup)
        End Sub

        ''' <summary>
        ''' Despite its name this method reads: it loads each setting from the direct child element
        ''' of xmlNode that has the matching name. A missing element leaves that setting's current
        ''' value unchanged, so loading into a default instance keeps the defaults for anything
        ''' absent.
        ''' </summary>
        Public Sub WriteXml(xmlNode As XmlNode) Implements IModelObject.WriteXml
            Dim xmlNodeItem As XmlNode

            xmlNodeItem = xmlNode.SelectSingleNode("PedestrianTrafficDirection")
            If xmlNodeItem IsNot Nothing Then Me._PedestrianTrafficDirection.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("PedestrianLookDirection")
            If xmlNodeItem IsNot Nothing Then Me._PedestrianLookDirection.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("PedestrianCrossingStyle")
            If xmlNodeItem IsNot Nothing Then Me._PedestrianCrossingStyle.LoadFromXml(xmlNodeItem)

            xmlNodeItem = xmlNode.SelectSingleNode("NumberOfLanes")
            If xmlNodeItem IsNot Nothing Then Me._NumberOfLanes.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("CrossingWidth")
            If xmlNodeItem IsNot Nothing Then Me._CrossingWidth.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("VehicleBunchingScalingFactor")
            If xmlNodeItem IsNot Nothing Then Me._VehicleBunchingScalingFactor.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("PedestrianUnder18s")
            If xmlNodeItem IsNot Nothing Then Me._PedestrianUnder18s.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("PedestrianOver60")
            If xmlNodeItem IsNot Nothing Then Me._PedestrianOver60.LoadFromXml(xmlNodeItem)
            xmlNodeItem = xmlNode.SelectSingleNode("PedestrianImpaired")
            If xmlNodeItem IsNot Nothing Then Me._PedestrianImpaired.LoadFromXml(xmlNodeItem)

            ' Conflicts are always replaced: the list is cleared even when the XML has no Conflict
            ' elements, so such input yields an empty list. Each item is built with SetDefaults
            ' False, so only the XML fills it.
            Me._Conflicts.Clear()
            For Each xmlNodeItem In xmlNode.SelectNodes("Conflict")
                Dim conflictsItem As New EntryLinkWalkOnRedConflict(Me, False)
                conflictsItem.WriteXml(xmlNodeItem)
                Me._Conflicts.Add(conflictsItem)
            Next

            xmlNodeItem = xmlNode.SelectSingleNode("DemandSetDataGroup")
            ' The demand set group loads through ReadXml rather than LoadFromXml.
            If xmlNodeItem IsNot Nothing Then Me._DemandSetDataGroup.ReadXml(xmlNodeItem)
        End Sub

        ''' <summary>
        ''' Writes this object as one WalkOnRedData element, with its children in the same order
        ''' that WriteXml reads them. Each conflict item writes itself, between the scalar settings
        ''' and the demand set group.
        ''' </summary>
        Public Sub WriteText(streamWriter As StreamWriter) Implements IModelObject.WriteText
            Dim strXmlElement As String

            ' When the checker rejects this object's schema, nothing at all is written, not even
            ' an empty WalkOnRedData element.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, m_Schema) Then Return

            streamWriter.WriteLine("<WalkOnRedData>")

            strXmlElement = Me._PedestrianTrafficDirection.SaveToXml()
            ' An empty string from the serialiser becomes a self-closing tag; any other text is
            ' placed between an opening and closing tag exactly as returned.
            If strXmlElement = "" Then
                streamWriter.Write("<PedestrianTrafficDirection/>")
            Else
                streamWriter.Write("<PedestrianTrafficDirection>" & strXmlElement & "</PedestrianTrafficDirection>")
            End If
            strXmlElement = Me._PedestrianLookDirection.SaveToXml()
            If strXmlElement = "" Then
                streamWriter.Write("<PedestrianLookDirection/>")
            Else
                streamWriter.Write("<PedestrianLookDirection>" & strXmlElement & "</PedestrianLookDirection>")
            End If
            strXmlElement = Me._PedestrianCrossingStyle.SaveToXml()
            If strXmlElement = "" Then
                streamWriter.Write("<PedestrianCrossingStyle/>")
            Else
                streamWriter.Write("<PedestrianCrossingStyle>" & strXmlElement & "</PedestrianCrossingStyle>")
            End If

            ' For example, if SaveToXml returns "3", the output is
            ' <NumberOfLanes>3</NumberOfLanes>, and if it returns "" the output is
            ' <NumberOfLanes/>.
            strXmlElement = Me._NumberOfLanes.SaveToXml()
            If strXmlElement = "" Then
                streamWriter.Write("<NumberOfLanes/>")
            Else
                streamWriter.Write("<NumberOfLanes>" & strXmlElement & "</NumberOfLanes>")
            End If
            ' The distance and double fields are written through ToXmlValue and the demand set
            ' through GetXmlText, while the setting and integer nodes use SaveToXml. The
            ' empty-string rule is the same for all of them.
            strXmlElement = Me._CrossingWidth.ToXmlValue()
            If strXmlElement = "" Then
                streamWriter.Write("<CrossingWidth/>")
            Else
                streamWriter.Write("<CrossingWidth>" & strXmlElement & "</CrossingWidth>")
            End If
            strXmlElement = Me._VehicleBunchingScalingFactor.SaveToXml()
            If strXmlElement = "" Then
                streamWriter.Write("<VehicleBunchingScalingFactor/>")
            Else
                streamWriter.Write("<VehicleBunchingScalingFactor>" & strXmlElement & "</VehicleBunchingScalingFactor>")
            End If

            strXmlElement = Me._PedestrianUnder18s.ToXmlValue()
            If strXmlElement = "" Then
                streamWriter.Write("<PedestrianUnder18s/>")
            Else
                streamWriter.Write("<PedestrianUnder18s>" & strXmlElement & "</PedestrianUnder18s>")
            End If
            strXmlElement = Me._PedestrianOver60.ToXmlValue()
            If strXmlElement = "" Then
                streamWriter.Write("<PedestrianOver60/>")
            Else
                streamWriter.Write("<PedestrianOver60>" & strXmlElement & "</PedestrianOver60>")
            End If
            strXmlElement = Me._PedestrianImpaired.ToXmlValue()
            If strXmlElement = "" Then
                streamWriter.Write("<PedestrianImpaired/>")
            Else
                streamWriter.Write("<PedestrianImpaired>" & strXmlElement & "</PedestrianImpaired>")
            End If

            For Each conflictsItem As EntryLinkWalkOnRedConflict In _Conflicts
                conflictsItem.WriteText(streamWriter)
            Next

            strXmlElement = Me._DemandSetDataGroup.GetXmlText()
            If strXmlElement = "" Then
                streamWriter.Write("<DemandSetDataGroup/>")
            Else
                streamWriter.Write("<DemandSetDataGroup>" & strXmlElement & "</DemandSetDataGroup>")
            End If

            ' Only the opening and closing tags end with a line break, so the scalar child
            ' elements all run together on one line between them.
            streamWriter.WriteLine("</WalkOnRedData>")
        End Sub

        ''' <summary>
        ''' Passes the original sender and args through unchanged, so a listener can tell which
        ''' child changed. Changes inside individual conflicts reach this handler only through the
        ''' collection's own event.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, args As IDataChangeArgs) Handles _PedestrianTrafficDirection.DataChangedEvent, _PedestrianLookDirection.DataChangedEvent, _PedestrianCrossingStyle.DataChangedEvent, _NumberOfLanes.DataChangedEvent, _CrossingWidth.DataChangedEvent, _VehicleBunchingScalingFactor.DataChangedEvent, _PedestrianUnder18s.DataChangedEvent, _PedestrianOver60.DataChangedEvent, _PedestrianImpaired.DataChangedEvent, _Conflicts.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

    End Class

End Namespace
