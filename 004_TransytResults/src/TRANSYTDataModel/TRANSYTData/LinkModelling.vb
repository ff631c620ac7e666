' Holds one link's modelling settings as a set of typed child nodes, and moves their values
' between instances, XML nodes and a text stream. A new instance either looks up its schema by
' name under the parent link and can apply field defaults, or reuses every child schema of an
' existing instance. Merge pairs that cloning constructor with AddChild, so the copy gets both the
' schemas and the values. Every child's change event goes through one handler and is raised again
' unchanged, so listeners on this node hear about edits anywhere below it. WriteXml reads values
' from the child elements of a given node, and WriteText writes the same element names as text
' when a permission check on the schema passes.
Option Strict Off
Option Explicit On

Imports System.Xml

Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' ILinkTraffic is met by the public properties, except for Advanced, which is served through the
''' private Advanced1. IHierarchyNode.Parent is likewise served by Parent1, so callers holding the
''' concrete type see Parent typed as Link.
''' </summary>
Public Class LinkModelling
    Implements IDisposable
    Implements Core.IModelObject
    Implements TransytResults.ILinkTraffic

    ''' <summary>
    ''' Raised only from Child_DataChanged. It carries the child's own Sender and args, so this node
    ''' never raises it for a change of its own.
    ''' </summary>
    Public Event DataChangedEvent(ByVal Sender As Core.IHierarchyNode, ByVal InfoToSend As Core.IDataChangeArgs) Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set by both constructors and cleared in Dispose. Parent and Parent1 both return this same
    ''' reference, so after Dispose both give Nothing.
    ''' </summary>
    Private Parent_Renamed As Link
    ''' <summary>
    ''' ReadOnly, so only the constructors assign it. It is either the "Modelling" child of the
    ''' parent link's schema or the very schema object of the instance being cloned. WriteText
    ''' passes it to the permission check.
    ''' </summary>
    Private ReadOnly Schema_Renamed As SchemaModel.SchemaElement
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on Child_DataChanged can subscribe. The same holds
    ''' for every field down to _AnalysisSetDataGroup. Assigning a new object to any of them moves
    ''' the subscription to that object, and assigning Nothing removes it.
    ''' </summary>
    Private WithEvents _TrafficModel As TransytResults.TrafficModelSetting
    Private WithEvents _TrafficModelActive As MetaEnumerationLinkTrafficModelActive
    Private WithEvents _StopWeighting As DataTypes.IntNode
    Private WithEvents _DelayWeighting As DataTypes.IntNode
    Private WithEvents _AssignmentDelayWeighting As DataTypes.IntNode
    Private WithEvents _ExcludeFromResultsCalculation As DataTypes.BoolDataItem
    Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode
    Private WithEvents _HasQueueLimit As DataTypes.BoolDataItem
    Private WithEvents _QueueLimit As DataTypes.ScalarNode
    Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField
    Private WithEvents _HasDegreeOfSaturationLimit As DataTypes.BoolDataItem
    Private WithEvents _DegreeOfSaturationLimit As DataTypes.IntNode
    Private WithEvents _ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField
    Private WithEvents _LowDegreeOfSaturationPenalty As DataTypes.DoubleField
    Private WithEvents _HasPedGapAcceptingPenalty As DataTypes.BoolDataItem
    Private WithEvents _GapAcceptingLimit As DataTypes.FlowPcuNode
    Private WithEvents _ExcessGapAcceptingPenalty As DataTypes.DoubleField
    Private WithEvents _RelativeStartDisplacement As DataTypes.IntNode
    Private WithEvents _RelativeEndDisplacement As DataTypes.IntNode
    ''' <summary>
    ''' Unlike the value nodes, this child is itself a composite. It takes the SetDefaults flag or
    ''' the source instance in its constructor, and it is copied, read and written through its own
    ''' AddChild, WriteXml and WriteText.
    ''' </summary>
    Private WithEvents _Advanced As LinkModellingAdvanced
    ''' <summary>
    ''' Copied with AddChild, read with ReadXml and written with GetXmlText. That makes it the only
    ''' plain data child handled by that set of methods.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    '
    'Module Attributes
    '
    <Core.CollectionItem(True, False)> Public ReadOnly Property TrafficModel As TransytResults.TrafficModelSetting Implements TransytResults.ILinkTraffic.TrafficModel
        Get
            ' Each getter hands out the live child object, not a copy, because WithEvents fields
            ' must be class or interface types. Callers therefore edit this model directly through
            ' it, and each getter returns Nothing once Dispose has run.
            Return _TrafficModel
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property TrafficModelActive As MetaEnumerationLinkTrafficModelActive Implements TransytResults.ILinkTraffic.TrafficModelActive
        Get
            Return _TrafficModelActive
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property StopWeighting As DataTypes.IntNode Implements TransytResults.ILinkTraffic.StopWeighting
        Get
            Return _StopWeighting
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property DelayWeighting As DataTypes.IntNode Implements TransytResults.ILinkTraffic.DelayWeighting
        Get
            Return _DelayWeighting
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property AssignmentDelayWeighting As DataTypes.IntNode Implements TransytResults.ILinkTraffic.AssignmentDelayWeighting
        Get
            Return _AssignmentDelayWeighting
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcludeFromResultsCalculation As DataTypes.BoolDataItem Implements TransytResults.ILinkTraffic.ExcludeFromResultsCalculation
        Get
            Return _ExcludeFromResultsCalculation
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property MaxQueueStorage As DataTypes.ScalarNode Implements TransytResults.ILinkTraffic.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property HasQueueLimit As DataTypes.BoolDataItem Implements TransytResults.ILinkTraffic.HasQueueLimit
        Get
            Return _HasQueueLimit
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property QueueLimit As DataTypes.ScalarNode Implements TransytResults.ILinkTraffic.QueueLimit
        Get
            Return _QueueLimit
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessQueuePenalty As DataTypes.DoubleField Implements TransytResults.ILinkTraffic.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property HasDegreeOfSaturationLimit As DataTypes.BoolDataItem Implements TransytResults.ILinkTraffic.HasDegreeOfSaturationLimit
        Get
            Return _HasDegreeOfSaturationLimit
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationLimit As DataTypes.IntNode Implements TransytResults.ILinkTraffic.DegreeOfSaturationLimit
        Get
            Return _DegreeOfSaturationLimit
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField Implements TransytResults.ILinkTraffic.ExcessDegreeOfSaturationPenalty
        Get
            Return _ExcessDegreeOfSaturationPenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property LowDegreeOfSaturationPenalty As DataTypes.DoubleField Implements TransytResults.ILinkTraffic.LowDegreeOfSaturationPenalty
        Get
            Return _LowDegreeOfSaturationPenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property HasPedGapAcceptingPenalty As DataTypes.BoolDataItem Implements TransytResults.ILinkTraffic.HasPedGapAcceptingPenalty
        Get
            Return _HasPedGapAcceptingPenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property GapAcceptingLimit As DataTypes.FlowPcuNode Implements TransytResults.ILinkTraffic.GapAcceptingLimit
        Get
            Return _GapAcceptingLimit
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessGapAcceptingPenalty As DataTypes.DoubleField Implements TransytResults.ILinkTraffic.ExcessGapAcceptingPenalty
        Get
            Return _ExcessGapAcceptingPenalty
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property RelativeStartDisplacement As DataTypes.IntNode Implements TransytResults.ILinkTraffic.RelativeStartDisplacement
        Get
            Return _RelativeStartDisplacement
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property RelativeEndDisplacement As DataTypes.IntNode Implements TransytResults.ILinkTraffic.RelativeEndDisplacement
        Get
            Return _RelativeEndDisplacement
        End Get
    End Property

    ''' <summary>
    ''' Not part of the Implements list. ILinkTraffic.Advanced is served by Advanced1, which returns
    ''' this same object typed as IAdvancedOptions.
    ''' </summary>
    <Core.CollectionItem(True, False)> Public ReadOnly Property Advanced As LinkModellingAdvanced
        Get
            Return _Advanced
        End Get
    End Property

    <Core.CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements TransytResults.ILinkTraffic.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
    '
    'Local Attributes
    '
    Public Sub New(ByVal parentIn As Link)
        ' Passes SetDefaults as True, so plain construction always runs InitializeFieldValue on
        ' the nineteen value fields.
        MyClass.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds every child fresh from the parent's schema. SetDefaults decides whether the value
    ''' fields get their initial values here or are left as their own constructors made them.
    ''' </summary>
    Public Sub New(ByVal parentIn As Link, ByVal SetDefaults As Boolean)
        Parent_Renamed = parentIn
        ' The parent link's schema must have a child named "Modelling", because that child becomes
        ' this node's schema. The parent must also be set on the line before, since it is read
        ' here.
        Schema_Renamed = Parent_Renamed.Schema.Children("Modelling")
        ' Each child receives this object and its element name. The same names appear as tags in
        ' WriteXml and WriteText, so renaming one here means renaming it in both of those methods
        ' too.
        _TrafficModel = New TransytResults.TrafficModelSetting(Me, "TrafficModel")
        _TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, "TrafficModelActive")
        _StopWeighting = New DataTypes.IntNode(Me, "StopWeighting")
        _DelayWeighting = New DataTypes.IntNode(Me, "DelayWeighting")
        _AssignmentDelayWeighting = New DataTypes.IntNode(Me, "AssignmentDelayWeighting")
        _ExcludeFromResultsCalculation = New DataTypes.BoolDataItem(Me, "ExcludeFromResultsCalculation")
        _MaxQueueStorage = New DataTypes.ScalarNode(Me, "MaxQueueStorage")
        _HasQueueLimit = New DataTypes.BoolDataItem(Me, "HasQueueLimit")
        _QueueLimit = New DataTypes.ScalarNode(Me, "QueueLimit")
        _ExcessQueuePenalty = New DataTypes.DoubleField(Me, "ExcessQueuePenalty")
        _HasDegreeOfSaturationLimit = New DataTypes.BoolDataItem(Me, "HasDegreeOfSaturationLimit")
        _DegreeOfSaturationLimit = New DataTypes.IntNode(Me, "DegreeOfSaturationLimit")
        _ExcessDegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, "ExcessDegreeOfSaturationPenalty")
        _LowDegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, "LowDegreeOfSaturationPenalty")
        _HasPedGapAcceptingPenalty = New DataTypes.BoolDataItem(Me, "HasPedGapAcceptingPenalty")
        _GapAcceptingLimit = New DataTypes.FlowPcuNode(Me, "GapAcceptingLimit")
        _ExcessGapAcceptingPenalty = New DataTypes.DoubleField(Me, "ExcessGapAcceptingPenalty")
        _RelativeStartDisplacement = New DataTypes.IntNode(Me, "RelativeStartDisplacement")
        _RelativeEndDisplacement = New DataTypes.IntNode(Me, "RelativeEndDisplacement")
        ' Advanced receives the SetDefaults flag and handles its own defaults, which is why it has
        ' no InitializeFieldValue call below. AnalysisSetDataGroup is also missing from that list and
        ' keeps whatever its constructor gives it.
        _Advanced = New LinkModellingAdvanced(Me, SetDefaults)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' When False, none of the calls below run, and each value field keeps the state its
        ' constructor gave it. Advanced has already been given the same flag above.
        If SetDefaults Then
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficModel)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficModelActive)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StopWeighting)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DelayWeighting)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AssignmentDelayWeighting)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcludeFromResultsCalculation)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasQueueLimit)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_QueueLimit)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasDegreeOfSaturationLimit)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturationLimit)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessDegreeOfSaturationPenalty)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LowDegreeOfSaturationPenalty)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasPedGapAcceptingPenalty)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_GapAcceptingLimit)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessGapAcceptingPenalty)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeStartDisplacement)
            Call Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeEndDisplacement)
        End If
    End Sub

    ''' <summary>
    ''' Cloning constructor. It copies only the schemas of itemToClone and its children, not their
    ''' values, and it runs no defaults. Merge fills in the values afterwards with AddChild.
    ''' parentIn may be a different link from the one that owns itemToClone.
    ''' </summary>
    Public Sub New(ByVal parentIn As Link, ByVal itemToClone As LinkModelling)
        Parent_Renamed = parentIn
        ' Reuses the source's schema object directly, so parentIn's schema is not consulted. The
        ' new instance ends up with exactly the same schema tree as the source.
        Schema_Renamed = itemToClone.Schema
        _TrafficModel = New TransytResults.TrafficModelSetting(Me, itemToClone._TrafficModel.Schema)
        _TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, itemToClone._TrafficModelActive.Schema)
        _StopWeighting = New DataTypes.IntNode(Me, itemToClone._StopWeighting.Schema)
        _DelayWeighting = New DataTypes.IntNode(Me, itemToClone._DelayWeighting.Schema)
        _AssignmentDelayWeighting = New DataTypes.IntNode(Me, itemToClone._AssignmentDelayWeighting.Schema)
        _ExcludeFromResultsCalculation = New DataTypes.BoolDataItem(Me, itemToClone._ExcludeFromResultsCalculation.Schema)
        _MaxQueueStorage = New DataTypes.ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
        _HasQueueLimit = New DataTypes.BoolDataItem(Me, itemToClone._HasQueueLimit.Schema)
        _QueueLimit = New DataTypes.ScalarNode(Me, itemToClone._QueueLimit.Schema)
        _ExcessQueuePenalty = New DataTypes.DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
        _HasDegreeOfSaturationLimit = New DataTypes.BoolDataItem(Me, itemToClone._HasDegreeOfSaturationLimit.Schema)
        _DegreeOfSaturationLimit = New DataTypes.IntNode(Me, itemToClone._DegreeOfSaturationLimit.Schema)
        _ExcessDegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, itemToClone._ExcessDegreeOfSaturationPenalty.Schema)
        _LowDegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, itemToClone._LowDegreeOfSaturationPenalty.Schema)
        _HasPedGapAcceptingPenalty = New DataTypes.BoolDataItem(Me, itemToClone._HasPedGapAcceptingPenalty.Schema)
        _GapAcceptingLimit = New DataTypes.FlowPcuNode(Me, itemToClone._GapAcceptingLimit.Schema)
        _ExcessGapAcceptingPenalty = New DataTypes.DoubleField(Me, itemToClone._ExcessGapAcceptingPenalty.Schema)
        _RelativeStartDisplacement = New DataTypes.IntNode(Me, itemToClone._RelativeStartDisplacement.Schema)
        _RelativeEndDisplacement = New DataTypes.IntNode(Me, itemToClone._RelativeEndDisplacement.Schema)
        ' Advanced receives the whole source child rather than just its schema, so it can clone
        ' its own inner children the same way.
        _Advanced = New LinkModellingAdvanced(Me, itemToClone._Advanced)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
    End Sub
    '
    'Object Support
    '
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
        Get
            Schema = Schema_Renamed
        End Get
    End Property

    ''' <summary>
    ''' One handler serves all twenty-one children listed in Handles. Adding a new WithEvents child
    ''' field without adding it to this list would leave that child's changes silent above this
    ''' node.
    ''' </summary>
    Private Sub Child_DataChanged(ByVal Sender As Core.IHierarchyNode, ByVal InfoToSend As Core.IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _TrafficModelActive.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AssignmentDelayWeighting.DataChangedEvent, _ExcludeFromResultsCalculation.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _HasQueueLimit.DataChangedEvent, _QueueLimit.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _HasDegreeOfSaturationLimit.DataChangedEvent, _DegreeOfSaturationLimit.DataChangedEvent, _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _LowDegreeOfSaturationPenalty.DataChangedEvent, _HasPedGapAcceptingPenalty.DataChangedEvent, _GapAcceptingLimit.DataChangedEvent, _ExcessGapAcceptingPenalty.DataChangedEvent, _RelativeStartDisplacement.DataChangedEvent, _RelativeEndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        ' Sender passes through unchanged. A handler several levels up therefore receives the leaf
        ' node that changed, for example _QueueLimit, not this LinkModelling.
        RaiseEvent DataChangedEvent(Sender, InfoToSend)
    End Sub

    Public ReadOnly Property Parent As Link
        Get
            Parent = Parent_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Private, but still reachable through IHierarchyNode.Parent. It returns the same Link that
    ''' the public Parent returns.
    ''' </summary>
    Private ReadOnly Property Parent1 As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Parent1 = Parent_Renamed
        End Get
    End Property

    ''' <summary>
    ''' Private, but reachable through ILinkTraffic.Advanced. It returns the same object as the
    ''' public Advanced property.
    ''' </summary>
    Private ReadOnly Property Advanced1 As TransytResults.IAdvancedOptions Implements TransytResults.ILinkTraffic.Advanced
        Get
            Advanced1 = _Advanced
        End Get
    End Property

    ''' <summary>
    ''' Builds a copy under a new parent in two steps. The cloning constructor recreates the
    ''' children on the same schemas, then AddChild copies every value across. The current instance
    ''' is not changed.
    ''' </summary>
    Public Function Merge(ByVal ParentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        ' CType raises InvalidCastException when ParentIn is a model object that is not a Link.
        ' The cast is needed because the cloning constructor takes a Link.
        Dim newItem As LinkModelling = New LinkModelling(CType(ParentIn, Link), Me)
        'Lastly copy extra data
        Call newItem.AddChild(Me)
        ' The caller owns the returned instance, including disposing it. It shares schema objects
        ' with this instance but no child nodes.
        Merge = newItem
    End Function

    ''' <summary>
    ''' Copies every value from another LinkModelling into this one's existing children, child by
    ''' child. It creates or replaces no child objects, so event subscriptions stay in place.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        With CType(itemToCopy, LinkModelling) 'throws exception if schemas vary from a recognised Clone operation
            _TrafficModel.CopyFrom(._TrafficModel)
            _TrafficModelActive.CopyFrom(._TrafficModelActive)
            _StopWeighting.CopyFrom(._StopWeighting)
            _DelayWeighting.CopyFrom(._DelayWeighting)
            _AssignmentDelayWeighting.CopyFrom(._AssignmentDelayWeighting)
            _ExcludeFromResultsCalculation.CopyFrom(._ExcludeFromResultsCalculation)
            _MaxQueueStorage.CopyFrom(._MaxQueueStorage)
            _HasQueueLimit.CopyFrom(._HasQueueLimit)
            _QueueLimit.CopyFrom(._QueueLimit)
            _ExcessQueuePenalty.CopyFrom(._ExcessQueuePenalty)
            _HasDegreeOfSaturationLimit.CopyFrom(._HasDegreeOfSaturationLimit)
            _DegreeOfSaturationLimit.CopyFrom(._DegreeOfSaturationLimit)
            _ExcessDegreeOfSaturationPenalty.CopyFrom(._ExcessDegreeOfSaturationPenalty)
            _LowDegreeOfSaturationPenalty.CopyFrom(._LowDegreeOfSaturationPenalty)
            _HasPedGapAcceptingPenalty.CopyFrom(._HasPedGapAcceptingPenalty)
            _GapAcceptingLimit.CopyFrom(._GapAcceptingLimit)
            _ExcessGapAcceptingPenalty.CopyFrom(._ExcessGapAcceptingPenalty)
            _RelativeStartDisplacement.CopyFrom(._RelativeStartDisplacement)
            _RelativeEndDisplacement.CopyFrom(._RelativeEndDisplacement)
            ' The two composite-style children are copied through their own AddChild, which copies
            ' their contents rather than calling CopyFrom.
            _Advanced.AddChild(._Advanced)
            _AnalysisSetDataGroup.AddChild(._AnalysisSetDataGroup)
        End With
    End Sub
    '
    'Local Support
    '
#Region " IDisposable Support "
    ''' <summary>
    ''' Starts False and is set to True by the first Dispose call. Nothing sets it back.
    ''' </summary>
    Private bIsDisposed As Boolean = False

    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return bIsDisposed
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Makes repeat Dispose calls no-ops. Without this guard, a second call would call Dispose
        ' on fields that are already Nothing.
        If Not bIsDisposed Then
            If disposing Then
                _TrafficModel.Dispose()
                ' Assigning Nothing to a WithEvents field also removes the Child_DataChanged
                ' subscription. A disposed child therefore can no longer raise events through this
                ' node.
                _TrafficModel = Nothing
                _TrafficModelActive.Dispose()
                _TrafficModelActive = Nothing
                _StopWeighting.Dispose()
                _StopWeighting = Nothing
                _DelayWeighting.Dispose()
                _DelayWeighting = Nothing
                _AssignmentDelayWeighting.Dispose()
                _AssignmentDelayWeighting = Nothing
                _ExcludeFromResultsCalculation.Dispose()
                _ExcludeFromResultsCalculation = Nothing
                _MaxQueueStorage.Dispose()
                _MaxQueueStorage = Nothing
                _HasQueueLimit.Dispose()
                _HasQueueLimit = Nothing
                _QueueLimit.Dispose()
                _QueueLimit = Nothing
                _ExcessQueuePenalty.Dispose()
                _ExcessQueuePenalty = Nothing
                _HasDegreeOfSaturationLimit.Dispose()
                _HasDegreeOfSaturationLimit = Nothing
                _DegreeOfSaturationLimit.Dispose()
                _DegreeOfSaturationLimit = Nothing
                _ExcessDegreeOfSaturationPenalty.Dispose()
                _ExcessDegreeOfSaturationPenalty = Nothing
                _LowDegreeOfSaturationPenalty.Dispose()
                _LowDegreeOfSaturationPenalty = Nothing
                _HasPedGapAcceptingPenalty.Dispose()
                _HasPedGapAcceptingPenalty = Nothing
                _GapAcceptingLimit.Dispose()
                _GapAcceptingLimit = Nothing
                _ExcessGapAcceptingPenalty.Dispose()
                _ExcessGapAcceptingPenalty = Nothing
                _RelativeStartDisplacement.Dispose()
                _RelativeStartDisplacement = Nothing
                _RelativeEndDisplacement.Dispose()
                _RelativeEndDisplacement = Nothing
                _Advanced.Dispose()
                _Advanced = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                ' Drops the link back to the parent, so Parent and Parent1 return Nothing from
                ' here on.
                Parent_Renamed = Nothing
            End If
        End If
        ' Sits outside the disposing check, so Dispose(False) marks the object disposed without
        ' releasing its children. A later Dispose(True) then does nothing.
        bIsDisposed = True
    End Sub

    ' Do not change or add Overridable
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime that this object needs no finalization, because the cleanup has
        ' already run.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Despite its name, this reads. For each known element name it finds a child of xmlNode and
    ''' loads that element into the matching field. A field whose element is absent keeps its
    ''' current value, whether that is a default or an earlier load.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements Core.IModelObject.WriteXml
        Dim xmlNodeItem As XmlNode

        ' SelectSingleNode with a bare name is a relative XPath query that returns the first child
        ' element with that name, or Nothing. Only the first match is used, so any duplicate
        ' elements are ignored.
        xmlNodeItem = xmlNode.SelectSingleNode("TrafficModel") : If Not xmlNodeItem Is Nothing Then _TrafficModel.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("TrafficModelActive") : If Not xmlNodeItem Is Nothing Then _TrafficModelActive.LoadFromXml(xmlNodeItem)

        xmlNodeItem = xmlNode.SelectSingleNode("StopWeighting") : If Not xmlNodeItem Is Nothing Then _StopWeighting.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("DelayWeighting") : If Not xmlNodeItem Is Nothing Then _DelayWeighting.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("AssignmentDelayWeighting") : If Not xmlNodeItem Is Nothing Then _AssignmentDelayWeighting.LoadFromXml(xmlNodeItem)

        ' The BoolDataItem fields load with ReadXml, while the numeric nodes use LoadFromXml. Each
        ' reader pairs with the writer that WriteText uses for the same type.
        xmlNodeItem = xmlNode.SelectSingleNode("ExcludeFromResultsCalculation") : If Not xmlNodeItem Is Nothing Then _ExcludeFromResultsCalculation.ReadXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("MaxQueueStorage") : If Not xmlNodeItem Is Nothing Then _MaxQueueStorage.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("HasQueueLimit") : If Not xmlNodeItem Is Nothing Then _HasQueueLimit.ReadXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("QueueLimit") : If Not xmlNodeItem Is Nothing Then _QueueLimit.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("ExcessQueuePenalty") : If Not xmlNodeItem Is Nothing Then _ExcessQueuePenalty.LoadFromXml(xmlNodeItem)

        xmlNodeItem = xmlNode.SelectSingleNode("HasDegreeOfSaturationLimit") : If Not xmlNodeItem Is Nothing Then _HasDegreeOfSaturationLimit.ReadXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("DegreeOfSaturationLimit") : If Not xmlNodeItem Is Nothing Then _DegreeOfSaturationLimit.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("ExcessDegreeOfSaturationPenalty") : If Not xmlNodeItem Is Nothing Then _ExcessDegreeOfSaturationPenalty.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("LowDegreeOfSaturationPenalty") : If Not xmlNodeItem Is Nothing Then _LowDegreeOfSaturationPenalty.LoadFromXml(xmlNodeItem)

        xmlNodeItem = xmlNode.SelectSingleNode("HasPedGapAcceptingPenalty") : If Not xmlNodeItem Is Nothing Then _HasPedGapAcceptingPenalty.ReadXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("GapAcceptingLimit") : If Not xmlNodeItem Is Nothing Then _GapAcceptingLimit.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("ExcessGapAcceptingPenalty") : If Not xmlNodeItem Is Nothing Then _ExcessGapAcceptingPenalty.LoadFromXml(xmlNodeItem)

        xmlNodeItem = xmlNode.SelectSingleNode("RelativeStartDisplacement") : If Not xmlNodeItem Is Nothing Then _RelativeStartDisplacement.LoadFromXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("RelativeEndDisplacement") : If Not xmlNodeItem Is Nothing Then _RelativeEndDisplacement.LoadFromXml(xmlNodeItem)
        ' Advanced is handed its own element and parses its inner children through its WriteXml,
        ' matching how it writes itself in WriteText.
        xmlNodeItem = xmlNode.SelectSingleNode("Advanced") : If Not xmlNodeItem Is Nothing Then _Advanced.WriteXml(xmlNodeItem)
        xmlNodeItem = xmlNode.SelectSingleNode("AnalysisSetDataGroup") : If Not xmlNodeItem Is Nothing Then _AnalysisSetDataGroup.ReadXml(xmlNodeItem)
    End Sub

    ''' <summary>
    ''' Writes a Modelling element with one child element per field, in a fixed order, to the
    ''' stream. It writes nothing at all when the schema check fails, so callers cannot rely on this
    ''' element being present.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        Dim strData As String

        'If something exists which requires this object to be written, write it.
        If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, Schema_Renamed) = True Then
            ' Reached only when IsSchemaPermitted returns True. The opening and closing tags are
            ' written with WriteLine, so the element starts and ends on their own lines.
            Call streamWriter.WriteLine("<Modelling>")
            ' VB's string = treats Nothing and "" as equal, so either result gives a self-closing
            ' tag. For example, a result of "3" is written as <TrafficModel>3</TrafficModel>. The
            ' value string goes into the stream exactly as returned.
            strData = _TrafficModel.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<TrafficModel/>") Else Call streamWriter.Write("<TrafficModel>" & strData & "</TrafficModel>")
            strData = _TrafficModelActive.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<TrafficModelActive/>") Else Call streamWriter.Write("<TrafficModelActive>" & strData & "</TrafficModelActive>")

            strData = _StopWeighting.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<StopWeighting/>") Else Call streamWriter.Write("<StopWeighting>" & strData & "</StopWeighting>")
            strData = _DelayWeighting.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<DelayWeighting/>") Else Call streamWriter.Write("<DelayWeighting>" & strData & "</DelayWeighting>")
            strData = _AssignmentDelayWeighting.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<AssignmentDelayWeighting/>") Else Call streamWriter.Write("<AssignmentDelayWeighting>" & strData & "</AssignmentDelayWeighting>")

            ' For the BoolDataItem fields, WriteXml returns the value text instead of writing it.
            ' The numeric nodes use SaveToXml or ToXmlValue, depending on their type.
            strData = _ExcludeFromResultsCalculation.WriteXml() : If strData = vbNullString Then Call streamWriter.Write("<ExcludeFromResultsCalculation/>") Else Call streamWriter.Write("<ExcludeFromResultsCalculation>" & strData & "</ExcludeFromResultsCalculation>")
            strData = _MaxQueueStorage.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<MaxQueueStorage/>") Else Call streamWriter.Write("<MaxQueueStorage>" & strData & "</MaxQueueStorage>")
            strData = _HasQueueLimit.WriteXml() : If strData = vbNullString Then Call streamWriter.Write("<HasQueueLimit/>") Else Call streamWriter.Write("<HasQueueLimit>" & strData & "</HasQueueLimit>")
            strData = _QueueLimit.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<QueueLimit/>") Else Call streamWriter.Write("<QueueLimit>" & strData & "</QueueLimit>")
            strData = _ExcessQueuePenalty.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<ExcessQueuePenalty/>") Else Call streamWriter.Write("<ExcessQueuePenalty>" & strData & "</ExcessQueuePenalty>")

            strData = _HasDegreeOfSaturationLimit.WriteXml() : If strData = vbNullString Then Call streamWriter.Write("<HasDegreeOfSaturationLimit/>") Else Call streamWriter.Write("<HasDegreeOfSaturationLimit>" & strData & "</HasDegreeOfSaturationLimit>")
            strData = _DegreeOfSaturationLimit.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<DegreeOfSaturationLimit/>") Else Call streamWriter.Write("<DegreeOfSaturationLimit>" & strData & "</DegreeOfSaturationLimit>")
            strData = _ExcessDegreeOfSaturationPenalty.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<ExcessDegreeOfSaturationPenalty/>") Else Call streamWriter.Write("<ExcessDegreeOfSaturationPenalty>" & strData & "</ExcessDegreeOfSaturationPenalty>")
            strData = _LowDegreeOfSaturationPenalty.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<LowDegreeOfSaturationPenalty/>") Else Call streamWriter.Write("<LowDegreeOfSaturationPenalty>" & strData & "</LowDegreeOfSaturationPenalty>")

            strData = _HasPedGapAcceptingPenalty.WriteXml() : If strData = vbNullString Then Call streamWriter.Write("<HasPedGapAcceptingPenalty/>") Else Call streamWriter.Write("<HasPedGapAcceptingPenalty>" & strData & "</HasPedGapAcceptingPenalty>")
            strData = _GapAcceptingLimit.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<GapAcceptingLimit/>") Else Call streamWriter.Write("<GapAcceptingLimit>" & strData & "</GapAcceptingLimit>")
            strData = _ExcessGapAcceptingPenalty.ToXmlValue() : If strData = vbNullString Then Call streamWriter.Write("<ExcessGapAcceptingPenalty/>") Else Call streamWriter.Write("<ExcessGapAcceptingPenalty>" & strData & "</ExcessGapAcceptingPenalty>")

            strData = _RelativeStartDisplacement.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<RelativeStartDisplacement/>") Else Call streamWriter.Write("<RelativeStartDisplacement>" & strData & "</RelativeStartDisplacement>")
            strData = _RelativeEndDisplacement.SaveToXml() : If strData = vbNullString Then Call streamWriter.Write("<RelativeEndDisplacement/>") Else Call streamWriter.Write("<RelativeEndDisplacement>" & strData & "</RelativeEndDisplacement>")
            ' Advanced writes straight to the stream instead of returning a string. Whatever tags
            ' it emits become part of this Modelling element, and WriteXml looks for a child
            ' element named Advanced when reading it back.
            Call _Advanced.WriteText(streamWriter)
            ' Written last, after Advanced. The read side looks elements up by name, so the order
            ' here has no effect on loading.
            strData = _AnalysisSetDataGroup.GetXmlText() : If strData = vbNullString Then Call streamWriter.Write("<AnalysisSetDataGroup/>") Else Call streamWriter.Write("<AnalysisSetDataGroup>" & strData & "</AnalysisSetDataGroup>")
            ' All children are written with Write and no line breaks, so everything between the
            ' opening and closing tags ends up on a single line.
            Call streamWriter.WriteLine("</Modelling>")
        End If
    End Sub

End Class
End Namespace
