' Holds the modelling settings of one path segment as a set of typed data nodes, each owned by
' this object and keyed by an element name under the parent's "Modelling" schema. Nodes are
' created in the constructors, either by name with optional defaults or from another instance's
' schemas; Merge pairs the copying constructor with AddChild to build a copy under a new parent
' and then pull the values across. WriteXml loads values from an XML element, while WriteText
' streams them back out as a Modelling element. Each change event from a child node is forwarded
' through this object's own DataChangedEvent, and Dispose tears the nodes down.
Namespace TransytResults

    ''' <summary>
    ''' The ILinkTraffic members return the same node instances as the public properties, so code
    ''' that works through the interface and code that uses this class directly read and change the
    ''' same values.
    ''' </summary>
    Public Class PathSegmentModelling
        Implements IDisposable, Core.IModelObject, ILinkTraffic

        ''' <summary>
        ''' Reference to the owning path segment; the segment is not owned here, so Dispose clears
        ''' the reference without disposing it.
        ''' </summary>
        Private _parent As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment

        ''' <summary>
        ''' Raised only from OnItemDataChanged, which forwards change events from every node that
        ''' this class creates.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent


        ''' <summary>
        ''' Returns Nothing once Dispose has run, because Dispose clears _parent.
        ''' </summary>
        Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through the hierarchy interface; because it is private, it can
        ''' only be reached through a Core.IHierarchyNode reference.
        ''' </summary>
        Private ReadOnly Property HierarchyParent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Set only in a constructor: either the parent schema's "Modelling" child, or the schema
        ''' of the instance being copied.
        ''' </summary>
        Private ReadOnly _schema As SchemaModel.SchemaElement

        Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' Each node field is declared WithEvents so that OnItemDataChanged, which lists every one
        ''' of them in its Handles clause, receives the node's DataChangedEvent.
        ''' </summary>
        Private WithEvents _TrafficModel As TrafficModelSetting

        ''' <summary>
        ''' The node instance stays the same from construction until Dispose, so callers change the
        ''' value inside the node rather than replace the node.
        ''' </summary>
        <Core.CollectionItem(True, False)> Public ReadOnly Property TrafficModel() As TrafficModelSetting Implements ILinkTraffic.TrafficModel
            Get
                Return _TrafficModel
            End Get
        End Property
        Private WithEvents _TrafficModelActive As TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive

        <Core.CollectionItem(True, False)> Public ReadOnly Property TrafficModelActive() As TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive Implements ILinkTraffic.TrafficModelActive
            Get
                Return _TrafficModelActive
            End Get
        End Property
        Private WithEvents _StopWeighting As DataTypes.IntNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property StopWeighting() As DataTypes.IntNode Implements ILinkTraffic.StopWeighting
            Get
                Return _StopWeighting
            End Get
        End Property
        Private WithEvents _DelayWeighting As DataTypes.IntNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property DelayWeighting() As DataTypes.IntNode Implements ILinkTraffic.DelayWeighting
            Get
                Return _DelayWeighting
            End Get
        End Property
        Private WithEvents _AssignmentDelayWeighting As DataTypes.IntNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property AssignmentDelayWeighting() As DataTypes.IntNode Implements ILinkTraffic.AssignmentDelayWeighting
            Get
                Return _AssignmentDelayWeighting
            End Get
        End Property
        Private WithEvents _ExcludeFromResultsCalculation As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)> Public ReadOnly Property ExcludeFromResultsCalculation() As DataTypes.BoolDataItem Implements ILinkTraffic.ExcludeFromResultsCalculation
            Get
                Return _ExcludeFromResultsCalculation
            End Get
        End Property
        Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property MaxQueueStorage() As DataTypes.ScalarNode Implements ILinkTraffic.MaxQueueStorage
            Get
                Return _MaxQueueStorage
            End Get
        End Property
        ''' <summary>
        ''' HasQueueLimit and QueueLimit are separate nodes, and nothing in this class ties one to
        ''' the other; each is created, defaulted, copied, read and written on its own.
        ''' </summary>
        Private WithEvents _HasQueueLimit As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)> Public ReadOnly Property HasQueueLimit() As DataTypes.BoolDataItem Implements ILinkTraffic.HasQueueLimit
            Get
                Return _HasQueueLimit
            End Get
        End Property
        Private WithEvents _QueueLimit As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property QueueLimit() As DataTypes.ScalarNode Implements ILinkTraffic.QueueLimit
            Get
                Return _QueueLimit
            End Get
        End Property
        Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessQueuePenalty() As DataTypes.DoubleField Implements ILinkTraffic.ExcessQueuePenalty
            Get
                Return _ExcessQueuePenalty
            End Get
        End Property
        Private WithEvents _HasDegreeOfSaturationLimit As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)> Public ReadOnly Property HasDegreeOfSaturationLimit() As DataTypes.BoolDataItem Implements ILinkTraffic.HasDegreeOfSaturationLimit
            Get
                Return _HasDegreeOfSaturationLimit
            End Get
        End Property
        Private WithEvents _DegreeOfSaturationLimit As DataTypes.IntNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationLimit() As DataTypes.IntNode Implements ILinkTraffic.DegreeOfSaturationLimit
            Get
                Return _DegreeOfSaturationLimit
            End Get
        End Property
        Private WithEvents _ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessDegreeOfSaturationPenalty() As DataTypes.DoubleField Implements ILinkTraffic.ExcessDegreeOfSaturationPenalty
            Get
                Return _ExcessDegreeOfSaturationPenalty
            End Get
        End Property
        Private WithEvents _LowDegreeOfSaturationPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)> Public ReadOnly Property LowDegreeOfSaturationPenalty() As DataTypes.DoubleField Implements ILinkTraffic.LowDegreeOfSaturationPenalty
            Get
                Return _LowDegreeOfSaturationPenalty
            End Get
        End Property
        Private WithEvents _HasPedGapAcceptingPenalty As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)> Public ReadOnly Property HasPedGapAcceptingPenalty() As DataTypes.BoolDataItem Implements ILinkTraffic.HasPedGapAcceptingPenalty
            Get
                Return _HasPedGapAcceptingPenalty
            End Get
        End Property
        Private WithEvents _GapAcceptingLimit As DataTypes.FlowPcuNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property GapAcceptingLimit() As DataTypes.FlowPcuNode Implements ILinkTraffic.GapAcceptingLimit
            Get
                Return _GapAcceptingLimit
            End Get
        End Property
        Private WithEvents _ExcessGapAcceptingPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessGapAcceptingPenalty() As DataTypes.DoubleField Implements ILinkTraffic.ExcessGapAcceptingPenalty
            Get
                Return _ExcessGapAcceptingPenalty
            End Get
        End Property
        Private WithEvents _RelativeStartDisplacement As DataTypes.IntNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property RelativeStartDisplacement() As DataTypes.IntNode Implements ILinkTraffic.RelativeStartDisplacement
            Get
                Return _RelativeStartDisplacement
            End Get
        End Property
        Private WithEvents _RelativeEndDisplacement As DataTypes.IntNode

        <Core.CollectionItem(True, False)> Public ReadOnly Property RelativeEndDisplacement() As DataTypes.IntNode Implements ILinkTraffic.RelativeEndDisplacement
            Get
                Return _RelativeEndDisplacement
            End Get
        End Property
        ''' <summary>
        ''' Nested group that handles its own defaults, cloning, merging, XML reading and text
        ''' output; every method here delegates to it instead of copying its contents field by
        ''' field.
        ''' </summary>
        Private WithEvents _Advanced As PathSegmentModellingAdvanced

        ''' <summary>
        ''' Hands the same _Advanced instance to ILinkTraffic users, typed as IAdvancedOptions; the
        ''' public Advanced property below returns the concrete type.
        ''' </summary>
        Private ReadOnly Property LinkTrafficAdvanced() As IAdvancedOptions Implements ILinkTraffic.Advanced
            Get
                Return _Advanced
            End Get
        End Property


        <Core.CollectionItem(True, False)> Public ReadOnly Property Advanced() As PathSegmentModellingAdvanced
            Get
                Return _Advanced
            End Get
        End Property
        ''' <summary>
        ''' Unlike the other leaf nodes, this item is never passed to InitializeFieldValue, is
        ''' merged through AddChild rather than CopyFrom, and is written with GetXmlText.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem

        <Core.CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup() As DataTypes.SimpleDataItem Implements ILinkTraffic.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property


        ''' <summary>
        ''' Convenience overload that always requests default values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds every node by element name against this object. When SetDefaults is False, no
        ''' InitializeFieldValue call is made, so each value stays as the node's own constructor
        ''' left it.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal SetDefaults As Boolean)
            _parent = parentIn
            ' Dereferences parentIn straight away, so a Nothing parent raises
            ' NullReferenceException here. _schema is assigned before any child node is built, so
            ' Schema already returns a value while the nodes are being constructed with Me.
            _schema = _parent.Schema.Children("Modelling")

            ' The string passed to each node matches the element name that WriteXml looks up and
            ' WriteText writes for that node.
            _TrafficModel = New TrafficModelSetting(Me, "TrafficModel")
            _TrafficModelActive = New TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive(Me, "TrafficModelActive")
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
            ' Advanced receives SetDefaults itself and is therefore absent from the InitializeFieldValue
            ' list below. AnalysisSetDataGroup is not passed to InitializeFieldValue in either case.
            _Advanced = New PathSegmentModellingAdvanced(Me, SetDefaults)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Default values are applied only after every node exists, one node at a time in field
            ' order.
            If SetDefaults Then
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficModel)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficModelActive)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_StopWeighting)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DelayWeighting)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AssignmentDelayWeighting)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcludeFromResultsCalculation)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasQueueLimit)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_QueueLimit)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasDegreeOfSaturationLimit)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturationLimit)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessDegreeOfSaturationPenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_LowDegreeOfSaturationPenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasPedGapAcceptingPenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_GapAcceptingLimit)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessGapAcceptingPenalty)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeStartDisplacement)
                Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeEndDisplacement)
            End If
        End Sub

        ''' <summary>
        ''' Copying constructor. It builds fresh nodes that reuse the schemas of itemToClone's nodes
        ''' but does not copy any values; Merge fills the values in afterwards through AddChild.
        ''' </summary>
        Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment, ByVal itemToClone As PathSegmentModelling)

            _parent = parentIn
            ' The schema object is taken from the source instance instead of being looked up
            ' again, so parentIn is never dereferenced here and may be Nothing.
            _schema = itemToClone.Schema

            ' Each new node receives the source node's schema rather than a name, so it ends up
            ' described by the same schema element as the source.
            _TrafficModel = New TrafficModelSetting(Me, itemToClone._TrafficModel.Schema)
            _TrafficModelActive = New TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive(Me, itemToClone._TrafficModelActive.Schema)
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
            ' Advanced is cloned through its own copying constructor, which receives the whole
            ' source group.
            _Advanced = New PathSegmentModellingAdvanced(Me, itemToClone._Advanced)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub


        ''' <summary>
        ''' Once set to True, further calls to Dispose do nothing.
        ''' </summary>
        Private _isDisposed As Boolean

        Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, every node is disposed and its field is set to Nothing. With False,
        ''' the nodes are left alone, but the object is still marked as disposed.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' Makes repeated Dispose calls harmless; without this guard, a second call would call
            ' Dispose on fields that are already Nothing and throw.
            If _isDisposed Then Return
            If disposing Then
                ' Setting a WithEvents field to Nothing also detaches OnItemDataChanged from the
                ' old node, so a disposed node can no longer raise this object's event. Every
                ' property returns Nothing afterwards.
                _TrafficModel.Dispose()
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
                ' Only the reference is dropped; the parent path segment is not disposed here.
                _parent = Nothing
            End If

            ' Set outside the disposing branch, so a call with False also blocks any later cleanup
            ' of the nodes.
            _isDisposed = True
        End Sub

        ''' <summary>
        ''' Runs the full cleanup and tells the runtime it need not finalize this object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Returns a new object owned by parentItem that carries this object's values. The copying
        ''' constructor builds nodes with matching schemas, and AddChild(Me) then copies each value
        ''' from this instance into them.
        ''' </summary>
        Public Function Merge(ByVal parentItem As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' Implicit narrowing conversion: if parentItem is not a PathSegmentsPathSegment, an
            ' InvalidCastException is thrown here; Nothing passes through unchanged.
            Dim parentIn As TRANSYTDataModel.TRANSYTData.PathSegmentsPathSegment = parentItem
            Dim result As New PathSegmentModelling(parentIn, Me)
            ' For example, if this instance's StopWeighting holds some value, result's
            ' StopWeighting is created empty from the same schema and receives that value through
            ' CopyFrom here; Me itself is left unchanged.
            result.AddChild(Me)
            Return result
        End Function

        ''' <summary>
        ''' Copies all values from source into this object's existing nodes. Leaf nodes are
        ''' overwritten with CopyFrom, while the two composite members merge through their own
        ''' AddChild.
        ''' </summary>
        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            ' Implicit conversion: a source that is not a PathSegmentModelling throws
            ' InvalidCastException here, and Nothing fails with NullReferenceException on the next
            ' line.
            Dim transferSourceDataGroup As PathSegmentModelling = source
            _TrafficModel.CopyFrom(transferSourceDataGroup._TrafficModel)
            _TrafficModelActive.CopyFrom(transferSourceDataGroup._TrafficModelActive)
            _StopWeighting.CopyFrom(transferSourceDataGroup._StopWeighting)
            _DelayWeighting.CopyFrom(transferSourceDataGroup._DelayWeighting)
            _AssignmentDelayWeighting.CopyFrom(transferSourceDataGroup._AssignmentDelayWeighting)
            _ExcludeFromResultsCalculation.CopyFrom(transferSourceDataGroup._ExcludeFromResultsCalculation)
            _MaxQueueStorage.CopyFrom(transferSourceDataGroup._MaxQueueStorage)
            _HasQueueLimit.CopyFrom(transferSourceDataGroup._HasQueueLimit)
            _QueueLimit.CopyFrom(transferSourceDataGroup._QueueLimit)
            _ExcessQueuePenalty.CopyFrom(transferSourceDataGroup._ExcessQueuePenalty)
            _HasDegreeOfSaturationLimit.CopyFrom(transferSourceDataGroup._HasDegreeOfSaturationLimit)
            _DegreeOfSaturationLimit.CopyFrom(transferSourceDataGroup._DegreeOfSaturationLimit)
            _ExcessDegreeOfSaturationPenalty.CopyFrom(transferSourceDataGroup._ExcessDegreeOfSaturationPenalty)
            _LowDegreeOfSaturationPenalty.CopyFrom(transferSourceDataGroup._LowDegreeOfSaturationPenalty)
            _HasPedGapAcceptingPenalty.CopyFrom(transferSourceDataGroup._HasPedGapAcceptingPenalty)
            _GapAcceptingLimit.CopyFrom(transferSourceDataGroup._GapAcceptingLimit)
            _ExcessGapAcceptingPenalty.CopyFrom(transferSourceDataGroup._ExcessGapAcceptingPenalty)
            _RelativeStartDisplacement.CopyFrom(transferSourceDataGroup._RelativeStartDisplacement)
            _RelativeEndDisplacement.CopyFrom(transferSourceDataGroup._RelativeEndDisplacement)
            ' Nested groups merge recursively instead of being replaced, so the target keeps its
            ' own Advanced instance and the event wiring attached to it.
            _Advanced.AddChild(transferSourceDataGroup._Advanced)
            _AnalysisSetDataGroup.AddChild(transferSourceDataGroup._AnalysisSetDataGroup)
        End Sub

        ''' <summary>
        ''' Reads values from node into the existing nodes; it does not write to node. Child
        ''' elements are found by name relative to node, and any that are missing leave the current
        ''' value as it is, so a partial element updates only the fields it contains.
        ''' </summary>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml

            Dim tempNode As Xml.XmlNode
            ' SelectSingleNode returns only the first matching child, so any duplicate elements
            ' after it are ignored.
            tempNode = node.SelectSingleNode("TrafficModel")
            If Not tempNode Is Nothing Then _TrafficModel.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("TrafficModelActive")
            If Not tempNode Is Nothing Then _TrafficModelActive.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("StopWeighting")
            If Not tempNode Is Nothing Then _StopWeighting.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("DelayWeighting")
            If Not tempNode Is Nothing Then _DelayWeighting.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("AssignmentDelayWeighting")
            If Not tempNode Is Nothing Then _AssignmentDelayWeighting.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("ExcludeFromResultsCalculation")
            ' Bool items are loaded with ReadXml, while integer, scalar, double, flow and
            ' enumeration nodes use LoadFromXml; each matches the write method WriteText uses for
            ' that type.
            If Not tempNode Is Nothing Then _ExcludeFromResultsCalculation.ReadXml(tempNode)
            tempNode = node.SelectSingleNode("MaxQueueStorage")
            If Not tempNode Is Nothing Then _MaxQueueStorage.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("HasQueueLimit")
            If Not tempNode Is Nothing Then _HasQueueLimit.ReadXml(tempNode)
            tempNode = node.SelectSingleNode("QueueLimit")
            If Not tempNode Is Nothing Then _QueueLimit.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("ExcessQueuePenalty")
            If Not tempNode Is Nothing Then _ExcessQueuePenalty.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("HasDegreeOfSaturationLimit")
            If Not tempNode Is Nothing Then _HasDegreeOfSaturationLimit.ReadXml(tempNode)
            tempNode = node.SelectSingleNode("DegreeOfSaturationLimit")
            If Not tempNode Is Nothing Then _DegreeOfSaturationLimit.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("ExcessDegreeOfSaturationPenalty")
            If Not tempNode Is Nothing Then _ExcessDegreeOfSaturationPenalty.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("LowDegreeOfSaturationPenalty")
            If Not tempNode Is Nothing Then _LowDegreeOfSaturationPenalty.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("HasPedGapAcceptingPenalty")
            If Not tempNode Is Nothing Then _HasPedGapAcceptingPenalty.ReadXml(tempNode)
            tempNode = node.SelectSingleNode("GapAcceptingLimit")
            If Not tempNode Is Nothing Then _GapAcceptingLimit.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("ExcessGapAcceptingPenalty")
            If Not tempNode Is Nothing Then _ExcessGapAcceptingPenalty.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("RelativeStartDisplacement")
            If Not tempNode Is Nothing Then _RelativeStartDisplacement.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("RelativeEndDisplacement")
            If Not tempNode Is Nothing Then _RelativeEndDisplacement.LoadFromXml(tempNode)
            tempNode = node.SelectSingleNode("Advanced")
            ' The whole Advanced child element is handed to the nested group, which picks out its
            ' own fields.
            If Not tempNode Is Nothing Then _Advanced.WriteXml(tempNode)
            tempNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If Not tempNode Is Nothing Then _AnalysisSetDataGroup.ReadXml(tempNode)
        End Sub

        ''' <summary>
        ''' Streams this group as a Modelling element built from string pieces. Each child is
        ''' written with Write rather than WriteLine, so all the children share one line between the
        ''' opening and closing Modelling lines.
        ''' </summary>
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText

            ' If PermittedTrafficChecker rejects this group's schema, nothing at all is written,
            ' not even an empty Modelling element.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) = False Then Return

            writer.WriteLine("<Modelling>")

            Dim xmlString As String
            ' Same pattern for every leaf node: an empty result becomes a self-closing tag. For
            ' example, "" gives <TrafficModel/>, and any other text T gives
            ' <TrafficModel>T</TrafficModel>, with T written unchanged.
            xmlString = _TrafficModel.SaveToXml()
            If xmlString = "" Then
                writer.Write("<TrafficModel/>")
            Else
                writer.Write("<TrafficModel>" & xmlString & "</TrafficModel>")
            End If
            xmlString = _TrafficModelActive.SaveToXml()
            If xmlString = "" Then
                writer.Write("<TrafficModelActive/>")
            Else
                writer.Write("<TrafficModelActive>" & xmlString & "</TrafficModelActive>")
            End If
            xmlString = _StopWeighting.SaveToXml()
            If xmlString = "" Then
                writer.Write("<StopWeighting/>")
            Else
                writer.Write("<StopWeighting>" & xmlString & "</StopWeighting>")
            End If
            xmlString = _DelayWeighting.SaveToXml()
            If xmlString = "" Then
                writer.Write("<DelayWeighting/>")
            Else
                writer.Write("<DelayWeighting>" & xmlString & "</DelayWeighting>")
            End If
            xmlString = _AssignmentDelayWeighting.SaveToXml()
            If xmlString = "" Then
                writer.Write("<AssignmentDelayWeighting/>")
            Else
                writer.Write("<AssignmentDelayWeighting>" & xmlString & "</AssignmentDelayWeighting>")
            End If
            ' Bool items are serialized with WriteXml, scalar and double nodes with ToXmlValue,
            ' and integer and enumeration nodes with SaveToXml; the method differs by node type,
            ' not by field.
            xmlString = _ExcludeFromResultsCalculation.WriteXml()
            If xmlString = "" Then
                writer.Write("<ExcludeFromResultsCalculation/>")
            Else
                writer.Write("<ExcludeFromResultsCalculation>" & xmlString & "</ExcludeFromResultsCalculation>")
            End If
            xmlString = _MaxQueueStorage.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<MaxQueueStorage/>")
            Else
                writer.Write("<MaxQueueStorage>" & xmlString & "</MaxQueueStorage>")
            End If
            xmlString = _HasQueueLimit.WriteXml()
            If xmlString = "" Then
                writer.Write("<HasQueueLimit/>")
            Else
                writer.Write("<HasQueueLimit>" & xmlString & "</HasQueueLimit>")
            End If
            xmlString = _QueueLimit.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<QueueLimit/>")
            Else
                writer.Write("<QueueLimit>" & xmlString & "</QueueLimit>")
            End If
            xmlString = _ExcessQueuePenalty.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<ExcessQueuePenalty/>")
            Else
                writer.Write("<ExcessQueuePenalty>" & xmlString & "</ExcessQueuePenalty>")
            End If
            xmlString = _HasDegreeOfSaturationLimit.WriteXml()
            If xmlString = "" Then
                writer.Write("<HasDegreeOfSaturationLimit/>")
            Else
                writer.Write("<HasDegreeOfSaturationLimit>" & xmlString & "</HasDegreeOfSaturationLimit>")
            End If
            xmlString = _DegreeOfSaturationLimit.SaveToXml()
            If xmlString = "" Then
                writer.Write("<DegreeOfSaturationLimit/>")
            Else
                writer.Write("<DegreeOfSaturationLimit>" & xmlString & "</DegreeOfSaturationLimit>")
            End If
            xmlString = _ExcessDegreeOfSaturationPenalty.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<ExcessDegreeOfSaturationPenalty/>")
            Else
                writer.Write("<ExcessDegreeOfSaturationPenalty>" & xmlString & "</ExcessDegreeOfSaturationPenalty>")
            End If
            xmlString = _LowDegreeOfSaturationPenalty.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<LowDegreeOfSaturationPenalty/>")
            Else
                writer.Write("<LowDegreeOfSaturationPenalty>" & xmlString & "</LowDegreeOfSaturationPenalty>")
            End If
            xmlString = _HasPedGapAcceptingPenalty.WriteXml()
            If xmlString = "" Then
                writer.Write("<HasPedGapAcceptingPenalty/>")
            Else
                writer.Write("<HasPedGapAcceptingPenalty>" & xmlString & "</HasPedGapAcceptingPenalty>")
            End If
            xmlString = _GapAcceptingLimit.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<GapAcceptingLimit/>")
            Else
                writer.Write("<GapAcceptingLimit>" & xmlString & "</GapAcceptingLimit>")
            End If
            xmlString = _ExcessGapAcceptingPenalty.ToXmlValue()
            If xmlString = "" Then
                writer.Write("<ExcessGapAcceptingPenalty/>")
            Else
                writer.Write("<ExcessGapAcceptingPenalty>" & xmlString & "</ExcessGapAcceptingPenalty>")
            End If
            xmlString = _RelativeStartDisplacement.SaveToXml()
            If xmlString = "" Then
                writer.Write("<RelativeStartDisplacement/>")
            Else
                writer.Write("<RelativeStartDisplacement>" & xmlString & "</RelativeStartDisplacement>")
            End If
            xmlString = _RelativeEndDisplacement.SaveToXml()
            If xmlString = "" Then
                writer.Write("<RelativeEndDisplacement/>")
            Else
                writer.Write("<RelativeEndDisplacement>" & xmlString & "</RelativeEndDisplacement>")
            End If
            ' Advanced writes its own element, which lands between RelativeEndDisplacement and
            ' AnalysisSetDataGroup. WriteXml looks children up by name, so the order does not
            ' matter when this class reads them back.
            _Advanced.WriteText(writer)
            ' The fallback to a self-closing tag on an empty string applies here too.
            xmlString = _AnalysisSetDataGroup.GetXmlText()
            If xmlString = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & xmlString & "</AnalysisSetDataGroup>")
            End If
            ' WriteLine is used for the closing tag, so the output for the next group starts on a
            ' new line.
            writer.WriteLine("</Modelling>")
        End Sub

        ''' <summary>
        ''' One handler serves all node fields; it is attached through the WithEvents declarations
        ''' and detached when Dispose sets those fields to Nothing.
        ''' </summary>
        Private Sub OnItemDataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _TrafficModelActive.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AssignmentDelayWeighting.DataChangedEvent, _ExcludeFromResultsCalculation.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _HasQueueLimit.DataChangedEvent, _QueueLimit.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _HasDegreeOfSaturationLimit.DataChangedEvent, _DegreeOfSaturationLimit.DataChangedEvent, _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _LowDegreeOfSaturationPenalty.DataChangedEvent, _HasPedGapAcceptingPenalty.DataChangedEvent, _GapAcceptingLimit.DataChangedEvent, _ExcessGapAcceptingPenalty.DataChangedEvent, _RelativeStartDisplacement.DataChangedEvent, _RelativeEndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            ' The original sender is forwarded unchanged, so a listener sees the specific node
            ' that changed rather than this object.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub


    End Class

End Namespace
