' Holds the modelling settings of an exit link as a fixed set of typed data nodes plus a nested
' advanced-options object, and exposes them through ILinkTraffic. The constructors create every
' node against the schema, and the flagged constructor resets them to defaults when asked, while
' Merge builds an empty copy through the cloning constructor and then fills it with AddChild.
' WriteXml reads each value back from a child element of a given node, and WriteText writes the
' values out inside a <Modelling> element, using the same element names for the plain nodes.
' Change events from every node pass through one handler to this object's DataChangedEvent, and
' Dispose tears the nodes down and drops the parent link.
Imports System.Xml
Imports System.IO
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults
    ''' <summary>
    ''' Every member node is created in the constructors and is never replaced afterwards except by
    ''' Dispose, which sets it to Nothing, so the read-only properties hand out the same node
    ''' instances for the object's whole life and callers change values through those nodes rather
    ''' than through this class.
    ''' </summary>
    Public Class ExitLinkModel
        Implements Core.IModelObject, Core.IHierarchyNode, ILinkTraffic, IDisposable

#Region "private variables"

        ''' <summary>
        ''' Owning exit link, and the source of the schema in the default constructor; it is not
        ''' ReadOnly because Dispose clears it to Nothing, after which Parent returns Nothing.
        ''' </summary>
        Private _parent As ExitLink
        ''' <summary>
        ''' Schema of this object, fixed at construction: the "Modelling" child of the parent's
        ''' schema, or the schema of the object being cloned. WriteText passes it to the permission
        ''' check that decides whether anything is written at all.
        ''' </summary>
        Private ReadOnly _schema As SchemaModel.SchemaElement

#End Region

#Region "public interface"

        ' --------------------------------------------------------------------------------------------------------------------
        ' Constructors
        ' --------------------------------------------------------------------------------------------------------------------

        Public Sub New(ByVal parentIn As ExitLink)
            ' Default entry point, which always resets the nodes to their defaults.
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Creates every node by its element name, in the same field order that AddChild, WriteXml,
        ''' WriteText and Dispose follow. parentIn must not be Nothing, because its Schema is read
        ''' on the next lines. When SetDefaults is False the nodes keep whatever state their own
        ''' constructors give them.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLink, ByVal SetDefaults As Boolean)
            _parent = parentIn
            ' The lookup by name relies on the parent's schema having a "Modelling" child, which
            ' matches the <Modelling> element that WriteText emits.
            _schema = _parent.Schema.Children("Modelling")
            ' Each node gets Me as its owner and its element name; because the fields are
            ' WithEvents, assigning them here also hooks their DataChangedEvent to
            ' let_DataChanged.
            _TrafficModel = New TrafficModelSetting(Me, "TrafficModel")
            _TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, "TrafficModelActive")
            _StopWeighting = New DataTypes.IntNode(Me, "StopWeighting")
            _DelayWeighting = New DataTypes.IntNode(Me, "DelayWeighting")
            _AssignmentDelayWeighting = New DataTypes.IntNode(Me, "AssignmentDelayWeighting")
            ' Boolean items use ReadXml and WriteXml for their XML, unlike the numeric and
            ' enumeration nodes, which use LoadFromXml with SaveToXml or ToXmlValue.
            _ExcludeFromResultsCalculation = New DataTypes.BoolDataItem(Me, "ExcludeFromResultsCalculation")
            ' MaxQueueStorage and QueueLimit are scalar nodes, written through ToXmlValue in
            ' WriteText and read through LoadFromXml.
            _MaxQueueStorage = New DataTypes.ScalarNode(Me, "MaxQueueStorage")
            _HasQueueLimit = New DataTypes.BoolDataItem(Me, "HasQueueLimit")
            _QueueLimit = New DataTypes.ScalarNode(Me, "QueueLimit")
            _ExcessQueuePenalty = New DataTypes.DoubleField(Me, "ExcessQueuePenalty")
            _HasDegreeOfSaturationLimit = New DataTypes.BoolDataItem(Me, "HasDegreeOfSaturationLimit")
            _DegreeOfSaturationLimit = New DataTypes.IntNode(Me, "DegreeOfSaturationLimit")
            _ExcessDegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, "ExcessDegreeOfSaturationPenalty")
            _LowDegreeOfSaturationPenalty = New DataTypes.DoubleField(Me, "LowDegreeOfSaturationPenalty")
            _HasPedGapAcceptingPenalty = New DataTypes.BoolDataItem(Me, "HasPedGapAcceptingPenalty")
            ' The only flow node; like the scalar and double nodes it is written with ToXmlValue
            ' and read with LoadFromXml.
            _GapAcceptingLimit = New DataTypes.FlowPcuNode(Me, "GapAcceptingLimit")
            _ExcessGapAcceptingPenalty = New DataTypes.DoubleField(Me, "ExcessGapAcceptingPenalty")
            _RelativeStartDisplacement = New DataTypes.IntNode(Me, "RelativeStartDisplacement")
            _RelativeEndDisplacement = New DataTypes.IntNode(Me, "RelativeEndDisplacement")
            ' Advanced receives the flag and deals with its own defaults, which is why it is not
            ' in the InitializeFieldValue list below.
            _Advanced = New ExitLinkModellingAdvanced(Me, SetDefaults)
            ' AnalysisSetDataGroup gets no InitializeFieldValue call, so it keeps its constructor state
            ' even when SetDefaults is True.
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

            ' Defaults are applied only after all nodes exist, so if a reset raises
            ' DataChangedEvent it already goes through let_DataChanged to this object's listeners.
            ' The calls follow the field order.
            If SetDefaults Then
                ' reset object to default values.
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
        ''' Cloning constructor: builds each node from the Schema of the matching node in
        ''' itemToClone rather than by name, so the copy carries the same schema elements as the
        ''' source. Apart from Advanced, which receives the whole source object, no values are
        ''' copied here; Merge calls AddChild afterwards for that. itemToClone must not be Nothing
        ''' or disposed, since its node fields are read.
        ''' </summary>
        Public Sub New(ByVal parentIn As ExitLink, ByVal itemToClone As ExitLinkModel)
            _parent = parentIn
            ' The schema comes from the source object, not from parentIn, so this constructor
            ' never reads parentIn.
            _schema = itemToClone.Schema
            ' Passing the source node's Schema object, rather than a name, ties the new node to
            ' exactly that schema element.
            _TrafficModel = New TrafficModelSetting(Me, itemToClone._TrafficModel.Schema)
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
            ' Advanced is given the source object itself, so its own constructor decides what it
            ' takes from it; Merge still calls Advanced.AddChild afterwards.
            _Advanced = New ExitLinkModellingAdvanced(Me, itemToClone._Advanced)
            ' Like the plain value nodes, the group node copies only the schema here; its content
            ' arrives through AddChild.
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        End Sub

        ' -------------------------------------------------------------------------------------------------------------------
        ' Properties
        ' -------------------------------------------------------------------------------------------------------------------

