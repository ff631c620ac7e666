' Holds the walk-on-red data for one exit link: nine scalar settings, a collection of conflict
' entries and a demand-set group, each created as a child node owned by this item. The
' constructors build the children, optionally with default values. Merge makes a copy that shares
' the same schemas and then fills it through AddChild. WriteXml loads values from an XML node into
' the children, and WriteText writes them back out as XML text to a stream. Every child's
' DataChangedEvent is passed on through InvokeDataChanged as this item's own event, and Dispose
' tears the children down and drops the parent reference.
Imports Core
Imports Utilities
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Imports System.IO


Namespace TransytResults
    ''' <summary>
    ''' Implementing IConflictOwner lets code that works against that interface read the pedestrian
    ''' settings and conflicts without knowing it is dealing with an exit-link item.
    ''' </summary>
    Public Class WalkOnRedItem
        Implements IDisposable
        Implements IModelObject
        Implements IHierarchyNode
        Implements IConflictOwner
        ''' <summary>
        ''' Raised only by InvokeDataChanged, which passes along the originating child node and
        ''' change arguments unchanged, so listeners can tell which field changed.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' The owning exit link, set by both constructors and cleared in Dispose, so it is Nothing
        ''' once the item has been disposed.
        ''' </summary>
        Private _parent As TRANSYTDataModel.TRANSYTData.ExitLink
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.ExitLink
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the same parent as Parent, typed as IModelObject, so generic hierarchy code can
        ''' walk upward without referring to ExitLink.
        ''' </summary>
        Private ReadOnly Property ModelObjectParent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property
        ''' <summary>
        ''' Looked up as the parent schema's "WalkOnRedData" child in the name-based constructor, or
        ''' taken from the item being cloned in the cloning constructor.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' Declared WithEvents so that InvokeDataChanged can handle its DataChangedEvent; the same
        ''' holds for every child field below. Assigning a new object moves the handler to it, and
        ''' setting the field to Nothing detaches it.
        ''' </summary>
        Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IConflictOwner.PedestrianTrafficDirection
            Get
                Return _PedestrianTrafficDirection
            End Get
        End Property
        Private WithEvents _PedestrianLookDirection As PedestrianLookSetting
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianLookDirection() As PedestrianLookSetting Implements IConflictOwner.PedestrianLookDirection
            Get
                Return _PedestrianLookDirection
            End Get
        End Property
        Private WithEvents _PedestrianCrossingStyle As PedestrianCrossingSetting
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianCrossingStyle() As PedestrianCrossingSetting Implements IConflictOwner.PedestrianCrossingStyle
            Get
                Return _PedestrianCrossingStyle
            End Get
        End Property
        Private WithEvents _NumberOfLanes As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property NumberOfLanes() As IntNode Implements IConflictOwner.NumberOfLanes
            Get
                Return _NumberOfLanes
            End Get
        End Property
        Private WithEvents _CrossingWidth As DistanceNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property CrossingWidth() As DistanceNode Implements IConflictOwner.CrossingWidth
            Get
                Return _CrossingWidth
            End Get
        End Property
        Private WithEvents _VehicleBunchingScalingFactor As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property VehicleBunchingScalingFactor() As IntNode Implements IConflictOwner.VehicleBunchingScalingFactor
            Get
                Return _VehicleBunchingScalingFactor
            End Get
        End Property
        Private WithEvents _PedestrianUnder18s As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianUnder18s() As DoubleField Implements IConflictOwner.PedestrianUnder18s
            Get
                Return _PedestrianUnder18s
            End Get
        End Property
        Private WithEvents _PedestrianOver60 As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianOver60() As DoubleField Implements IConflictOwner.PedestrianOver60
            Get
                Return _PedestrianOver60
            End Get
        End Property
        Private WithEvents _PedestrianImpaired As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianImpaired() As DoubleField Implements IConflictOwner.PedestrianImpaired
            Get
                Return _PedestrianImpaired
            End Get
        End Property

        ''' <summary>
        ''' One DataCollection serves both IConflictOwner.Conflict and the public Conflicts list, so
        ''' both views always show the same entries.
        ''' </summary>
        Private WithEvents _Conflicts As DataCollection(Of ExitLinkWalkOnRedConflict)
        ''' <summary>
        ''' The same collection is exposed as IWalkOnRedConflict entries for IConflictOwner and as the
        ''' public sortable Conflicts list.
        ''' </summary>
        Private ReadOnly Property ConflictOwnerConflict() As ISchemaEnumerable(Of IWalkOnRedConflict) Implements IConflictOwner.Conflict
            Get
                Return _Conflicts
            End Get
        End Property
        <CollectionItem(True, True)> _
        Public ReadOnly Property Conflicts() As ISortableList(Of ExitLinkWalkOnRedConflict)
            Get
                Return _Conflicts
            End Get
        End Property
        ''' <summary>
        ''' Unlike the scalar fields, this group is not passed to InitializeFieldValue in the
        ''' constructor. It is read through ReadXml and written through GetXmlText rather than
        ''' LoadFromXml and SaveToXml.
        ''' </summary>
        Private WithEvents _DemandSetDataGroup As DataTypes.DemandSetNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property DemandSetDataGroup() As DataTypes.DemandSetNode
            Get
                Return _DemandSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Passes SetDefaults as True, so an item built this way starts with one default conflict
        ''' and initialized field values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Each child is created with this item as its owner and an element name. The same names
        ''' are used by WriteXml and WriteText, so a renamed child must be changed in all three
        ''' places. With SetDefaults False the conflict list stays empty and no field is
        ''' initialized.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal SetDefaults As Boolean)

            Me._parent = parentIn
            ' parentIn must not be Nothing and must already have its schema, because the element
            ' schema is resolved through it before any child exists.
            Me._schema = _parent.Schema.Children("WalkOnRedData")

            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
            Me._PedestrianLookDirection = New PedestrianLookSetting(Me, "PedestrianLookDirection")
            Me._PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, "PedestrianCrossingStyle")
            Me._NumberOfLanes = New IntNode(Me, "NumberOfLanes")
            Me._CrossingWidth = New DistanceNode(Me, "CrossingWidth")
            Me._VehicleBunchingScalingFactor = New IntNode(Me, "VehicleBunchingScalingFactor")
            Me._PedestrianUnder18s = New DoubleField(Me, "PedestrianUnder18s")
            Me._PedestrianOver60 = New DoubleField(Me, "PedestrianOver60")
            Me._PedestrianImpaired = New DoubleField(Me, "PedestrianImpaired")
            Me._Conflicts = New DataCollection(Of ExitLinkWalkOnRedConflict)(Me, "Conflict")
            Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, "DemandSetDataGroup")
            If SetDefaults Then
                ' The default conflict receives SetDefaults as well, so it initializes its own
                ' fields too. This is the only place where a conflict is added during
                ' construction.
                Me._Conflicts.Add(New ExitLinkWalkOnRedConflict(Me, SetDefaults))
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianTrafficDirection)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianLookDirection)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianCrossingStyle)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NumberOfLanes)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CrossingWidth)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VehicleBunchingScalingFactor)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianUnder18s)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianOver60)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianImpaired)

            End If

        End Sub

        ''' <summary>
        ''' Copies no values: it only reuses the cloned item's schema objects instead of looking
        ''' them up by name, and the conflict collection starts empty. Merge fills the values
        ''' afterwards with AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.ExitLink, ByVal itemToClone As WalkOnRedItem)

            Me._parent = parentIn
            Me._schema = itemToClone.Schema

            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
            Me._PedestrianLookDirection = New PedestrianLookSetting(Me, itemToClone._PedestrianLookDirection.Schema)
            Me._PedestrianCrossingStyle = New PedestrianCrossingSetting(Me, itemToClone._PedestrianCrossingStyle.Schema)
            Me._NumberOfLanes = New IntNode(Me, itemToClone._NumberOfLanes.Schema)
            Me._CrossingWidth = New DistanceNode(Me, itemToClone._CrossingWidth.Schema)
            Me._VehicleBunchingScalingFactor = New IntNode(Me, itemToClone._VehicleBunchingScalingFactor.Schema)
            Me._PedestrianUnder18s = New DoubleField(Me, itemToClone._PedestrianUnder18s.Schema)
            Me._PedestrianOver60 = New DoubleField(Me, itemToClone._PedestrianOver60.Schema)
            Me._PedestrianImpaired = New DoubleField(Me, itemToClone._PedestrianImpaired.Schema)
            Me._Conflicts = New DataCollection(Of ExitLinkWalkOnRedConflict)(Me, itemToClone._Conflicts.Schema)
            Me._DemandSetDataGroup = New DataTypes.DemandSetNode(Me, itemToClone._DemandSetDataGroup.Schema)

        End Sub
        Private _isDisposed As Boolean
        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property
        ''' <summary>
        ''' When disposing is False, only the flag is set. A second call does nothing because of the
        ''' _isDisposed check. Each child is disposed before its field is set to Nothing, which also
        ''' detaches its WithEvents handler.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not _isDisposed Then
                If disposing Then
                    Me._PedestrianTrafficDirection.Dispose()
                    Me._PedestrianTrafficDirection = Nothing
                    Me._PedestrianLookDirection.Dispose()
                    Me._PedestrianLookDirection = Nothing
                    Me._PedestrianCrossingStyle.Dispose()
                    Me._PedestrianCrossingStyle = Nothing
                    Me._NumberOfLanes.Dispose()
                    Me._NumberOfLanes = Nothing
                    Me._CrossingWidth.Dispose()
                    Me._CrossingWidth = Nothing
                    Me._VehicleBunchingScalingFactor.Dispose()
                    Me._VehicleBunchingScalingFactor = Nothing
                    Me._PedestrianUnder18s.Dispose()
                    Me._PedestrianUnder18s = Nothing
                    Me._PedestrianOver60.Dispose()
                    Me._PedestrianOver60 = Nothing
                    Me._PedestrianImpaired.Dispose()
                    Me._PedestrianImpaired = Nothing
                    ' The conflicts are disposed inside the loop, and the list is cleared only
                    ' after the loop, so the collection is not changed while it is being
                    ' enumerated.
                    For Each item As ExitLinkWalkOnRedConflict In Me._Conflicts
                        item.Dispose()
                    Next
                    Me._Conflicts.Clear()
                    Me._Conflicts = Nothing
                    Me._DemandSetDataGroup.Dispose()
                    Me._DemandSetDataGroup = Nothing
                    Me._parent = Nothing
                End If
            End If
            ' Set whether or not disposing was True, so later calls skip the cleanup in either
            ' case.
            _isDisposed = True
        End Sub
        ''' <summary>
        ''' Runs the full managed cleanup and then tells the runtime that no finalization is needed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a copy of this item under parentIn. For example, merging into link B creates an
        ''' item whose parent is B, then copies the nine fields, re-merges each conflict under the
        ''' new item, and copies the demand group. parentIn must be an ExitLink, or CType throws
        ''' InvalidCastException.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

            Dim parentLink As TRANSYTDataModel.TRANSYTData.ExitLink = CType(parentIn, TRANSYTDataModel.TRANSYTData.ExitLink)

            Dim result As New WalkOnRedItem(parentLink, Me)
            ' Without this call the result would hold only the node defaults from the cloning
            ' constructor, not this item's values.
            result.AddChild(Me)
            Return result

        End Function

        ''' <summary>
        ''' Overwrites this item's values with those of itemToCopyFrom rather than appending to
        ''' them. Scalars go through CopyFrom, and the conflict list is replaced. The argument must
        ''' be a WalkOnRedItem, or the cast throws.
        ''' </summary>
        Public Sub AddChild(ByVal itemToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

            Dim WalkOnRedData As WalkOnRedItem = CType(itemToCopyFrom, WalkOnRedItem)


            Me._PedestrianTrafficDirection.CopyFrom(WalkOnRedData._PedestrianTrafficDirection)
            Me._PedestrianLookDirection.CopyFrom(WalkOnRedData._PedestrianLookDirection)
            Me._PedestrianCrossingStyle.CopyFrom(WalkOnRedData._PedestrianCrossingStyle)
            Me._NumberOfLanes.CopyFrom(WalkOnRedData._NumberOfLanes)
            Me._CrossingWidth.CopyFrom(WalkOnRedData._CrossingWidth)
            Me._VehicleBunchingScalingFactor.CopyFrom(WalkOnRedData._VehicleBunchingScalingFactor)
            Me._PedestrianUnder18s.CopyFrom(WalkOnRedData._PedestrianUnder18s)
            Me._PedestrianOver60.CopyFrom(WalkOnRedData._PedestrianOver60)
            Me._PedestrianImpaired.CopyFrom(WalkOnRedData._PedestrianImpaired)
            With Me._Conflicts
                ' The list is cleared before copying, so a target with two conflicts and a source
                ' with three ends up with exactly three.
                .Clear()
                For Each item As ExitLinkWalkOnRedConflict In WalkOnRedData._Conflicts
                    ' Each conflict is merged with Me as its parent, so the copy belongs to this
                    ' item and not to the source item.
                    .Add(CType(item.Merge(Me), ExitLinkWalkOnRedConflict))
                Next
            End With

            ' The demand group copies itself through its own AddChild instead of CopyFrom.
            Me._DemandSetDataGroup.AddChild(WalkOnRedData._DemandSetDataGroup)

        End Sub

        ''' <summary>
        ''' Reads values in from xmlNodeIn. SelectSingleNode with a bare name matches only direct
        ''' children, and when a child element is missing it returns Nothing, so that field keeps
        ''' its current value.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNodeIn As XmlNode) Implements IModelObject.WriteXml


            Dim childNode As XmlNode = Nothing

            childNode = xmlNodeIn.SelectSingleNode("PedestrianTrafficDirection")
            If childNode IsNot Nothing Then
                Me._PedestrianTrafficDirection.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("PedestrianLookDirection")
            If childNode IsNot Nothing Then
                Me._PedestrianLookDirection.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("PedestrianCrossingStyle")
            If childNode IsNot Nothing Then
                Me._PedestrianCrossingStyle.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("NumberOfLanes")
            If childNode IsNot Nothing Then
                Me._NumberOfLanes.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("CrossingWidth")
            If childNode IsNot Nothing Then
                Me._CrossingWidth.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("VehicleBunchingScalingFactor")
            If childNode IsNot Nothing Then
                Me._VehicleBunchingScalingFactor.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("PedestrianUnder18s")
            If childNode IsNot Nothing Then
                Me._PedestrianUnder18s.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("PedestrianOver60")
            If childNode IsNot Nothing Then
                Me._PedestrianOver60.LoadFromXml(childNode)
            End If
            childNode = xmlNodeIn.SelectSingleNode("PedestrianImpaired")
            If childNode IsNot Nothing Then
                Me._PedestrianImpaired.LoadFromXml(childNode)
            End If

            ' Unlike the scalars, the conflicts are always cleared, even if no Conflict elements
            ' exist. For example, an item built with one default conflict and loaded from XML that
            ' has no Conflict element ends up with zero conflicts.
            With Me._Conflicts
                .Clear()
                Dim list As XmlNodeList = xmlNodeIn.SelectNodes("Conflict")
                Dim conflictNode As XmlNode
                For Each conflictNode In list
                    ' Built with SetDefaults False so that no default values are applied before
                    ' the XML contents are loaded into the conflict.
                    Dim item As New ExitLinkWalkOnRedConflict(Me, False)
                    item.WriteXml(conflictNode)
                    .Add(item)
                Next

            End With

            childNode = xmlNodeIn.SelectSingleNode("DemandSetDataGroup")
            If childNode IsNot Nothing Then
                Me._DemandSetDataGroup.ReadXml(childNode)
            End If

        End Sub

        ''' <summary>
        ''' Writes the item as XML text. Elements appear in a fixed order: the nine fields, each
        ''' conflict, then the demand group. An empty value string produces a self-closing tag
        ''' instead of an open and close pair.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText


            ' When the schema is not permitted, nothing is written at all, not even an empty
            ' WalkOnRedData element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Return


            ' The outer tags use WriteLine, while the child elements use Write, so all child
            ' elements end up on a single line between them.
            writer.WriteLine("<WalkOnRedData>")

            Dim Value As String = Nothing
            Value = _PedestrianTrafficDirection.SaveToXml()
            If Value = "" Then
                writer.Write("<PedestrianTrafficDirection/>")
            Else
                writer.Write("<PedestrianTrafficDirection>" + Value + "</PedestrianTrafficDirection>")
            End If
            Value = _PedestrianLookDirection.SaveToXml()
            If Value = "" Then
                writer.Write("<PedestrianLookDirection/>")
            Else
                writer.Write("<PedestrianLookDirection>" + Value + "</PedestrianLookDirection>")
            End If
            Value = _PedestrianCrossingStyle.SaveToXml()
            If Value = "" Then
                writer.Write("<PedestrianCrossingStyle/>")
            Else
                writer.Write("<PedestrianCrossingStyle>" + Value + "</PedestrianCrossingStyle>")
            End If
            Value = _NumberOfLanes.SaveToXml()
            If Value = "" Then
                writer.Write("<NumberOfLanes/>")
            Else
                writer.Write("<NumberOfLanes>" + Value + "</NumberOfLanes>")
            End If
            ' CrossingWidth and the three DoubleField values use ToXmlValue, while the settings
            ' and IntNode fields use SaveToXml. The empty-string check is the same for both.
            Value = _CrossingWidth.ToXmlValue()
            If Value = "" Then
                writer.Write("<CrossingWidth/>")
            Else
                writer.Write("<CrossingWidth>" + Value + "</CrossingWidth>")
            End If
            Value = _VehicleBunchingScalingFactor.SaveToXml()
            If Value = "" Then
                writer.Write("<VehicleBunchingScalingFactor/>")
            Else
                writer.Write("<VehicleBunchingScalingFactor>" + Value + "</VehicleBunchingScalingFactor>")
            End If
            Value = _PedestrianUnder18s.ToXmlValue()
            If Value = "" Then
                writer.Write("<PedestrianUnder18s/>")
            Else
                writer.Write("<PedestrianUnder18s>" + Value + "</PedestrianUnder18s>")
            End If
            Value = _PedestrianOver60.ToXmlValue()
            If Value = "" Then
                writer.Write("<PedestrianOver60/>")
            Else
                writer.Write("<PedestrianOver60>" + Value + "</PedestrianOver60>")
            End If
            Value = _PedestrianImpaired.ToXmlValue()
            If Value = "" Then
                writer.Write("<PedestrianImpaired/>")
            Else
                writer.Write("<PedestrianImpaired>" + Value + "</PedestrianImpaired>")
            End If

            Dim item As ExitLinkWalkOnRedConflict
            ' Each conflict writes its own complete element, so this method adds no wrapper around
            ' the conflicts.
            For Each item In Me._Conflicts
                item.WriteText(writer)
            Next

            ' The demand group's text comes from GetXmlText and is wrapped here, following the
            ' same rule for empty values as the scalar fields.
            Value = _DemandSetDataGroup.GetXmlText()
            If Value = "" Then
                writer.Write("<DemandSetDataGroup/>")
            Else
                writer.Write("<DemandSetDataGroup>" + Value + "</DemandSetDataGroup>")
            End If

            writer.WriteLine("</WalkOnRedData>")

        End Sub

        ''' <summary>
        ''' The Handles clause lists all eleven WithEvents children. A child field added later must
        ''' also be added here, or its changes will not reach DataChangedEvent.
        ''' </summary>
        Private Sub InvokeDataChanged(ByVal interfaceIn As IHierarchyNode, ByVal infoIn As IDataChangeArgs) Handles _PedestrianTrafficDirection.DataChangedEvent, _PedestrianLookDirection.DataChangedEvent, _PedestrianCrossingStyle.DataChangedEvent, _NumberOfLanes.DataChangedEvent, _CrossingWidth.DataChangedEvent, _VehicleBunchingScalingFactor.DataChangedEvent, _PedestrianUnder18s.DataChangedEvent, _PedestrianOver60.DataChangedEvent, _PedestrianImpaired.DataChangedEvent, _Conflicts.DataChangedEvent, _DemandSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(interfaceIn, infoIn)
        End Sub

    End Class

End Namespace
