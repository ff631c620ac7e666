' Holds one walk-on-red conflict record under a WalkOnRedSettings parent as nine schema-bound data
' items: an index attribute, description and controlling link and stream text, controlling type
' and pedestrian direction settings, saturation flow, clearance time and an analysis-set data
' group. Constructors create each item against a child schema element, either looked up by name
' under the parent's "Conflict" schema or reused from a source object's items. Merge runs the
' clone constructor and then AddChild, giving a value copy under a new parent. WriteXml loads
' items from matching XML nodes, and WriteText emits a Conflict element only when the schema is
' permitted. Change events from every item are re-raised as this object's own DataChangedEvent.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
    ''' <summary>
    ''' Index satisfies IHasIndex and IsInCollection satisfies IMembershipItem, while the remaining
    ''' typed members, apart from AnalysisSetDataGroup, satisfy IWalkOnRedConflict.
    ''' </summary>
    Public Class EntryLinkWalkOnRedConflict
        Implements IDisposable, IModelObject, Framework.DataModel.IHasIndex, IMembershipItem, IWalkOnRedConflict

        ''' <summary>
        ''' Raised only from Item_DataChanged, so a listener here hears about a change in any of the
        ''' nine items without subscribing to each one.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#Region "Creation and Destruction"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As WalkOnRedSettings)
            ' Passes True so a conflict created this way starts with default values in its field
            ' items.
            MyClass.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As WalkOnRedSettings, ByVal SetDefaults As Boolean)
            MyBase.New()
            _Parent = parentIn
            ' The schema comes from the parent's "Conflict" child, so the parent must be
            ' non-Nothing and already have its own schema when this runs.
            _Schema = _Parent.Schema.Children("Conflict")

            ' Each item gets this object as owner plus an element name. The same names are used as
            ' XML element names by WriteXml and WriteText, with Index used as an attribute.
            Me._AttIndex = New ResultIntField(Me, "Index")
            Me._Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            Me._ControllingType = New ControllingTypeSetting(Me, "ControllingType")
            Me._ControllingLink = New Framework.DataModel.Types.MetaString(Me, "ControllingLink")
            Me._ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, "ControllingTrafficStream")
            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, "PedestrianTrafficDirection")
            Me._VehicleSaturationFlow = New FlowPcuNode(Me, "VehicleSaturationFlow")
            Me._VehicleClearanceTime = New DoubleField(Me, "VehicleClearanceTime")
            Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Only eight items are initialised here; _AnalysisSetDataGroup is never passed to
            ' InitializeFieldValue. With SetDefaults False, every item keeps the state its own
            ' constructor gives it.
            If SetDefaults Then
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttIndex)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingLink)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ControllingTrafficStream)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PedestrianTrafficDirection)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VehicleSaturationFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._VehicleClearanceTime)
            End If
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal parentIn As WalkOnRedSettings, ByVal itemToClone As EntryLinkWalkOnRedConflict)
            ' The parent is taken from the argument while the schema comes from itemToClone, so
            ' the clone can sit under a different WalkOnRedSettings yet keep the source's schema.
            MyBase.New()
            _Parent = parentIn
            _Schema = itemToClone.Schema

            ' Items are built from the source items' schemas, but no values are copied here. Merge
            ' follows this constructor with AddChild to fill them in.
            Me._AttIndex = New ResultIntField(Me, itemToClone._AttIndex.Schema)
            Me._Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            Me._ControllingType = New ControllingTypeSetting(Me, itemToClone._ControllingType.Schema)
            Me._ControllingLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingLink.Schema)
            Me._ControllingTrafficStream = New Framework.DataModel.Types.MetaString(Me, itemToClone._ControllingTrafficStream.Schema)
            Me._PedestrianTrafficDirection = New FirstVehicleDirectionSetting(Me, itemToClone._PedestrianTrafficDirection.Schema)
            Me._VehicleSaturationFlow = New FlowPcuNode(Me, itemToClone._VehicleSaturationFlow.Schema)
            Me._VehicleClearanceTime = New DoubleField(Me, itemToClone._VehicleClearanceTime.Schema)
            Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        ''' <summary>
        ''' Tell clients to release object references.
        ''' </summary>
        Private _IsDisposed As Boolean
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return _IsDisposed
            End Get
        End Property
        ''' <summary>
        ''' Disposes and clears each item, then drops the parent reference. A second call does
        ''' nothing, because the check on _IsDisposed skips the body.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal IsDisposing As Boolean)
            If _IsDisposed = False Then
                If IsDisposing = True Then
                    ' Dispose of all items.
                    Me._AttIndex.Dispose() : Me._AttIndex = Nothing
                    Me._Description.Dispose() : Me._Description = Nothing
                    Me._ControllingType.Dispose() : Me._ControllingType = Nothing
                    Me._ControllingLink.Dispose() : Me._ControllingLink = Nothing
                    Me._ControllingTrafficStream.Dispose() : Me._ControllingTrafficStream = Nothing
                    Me._PedestrianTrafficDirection.Dispose() : Me._PedestrianTrafficDirection = Nothing
                    Me._VehicleSaturationFlow.Dispose() : Me._VehicleSaturationFlow = Nothing
                    Me._VehicleClearanceTime.Dispose() : Me._VehicleClearanceTime = Nothing
                    Me._AnalysisSetDataGroup.Dispose() : Me._AnalysisSetDataGroup = Nothing

                    ' Releasing the parent lets a disposed conflict stop holding the settings
                    ' object that contained it.
                    _Parent = Nothing
                End If
            End If
            ' Set even when IsDisposing is False, so that path marks the object disposed without
            ' releasing its items.
            _IsDisposed = True
        End Sub
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Follows the standard .NET dispose pattern: release managed items, then tell the
            ' garbage collector not to finalize this object.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Attempt to clone the entire collection of children from this object (copy to assume their array of child objects as being their own).
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            ' The CType cast requires parent to be a WalkOnRedSettings and throws
            ' InvalidCastException for any other IModelObject. The order matters: the clone
            ' constructor sets up the schemas, and AddChild then copies the values.
            Dim theClone As New EntryLinkWalkOnRedConflict(CType(parent, WalkOnRedSettings), Me)
            theClone.AddChild(Me)
            Return theClone
        End Function

#End Region ' Creation and Destruction

#Region "Properties"

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private _Parent As WalkOnRedSettings
        ''' <summary>
        ''' The object that contains this object.
        ''' </summary>
        Public Shadows ReadOnly Property Parent() As WalkOnRedSettings
            Get
                Return _Parent
            End Get
        End Property

        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                ' Returns the same object as Parent, typed as IModelObject so that hierarchy code
                ' can walk upward without knowing about WalkOnRedSettings.
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' XML Schema
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _Schema
            End Get
        End Property

        ''' <summary>
        ''' Starts False and is only stored and returned here. Whatever manages the collection is
        ''' expected to set it.
        ''' </summary>
        Private _IsInCollection As Boolean = False
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(ByVal value As Boolean)
                _IsInCollection = value
            End Set
        End Property