#Region "public properties"

        ''' <summary>
        ''' Typed owner; Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property Parent As ExitLink
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit IHierarchyNode implementation that returns the same parent typed as
        ''' IModelObject, so the public Parent can keep the concrete ExitLink type.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' Serves IHierarchyNode and also the cloning constructor, which reads it from the source
        ''' to reuse the same schema element.
        ''' </summary>
        Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' Each WithEvents node field below is listed in the Handles clause of let_DataChanged; a
        ''' new node field must be added there as well as to both constructors, AddChild, WriteXml,
        ''' WriteText and Dispose, or it will miss one of those paths without any error.
        ''' </summary>
        Private WithEvents _TrafficModel As TrafficModelSetting

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TrafficModel As TrafficModelSetting Implements ILinkTraffic.TrafficModel
            Get
                Return _TrafficModel
            End Get
        End Property

        Private WithEvents _TrafficModelActive As MetaEnumerationLinkTrafficModelActive

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TrafficModelActive As MetaEnumerationLinkTrafficModelActive Implements ILinkTraffic.TrafficModelActive
            Get
                Return _TrafficModelActive
            End Get
        End Property

        Private WithEvents _StopWeighting As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property StopWeighting As DataTypes.IntNode Implements ILinkTraffic.StopWeighting
            Get
                Return _StopWeighting
            End Get
        End Property

        Private WithEvents _DelayWeighting As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DelayWeighting As DataTypes.IntNode Implements ILinkTraffic.DelayWeighting
            Get
                Return _DelayWeighting
            End Get
        End Property

        Private WithEvents _AssignmentDelayWeighting As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AssignmentDelayWeighting As DataTypes.IntNode Implements ILinkTraffic.AssignmentDelayWeighting
            Get
                Return _AssignmentDelayWeighting
            End Get
        End Property

        Private WithEvents _ExcludeFromResultsCalculation As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ExcludeFromResultsCalculation As DataTypes.BoolDataItem Implements ILinkTraffic.ExcludeFromResultsCalculation
            Get
                Return _ExcludeFromResultsCalculation
            End Get
        End Property

        Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MaxQueueStorage As DataTypes.ScalarNode Implements ILinkTraffic.MaxQueueStorage
            Get
                Return _MaxQueueStorage
            End Get
        End Property

        Private WithEvents _HasQueueLimit As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property HasQueueLimit As DataTypes.BoolDataItem Implements ILinkTraffic.HasQueueLimit
            Get
                Return _HasQueueLimit
            End Get
        End Property

        Private WithEvents _QueueLimit As DataTypes.ScalarNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property QueueLimit As DataTypes.ScalarNode Implements ILinkTraffic.QueueLimit
            Get
                Return _QueueLimit
            End Get
        End Property

        Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ExcessQueuePenalty As DataTypes.DoubleField Implements ILinkTraffic.ExcessQueuePenalty
            Get
                Return _ExcessQueuePenalty
            End Get
        End Property

        Private WithEvents _HasDegreeOfSaturationLimit As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property HasDegreeOfSaturationLimit As DataTypes.BoolDataItem Implements ILinkTraffic.HasDegreeOfSaturationLimit
            Get
                Return _HasDegreeOfSaturationLimit
            End Get
        End Property

        Private WithEvents _DegreeOfSaturationLimit As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property DegreeOfSaturationLimit As DataTypes.IntNode Implements ILinkTraffic.DegreeOfSaturationLimit
            Get
                Return _DegreeOfSaturationLimit
            End Get
        End Property

        Private WithEvents _ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField Implements ILinkTraffic.ExcessDegreeOfSaturationPenalty
            Get
                Return _ExcessDegreeOfSaturationPenalty
            End Get
        End Property

        Private WithEvents _LowDegreeOfSaturationPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property LowDegreeOfSaturationPenalty As DataTypes.DoubleField Implements ILinkTraffic.LowDegreeOfSaturationPenalty
            Get
                Return _LowDegreeOfSaturationPenalty
            End Get
        End Property

        Private WithEvents _HasPedGapAcceptingPenalty As DataTypes.BoolDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property HasPedGapAcceptingPenalty As DataTypes.BoolDataItem Implements ILinkTraffic.HasPedGapAcceptingPenalty
            Get
                Return _HasPedGapAcceptingPenalty
            End Get
        End Property

        Private WithEvents _GapAcceptingLimit As DataTypes.FlowPcuNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property GapAcceptingLimit As DataTypes.FlowPcuNode Implements ILinkTraffic.GapAcceptingLimit
            Get
                Return _GapAcceptingLimit
            End Get
        End Property

        Private WithEvents _ExcessGapAcceptingPenalty As DataTypes.DoubleField

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ExcessGapAcceptingPenalty As DataTypes.DoubleField Implements ILinkTraffic.ExcessGapAcceptingPenalty
            Get
                Return _ExcessGapAcceptingPenalty
            End Get
        End Property

        Private WithEvents _RelativeStartDisplacement As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property RelativeStartDisplacement As DataTypes.IntNode Implements ILinkTraffic.RelativeStartDisplacement
            Get
                Return _RelativeStartDisplacement
            End Get
        End Property

        Private WithEvents _RelativeEndDisplacement As DataTypes.IntNode

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property RelativeEndDisplacement As DataTypes.IntNode Implements ILinkTraffic.RelativeEndDisplacement
            Get
                Return _RelativeEndDisplacement
            End Get
        End Property

        ''' <summary>
        ''' Advanced is a nested object rather than a value node: it is copied with AddChild, read
        ''' with WriteXml and written with WriteText, and its constructor takes the SetDefaults flag
        ''' or the clone source directly.
        ''' </summary>
        Private WithEvents _Advanced As ExitLinkModellingAdvanced

        ''' <summary>
        ''' Gives ILinkTraffic the Advanced object as IAdvancedOptions, while the public Advanced
        ''' property keeps the concrete ExitLinkModellingAdvanced type.
        ''' </summary>
        Private ReadOnly Property ILinkTraffic_Advanced As IAdvancedOptions Implements ILinkTraffic.Advanced
            Get
                Return _Advanced
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Advanced As ExitLinkModellingAdvanced
            Get
                Return _Advanced
            End Get
        End Property

        ''' <summary>
        ''' Group node handled through its own GetXmlText, ReadXml and AddChild calls instead of the
        ''' SaveToXml and CopyFrom used by the value nodes.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements ILinkTraffic.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

