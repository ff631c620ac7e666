' Holds the modelling settings of one EntryLink as a fixed set of typed child data items and
' exposes them through ILinkTraffic. A constructor builds every child, either against a schema
' found by name under the parent's "Modelling" schema (optionally applying defaults) or against
' the schema objects of an instance being cloned. Merge pairs the cloning constructor with
' AddChild to copy values. WriteXml reads each child from an XML element named after the field,
' and WriteText writes the same names back inside a Modelling element. Each child's
' DataChangedEvent is re-raised from this object, and Dispose releases all children and the parent
' reference.
Namespace TransytResults
''' <summary>
''' Every child field is declared WithEvents so the single handler at the end can subscribe to it; a
''' new field has to be added to all three constructors, Dispose, AddChild, WriteXml, WriteText and
''' that Handles list to behave like the others.
''' </summary>
Public Class LinkModelSettings
    Implements IDisposable, Core.IModelObject, ILinkTraffic
    ''' <summary>
    ''' Raised only from _DataChangedEvent, which forwards changes coming from the children; nothing
    ''' in this class raises it for its own reasons.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent
    ''' <summary>
    ''' Set only in the constructors and cleared by Dispose(True), after which Parent returns
    ''' Nothing.
    ''' </summary>
    Private _Parent As TRANSYTDataModel.TRANSYTData.EntryLink
    Public ReadOnly Property Parent() As TRANSYTDataModel.TRANSYTData.EntryLink
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Private explicit implementation that hands back the same EntryLink typed as
    ''' Core.IModelObject, so code working through IHierarchyNode reaches the parent without knowing
    ''' its concrete type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent() As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Read-only auto property, so it can be assigned only inside the constructors. The first
    ''' constructor takes the parent's "Modelling" child schema, and the cloning constructor takes
    ''' the source instance's Schema.
    ''' </summary>
    Public ReadOnly Property Schema() As SchemaModel.SchemaElement Implements IHierarchyNode.Schema
    ''' <summary>
    ''' Because the field is WithEvents, assigning it, including setting it to Nothing in Dispose,
    ''' moves the Handles subscription from the old instance to the new value.
    ''' </summary>
    Private WithEvents _TrafficModel As TrafficModelSetting
    <Core.CollectionItem(True, False)> Public ReadOnly Property TrafficModel As TrafficModelSetting Implements ILinkTraffic.TrafficModel
        Get
            Return _TrafficModel
        End Get
    End Property
    Private WithEvents _TrafficModelActive As TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive
    <Core.CollectionItem(True, False)> Public ReadOnly Property TrafficModelActive As TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive Implements ILinkTraffic.TrafficModelActive
        Get
            Return _TrafficModelActive
        End Get
    End Property
    Private WithEvents _StopWeighting As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property StopWeighting As DataTypes.IntNode Implements ILinkTraffic.StopWeighting
        Get
            Return _StopWeighting
        End Get
    End Property
    Private WithEvents _DelayWeighting As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property DelayWeighting As DataTypes.IntNode Implements ILinkTraffic.DelayWeighting
        Get
            Return _DelayWeighting
        End Get
    End Property
    Private WithEvents _AssignmentDelayWeighting As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property AssignmentDelayWeighting As DataTypes.IntNode Implements ILinkTraffic.AssignmentDelayWeighting
        Get
            Return _AssignmentDelayWeighting
        End Get
    End Property
    ''' <summary>
    ''' BoolDataItem fields load with ReadXml and save with WriteXml, unlike the numeric nodes,
    ''' which load with LoadFromXml.
    ''' </summary>
    Private WithEvents _ExcludeFromResultsCalculation As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcludeFromResultsCalculation As DataTypes.BoolDataItem Implements ILinkTraffic.ExcludeFromResultsCalculation
        Get
            Return _ExcludeFromResultsCalculation
        End Get
    End Property
    ''' <summary>
    ''' ScalarNode, DoubleField and FlowPcuNode fields are saved with ToXmlValue, while IntNode
    ''' fields use SaveToXml; all of them load through LoadFromXml.
    ''' </summary>
    Private WithEvents _MaxQueueStorage As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property MaxQueueStorage As DataTypes.ScalarNode Implements ILinkTraffic.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property
    Private WithEvents _HasQueueLimit As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property HasQueueLimit As DataTypes.BoolDataItem Implements ILinkTraffic.HasQueueLimit
        Get
            Return _HasQueueLimit
        End Get
    End Property
    Private WithEvents _QueueLimit As DataTypes.ScalarNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property QueueLimit As DataTypes.ScalarNode Implements ILinkTraffic.QueueLimit
        Get
            Return _QueueLimit
        End Get
    End Property
    Private WithEvents _ExcessQueuePenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessQueuePenalty As DataTypes.DoubleField Implements ILinkTraffic.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property
    Private WithEvents _HasDegreeOfSaturationLimit As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property HasDegreeOfSaturationLimit As DataTypes.BoolDataItem Implements ILinkTraffic.HasDegreeOfSaturationLimit
        Get
            Return _HasDegreeOfSaturationLimit
        End Get
    End Property
    Private WithEvents _DegreeOfSaturationLimit As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property DegreeOfSaturationLimit As DataTypes.IntNode Implements ILinkTraffic.DegreeOfSaturationLimit
        Get
            Return _DegreeOfSaturationLimit
        End Get
    End Property
    Private WithEvents _ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessDegreeOfSaturationPenalty As DataTypes.DoubleField Implements ILinkTraffic.ExcessDegreeOfSaturationPenalty
        Get
            Return _ExcessDegreeOfSaturationPenalty
        End Get
    End Property
    Private WithEvents _LowDegreeOfSaturationPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property LowDegreeOfSaturationPenalty As DataTypes.DoubleField Implements ILinkTraffic.LowDegreeOfSaturationPenalty
        Get
            Return _LowDegreeOfSaturationPenalty
        End Get
    End Property
    Private WithEvents _HasPedGapAcceptingPenalty As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property HasPedGapAcceptingPenalty As DataTypes.BoolDataItem Implements ILinkTraffic.HasPedGapAcceptingPenalty
        Get
            Return _HasPedGapAcceptingPenalty
        End Get
    End Property
    Private WithEvents _GapAcceptingLimit As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property GapAcceptingLimit As DataTypes.FlowPcuNode Implements ILinkTraffic.GapAcceptingLimit
        Get
            Return _GapAcceptingLimit
        End Get
    End Property
    Private WithEvents _ExcessGapAcceptingPenalty As DataTypes.DoubleField
    <Core.CollectionItem(True, False)> Public ReadOnly Property ExcessGapAcceptingPenalty As DataTypes.DoubleField Implements ILinkTraffic.ExcessGapAcceptingPenalty
        Get
            Return _ExcessGapAcceptingPenalty
        End Get
    End Property
    Private WithEvents _RelativeStartDisplacement As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property RelativeStartDisplacement As DataTypes.IntNode Implements ILinkTraffic.RelativeStartDisplacement
        Get
            Return _RelativeStartDisplacement
        End Get
    End Property
    Private WithEvents _RelativeEndDisplacement As DataTypes.IntNode
    <Core.CollectionItem(True, False)> Public ReadOnly Property RelativeEndDisplacement As DataTypes.IntNode Implements ILinkTraffic.RelativeEndDisplacement
        Get
            Return _RelativeEndDisplacement
        End Get
    End Property
    ''' <summary>
    ''' Advanced is the one child handled as a nested hierarchy node: it is built with the
    ''' SetDefaults flag or the source instance, copied with AddChild, loaded with WriteXml and
    ''' saved with WriteText, rather than through the value methods the other fields use.
    ''' </summary>
    Private WithEvents _Advanced As AdvancedTransitParameters
    <Core.CollectionItem(True, False)> Public ReadOnly Property Advanced As AdvancedTransitParameters
        Get
            Return _Advanced
        End Get
    End Property
    ''' <summary>
    ''' Private so the interface member does not clash with the public Advanced property; both
    ''' return the same instance, typed here as IAdvancedOptions.
    ''' </summary>
    Private ReadOnly Property ILinkTraffic_Advanced() As IAdvancedOptions Implements ILinkTraffic.Advanced
        Get
            Return _Advanced
        End Get
    End Property
    ''' <summary>
    ''' SimpleDataItem pairs ReadXml on load with GetXmlText on save, and copies through AddChild
    ''' instead of CopyFrom.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)> Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements ILinkTraffic.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
#Region " Constructors "
    ''' <summary>
    ''' Convenience constructor; MyClass.New forwards to the two-argument form with SetDefaults
    ''' True, so every child is created and then given its default value.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink)
        MyClass.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Each child is created with Me as owner and a name string. These strings are the same element
    ''' names WriteXml selects and WriteText writes, so renaming one changes the stored format.
    ''' parentIn must not be Nothing, because its Schema is read straight away.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal SetDefaults As Boolean)
        _Parent = parentIn
        ' The schema found under "Modelling" is the one WriteText later passes to
        ' PermittedTrafficChecker.
        Schema = _Parent.Schema.Children("Modelling")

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
        ' Advanced takes the SetDefaults flag itself, which is why it is absent from the
        ' InitializeFieldValue list below.
        _Advanced = New AdvancedTransitParameters(Me, SetDefaults)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' When SetDefaults is False the children keep whatever their constructors leave.
        ' AnalysisSetDataGroup is not passed to InitializeFieldValue on either path.
        If SetDefaults Then
            ' Defaults are applied only after every child exists and is subscribed through
            ' WithEvents, so any DataChangedEvent a child raises while being initialised is
            ' already forwarded by _DataChangedEvent.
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
    ''' Cloning constructor. It builds the children against the source's schema objects instead of
    ''' looking names up, applies no defaults and copies no values; Merge follows it with AddChild
    ''' to fill the values in. parentIn is only stored here, so Nothing is accepted.
    ''' </summary>
    Public Sub New(ByVal parentIn As TRANSYTDataModel.TRANSYTData.EntryLink, ByVal itemToClone As LinkModelSettings)
        ' The new instance is attached to parentIn, not to the parent of itemToClone.
        _Parent = parentIn
        ' Using the source's schema means the schema of parentIn is never consulted on this path.
        Schema = itemToClone.Schema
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
        ' Advanced is handed the whole source instance rather than a schema, leaving its own
        ' constructor to build its children.
        _Advanced = New AdvancedTransitParameters(Me, itemToClone._Advanced)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub
