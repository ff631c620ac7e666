' Holds one Side's modelling settings as a set of child data nodes, and copies, loads, saves,
' disposes and change-notifies them as one group. The constructors build every child with Me as
' its parent. The normal constructors create each child by element name and can then initialise
' it; the clone constructor uses a source instance's schemas, and Merge fills that copy through
' AddChild. WriteXml reads values from a Modelling XML node by element name, and WriteText writes
' the same elements as text when PermittedTrafficChecker allows this schema. Every child is
' WithEvents, so RaiseDataChangedEvent forwards its DataChangedEvent as this object's own event.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData

''' <summary>
''' Acts as the ILinkTraffic view of a side. Code that works through that interface reaches the same
''' child node objects as the public properties. The class stores no plain values of its own, only
''' node objects that hold them.
''' </summary>
Public Class SideModelling
    Implements IDisposable, IModelObject, ILinkTraffic

    ''' <summary>
    ''' Raised whenever any child raises its own DataChangedEvent. The sender is the child that
    ''' raised it, not this object; see RaiseDataChangedEvent.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared by Dispose, which is why it is not ReadOnly.
    ''' </summary>
    Private _Parent As Side
    ''' <summary>
    ''' The normal constructors take this from the parent's Modelling schema child, but the clone
    ''' constructor shares the source's schema. WriteText checks it before writing anything.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement

    Public ReadOnly Property Parent As Side
        Get
            Return _Parent
        End Get
    End Property
    ''' <summary>
    ''' Explicit interface member that returns the same Side, typed as IModelObject.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return _Parent
        End Get
    End Property
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
        Get
            Return _Schema
        End Get
    End Property


    ''' <summary>
    ''' Each child node is WithEvents, so the Handles clause on RaiseDataChangedEvent hooks it when
    ''' it is assigned and unhooks it when Dispose sets it to Nothing. The Has flags, limits and
    ''' penalties are stored as separate nodes; nothing in this class ties a flag to its limit or
    ''' penalty.
    ''' </summary>
    Private WithEvents _TrafficModel As TrafficModelSetting
    Private WithEvents _TrafficModelActive As MetaEnumerationLinkTrafficModelActive
    Private WithEvents _StopWeighting As IntNode
    Private WithEvents _DelayWeighting As IntNode
    Private WithEvents _AssignmentDelayWeighting As IntNode
    Private WithEvents _ExcludeFromResultsCalculation As BoolDataItem
    Private WithEvents _MaxQueueStorage As ScalarNode
    Private WithEvents _HasQueueLimit As BoolDataItem
    Private WithEvents _QueueLimit As ScalarNode
    Private WithEvents _ExcessQueuePenalty As DoubleField
    Private WithEvents _HasDegreeOfSaturationLimit As BoolDataItem
    Private WithEvents _DegreeOfSaturationLimit As IntNode
    Private WithEvents _ExcessDegreeOfSaturationPenalty As DoubleField
    Private WithEvents _LowDegreeOfSaturationPenalty As DoubleField
    Private WithEvents _HasPedGapAcceptingPenalty As BoolDataItem
    Private WithEvents _GapAcceptingLimit As FlowPcuNode
    Private WithEvents _ExcessGapAcceptingPenalty As DoubleField
    Private WithEvents _RelativeStartDisplacement As IntNode
    Private WithEvents _RelativeEndDisplacement As IntNode
    ''' <summary>
    ''' A nested group with its own constructors, AddChild, WriteXml, WriteText and Dispose. This
    ''' class calls those members rather than treating it as a single value.
    ''' </summary>
    Private WithEvents _Advanced As SideModellingAdvanced
    ''' <summary>
    ''' Not initialised in the constructor's default list. It is merged through its own AddChild and
    ''' serialised with ReadXml and GetXmlText, not with the CopyFrom, LoadFromXml and SaveToXml
    ''' that most fields use.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem


    ''' <summary>
    ''' Each property returns the live child node, not a copy of its value, so changes made on the
    ''' returned node are changes to this model.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property TrafficModel As TrafficModelSetting Implements ILinkTraffic.TrafficModel
        Get
            Return _TrafficModel
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property TrafficModelActive As MetaEnumerationLinkTrafficModelActive Implements ILinkTraffic.TrafficModelActive
        Get
            Return _TrafficModelActive
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property StopWeighting As IntNode Implements ILinkTraffic.StopWeighting
        Get
            Return _StopWeighting
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property DelayWeighting As IntNode Implements ILinkTraffic.DelayWeighting
        Get
            Return _DelayWeighting
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property AssignmentDelayWeighting As IntNode Implements ILinkTraffic.AssignmentDelayWeighting
        Get
            Return _AssignmentDelayWeighting
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property ExcludeFromResultsCalculation As BoolDataItem Implements ILinkTraffic.ExcludeFromResultsCalculation
        Get
            Return _ExcludeFromResultsCalculation
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property MaxQueueStorage As ScalarNode Implements ILinkTraffic.MaxQueueStorage
        Get
            Return _MaxQueueStorage
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property HasQueueLimit As BoolDataItem Implements ILinkTraffic.HasQueueLimit
        Get
            Return _HasQueueLimit
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property QueueLimit As ScalarNode Implements ILinkTraffic.QueueLimit
        Get
            Return _QueueLimit
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property ExcessQueuePenalty As DoubleField Implements ILinkTraffic.ExcessQueuePenalty
        Get
            Return _ExcessQueuePenalty
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property HasDegreeOfSaturationLimit As BoolDataItem Implements ILinkTraffic.HasDegreeOfSaturationLimit
        Get
            Return _HasDegreeOfSaturationLimit
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property DegreeOfSaturationLimit As IntNode Implements ILinkTraffic.DegreeOfSaturationLimit
        Get
            Return _DegreeOfSaturationLimit
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property ExcessDegreeOfSaturationPenalty As DoubleField Implements ILinkTraffic.ExcessDegreeOfSaturationPenalty
        Get
            Return _ExcessDegreeOfSaturationPenalty
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property LowDegreeOfSaturationPenalty As DoubleField Implements ILinkTraffic.LowDegreeOfSaturationPenalty
        Get
            Return _LowDegreeOfSaturationPenalty
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property HasPedGapAcceptingPenalty As BoolDataItem Implements ILinkTraffic.HasPedGapAcceptingPenalty
        Get
            Return _HasPedGapAcceptingPenalty
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property GapAcceptingLimit As FlowPcuNode Implements ILinkTraffic.GapAcceptingLimit
        Get
            Return _GapAcceptingLimit
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property ExcessGapAcceptingPenalty As DoubleField Implements ILinkTraffic.ExcessGapAcceptingPenalty
        Get
            Return _ExcessGapAcceptingPenalty
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property RelativeStartDisplacement As IntNode Implements ILinkTraffic.RelativeStartDisplacement
        Get
            Return _RelativeStartDisplacement
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property RelativeEndDisplacement As IntNode Implements ILinkTraffic.RelativeEndDisplacement
        Get
            Return _RelativeEndDisplacement
        End Get
    End Property
    ''' <summary>
    ''' Explicit ILinkTraffic member that returns the same _Advanced object as the public Advanced
    ''' property, typed as IAdvancedOptions for interface callers.
    ''' </summary>
    Private ReadOnly Property ILinkTraffic_Advanced As IAdvancedOptions Implements ILinkTraffic.Advanced
        Get
            Return _Advanced
        End Get
    End Property
    ''' <summary>
    ''' Gives access to the concrete type and has no Implements clause; interface callers reach the
    ''' same object through ILinkTraffic_Advanced.
    ''' </summary>
    <CollectionItem(True, False)> _
    Public ReadOnly Property Advanced As SideModellingAdvanced
        Get
            Return _Advanced
        End Get
    End Property
    <CollectionItem(True, False)> _
    Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements ILinkTraffic.AnalysisSetDataGroup
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property


#Region "Constructors"


    ''' <summary>
    ''' Same as passing SetDefaults True, so every field in the default list gets its initial value.
    ''' </summary>
    Public Sub New(parentIn As Side)
        Me.New(parentIn, True)
    End Sub
    ''' <summary>
    ''' Reads parentIn.Schema straight away, so parentIn must not be Nothing. Each child is then
    ''' created by element name with Me as its parent. Fields are created in the same order that
    ''' WriteText writes them.
    ''' </summary>
    Public Sub New(parentIn As Side, SetDefaults As Boolean)

        _Parent = parentIn
        ' Modelling is also the element name WriteText writes around this group, so the schema
        ' node and the text output stay paired.
        _Schema = _Parent.Schema.Children("Modelling")

        ' Each string here is the element name that WriteXml looks up and WriteText writes for
        ' that field. Renaming one without the others breaks the save and load round trip.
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
        ' The advanced group receives the flag itself and applies its own defaults. Neither it nor
        ' AnalysisSetDataGroup is in the InitializeFieldValue list below.
        _Advanced = New SideModellingAdvanced(Me, SetDefaults)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")

        ' With False, the listed fields keep the state their constructors give them, and callers
        ' must fill them, for example through WriteXml or AddChild. _Advanced has already received
        ' the same flag above.
        If SetDefaults = True Then
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficModel)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficModelActive)

            DataModelUtilities.UtilDataModel.InitializeFieldValue(_StopWeighting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DelayWeighting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_AssignmentDelayWeighting)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcludeFromResultsCalculation)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_MaxQueueStorage)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasQueueLimit)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_QueueLimit)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessQueuePenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasDegreeOfSaturationLimit)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_DegreeOfSaturationLimit)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessDegreeOfSaturationPenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_LowDegreeOfSaturationPenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasPedGapAcceptingPenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_GapAcceptingLimit)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_ExcessGapAcceptingPenalty)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeStartDisplacement)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(_RelativeEndDisplacement)
        End If

    End Sub


    ''' <summary>
    ''' Builds the same set of new children from the source's schemas rather than by name, and
    ''' reuses the source's schema for this object instead of the new parent's. No values are copied
    ''' and no defaults are applied here. Merge follows this constructor with AddChild to copy the
    ''' values.
    ''' </summary>
    Public Sub New(parentIn As Side, itemToClone As SideModelling)

        _Parent = parentIn
        ' Taking the schema from itemToClone means parentIn's schema is never read here, unlike
        ' the other constructor.
        _Schema = itemToClone.Schema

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
        ' The advanced group receives the whole source object, not just its schema, and builds its
        ' own copy from it.
        _Advanced = New SideModellingAdvanced(Me, itemToClone._Advanced)
        _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)

    End Sub


#End Region 'Constructors


    ''' <summary>
    ''' Set by the first Dispose call and never cleared, so later calls skip the release block.
    ''' </summary>
    Private m_IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return m_IsDisposed
        End Get
    End Property


    ''' <summary>
    ''' Disposes each child, then sets its WithEvents field to Nothing, which also removes the event
    ''' handler. Afterwards every child field and the parent are Nothing, so any later call that
    ''' touches them throws NullReferenceException. The flag is set even when disposing is False, in
    ''' which case nothing is released.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_IsDisposed Then
            If disposing Then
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

                ' Clears the back reference to the Side, so Parent returns Nothing from now on.
                _Parent = Nothing

            End If
        End If
        m_IsDisposed = True
    End Sub


    ''' <summary>
    ''' Standard disposal pattern: releases the managed children, then tells the garbage collector
    ''' that no finaliser run is needed for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Builds a copy under parentIn in two steps. The clone constructor creates fresh child nodes
    ''' with matching schemas, then AddChild copies this instance's values into them. The copy
    ''' shares no child node objects with this instance. parentIn must be a Side, or DirectCast
    ''' throws InvalidCastException.
    ''' </summary>
    Public Function Merge(parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
        Dim objectCloneOut As SideModelling
        objectCloneOut = New SideModelling(DirectCast(parentIn, Side), Me)
        objectCloneOut.AddChild(Me)
        Return objectCloneOut
    End Function
    ''' <summary>
    ''' Copies values into this instance's existing children instead of attaching a new node. Each
    ''' field takes the value of the same field in dataIn through CopyFrom, and the two group items
    ''' recurse through their own AddChild. dataIn must be a SideModelling, or DirectCast throws
    ''' InvalidCastException.
    ''' </summary>
    Public Sub AddChild(dataIn As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim itemData As SideModelling = DirectCast(dataIn, SideModelling)

        _TrafficModel.CopyFrom(itemData._TrafficModel)
        _TrafficModelActive.CopyFrom(itemData._TrafficModelActive)
        _StopWeighting.CopyFrom(itemData._StopWeighting)
        _DelayWeighting.CopyFrom(itemData._DelayWeighting)
        _AssignmentDelayWeighting.CopyFrom(itemData._AssignmentDelayWeighting)
        _ExcludeFromResultsCalculation.CopyFrom(itemData._ExcludeFromResultsCalculation)
        _MaxQueueStorage.CopyFrom(itemData._MaxQueueStorage)
        _HasQueueLimit.CopyFrom(itemData._HasQueueLimit)
        _QueueLimit.CopyFrom(itemData._QueueLimit)
        _ExcessQueuePenalty.CopyFrom(itemData._ExcessQueuePenalty)
        _HasDegreeOfSaturationLimit.CopyFrom(itemData._HasDegreeOfSaturationLimit)
        _DegreeOfSaturationLimit.CopyFrom(itemData._DegreeOfSaturationLimit)
        _ExcessDegreeOfSaturationPenalty.CopyFrom(itemData._ExcessDegreeOfSaturationPenalty)
        _LowDegreeOfSaturationPenalty.CopyFrom(itemData._LowDegreeOfSaturationPenalty)
        _HasPedGapAcceptingPenalty.CopyFrom(itemData._HasPedGapAcceptingPenalty)
        _GapAcceptingLimit.CopyFrom(itemData._GapAcceptingLimit)
        _ExcessGapAcceptingPenalty.CopyFrom(itemData._ExcessGapAcceptingPenalty)
        _RelativeStartDisplacement.CopyFrom(itemData._RelativeStartDisplacement)
        _RelativeEndDisplacement.CopyFrom(itemData._RelativeEndDisplacement)
        _Advanced.AddChild(itemData._Advanced)
        _AnalysisSetDataGroup.AddChild(itemData._AnalysisSetDataGroup)

    End Sub


    ''' <summary>
    ''' Reads values into the existing children from the child elements of xmlIn, found by name with
    ''' SelectSingleNode, so element order does not matter. A missing element leaves that child's
    ''' current value in place, whether a default or a copied one. If a name appears twice, only the
    ''' first match is read.
    ''' </summary>
    Public Sub WriteXml(xmlIn As XmlNode) Implements IModelObject.WriteXml

        Dim childNode As XmlNode

        ' The read call depends on the node type: LoadFromXml for the integer, scalar, double,
        ' flow and enumeration nodes, and ReadXml for the Boolean and simple items.
        childNode = xmlIn.SelectSingleNode("TrafficModel")
        If childNode IsNot Nothing Then
            _TrafficModel.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("TrafficModelActive")
        If childNode IsNot Nothing Then
            _TrafficModelActive.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("StopWeighting")
        If childNode IsNot Nothing Then
            _StopWeighting.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("DelayWeighting")
        If childNode IsNot Nothing Then
            _DelayWeighting.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("AssignmentDelayWeighting")
        If childNode IsNot Nothing Then
            _AssignmentDelayWeighting.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("ExcludeFromResultsCalculation")
        If childNode IsNot Nothing Then
            _ExcludeFromResultsCalculation.ReadXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("MaxQueueStorage")
        If childNode IsNot Nothing Then
            _MaxQueueStorage.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("HasQueueLimit")
        If childNode IsNot Nothing Then
            _HasQueueLimit.ReadXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("QueueLimit")
        If childNode IsNot Nothing Then
            _QueueLimit.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("ExcessQueuePenalty")
        If childNode IsNot Nothing Then
            _ExcessQueuePenalty.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("HasDegreeOfSaturationLimit")
        If childNode IsNot Nothing Then
            _HasDegreeOfSaturationLimit.ReadXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("DegreeOfSaturationLimit")
        If childNode IsNot Nothing Then
            _DegreeOfSaturationLimit.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("ExcessDegreeOfSaturationPenalty")
        If childNode IsNot Nothing Then
            _ExcessDegreeOfSaturationPenalty.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("LowDegreeOfSaturationPenalty")
        If childNode IsNot Nothing Then
            _LowDegreeOfSaturationPenalty.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("HasPedGapAcceptingPenalty")
        If childNode IsNot Nothing Then
            _HasPedGapAcceptingPenalty.ReadXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("GapAcceptingLimit")
        If childNode IsNot Nothing Then
            _GapAcceptingLimit.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("ExcessGapAcceptingPenalty")
        If childNode IsNot Nothing Then
            _ExcessGapAcceptingPenalty.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("RelativeStartDisplacement")
        If childNode IsNot Nothing Then
            _RelativeStartDisplacement.LoadFromXml(childNode)
        End If
        childNode = xmlIn.SelectSingleNode("RelativeEndDisplacement")
        If childNode IsNot Nothing Then
            _RelativeEndDisplacement.LoadFromXml(childNode)
        End If

        ' Advanced receives its own element and loads it through its WriteXml, the same method
        ' that reads the rest of this group.
        childNode = xmlIn.SelectSingleNode("Advanced")
        If childNode IsNot Nothing Then
            _Advanced.WriteXml(childNode)
        End If

        childNode = xmlIn.SelectSingleNode("AnalysisSetDataGroup")
        If childNode IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(childNode)
        End If

    End Sub


    ''' <summary>
    ''' Writes this group as XML text, but only when PermittedTrafficChecker allows this schema for
    ''' this object. Otherwise nothing is written, not even an empty Modelling element. Each field
    ''' becomes one element named as in WriteXml, so WriteXml can read the output back. An empty
    ''' value gives a self-closing element: an empty string writes &lt;StopWeighting/&gt;, while a
    ''' value string of 3 writes &lt;StopWeighting&gt;3&lt;/StopWeighting&gt;.
    ''' </summary>
    Public Sub WriteText(fileIn As StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then

            Dim dataString As String

            ' Only this opening tag and the closing tag end with a line break; the field elements
            ' are written back to back between them.
            fileIn.WriteLine("<Modelling>")

            dataString = _TrafficModel.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<TrafficModel/>")
            Else
                fileIn.Write("<TrafficModel>" & dataString & "</TrafficModel>")
            End If
            dataString = _TrafficModelActive.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<TrafficModelActive/>")
            Else
                fileIn.Write("<TrafficModelActive>" & dataString & "</TrafficModelActive>")
            End If


            dataString = _StopWeighting.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<StopWeighting/>")
            Else
                fileIn.Write("<StopWeighting>" & dataString & "</StopWeighting>")
            End If
            dataString = _DelayWeighting.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<DelayWeighting/>")
            Else
                fileIn.Write("<DelayWeighting>" & dataString & "</DelayWeighting>")
            End If
            dataString = _AssignmentDelayWeighting.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<AssignmentDelayWeighting/>")
            Else
                fileIn.Write("<AssignmentDelayWeighting>" & dataString & "</AssignmentDelayWeighting>")
            End If
            ' Boolean items produce their text through WriteXml(), which returns a string, unlike
            ' the SaveToXml used for the integer nodes above.
            dataString = _ExcludeFromResultsCalculation.WriteXml()
            If dataString = "" Then
                fileIn.Write("<ExcludeFromResultsCalculation/>")
            Else
                fileIn.Write("<ExcludeFromResultsCalculation>" & dataString & "</ExcludeFromResultsCalculation>")
            End If
            ' Scalar, double and flow nodes use ToXmlValue. A new field must use the call that
            ' matches its node type, both here and in WriteXml.
            dataString = _MaxQueueStorage.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<MaxQueueStorage/>")
            Else
                fileIn.Write("<MaxQueueStorage>" & dataString & "</MaxQueueStorage>")
            End If
            dataString = _HasQueueLimit.WriteXml()
            If dataString = "" Then
                fileIn.Write("<HasQueueLimit/>")
            Else
                fileIn.Write("<HasQueueLimit>" & dataString & "</HasQueueLimit>")
            End If
            dataString = _QueueLimit.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<QueueLimit/>")
            Else
                fileIn.Write("<QueueLimit>" & dataString & "</QueueLimit>")
            End If
            dataString = _ExcessQueuePenalty.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<ExcessQueuePenalty/>")
            Else
                fileIn.Write("<ExcessQueuePenalty>" & dataString & "</ExcessQueuePenalty>")
            End If
            dataString = _HasDegreeOfSaturationLimit.WriteXml()
            If dataString = "" Then
                fileIn.Write("<HasDegreeOfSaturationLimit/>")
            Else
                fileIn.Write("<HasDegreeOfSaturationLimit>" & dataString & "</HasDegreeOfSaturationLimit>")
            End If
            dataString = _DegreeOfSaturationLimit.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<DegreeOfSaturationLimit/>")
            Else
                fileIn.Write("<DegreeOfSaturationLimit>" & dataString & "</DegreeOfSaturationLimit>")
            End If
            dataString = _ExcessDegreeOfSaturationPenalty.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<ExcessDegreeOfSaturationPenalty/>")
            Else
                fileIn.Write("<ExcessDegreeOfSaturationPenalty>" & dataString & "</ExcessDegreeOfSaturationPenalty>")
            End If
            dataString = _LowDegreeOfSaturationPenalty.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<LowDegreeOfSaturationPenalty/>")
            Else
                fileIn.Write("<LowDegreeOfSaturationPenalty>" & dataString & "</LowDegreeOfSaturationPenalty>")
            End If
            dataString = _HasPedGapAcceptingPenalty.WriteXml()
            If dataString = "" Then
                fileIn.Write("<HasPedGapAcceptingPenalty/>")
            Else
                fileIn.Write("<HasPedGapAcceptingPenalty>" & dataString & "</HasPedGapAcceptingPenalty>")
            End If
            dataString = _GapAcceptingLimit.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<GapAcceptingLimit/>")
            Else
                fileIn.Write("<GapAcceptingLimit>" & dataString & "</GapAcceptingLimit>")
            End If
            dataString = _ExcessGapAcceptingPenalty.ToXmlValue()
            If dataString = "" Then
                fileIn.Write("<ExcessGapAcceptingPenalty/>")
            Else
                fileIn.Write("<ExcessGapAcceptingPenalty>" & dataString & "</ExcessGapAcceptingPenalty>")
            End If
            dataString = _RelativeStartDisplacement.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<RelativeStartDisplacement/>")
            Else
                fileIn.Write("<RelativeStartDisplacement>" & dataString & "</RelativeStartDisplacement>")
            End If
            dataString = _RelativeEndDisplacement.SaveToXml()
            If dataString = "" Then
                fileIn.Write("<RelativeEndDisplacement/>")
            Else
                fileIn.Write("<RelativeEndDisplacement>" & dataString & "</RelativeEndDisplacement>")
            End If

            ' The advanced group writes its own element, so no wrapper tag or empty-value check is
            ' applied here.
            _Advanced.WriteText(fileIn)

            ' GetXmlText supplies the simple data item's text, and the same empty-value rule
            ' applies as for the other fields.
            dataString = _AnalysisSetDataGroup.GetXmlText()
            If dataString = "" Then
                fileIn.Write("<AnalysisSetDataGroup/>")
            Else
                fileIn.Write("<AnalysisSetDataGroup>" & dataString & "</AnalysisSetDataGroup>")
            End If

            ' Closes the element opened above; it is reached only when the permission check
            ' passed, so the tags always come in pairs.
            fileIn.WriteLine("</Modelling>")

        End If

    End Sub
    ''' <summary>
    ''' Re-raises every child's DataChangedEvent unchanged, so listeners on this object receive the
    ''' original child as sender, with its own arguments. The Handles clause is bound to the
    ''' WithEvents fields. A child replaced or set to Nothing stops being forwarded, and a new field
    ''' must be added to this list before its changes are forwarded.
    ''' </summary>
    Private Sub RaiseDataChangedEvent(sender As IHierarchyNode, e As IDataChangeArgs) Handles _TrafficModel.DataChangedEvent, _TrafficModelActive.DataChangedEvent, _StopWeighting.DataChangedEvent, _DelayWeighting.DataChangedEvent, _AssignmentDelayWeighting.DataChangedEvent, _ExcludeFromResultsCalculation.DataChangedEvent, _MaxQueueStorage.DataChangedEvent, _HasQueueLimit.DataChangedEvent, _QueueLimit.DataChangedEvent, _ExcessQueuePenalty.DataChangedEvent, _HasDegreeOfSaturationLimit.DataChangedEvent, _DegreeOfSaturationLimit.DataChangedEvent, _ExcessDegreeOfSaturationPenalty.DataChangedEvent, _LowDegreeOfSaturationPenalty.DataChangedEvent, _HasPedGapAcceptingPenalty.DataChangedEvent, _GapAcceptingLimit.DataChangedEvent, _ExcessGapAcceptingPenalty.DataChangedEvent, _RelativeStartDisplacement.DataChangedEvent, _RelativeEndDisplacement.DataChangedEvent, _Advanced.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent
        RaiseEvent DataChangedEvent(sender, e)
    End Sub
End Class

End Namespace