#End Region


#End Region

#Region "private variables"

        ''' <summary>
        ''' Set by Dispose(Boolean) and checked there to keep the nodes from being torn down twice.
        ''' </summary>
        Private _isDisposed As Boolean

#End Region

#Region "public interface"

        ' -------------------------------------------------------------------------------------------------------------------------
        ' Interface IDispose
        ' -------------------------------------------------------------------------------------------------------------------------

        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                ' After Dispose() the node properties and Parent return Nothing, so callers can
                ' test this before touching them.
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' With disposing True, each node is disposed and its field cleared; assigning Nothing to a
        ''' WithEvents field also removes its handler, so a disposed node no longer raises through
        ''' this object. With disposing False only the flag is set, and a second call does nothing
        ''' but set the flag again.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Guards the teardown so that repeated Dispose calls never dereference fields already
            ' set to Nothing.
            If Not _isDisposed Then
                If disposing Then
                    ' Each node is disposed before its field is cleared, because after clearing
                    ' there is no reference left to dispose it through.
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
                    ' The nested Advanced object and the group node are disposed through the same
                    ' call as the value nodes.
                    _Advanced.Dispose()
                    _Advanced = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing

                    ' break link to parent to assist in garbage collection                    
                    _parent = Nothing
                End If
            End If

            ' Set outside the disposing branch so that Dispose(False) also marks the object as
            ' disposed.
            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Dispose(True) has already released the nodes, so the runtime is told not to finalize
            ' this object.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