#End Region
#Region " IDisposable Support "
    ''' <summary>
    ''' Set True by Dispose(Boolean) on both the Disposing and non-Disposing paths.
    ''' </summary>
    Private _isDisposed As Boolean
    Public ReadOnly Property IsDisposed() As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property
    ''' <summary>
    ''' With Disposing True, each child is disposed and dropped in declaration order, then the
    ''' parent reference is dropped. A second call finds IsDisposed True and skips the teardown. All
    ''' the accessors return Nothing afterwards, so holders of this object should check IsDisposed
    ''' before using it.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal Disposing As Boolean)
        If Not Me.IsDisposed Then
            If Disposing Then
                ' Setting a WithEvents field to Nothing also detaches _DataChangedEvent from that
                ' child, so it forwards no events after disposal.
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
                ' After this, Parent and the IHierarchyNode parent both return Nothing.
                _Parent = Nothing
            End If
        End If
        ' This sits outside both Ifs, so a call with Disposing False still marks the object as
        ' disposed, and a later Dispose(True) then skips releasing the children.
        Me._isDisposed = True
    End Sub
    ''' <summary>
    ''' Public entry point. It passes True so the children are released, then GC.SuppressFinalize
    ''' tells the runtime this instance needs no finalisation.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
#Region " Clone "
    ''' <summary>
    ''' Produces a copy under parentIn. CType throws InvalidCastException for any other non-null
    ''' type, while Nothing passes through and gives a copy with no parent. The cloning constructor
    ''' makes the structure, then AddChild(Me) copies every value from this instance into it.
    ''' </summary>
    Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim typedParent As TRANSYTDataModel.TRANSYTData.EntryLink = CType(parentIn, TRANSYTDataModel.TRANSYTData.EntryLink)
        Dim newItem As LinkModelSettings = New LinkModelSettings(typedParent, Me)
        ' This call is needed because the cloning constructor applies no defaults or values of its
        ' own; without it the copy's children would hold only what their constructors leave.
        newItem.AddChild(Me)
        Return newItem
    End Function
    ''' <summary>
    ''' Copies values rather than structure. The argument must be a LinkModelSettings (CType throws
    ''' otherwise), and both instances must already have all their children, so neither can be
    ''' disposed. Each of this instance's children takes its value from the matching child of the
    ''' argument.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCloneFrom As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim typedItemToCloneFrom As LinkModelSettings = CType(itemToCloneFrom, LinkModelSettings)
        _TrafficModel.CopyFrom(typedItemToCloneFrom._TrafficModel)
        _TrafficModelActive.CopyFrom(typedItemToCloneFrom._TrafficModelActive)
        _StopWeighting.CopyFrom(typedItemToCloneFrom._StopWeighting)
        _DelayWeighting.CopyFrom(typedItemToCloneFrom._DelayWeighting)
        _AssignmentDelayWeighting.CopyFrom(typedItemToCloneFrom._AssignmentDelayWeighting)
        _ExcludeFromResultsCalculation.CopyFrom(typedItemToCloneFrom._ExcludeFromResultsCalculation)
        _MaxQueueStorage.CopyFrom(typedItemToCloneFrom._MaxQueueStorage)
        _HasQueueLimit.CopyFrom(typedItemToCloneFrom._HasQueueLimit)
        _QueueLimit.CopyFrom(typedItemToCloneFrom._QueueLimit)
        _ExcessQueuePenalty.CopyFrom(typedItemToCloneFrom._ExcessQueuePenalty)
        _HasDegreeOfSaturationLimit.CopyFrom(typedItemToCloneFrom._HasDegreeOfSaturationLimit)
        _DegreeOfSaturationLimit.CopyFrom(typedItemToCloneFrom._DegreeOfSaturationLimit)
        _ExcessDegreeOfSaturationPenalty.CopyFrom(typedItemToCloneFrom._ExcessDegreeOfSaturationPenalty)
        _LowDegreeOfSaturationPenalty.CopyFrom(typedItemToCloneFrom._LowDegreeOfSaturationPenalty)
        _HasPedGapAcceptingPenalty.CopyFrom(typedItemToCloneFrom._HasPedGapAcceptingPenalty)
        _GapAcceptingLimit.CopyFrom(typedItemToCloneFrom._GapAcceptingLimit)
        _ExcessGapAcceptingPenalty.CopyFrom(typedItemToCloneFrom._ExcessGapAcceptingPenalty)
        _RelativeStartDisplacement.CopyFrom(typedItemToCloneFrom._RelativeStartDisplacement)
        _RelativeEndDisplacement.CopyFrom(typedItemToCloneFrom._RelativeEndDisplacement)
        ' The two nested items delegate to their own AddChild instead of CopyFrom, so their
        ' copying follows whatever hierarchy logic they define.
        _Advanced.AddChild(typedItemToCloneFrom._Advanced)
        _AnalysisSetDataGroup.AddChild(typedItemToCloneFrom._AnalysisSetDataGroup)
    End Sub
#End Region
#Region " Load "
    ''' <summary>
    ''' Reads values in. For each field it selects the child element with the same name and loads it
    ''' into that field. A missing element leaves the field with whatever the constructor or an
    ''' earlier load gave it, so partial XML is accepted. Element order does not matter because each
    ''' lookup is by name; if a name repeats, SelectSingleNode takes the first.
    ''' </summary>
    Public Sub WriteXml(ByVal xmlNode As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
        Dim ChildNode As System.Xml.XmlNode

        ' A bare name passed to SelectSingleNode is an XPath step over direct child elements of
        ' xmlNode, so a value nested one level deeper is not found.
        ChildNode = xmlNode.SelectSingleNode("TrafficModel")
        If ChildNode IsNot Nothing Then
            _TrafficModel.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("TrafficModelActive")
        If ChildNode IsNot Nothing Then
            _TrafficModelActive.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("StopWeighting")
        If ChildNode IsNot Nothing Then
            _StopWeighting.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("DelayWeighting")
        If ChildNode IsNot Nothing Then
            _DelayWeighting.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("AssignmentDelayWeighting")
        If ChildNode IsNot Nothing Then
            _AssignmentDelayWeighting.LoadFromXml(ChildNode)
        End If

        ' Boolean items load through ReadXml, while numeric nodes use LoadFromXml; a new field
        ' must use the loader of its own type.
        ChildNode = xmlNode.SelectSingleNode("ExcludeFromResultsCalculation")
        If ChildNode IsNot Nothing Then
            _ExcludeFromResultsCalculation.ReadXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("MaxQueueStorage")
        If ChildNode IsNot Nothing Then
            _MaxQueueStorage.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("HasQueueLimit")
        If ChildNode IsNot Nothing Then
            _HasQueueLimit.ReadXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("QueueLimit")
        If ChildNode IsNot Nothing Then
            _QueueLimit.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("ExcessQueuePenalty")
        If ChildNode IsNot Nothing Then
            _ExcessQueuePenalty.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("HasDegreeOfSaturationLimit")
        If ChildNode IsNot Nothing Then
            _HasDegreeOfSaturationLimit.ReadXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("DegreeOfSaturationLimit")
        If ChildNode IsNot Nothing Then
            _DegreeOfSaturationLimit.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("ExcessDegreeOfSaturationPenalty")
        If ChildNode IsNot Nothing Then
            _ExcessDegreeOfSaturationPenalty.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("LowDegreeOfSaturationPenalty")
        If ChildNode IsNot Nothing Then
            _LowDegreeOfSaturationPenalty.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("HasPedGapAcceptingPenalty")
        If ChildNode IsNot Nothing Then
            _HasPedGapAcceptingPenalty.ReadXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("GapAcceptingLimit")
        If ChildNode IsNot Nothing Then
            _GapAcceptingLimit.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("ExcessGapAcceptingPenalty")
        If ChildNode IsNot Nothing Then
            _ExcessGapAcceptingPenalty.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("RelativeStartDisplacement")
        If ChildNode IsNot Nothing Then
            _RelativeStartDisplacement.LoadFromXml(ChildNode)
        End If

        ChildNode = xmlNode.SelectSingleNode("RelativeEndDisplacement")
        If ChildNode IsNot Nothing Then
            _RelativeEndDisplacement.LoadFromXml(ChildNode)
        End If

        ' The whole <Advanced> element is handed to Advanced, which loads its own children from it
        ' through its WriteXml, the same method name this class uses for loading.
        ChildNode = xmlNode.SelectSingleNode("Advanced")
        If ChildNode IsNot Nothing Then
            _Advanced.WriteXml(ChildNode)
        End If

        ' AnalysisSetDataGroup is read last, but because lookups are by name it would load the
        ' same from anywhere in the element.
        ChildNode = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If ChildNode IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(ChildNode)
        End If

    End Sub
#End Region
#Region " Save "
    ''' <summary>
    ''' Writes a &lt;Modelling&gt; element only when PermittedTrafficChecker.IsSchemaPermitted
    ''' accepts this object and its schema; otherwise nothing is written, not even an empty element.
    ''' The opening and closing tags use WriteLine, but the children use Write, so all the child
    ''' elements end up on one line between them.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then
            streamWriter.WriteLine("<Modelling>")
            Dim tempString As String

            ' Every value child follows one pattern: ask the child for its text, write a
            ' self-closing tag when the text is empty, otherwise wrap the text in an open and
            ' close pair. Tag names must stay identical to those WriteXml selects, or a saved
            ' value will not reload into its field.
            tempString = _TrafficModel.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<TrafficModel/>")
            Else
                streamWriter.Write("<TrafficModel>" & tempString & "</TrafficModel>")
            End If

            tempString = _TrafficModelActive.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<TrafficModelActive/>")
            Else
                streamWriter.Write("<TrafficModelActive>" & tempString & "</TrafficModelActive>")
            End If

            ' For example, a StopWeighting text of "5" is written as
            ' <StopWeighting>5</StopWeighting>, while an empty text is written as
            ' <StopWeighting/>, which on reload is found by name and passed to LoadFromXml.
            tempString = _StopWeighting.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<StopWeighting/>")
            Else
                streamWriter.Write("<StopWeighting>" & tempString & "</StopWeighting>")
            End If

            tempString = _DelayWeighting.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<DelayWeighting/>")
            Else
                streamWriter.Write("<DelayWeighting>" & tempString & "</DelayWeighting>")
            End If

            tempString = _AssignmentDelayWeighting.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<AssignmentDelayWeighting/>")
            Else
                streamWriter.Write("<AssignmentDelayWeighting>" & tempString & "</AssignmentDelayWeighting>")
            End If

            ' The save call depends on the type: BoolDataItem uses WriteXml; ScalarNode,
            ' DoubleField and FlowPcuNode use ToXmlValue; IntNode, TrafficModelSetting and the
            ' TrafficModelActive enumeration use SaveToXml. Each save call pairs with the loader
            ' WriteXml uses for that field.
            tempString = _ExcludeFromResultsCalculation.WriteXml()
            If tempString = "" Then
                streamWriter.Write("<ExcludeFromResultsCalculation/>")
            Else
                streamWriter.Write("<ExcludeFromResultsCalculation>" & tempString & "</ExcludeFromResultsCalculation>")
            End If

            tempString = _MaxQueueStorage.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<MaxQueueStorage/>")
            Else
                streamWriter.Write("<MaxQueueStorage>" & tempString & "</MaxQueueStorage>")
            End If

            tempString = _HasQueueLimit.WriteXml()
            If tempString = "" Then
                streamWriter.Write("<HasQueueLimit/>")
            Else
                streamWriter.Write("<HasQueueLimit>" & tempString & "</HasQueueLimit>")
            End If

            tempString = _QueueLimit.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<QueueLimit/>")
            Else
                streamWriter.Write("<QueueLimit>" & tempString & "</QueueLimit>")
            End If

            tempString = _ExcessQueuePenalty.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<ExcessQueuePenalty/>")
            Else
                streamWriter.Write("<ExcessQueuePenalty>" & tempString & "</ExcessQueuePenalty>")
            End If

            tempString = _HasDegreeOfSaturationLimit.WriteXml()
            If tempString = "" Then
                streamWriter.Write("<HasDegreeOfSaturationLimit/>")
            Else
                streamWriter.Write("<HasDegreeOfSaturationLimit>" & tempString & "</HasDegreeOfSaturationLimit>")
            End If

            tempString = _DegreeOfSaturationLimit.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<DegreeOfSaturationLimit/>")
            Else
                streamWriter.Write("<DegreeOfSaturationLimit>" & tempString & "</DegreeOfSaturationLimit>")
            End If

            tempString = _ExcessDegreeOfSaturationPenalty.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<ExcessDegreeOfSaturationPenalty/>")
            Else
                streamWriter.Write("<ExcessDegreeOfSaturationPenalty>" & tempString & "</ExcessDegreeOfSaturationPenalty>")
            End If

            tempString = _LowDegreeOfSaturationPenalty.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<LowDegreeOfSaturationPenalty/>")
            Else
                streamWriter.Write("<LowDegreeOfSaturationPenalty>" & tempString & "</LowDegreeOfSaturationPenalty>")
            End If

            tempString = _HasPedGapAcceptingPenalty.WriteXml()
            If tempString = "" Then
                streamWriter.Write("<HasPedGapAcceptingPenalty/>")
            Else
                streamWriter.Write("<HasPedGapAcceptingPenalty>" & tempString & "</HasPedGapAcceptingPenalty>")
            End If

            tempString = _GapAcceptingLimit.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<GapAcceptingLimit/>")
            Else
                streamWriter.Write("<GapAcceptingLimit>" & tempString & "</GapAcceptingLimit>")
            End If

            tempString = _ExcessGapAcceptingPenalty.ToXmlValue()
            If tempString = "" Then
                streamWriter.Write("<ExcessGapAcceptingPenalty/>")
            Else
                streamWriter.Write("<ExcessGapAcceptingPenalty>" & tempString & "</ExcessGapAcceptingPenalty>")
            End If

            tempString = _RelativeStartDisplacement.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<RelativeStartDisplacement/>")
            Else
                streamWriter.Write("<RelativeStartDisplacement>" & tempString & "</RelativeStartDisplacement>")
            End If

            tempString = _RelativeEndDisplacement.SaveToXml()
            If tempString = "" Then
                streamWriter.Write("<RelativeEndDisplacement/>")
            Else
                streamWriter.Write("<RelativeEndDisplacement>" & tempString & "</RelativeEndDisplacement>")
            End If

            ' No tag is written for Advanced here; it is the only child given the stream itself,
            ' so its own WriteText must produce the element that WriteXml later selects as
            ' "Advanced".
            _Advanced.WriteText(streamWriter)

            ' AnalysisSetDataGroup supplies its text through GetXmlText, which pairs with ReadXml
            ' on load.
            tempString = _AnalysisSetDataGroup.GetXmlText()
            If tempString = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & tempString & "</AnalysisSetDataGroup>")
            End If

            ' The closing tag is written only inside the permission check, so it always matches
            ' the opening tag written above.
            streamWriter.WriteLine("</Modelling>")

        End If
    End Sub
