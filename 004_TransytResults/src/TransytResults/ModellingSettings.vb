' Holds the modelling settings of one FeederPathSegment as child data items that it creates, owns
' and exposes both directly and through ILinkTraffic. The normal constructor builds the children
' from schema names and, unless told not to, gives them defaults. The clone constructor builds
' children from another instance's schemas without their values, and Merge then copies the values
' in through AddChild, so those two steps must run in that order. WriteXml fills the children from
' matching child elements of an XML node, and WriteText emits a Modelling element whose child tags
' use the same names. Any change event from a child is raised again as this object's
' DataChangedEvent, and Dispose releases every child and the parent link.
Imports TRANSYTDataModel.TRANSYTData
Imports System.Xml
Imports System.IO
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults

''' <summary>
''' Modelling settings for one FeederPathSegment, held as a fixed set of child data items. Adding a field means
''' touching both constructors, Dispose, AddChild, WriteXml, WriteText and the Handles list of
''' OnItemDataChanged. If one of these is missed, that field will not be cloned, saved, loaded or
''' reported as changed.
''' </summary>
Public Class ModellingSettings
    Implements IDisposable, IModelObject, ILinkTraffic

    ''' <summary>
    ''' Raised only from OnItemDataChanged, once for each change event from any child; nothing else
    ''' in this class raises it.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set once in either constructor and cleared to Nothing by Dispose, so after disposal this
    ''' returns Nothing.
    ''' </summary>
    Public ReadOnly Property Parent As FeederPathSegment
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Gives the same FeederPathSegment as Parent, typed as IModelObject for the hierarchy interface.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Private _Parent As FeederPathSegment

    ''' <summary>
    ''' Assigned through its backing field only in the constructors. The normal one takes the parent
    ''' schema's Modelling child, and the clone one reuses the source instance's schema object.
    ''' WriteText passes it to the permission check.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficModel() As TrafficModelSetting Implements ILinkTraffic.TrafficModel
        Get
            Return _TrafficModel
        End Get
    End Property
    ''' <summary>
    ''' Every child field is declared WithEvents so that the single Handles clause on
    ''' OnItemDataChanged can cover it; a child held in a plain field would change without this
    ''' object raising anything.
    ''' </summary>
    Private WithEvents _TrafficModel As TrafficModelSetting

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficModelActive() As MetaEnumerationLinkTrafficModelActive Implements ILinkTraffic.TrafficModelActive
        Get
            Return _TrafficModelActive
        End Get
    End Property
    Private WithEvents _TrafficModelActive As MetaEnumerationLinkTrafficModelActive

    <CollectionItem(True, False)>
    Public ReadOnly Property StopWeighting() As IntNode Implements ILinkTraffic.StopWeighting
        Get
            Return _StopWeighting
        End Get
    End Property
    Private WithEvents _StopWeighting As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property DelayWeighting() As IntNode Implements ILinkTraffic.DelayWeighting
        Get
            Return _DelayWeighting
        End Get
    End Property
    Private WithEvents _DelayWeighting As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property AssignmentDelayWeighting() As IntNode Implements ILinkTraffic.AssignmentDelayWeighting
        Get
            Return _AssignmentDelayWeighting
        End Get
    End Property
    Private WithEvents _AssignmentDelayWeighting As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property ExcludeFromResultsCalculation() As BoolDataItem Implements ILinkTraffic.ExcludeFromResultsCalculation
        Get
            Return _ExcludeFromResultsCalculation
        End Get
    End Property
    Private WithEvents _ExcludeFromResultsCalculation As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property MaxQueueStorage() As ScalarNode Implements ILinkTraffic.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property
    Private WithEvents _MaxQueueStorage As ScalarNode

    <CollectionItem(True, False)>
    Public ReadOnly Property HasQueueLimit() As BoolDataItem Implements ILinkTraffic.HasQueueLimit
        Get
            Return _HasQueueLimit
        End Get
    End Property
    Private WithEvents _HasQueueLimit As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property QueueLimit() As ScalarNode Implements ILinkTraffic.QueueLimit
        Get
            Return _QueueLimit
        End Get
    End Property
    Private WithEvents _QueueLimit As ScalarNode

    <CollectionItem(True, False)>
    Public ReadOnly Property ExcessQueuePenalty() As DoubleField Implements ILinkTraffic.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property
    Private WithEvents _ExcessQueuePenalty As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property HasDegreeOfSaturationLimit() As BoolDataItem Implements ILinkTraffic.HasDegreeOfSaturationLimit
        Get
            Return _HasDegreeOfSaturationLimit
        End Get
    End Property
    Private WithEvents _HasDegreeOfSaturationLimit As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property DegreeOfSaturationLimit() As IntNode Implements ILinkTraffic.DegreeOfSaturationLimit
        Get
            Return _DegreeOfSaturationLimit
        End Get
    End Property
    Private WithEvents _DegreeOfSaturationLimit As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property ExcessDegreeOfSaturationPenalty() As DoubleField Implements ILinkTraffic.ExcessDegreeOfSaturationPenalty
        Get
            Return _ExcessDegreeOfSaturationPenalty
        End Get
    End Property
    Private WithEvents _ExcessDegreeOfSaturationPenalty As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property LowDegreeOfSaturationPenalty() As DoubleField Implements ILinkTraffic.LowDegreeOfSaturationPenalty
        Get
            Return _LowDegreeOfSaturationPenalty
        End Get
    End Property
    Private WithEvents _LowDegreeOfSaturationPenalty As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property HasPedGapAcceptingPenalty() As BoolDataItem Implements ILinkTraffic.HasPedGapAcceptingPenalty
        Get
            Return _HasPedGapAcceptingPenalty
        End Get
    End Property
    Private WithEvents _HasPedGapAcceptingPenalty As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property GapAcceptingLimit() As FlowPcuNode Implements ILinkTraffic.GapAcceptingLimit
        Get
            Return _GapAcceptingLimit
        End Get
    End Property
    Private WithEvents _GapAcceptingLimit As FlowPcuNode

    <CollectionItem(True, False)>
    Public ReadOnly Property ExcessGapAcceptingPenalty() As DoubleField Implements ILinkTraffic.ExcessGapAcceptingPenalty
        Get
            Return _ExcessGapAcceptingPenalty
        End Get
    End Property
    Private WithEvents _ExcessGapAcceptingPenalty As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property RelativeStartDisplacement() As IntNode Implements ILinkTraffic.RelativeStartDisplacement
        Get
            Return _RelativeStartDisplacement
        End Get
    End Property
    Private WithEvents _RelativeStartDisplacement As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property RelativeEndDisplacement() As IntNode Implements ILinkTraffic.RelativeEndDisplacement
        Get
            Return _RelativeEndDisplacement
        End Get
    End Property
    Private WithEvents _RelativeEndDisplacement As IntNode

    ''' <summary>
    ''' Unlike the value children, Advanced takes SetDefaults or a whole source object in its
    ''' constructors. It is merged, loaded and written through its own AddChild, WriteXml and
    ''' WriteText rather than value-level calls.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Advanced() As FeederPathSegmentModellingAdvanced
        Get
            Return _Advanced
        End Get
    End Property
    ''' <summary>
    ''' Gives the same FeederPathSegmentModellingAdvanced instance as Advanced, typed as IAdvancedOptions for
    ''' ILinkTraffic.
    ''' </summary>
    Private ReadOnly Property ILinkTraffic_Advanced As IAdvancedOptions Implements ILinkTraffic.Advanced
        Get
            Return _Advanced
        End Get
    End Property
    Private WithEvents _Advanced As FeederPathSegmentModellingAdvanced

    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements ILinkTraffic.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property
    ''' <summary>
    ''' Copied with AddChild, loaded with ReadXml and written with GetXmlText, a different set of
    ''' calls from the value children.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem

    ''' <summary>
    ''' Builds a fully defaulted instance, the same as passing True for SetDefaults.
    ''' </summary>
    Public Sub New(ByVal parentIN As FeederPathSegment)
        Me.New(parentIN, True)
    End Sub

    ''' <summary>
    ''' Builds every child from a name string with this instance as owner. When SetDefaults is
    ''' False, every InitializeFieldValue call is skipped and False is also passed on to Advanced.
    ''' </summary>
    Public Sub New(ByVal parentIN As FeederPathSegment, ByVal SetDefaults As Boolean)
        _Parent = parentIN

        ' A Nothing parentIN fails here with a NullReferenceException before any child is built.
        _Schema = _Parent.Schema.Children("Modelling")

        ' Each name string here is also the element name that WriteXml looks up and WriteText
        ' emits for that child, so renaming it on one side alone breaks saving and loading of that
        ' child.
        _TrafficModel = New TrafficModelSetting(Me, "TrafficModel")
        _TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, "TrafficModelActive")
        _StopWeighting = New IntNode(Me, "StopWeighting")
        _DelayWeighting = New IntNode(Me, "DelayWeighting")
        _AssignmentDelayWeighting = New IntNode(Me, "AssignmentDelayWeighting")

        _ExcludeFromResultsCalculation = New BoolDataItem(Me, "ExcludeFromResultsCalculation")
        _MaxQueueStorage = New ScalarNode(Me, "MaxQueueStorage")
        _HasQueueLimit = New BoolDataItem(Me, "HasQueueLimit")
        _QueueLimit = New ScalarNode(Me, "QueueLimit")
        _ExcessQueuePenalty = New DoubleField(Me, "ExcessQueuePenalty")
        _HasDegreeOfSaturationLimit = New BoolDataItem(Me, "HasDegreeOfSaturationLimit")
        _DegreeOfSaturationLimit = New IntNode(Me, "DegreeOfSaturationLimit")
        _ExcessDegreeOfSaturationPenalty = New DoubleField(Me, "ExcessDegreeOfSaturationPenalty")
        _LowDegreeOfSaturationPenalty = New DoubleField(Me, "LowDegreeOfSaturationPenalty")

        _HasPedGapAcceptingPenalty = New BoolDataItem(Me, "HasPedGapAcceptingPenalty")
        _GapAcceptingLimit = New FlowPcuNode(Me, "GapAcceptingLimit")
        _ExcessGapAcceptingPenalty = New DoubleField(Me, "ExcessGapAcceptingPenalty")

        _RelativeStartDisplacement = New IntNode(Me, "RelativeStartDisplacement")
        _RelativeEndDisplacement = New IntNode(Me, "RelativeEndDisplacement")

        ' Advanced is given SetDefaults and handles its own defaults, so it is not in the
        ' InitializeFieldValue list below.
        _Advanced = New FeederPathSegmentModellingAdvanced(Me, SetDefaults)

        ' AnalysisSetDataGroup gets no InitializeFieldValue call, so it keeps whatever state its
        ' constructor leaves, even when SetDefaults is True.
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' The children are WithEvents fields that are already assigned by this point, so any
        ' DataChangedEvent raised while defaults are applied is forwarded through
        ' OnItemDataChanged during construction.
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
    ''' Gives each child the schema object of the matching child in itemToClone instead of a name,
    ''' and applies no defaults; only Advanced receives the source object itself. Values of the
    ''' other children are not copied here, and Merge copies them afterwards with AddChild.
    ''' </summary>
    Public Sub New(ByVal parentIN As FeederPathSegment, ByVal itemToClone As ModellingSettings)
        ' clone constructor
        _Parent = parentIN
        ' The new instance shares this schema object with itemToClone rather than looking one up
        ' from parentIN.
        _Schema = itemToClone.Schema

        ' Reads itemToClone's fields directly, so itemToClone must not be disposed, because its
        ' child fields would then be Nothing and these lines would throw.
        _TrafficModel = New TrafficModelSetting(Me, itemToClone._TrafficModel.Schema)
        _TrafficModelActive = New MetaEnumerationLinkTrafficModelActive(Me, itemToClone._TrafficModelActive.Schema)
        _StopWeighting = New IntNode(Me, itemToClone._StopWeighting.Schema)
        _DelayWeighting = New IntNode(Me, itemToClone._DelayWeighting.Schema)
        _AssignmentDelayWeighting = New IntNode(Me, itemToClone._AssignmentDelayWeighting.Schema)
        _ExcludeFromResultsCalculation = New BoolDataItem(Me, itemToClone._ExcludeFromResultsCalculation.Schema)
        _MaxQueueStorage = New ScalarNode(Me, itemToClone._MaxQueueStorage.Schema)
        _HasQueueLimit = New BoolDataItem(Me, itemToClone._HasQueueLimit.Schema)
        _QueueLimit = New ScalarNode(Me, itemToClone._QueueLimit.Schema)
        _ExcessQueuePenalty = New DoubleField(Me, itemToClone._ExcessQueuePenalty.Schema)
        _HasDegreeOfSaturationLimit = New BoolDataItem(Me, itemToClone._HasDegreeOfSaturationLimit.Schema)
        _DegreeOfSaturationLimit = New IntNode(Me, itemToClone._DegreeOfSaturationLimit.Schema)
        _ExcessDegreeOfSaturationPenalty = New DoubleField(Me, itemToClone._ExcessDegreeOfSaturationPenalty.Schema)
        _LowDegreeOfSaturationPenalty = New DoubleField(Me, itemToClone._LowDegreeOfSaturationPenalty.Schema)
        _HasPedGapAcceptingPenalty = New BoolDataItem(Me, itemToClone._HasPedGapAcceptingPenalty.Schema)
        _GapAcceptingLimit = New FlowPcuNode(Me, itemToClone._GapAcceptingLimit.Schema)
        _ExcessGapAcceptingPenalty = New DoubleField(Me, itemToClone._ExcessGapAcceptingPenalty.Schema)

        _RelativeStartDisplacement = New IntNode(Me, itemToClone._RelativeStartDisplacement.Schema)
        _RelativeEndDisplacement = New IntNode(Me, itemToClone._RelativeEndDisplacement.Schema)

        _Advanced = New FeederPathSegmentModellingAdvanced(Me, itemToClone._Advanced)

        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub

    ''' <summary>
    ''' Backed by _IsDisposed, which only Dispose(Boolean) sets; the property has no setter.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed

    ''' <summary>
    ''' Only Dispose() in this class calls this, always passing True. On a repeat call the guard
    ''' skips every child disposal, so no child is disposed twice.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me._IsDisposed Then
            If disposing Then
                ' Insert code to free managed resources.

                _TrafficModel.Dispose()
                ' Setting a WithEvents field to Nothing also removes OnItemDataChanged from that
                ' child's event, so the disposed child can no longer reach this object's
                ' DataChangedEvent.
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

                ' The parent link is dropped last. After this, Parent, IHierarchyNode_Parent and
                ' every child property return Nothing.
                _Parent = Nothing
            End If
        End If
        ' Set outside both checks, so a call with disposing False also marks the object disposed
        ' even though it releases nothing.
        _IsDisposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Follows the standard dispose pattern by telling the garbage collector not to run a
        ' finalizer for this object.
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns a new instance under parentIn that holds this instance's values in freshly created
    ''' children. The result shares no child objects with this instance. parentIn must be a FeederPathSegment,
    ''' otherwise CType throws an InvalidCastException.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        ' The clone constructor only shapes the new children from this instance's schemas. The
        ' AddChild call that follows carries the values across, and it depends on the children
        ' this constructor has just created.
        Dim NewModellingIn As New ModellingSettings(CType(parentIn, FeederPathSegment), Me)

        NewModellingIn.AddChild(Me)

        Return NewModellingIn
    End Function

    ''' <summary>
    ''' This adds nothing new: it overwrites each child of this instance with the value of the
    ''' matching child in existingItemIn. existingItemIn must be a ModellingSettings or CType throws
    ''' an InvalidCastException. Neither instance may be disposed, because their child fields would
    ''' then be Nothing.
    ''' </summary>
    Public Sub AddChild(ByVal existingItemIn As IHierarchyNode) Implements IHierarchyNode.AddChild
        Dim ExistingModellingIn As ModellingSettings = CType(existingItemIn, ModellingSettings)

        ' Values flow from existingItemIn into this instance, never the other way; CopyFrom is
        ' used for every single-value child.
        _TrafficModel.CopyFrom(ExistingModellingIn._TrafficModel)
        _TrafficModelActive.CopyFrom(ExistingModellingIn._TrafficModelActive)
        _StopWeighting.CopyFrom(ExistingModellingIn._StopWeighting)
        _DelayWeighting.CopyFrom(ExistingModellingIn._DelayWeighting)
        _AssignmentDelayWeighting.CopyFrom(ExistingModellingIn._AssignmentDelayWeighting)

        _ExcludeFromResultsCalculation.CopyFrom(ExistingModellingIn._ExcludeFromResultsCalculation)
        _MaxQueueStorage.CopyFrom(ExistingModellingIn._MaxQueueStorage)
        _HasQueueLimit.CopyFrom(ExistingModellingIn._HasQueueLimit)
        _QueueLimit.CopyFrom(ExistingModellingIn._QueueLimit)
        _ExcessQueuePenalty.CopyFrom(ExistingModellingIn._ExcessQueuePenalty)
        _HasDegreeOfSaturationLimit.CopyFrom(ExistingModellingIn._HasDegreeOfSaturationLimit)
        _DegreeOfSaturationLimit.CopyFrom(ExistingModellingIn._DegreeOfSaturationLimit)
        _ExcessDegreeOfSaturationPenalty.CopyFrom(ExistingModellingIn._ExcessDegreeOfSaturationPenalty)
        _LowDegreeOfSaturationPenalty.CopyFrom(ExistingModellingIn._LowDegreeOfSaturationPenalty)
        _HasPedGapAcceptingPenalty.CopyFrom(ExistingModellingIn._HasPedGapAcceptingPenalty)
        _GapAcceptingLimit.CopyFrom(ExistingModellingIn._GapAcceptingLimit)
        _ExcessGapAcceptingPenalty.CopyFrom(ExistingModellingIn._ExcessGapAcceptingPenalty)

        _RelativeStartDisplacement.CopyFrom(ExistingModellingIn._RelativeStartDisplacement)
        _RelativeEndDisplacement.CopyFrom(ExistingModellingIn._RelativeEndDisplacement)

        ' The two composite children are merged recursively through their own AddChild rather than
        ' CopyFrom.
        _Advanced.AddChild(ExistingModellingIn._Advanced)

        _AnalysisSetDataGroup.AddChild(ExistingModellingIn._AnalysisSetDataGroup)

    End Sub

    ''' <summary>
    ''' Despite its name, this reads. Each child is loaded from the first child element of nodeIn
    ''' that has its name. A missing element leaves that child's current value, such as a default
    ''' set by the constructor, untouched. Value children use LoadFromXml, the BoolDataItem children
    ''' and AnalysisSetDataGroup use ReadXml, and Advanced is handed its own element through its
    ''' WriteXml.
    ''' </summary>
    Public Sub WriteXml(ByVal nodeIn As XmlNode) Implements IModelObject.WriteXml
        Dim SubNode As XmlNode
        ' The name is a relative XPath, so only direct child elements of nodeIn match; a
        ' TrafficModel element nested deeper is ignored.
        SubNode = nodeIn.SelectSingleNode("TrafficModel")
        If Not SubNode Is Nothing Then
            _TrafficModel.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("TrafficModelActive")
        If Not SubNode Is Nothing Then
            _TrafficModelActive.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("StopWeighting")
        If Not SubNode Is Nothing Then
            _StopWeighting.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("DelayWeighting")
        If Not SubNode Is Nothing Then
            _DelayWeighting.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("AssignmentDelayWeighting")
        If Not SubNode Is Nothing Then
            _AssignmentDelayWeighting.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("ExcludeFromResultsCalculation")
        If Not SubNode Is Nothing Then
            _ExcludeFromResultsCalculation.ReadXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("MaxQueueStorage")
        If Not SubNode Is Nothing Then
            _MaxQueueStorage.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("HasQueueLimit")
        If Not SubNode Is Nothing Then
            _HasQueueLimit.ReadXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("QueueLimit")
        If Not SubNode Is Nothing Then
            _QueueLimit.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("ExcessQueuePenalty")
        If Not SubNode Is Nothing Then
            _ExcessQueuePenalty.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("HasDegreeOfSaturationLimit")
        If Not SubNode Is Nothing Then
            _HasDegreeOfSaturationLimit.ReadXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("DegreeOfSaturationLimit")
        If Not SubNode Is Nothing Then
            _DegreeOfSaturationLimit.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("ExcessDegreeOfSaturationPenalty")
        If Not SubNode Is Nothing Then
            _ExcessDegreeOfSaturationPenalty.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("LowDegreeOfSaturationPenalty")
        If Not SubNode Is Nothing Then
            _LowDegreeOfSaturationPenalty.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("HasPedGapAcceptingPenalty")
        If Not SubNode Is Nothing Then
            _HasPedGapAcceptingPenalty.ReadXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("GapAcceptingLimit")
        If Not SubNode Is Nothing Then
            _GapAcceptingLimit.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("ExcessGapAcceptingPenalty")
        If Not SubNode Is Nothing Then
            _ExcessGapAcceptingPenalty.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("RelativeStartDisplacement")
        If Not SubNode Is Nothing Then
            _RelativeStartDisplacement.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("RelativeEndDisplacement")
        If Not SubNode Is Nothing Then
            _RelativeEndDisplacement.LoadFromXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("Advanced")
        If Not SubNode Is Nothing Then
            _Advanced.WriteXml(SubNode)
        End If

        SubNode = nodeIn.SelectSingleNode("AnalysisSetDataGroup")
        If Not SubNode Is Nothing Then
            _AnalysisSetDataGroup.ReadXml(SubNode)
        End If

    End Sub

    ''' <summary>
    ''' Emits nothing at all when the permission check fails, not even an empty Modelling element.
    ''' Otherwise the opening and closing tags each end with a line break, while every child element
    ''' is written with Write, so all the children end up on one line between them.
    ''' </summary>
    Public Sub WriteText(ByVal textWriterIn As StreamWriter) Implements IModelObject.WriteText
        If PermittedTrafficChecker.IsSchemaPermitted(Me, Schema) Then

            Dim TextDataOut As String
            textWriterIn.WriteLine("<Modelling>")

            ' An empty result becomes a self-closing tag. For example, if SaveToXml returns an
            ' empty string this writes <TrafficModel/>, and if it returns 3 it writes
            ' <TrafficModel>3</TrafficModel>. The same pattern repeats for each child below.
            TextDataOut = _TrafficModel.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<TrafficModel/>")
            Else
                textWriterIn.Write("<TrafficModel>" & TextDataOut & "</TrafficModel>")
            End If

            TextDataOut = _TrafficModelActive.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<TrafficModelActive/>")
            Else
                textWriterIn.Write("<TrafficModelActive>" & TextDataOut & "</TrafficModelActive>")
            End If

            TextDataOut = _StopWeighting.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<StopWeighting/>")
            Else
                textWriterIn.Write("<StopWeighting>" & TextDataOut & "</StopWeighting>")
            End If

            TextDataOut = _DelayWeighting.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<DelayWeighting/>")
            Else
                textWriterIn.Write("<DelayWeighting>" & TextDataOut & "</DelayWeighting>")
            End If

            TextDataOut = _AssignmentDelayWeighting.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<AssignmentDelayWeighting/>")
            Else
                textWriterIn.Write("<AssignmentDelayWeighting>" & TextDataOut & "</AssignmentDelayWeighting>")
            End If

            ' The call that produces the text depends on the child type. BoolDataItem children use
            ' WriteXml; ScalarNode, DoubleField and FlowPcuNode children use ToXmlValue; IntNode,
            ' TrafficModelSetting and MetaEnumerationLinkTrafficModelActive use SaveToXml. A child
            ' whose type changes needs its call here changed to match.
            TextDataOut = _ExcludeFromResultsCalculation.WriteXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<ExcludeFromResultsCalculation/>")
            Else
                textWriterIn.Write("<ExcludeFromResultsCalculation>" & TextDataOut & "</ExcludeFromResultsCalculation>")
            End If

            TextDataOut = _MaxQueueStorage.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<MaxQueueStorage/>")
            Else
                textWriterIn.Write("<MaxQueueStorage>" & TextDataOut & "</MaxQueueStorage>")
            End If

            TextDataOut = _HasQueueLimit.WriteXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<HasQueueLimit/>")
            Else
                textWriterIn.Write("<HasQueueLimit>" & TextDataOut & "</HasQueueLimit>")
            End If

            TextDataOut = _QueueLimit.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<QueueLimit/>")
            Else
                textWriterIn.Write("<QueueLimit>" & TextDataOut & "</QueueLimit>")
            End If

            TextDataOut = _ExcessQueuePenalty.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<ExcessQueuePenalty/>")
            Else
                textWriterIn.Write("<ExcessQueuePenalty>" & TextDataOut & "</ExcessQueuePenalty>")
            End If

            TextDataOut = _HasDegreeOfSaturationLimit.WriteXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<HasDegreeOfSaturationLimit/>")
            Else
                textWriterIn.Write("<HasDegreeOfSaturationLimit>" & TextDataOut & "</HasDegreeOfSaturationLimit>")
            End If

            TextDataOut = _DegreeOfSaturationLimit.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<DegreeOfSaturationLimit/>")
            Else
                textWriterIn.Write("<DegreeOfSaturationLimit>" & TextDataOut & "</DegreeOfSaturationLimit>")
            End If

            TextDataOut = _ExcessDegreeOfSaturationPenalty.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<ExcessDegreeOfSaturationPenalty/>")
            Else
                textWriterIn.Write("<ExcessDegreeOfSaturationPenalty>" & TextDataOut & "</ExcessDegreeOfSaturationPenalty>")
            End If

            TextDataOut = _LowDegreeOfSaturationPenalty.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<LowDegreeOfSaturationPenalty/>")
            Else
                textWriterIn.Write("<LowDegreeOfSaturationPenalty>" & TextDataOut & "</LowDegreeOfSaturationPenalty>")
            End If

            TextDataOut = _HasPedGapAcceptingPenalty.WriteXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<HasPedGapAcceptingPenalty/>")
            Else
                textWriterIn.Write("<HasPedGapAcceptingPenalty>" & TextDataOut & "</HasPedGapAcceptingPenalty>")
            End If

            TextDataOut = _GapAcceptingLimit.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<GapAcceptingLimit/>")
            Else
                textWriterIn.Write("<GapAcceptingLimit>" & TextDataOut & "</GapAcceptingLimit>")
            End If

            TextDataOut = _ExcessGapAcceptingPenalty.ToXmlValue()
            If TextDataOut = "" Then
                textWriterIn.Write("<ExcessGapAcceptingPenalty/>")
            Else
                textWriterIn.Write("<ExcessGapAcceptingPenalty>" & TextDataOut & "</ExcessGapAcceptingPenalty>")
            End If

            TextDataOut = _RelativeStartDisplacement.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<RelativeStartDisplacement/>")
            Else
                textWriterIn.Write("<RelativeStartDisplacement>" & TextDataOut & "</RelativeStartDisplacement>")
            End If

            TextDataOut = _RelativeEndDisplacement.SaveToXml()
            If TextDataOut = "" Then
                textWriterIn.Write("<RelativeEndDisplacement/>")
            Else
                textWriterIn.Write("<RelativeEndDisplacement>" & TextDataOut & "</RelativeEndDisplacement>")
            End If

            ' Advanced writes directly to the same writer, and no wrapper element is added here.
            ' WriteXml reads it back only from an element named Advanced, so its output has to use
            ' that name.
            _Advanced.WriteText(textWriterIn)

            ' GetXmlText is used only for this child.
            TextDataOut = _AnalysisSetDataGroup.GetXmlText()
            If TextDataOut = "" Then
                textWriterIn.Write("<AnalysisSetDataGroup/>")
            Else
                textWriterIn.Write("<AnalysisSetDataGroup>" & TextDataOut & "</AnalysisSetDataGroup>")
            End If

            ' WriteLine here closes the element and also ends the single line that holds all the
            ' children.
            textWriterIn.WriteLine("</Modelling>")
        End If

    End Sub

    ''' <summary>
    ''' A single handler for every child's DataChangedEvent. It passes the child's sender and
    ''' arguments on unchanged, so listeners see the child that changed as the sender, not this
    ''' object.
    ''' </summary>
    Private Sub OnItemDataChanged(ByVal senderIn As IHierarchyNode, ByVal eIn As IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _TrafficModelActive.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AssignmentDelayWeighting.DataChangedEvent, _ExcludeFromResultsCalculation.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _HasQueueLimit.DataChangedEvent, _QueueLimit.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _HasDegreeOfSaturationLimit.DataChangedEvent, _DegreeOfSaturationLimit.DataChangedEvent, _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _LowDegreeOfSaturationPenalty.DataChangedEvent, _HasPedGapAcceptingPenalty.DataChangedEvent, _GapAcceptingLimit.DataChangedEvent, _ExcessGapAcceptingPenalty.DataChangedEvent, _RelativeStartDisplacement.DataChangedEvent, _RelativeEndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(senderIn, eIn)
    End Sub

End Class

End Namespace