#Region "public interface"

        ' -------------------------------------------------------------------------------------------------------------------------
        ' Interface Clone (deep copy)
        ' -------------------------------------------------------------------------------------------------------------------------

        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            ' parentIn must be an ExitLink or Nothing; any other type makes CType throw
            ' InvalidCastException. The new object takes its schemas from this one.
            Dim newObject As New ExitLinkModel(CType(parentIn, ExitLink), Me)
            ' The cloning constructor copies no values, so this call fills the new object from Me;
            ' without it the copy would keep only the nodes' constructor state.
            newObject.AddChild(Me)
            ' The result has its own node instances, so later changes to it raise events only to
            ' its own listeners, not to this object's.
            Return newObject
        End Function

        ' -------------------------------------------------------------------------------------------------------------------------
        ' Interface CopyFrom (deep copy)
        ' -------------------------------------------------------------------------------------------------------------------------

        Public Sub AddChild(ByVal itemToCopy As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild

            ' itemToCopy must be an ExitLinkModel: another type throws InvalidCastException, and
            ' Nothing passes the cast but fails with NullReferenceException on the first field
            ' access below. Values are copied into the existing nodes, so their event wiring to
            ' this object stays in place.
            Dim exitLinkData As ExitLinkModel = CType(itemToCopy, ExitLinkModel)

            ' Each CopyFrom acts on this object's own node, so any change event it raises surfaces
            ' through let_DataChanged here.
            _TrafficModel.CopyFrom(exitLinkData._TrafficModel)
            _TrafficModelActive.CopyFrom(exitLinkData._TrafficModelActive)
            _StopWeighting.CopyFrom(exitLinkData._StopWeighting)
            _DelayWeighting.CopyFrom(exitLinkData._DelayWeighting)
            _AssignmentDelayWeighting.CopyFrom(exitLinkData._AssignmentDelayWeighting)
            _ExcludeFromResultsCalculation.CopyFrom(exitLinkData._ExcludeFromResultsCalculation)
            _MaxQueueStorage.CopyFrom(exitLinkData._MaxQueueStorage)
            _HasQueueLimit.CopyFrom(exitLinkData._HasQueueLimit)
            _QueueLimit.CopyFrom(exitLinkData._QueueLimit)
            _ExcessQueuePenalty.CopyFrom(exitLinkData._ExcessQueuePenalty)
            _HasDegreeOfSaturationLimit.CopyFrom(exitLinkData._HasDegreeOfSaturationLimit)
            _DegreeOfSaturationLimit.CopyFrom(exitLinkData._DegreeOfSaturationLimit)
            _ExcessDegreeOfSaturationPenalty.CopyFrom(exitLinkData._ExcessDegreeOfSaturationPenalty)
            _LowDegreeOfSaturationPenalty.CopyFrom(exitLinkData._LowDegreeOfSaturationPenalty)
            _HasPedGapAcceptingPenalty.CopyFrom(exitLinkData._HasPedGapAcceptingPenalty)
            _GapAcceptingLimit.CopyFrom(exitLinkData._GapAcceptingLimit)
            _ExcessGapAcceptingPenalty.CopyFrom(exitLinkData._ExcessGapAcceptingPenalty)
            _RelativeStartDisplacement.CopyFrom(exitLinkData._RelativeStartDisplacement)
            _RelativeEndDisplacement.CopyFrom(exitLinkData._RelativeEndDisplacement)
            ' The nested Advanced object and the group node copy through AddChild rather than
            ' CopyFrom, taking their content from the source's counterparts in one call.
            _Advanced.AddChild(exitLinkData._Advanced)
            _AnalysisSetDataGroup.AddChild(exitLinkData._AnalysisSetDataGroup)

        End Sub

#End Region

#Region "public interface"

        ' -------------------------------------------------------------------------------------------------------------------------
        ' Interface ReadXML
        ' -------------------------------------------------------------------------------------------------------------------------

        Public Sub WriteXml(ByVal parentNode As XmlNode) Implements Core.IModelObject.WriteXml
            ' Reads rather than writes: for each setting it looks up a direct child element of
            ' parentNode with the same name and loads the value from it into the existing node. A
            ' missing element leaves that node unchanged, so defaults or earlier values survive a
            ' partial document. The names match the elements WriteText writes inside <Modelling>.
            Dim node As XmlNode

            ' Modelling, schema = object
            ' Element TrafficModel has schema = element
            node = parentNode.SelectSingleNode("TrafficModel")
            ' SelectSingleNode with a bare name is a relative XPath that returns the first child
            ' element of that name, or Nothing, and the Nothing check makes every element
            ' optional. Example: a node holding only <StopWeighting>3</StopWeighting> updates
            ' StopWeighting and leaves the other eighteen value nodes, Advanced and
            ' AnalysisSetDataGroup as they were.
            If node IsNot Nothing Then
                _TrafficModel.LoadFromXml(node)
            End If

            ' Element TrafficModelActive has schema = element
            node = parentNode.SelectSingleNode("TrafficModelActive")
            If node IsNot Nothing Then
                _TrafficModelActive.LoadFromXml(node)
            End If

            ' Element StopWeighting has schema = element
            node = parentNode.SelectSingleNode("StopWeighting")
            If node IsNot Nothing Then
                _StopWeighting.LoadFromXml(node)
            End If

            ' Element DelayWeighting has schema = element
            node = parentNode.SelectSingleNode("DelayWeighting")
            If node IsNot Nothing Then
                _DelayWeighting.LoadFromXml(node)
            End If

            ' Element AssignmentDelayWeighting has schema = element
            node = parentNode.SelectSingleNode("AssignmentDelayWeighting")
            If node IsNot Nothing Then
                _AssignmentDelayWeighting.LoadFromXml(node)
            End If

            ' Element ExcludeFromResultsCalculation has schema = element
            node = parentNode.SelectSingleNode("ExcludeFromResultsCalculation")
            If node IsNot Nothing Then
                ' Boolean items load through ReadXml while the numeric and enumeration nodes use
                ' LoadFromXml; each node type exposes its own loading call.
                _ExcludeFromResultsCalculation.ReadXml(node)
            End If

            ' Element MaxQueueStorage has schema = attribute
            node = parentNode.SelectSingleNode("MaxQueueStorage")
            ' Read from a child element, which is also how WriteText writes it.
            If node IsNot Nothing Then
                _MaxQueueStorage.LoadFromXml(node)
            End If

            ' Element HasQueueLimit has schema = element
            node = parentNode.SelectSingleNode("HasQueueLimit")
            If node IsNot Nothing Then
                _HasQueueLimit.ReadXml(node)
            End If

            ' Element QueueLimit has schema = attribute
            node = parentNode.SelectSingleNode("QueueLimit")
            If node IsNot Nothing Then
                _QueueLimit.LoadFromXml(node)
            End If

            ' Element ExcessQueuePenalty has schema = attribute
            node = parentNode.SelectSingleNode("ExcessQueuePenalty")
            If node IsNot Nothing Then
                _ExcessQueuePenalty.LoadFromXml(node)
            End If

            ' Element HasDegreeOfSaturationLimit has schema = element
            node = parentNode.SelectSingleNode("HasDegreeOfSaturationLimit")
            If node IsNot Nothing Then
                _HasDegreeOfSaturationLimit.ReadXml(node)
            End If

            ' Element DegreeOfSaturationLimit has schema = element
            node = parentNode.SelectSingleNode("DegreeOfSaturationLimit")
            If node IsNot Nothing Then
                _DegreeOfSaturationLimit.LoadFromXml(node)
            End If

            ' Element ExcessDegreeOfSaturationPenalty has schema = element
            node = parentNode.SelectSingleNode("ExcessDegreeOfSaturationPenalty")
            If node IsNot Nothing Then
                _ExcessDegreeOfSaturationPenalty.LoadFromXml(node)
            End If

            ' Element LowDegreeOfSaturationPenalty has schema = element
            node = parentNode.SelectSingleNode("LowDegreeOfSaturationPenalty")
            If node IsNot Nothing Then
                _LowDegreeOfSaturationPenalty.LoadFromXml(node)
            End If

            ' Element HasPedGapAcceptingPenalty has schema = element
            node = parentNode.SelectSingleNode("HasPedGapAcceptingPenalty")
            If node IsNot Nothing Then
                _HasPedGapAcceptingPenalty.ReadXml(node)
            End If

            ' Element GapAcceptingLimit has schema = element
            node = parentNode.SelectSingleNode("GapAcceptingLimit")
            If node IsNot Nothing Then
                _GapAcceptingLimit.LoadFromXml(node)
            End If

            ' Element ExcessGapAcceptingPenalty has schema = element
            node = parentNode.SelectSingleNode("ExcessGapAcceptingPenalty")
            If node IsNot Nothing Then
                _ExcessGapAcceptingPenalty.LoadFromXml(node)
            End If

            ' Element RelativeStartDisplacement has schema = element
            node = parentNode.SelectSingleNode("RelativeStartDisplacement")
            If node IsNot Nothing Then
                _RelativeStartDisplacement.LoadFromXml(node)
            End If

            ' Element RelativeEndDisplacement has schema = element
            node = parentNode.SelectSingleNode("RelativeEndDisplacement")
            If node IsNot Nothing Then
                _RelativeEndDisplacement.LoadFromXml(node)
            End If

            ' Element Advanced has schema = object
            node = parentNode.SelectSingleNode("Advanced")
            If node IsNot Nothing Then
                ' The Advanced element is handed whole to the nested object, which reads its own
                ' children from it through its WriteXml.
                _Advanced.WriteXml(node)
            End If

            ' Element AnalysisSetDataGroup has schema = element
            node = parentNode.SelectSingleNode("AnalysisSetDataGroup")
            If node IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(node)
            End If

        End Sub

#End Region

#Region "public interface"

        ' -------------------------------------------------------------------------------------------------------------------------
        ' Interface WriteXML
        ' -------------------------------------------------------------------------------------------------------------------------

        Public Sub WriteText(ByVal writer As StreamWriter) Implements Core.IModelObject.WriteText
            '' Check whether there is vales worth saving
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then Exit Sub

            '' Modelling, schema = object
            writer.WriteLine("<Modelling>")

            ' Reused for every element; holds the text each node returns for its value before it
            ' is wrapped in tags.
            Dim data As String

            ' Element TrafficModel has schema = element
            data = _TrafficModel.SaveToXml
            ' Empty text produces a self-closing element, otherwise the text is wrapped in an
            ' opening and a closing tag; in Visual Basic a Nothing string also compares equal to
            ' "", so a node returning Nothing is written the same way. Example: StopWeighting text
            ' "5" gives <StopWeighting>5</StopWeighting>.
            If data = "" Then
                writer.Write("<TrafficModel/>")
            Else
                ' The text is concatenated as returned, without escaping, and Write rather than
                ' WriteLine is used, so the elements follow one another on one line until the
                ' closing tag.
                writer.Write("<TrafficModel>" & data & "</TrafficModel>")
            End If

            ' Element TrafficModelActive has schema = element
            data = _TrafficModelActive.SaveToXml
            If data = "" Then
                writer.Write("<TrafficModelActive/>")
            Else
                writer.Write("<TrafficModelActive>" & data & "</TrafficModelActive>")
            End If

            ' Element StopWeighting has schema = element
            data = _StopWeighting.SaveToXml
            If data = "" Then
                writer.Write("<StopWeighting/>")
            Else
                writer.Write("<StopWeighting>" & data & "</StopWeighting>")
            End If

            ' Element DelayWeighting has schema = element
            data = _DelayWeighting.SaveToXml
            If data = "" Then
                writer.Write("<DelayWeighting/>")
            Else
                writer.Write("<DelayWeighting>" & data & "</DelayWeighting>")
            End If

            ' Element AssignmentDelayWeighting has schema = element
            data = _AssignmentDelayWeighting.SaveToXml
            If data = "" Then
                writer.Write("<AssignmentDelayWeighting/>")
            Else
                writer.Write("<AssignmentDelayWeighting>" & data & "</AssignmentDelayWeighting>")
            End If

            ' Element ExcludeFromResultsCalculation has schema = element
            data = _ExcludeFromResultsCalculation.WriteXml
            ' Each node type has its own text call: SaveToXml for the two traffic-model nodes and
            ' the integer nodes, WriteXml for Boolean items, ToXmlValue for scalar, double and
            ' flow nodes, GetXmlText for the group. Changing a field's type means changing both
            ' this call and its loading call in WriteXml.
            If data = "" Then
                writer.Write("<ExcludeFromResultsCalculation/>")
            Else
                writer.Write("<ExcludeFromResultsCalculation>" & data & "</ExcludeFromResultsCalculation>")
            End If

            ' Element MaxQueueStorage has schema = attribute
            data = _MaxQueueStorage.ToXmlValue
            If data = "" Then
                writer.Write("<MaxQueueStorage/>")
            Else
                writer.Write("<MaxQueueStorage>" & data & "</MaxQueueStorage>")
            End If

            ' Element HasQueueLimit has schema = element
            data = _HasQueueLimit.WriteXml
            If data = "" Then
                writer.Write("<HasQueueLimit/>")
            Else
                writer.Write("<HasQueueLimit>" & data & "</HasQueueLimit>")
            End If

            ' Element QueueLimit has schema = attribute
            data = _QueueLimit.ToXmlValue
            If data = "" Then
                writer.Write("<QueueLimit/>")
            Else
                writer.Write("<QueueLimit>" & data & "</QueueLimit>")
            End If

            ' Element ExcessQueuePenalty has schema = attribute
            data = _ExcessQueuePenalty.ToXmlValue
            If data = "" Then
                writer.Write("<ExcessQueuePenalty/>")
            Else
                writer.Write("<ExcessQueuePenalty>" & data & "</ExcessQueuePenalty>")
            End If

            ' Element HasDegreeOfSaturationLimit has schema = element
            data = _HasDegreeOfSaturationLimit.WriteXml
            If data = "" Then
                writer.Write("<HasDegreeOfSaturationLimit/>")
            Else
                writer.Write("<HasDegreeOfSaturationLimit>" & data & "</HasDegreeOfSaturationLimit>")
            End If

            ' Element DegreeOfSaturationLimit has schema = element
            data = _DegreeOfSaturationLimit.SaveToXml
            If data = "" Then
                writer.Write("<DegreeOfSaturationLimit/>")
            Else
                writer.Write("<DegreeOfSaturationLimit>" & data & "</DegreeOfSaturationLimit>")
            End If

            ' Element ExcessDegreeOfSaturationPenalty has schema = element
            data = _ExcessDegreeOfSaturationPenalty.ToXmlValue
            If data = "" Then
                writer.Write("<ExcessDegreeOfSaturationPenalty/>")
            Else
                writer.Write("<ExcessDegreeOfSaturationPenalty>" & data & "</ExcessDegreeOfSaturationPenalty>")
            End If

            ' Element LowDegreeOfSaturationPenalty has schema = element
            data = _LowDegreeOfSaturationPenalty.ToXmlValue
            If data = "" Then
                writer.Write("<LowDegreeOfSaturationPenalty/>")
            Else
                writer.Write("<LowDegreeOfSaturationPenalty>" & data & "</LowDegreeOfSaturationPenalty>")
            End If

            ' Element HasPedGapAcceptingPenalty has schema = element
            data = _HasPedGapAcceptingPenalty.WriteXml
            If data = "" Then
                writer.Write("<HasPedGapAcceptingPenalty/>")
            Else
                writer.Write("<HasPedGapAcceptingPenalty>" & data & "</HasPedGapAcceptingPenalty>")
            End If

            ' Element GapAcceptingLimit has schema = element
            data = _GapAcceptingLimit.ToXmlValue
            If data = "" Then
                writer.Write("<GapAcceptingLimit/>")
            Else
                writer.Write("<GapAcceptingLimit>" & data & "</GapAcceptingLimit>")
            End If

            ' Element ExcessGapAcceptingPenalty has schema = element
            data = _ExcessGapAcceptingPenalty.ToXmlValue
            If data = "" Then
                writer.Write("<ExcessGapAcceptingPenalty/>")
            Else
                writer.Write("<ExcessGapAcceptingPenalty>" & data & "</ExcessGapAcceptingPenalty>")
            End If

            ' Element RelativeStartDisplacement has schema = element
            data = _RelativeStartDisplacement.SaveToXml
            If data = "" Then
                writer.Write("<RelativeStartDisplacement/>")
            Else
                writer.Write("<RelativeStartDisplacement>" & data & "</RelativeStartDisplacement>")
            End If

            ' Element RelativeEndDisplacement has schema = element
            data = _RelativeEndDisplacement.SaveToXml
            If data = "" Then
                writer.Write("<RelativeEndDisplacement/>")
            Else
                writer.Write("<RelativeEndDisplacement>" & data & "</RelativeEndDisplacement>")
            End If

            ' Element Advanced has schema = object
            _Advanced.WriteText(writer)

            ' Element AnalysisSetDataGroup has schema = element
            data = _AnalysisSetDataGroup.GetXmlText
            ' Advanced writes its own markup straight to the writer, so no wrapping happens for it
            ' here; the group node follows the same empty-or-wrapped rule as the value nodes.
            If data = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & data & "</AnalysisSetDataGroup>")
            End If

            ' WriteLine ends the element with a line break, as the opening tag had one; when the
            ' permission check at the top fails, neither tag is written.
            writer.WriteLine("</Modelling>")
        End Sub