#Region "Attributes"

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _AttIndex As ResultIntField
        <CollectionItem(True, False)> _
        Public ReadOnly Property Index() As ResultIntField Implements Framework.DataModel.IHasIndex.Index
            Get
                ' Index is the only item that WriteXml reads from an attribute and WriteText
                ' writes as an attribute; every other item is a child element.
                Return _AttIndex
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property Description() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.Description
            Get
                Return _Description
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _ControllingType As ControllingTypeSetting
        <CollectionItem(True, False)> _
        Public ReadOnly Property ControllingType() As ControllingTypeSetting Implements IWalkOnRedConflict.ControllingType
            Get
                Return _ControllingType
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _ControllingLink As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property ControllingLink() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.ControllingLink
            Get
                Return _ControllingLink
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _ControllingTrafficStream As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property ControllingTrafficStream() As Framework.DataModel.Types.MetaString Implements IWalkOnRedConflict.ControllingTrafficStream
            Get
                Return _ControllingTrafficStream
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _PedestrianTrafficDirection As FirstVehicleDirectionSetting
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianTrafficDirection() As FirstVehicleDirectionSetting Implements IWalkOnRedConflict.PedestrianTrafficDirection
            Get
                Return _PedestrianTrafficDirection
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _VehicleSaturationFlow As FlowPcuNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property VehicleSaturationFlow() As FlowPcuNode Implements IWalkOnRedConflict.VehicleSaturationFlow
            Get
                Return _VehicleSaturationFlow
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _VehicleClearanceTime As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property VehicleClearanceTime() As DoubleField Implements IWalkOnRedConflict.VehicleClearanceTime
            Get
                Return _VehicleClearanceTime
            End Get
        End Property

        ''' <summary>
        ''' Property storage.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        ''' <summary>
        ''' Not part of IWalkOnRedConflict, so code working through that interface cannot reach the
        ''' data group.
        ''' </summary>
        <CollectionItem(True, False)> _
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region ' Attributes

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Attempt to update the values in this object to make it a copy of the 'CopyFromIn' values.
        ''' </summary>
        Public Sub AddChild(ByVal CopyFromIn As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' Get the item whose values we are to copy.
            Dim CopyFrom As EntryLinkWalkOnRedConflict = CType(CopyFromIn, EntryLinkWalkOnRedConflict)

            ' Iterate over my (destination) items copying from the corresponding items from the 'CopyFrom' object.
            Me._AttIndex.CopyFrom(CopyFrom._AttIndex)
            ' Plain fields copy with CopyFrom, while the setting, flow and data group members copy
            ' through AddChild. If CopyFromIn is not a EntryLinkWalkOnRedConflict the cast above throws
            ' InvalidCastException. If CopyFromIn is Nothing, the first member access fails.
            Me._Description.CopyFrom(CopyFrom._Description)
            ' Each CopyFrom takes values from the matching item of CopyFrom. Objects passed here
            ' are not linked to each other afterwards.
            Me._ControllingType.CopyFrom(CopyFrom._ControllingType)
            Me._ControllingLink.CopyFrom(CopyFrom._ControllingLink)
            Me._ControllingTrafficStream.CopyFrom(CopyFrom._ControllingTrafficStream)
            Me._PedestrianTrafficDirection.CopyFrom(CopyFrom._PedestrianTrafficDirection)
            Me._VehicleSaturationFlow.CopyFrom(CopyFrom._VehicleSaturationFlow)
            Me._VehicleClearanceTime.CopyFrom(CopyFrom._VehicleClearanceTime)
            ' Only the data group copies through AddChild; every other item in this method uses
            ' CopyFrom.
            Me._AnalysisSetDataGroup.AddChild(CopyFrom._AnalysisSetDataGroup)
        End Sub

        ''' <summary>
        ''' Attempt to initialise this object (set the properties to the values of this object in the node provided).
        ''' </summary>
        Public Sub WriteXml(ByVal Node As System.Xml.XmlNode) Implements IModelObject.WriteXml
            ' Get the node containing my items attributes and values.
            Dim nodeMember As XmlNode

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("@Index")
            ' A missing node leaves the item's current value in place, so loading into a defaulted
            ' object keeps the defaults for any absent element. For example, a node with no
            ' VehicleClearanceTime child keeps whatever clearance time the object already had.
            If nodeMember IsNot Nothing Then
                Me._AttIndex.LoadFromXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("Description")
            If nodeMember IsNot Nothing Then
                ' Text items load through ReadXml, while setting and numeric items load through
                ' LoadFromXml.
                Me._Description.ReadXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("ControllingType")
            If nodeMember IsNot Nothing Then
                Me._ControllingType.LoadFromXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("ControllingLink")
            If nodeMember IsNot Nothing Then
                Me._ControllingLink.ReadXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("ControllingTrafficStream")
            If nodeMember IsNot Nothing Then
                Me._ControllingTrafficStream.ReadXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("PedestrianTrafficDirection")
            If nodeMember IsNot Nothing Then
                Me._PedestrianTrafficDirection.LoadFromXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("VehicleSaturationFlow")
            If nodeMember IsNot Nothing Then
                Me._VehicleSaturationFlow.LoadFromXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("VehicleClearanceTime")
            If nodeMember IsNot Nothing Then
                Me._VehicleClearanceTime.LoadFromXml(nodeMember)
            End If

            ' Try to get the information on my items.
            nodeMember = Node.SelectSingleNode("AnalysisSetDataGroup")
            If nodeMember IsNot Nothing Then
                ' The data group is loaded by ReadXml even though it was never given a default in
                ' the constructor.
                Me._AnalysisSetDataGroup.ReadXml(nodeMember)
            End If
        End Sub

        Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText
            ' When the schema is not permitted for this object, nothing at all is written, not
            ' even an empty Conflict element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                streamWriter.Write("<Conflict")

                ' Data items that are attributes of this object.
                streamWriter.Write(" Index=""" & Me._AttIndex.ToXmlValue() & """")
                ' Line breaks come only after the start tag and the end tag, so all child elements
                ' sit together on a single line.
                streamWriter.WriteLine(">")

                ' Member XML tag.
                Dim Value As String

                ' Data items that are objects.
                Value = Me._Description.GetXmlText()
                ' An empty value still produces an element, so every child always appears. For
                ' example, Description "" is written as <Description/>, and "A" as
                ' <Description>A</Description>.
                If Value = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & Value & "</Description>")
                End If

                ' Settings serialise through SaveToXml, numeric fields through ToXmlValue and text
                ' items through GetXmlText. Each result is concatenated as returned, with no
                ' escaping added in this method.
                Value = Me._ControllingType.SaveToXml()
                If Value = "" Then
                    streamWriter.Write("<ControllingType/>")
                Else
                    streamWriter.Write("<ControllingType>" & Value & "</ControllingType>")
                End If

                Value = Me._ControllingLink.GetXmlText()
                If Value = "" Then
                    streamWriter.Write("<ControllingLink/>")
                Else
                    streamWriter.Write("<ControllingLink>" & Value & "</ControllingLink>")
                End If

                Value = Me._ControllingTrafficStream.GetXmlText()
                If Value = "" Then
                    streamWriter.Write("<ControllingTrafficStream/>")
                Else
                    streamWriter.Write("<ControllingTrafficStream>" & Value & "</ControllingTrafficStream>")
                End If

                Value = Me._PedestrianTrafficDirection.SaveToXml()
                If Value = "" Then
                    streamWriter.Write("<PedestrianTrafficDirection/>")
                Else
                    streamWriter.Write("<PedestrianTrafficDirection>" & Value & "</PedestrianTrafficDirection>")
                End If

                Value = Me._VehicleSaturationFlow.ToXmlValue()
                If Value = "" Then
                    streamWriter.Write("<VehicleSaturationFlow/>")
                Else
                    streamWriter.Write("<VehicleSaturationFlow>" & Value & "</VehicleSaturationFlow>")
                End If

                Value = Me._VehicleClearanceTime.ToXmlValue()
                If Value = "" Then
                    streamWriter.Write("<VehicleClearanceTime/>")
                Else
                    streamWriter.Write("<VehicleClearanceTime>" & Value & "</VehicleClearanceTime>")
                End If

                ' The data group is written last, which keeps the output order the same as the
                ' order of reads in WriteXml.
                Value = Me._AnalysisSetDataGroup.GetXmlText()
                If Value = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & Value & "</AnalysisSetDataGroup>")
                End If

                ' WriteLine ends the element so that the next sibling written by the parent starts
                ' on a new line.
                streamWriter.WriteLine("</Conflict>")
            End If
        End Sub

        Private Sub Item_DataChanged(ByVal sender As IHierarchyNode, ByVal args As IDataChangeArgs) Handles _AttIndex.DataChangedEvent, _
            _Description.DataChangedEvent, _ControllingType.DataChangedEvent, _ControllingLink.DataChangedEvent, _
            _ControllingTrafficStream.DataChangedEvent, _PedestrianTrafficDirection.DataChangedEvent, _
            _VehicleSaturationFlow.DataChangedEvent, _VehicleClearanceTime.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            ' The original sender is forwarded unchanged, so handlers receive the item that
            ' changed rather than this conflict.
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

#End Region ' Methods

    End Class

End Namespace