#End Region
#Region " Events "

    ''' <summary>
    ''' One handler serves every child through the Handles list and re-raises each change unchanged.
    ''' uiObject is still the child that changed, not this object, so listeners can tell which
    ''' setting moved. A child left out of this Handles clause changes without this object's
    ''' listeners hearing of it.
    ''' </summary>
    Private Sub _DataChangedEvent(ByVal uiObject As Core.IHierarchyNode, ByVal arg As Core.IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _
        _TrafficModelActive.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _
        _AssignmentDelayWeighting.DataChangedEvent, _ExcludeFromResultsCalculation.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _
        _HasQueueLimit.DataChangedEvent, _QueueLimit.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _
        _HasDegreeOfSaturationLimit.DataChangedEvent, _DegreeOfSaturationLimit.DataChangedEvent, _
        _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _LowDegreeOfSaturationPenalty.DataChangedEvent, _
        _HasPedGapAcceptingPenalty.DataChangedEvent, _GapAcceptingLimit.DataChangedEvent, _ExcessGapAcceptingPenalty.DataChangedEvent, _
        _RelativeStartDisplacement.DataChangedEvent, _RelativeEndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent, _
        _AnalysisSetDataGroup.DataChangedEvent

        ' If nobody has subscribed to DataChangedEvent, RaiseEvent does nothing.
        RaiseEvent DataChangedEvent(uiObject, arg)

    End Sub
#End Region

End Class
End Namespace