#End Region

#Region "Events to pass data change back to parent"

        ' ---------------------
        ' Event to feed back to parent that data has changed.
        ' ---------------------

#Region "Feeding back changes in a member's data to the parent that a member's data has changed"

        ''' <summary>
        ''' Single event through which this object reports a change in any of its nodes to its
        ''' holder.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Shared handler for all twenty-one node fields; it passes on the original sender and
        ''' arguments unchanged, so listeners see which node changed rather than this object.
        ''' </summary>
        Private Sub let_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal e As Core.IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _TrafficModelActive.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AssignmentDelayWeighting.DataChangedEvent, _ExcludeFromResultsCalculation.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _HasQueueLimit.DataChangedEvent, _QueueLimit.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _HasDegreeOfSaturationLimit.DataChangedEvent, _DegreeOfSaturationLimit.DataChangedEvent, _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _LowDegreeOfSaturationPenalty.DataChangedEvent, _HasPedGapAcceptingPenalty.DataChangedEvent, _GapAcceptingLimit.DataChangedEvent, _ExcessGapAcceptingPenalty.DataChangedEvent, _RelativeStartDisplacement.DataChangedEvent, _RelativeEndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
            ' Nothing is recorded here; forwarding is the whole effect, and with no subscriber
            ' RaiseEvent does nothing.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region

#End Region

    End Class
End Namespace
