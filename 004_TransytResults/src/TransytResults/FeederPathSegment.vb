' Keeps one path segment under a PathSegmentsFeeder: its leaf settings, nine composite children
' and a list of results nodes. It moves that data between live objects, a copy and XML text. Merge
' copies in two steps: the clone constructor builds children from the source's schemas, then
' AddChild fills in the values and rebuilds the results by merging each source entry. WriteText
' emits a PathSegment element whose child names are the ones WriteXml selects when reading, so
' text written by one loads back through the other. m_parent is the main shared state: the first
' constructor reads the schema through it, and MajorLinkObj looks up the major segment through it.
Imports System.IO
Imports System.Xml

Imports Core
Imports DataTypes
Imports SchemaModel
Imports Utilities

Namespace TransytResults
''' <summary>
''' Holds the data for one path segment, stored under the schema element and XML tag "PathSegment".
''' It owns every child item below: it creates, copies, loads, writes and disposes them, and passes
''' their change events on.
''' </summary>
Public Class FeederPathSegment
    Implements IDisposable, IModelObject, IMembershipItem, INamedItem, IUniquelyIdentified, TRANSYTDataModel.TRANSYTData.ILink

    ''' <summary>
    ''' Nothing in this class raises the event for the segment itself. Every raise comes from
    ''' OnChildDataChanged, so a listener hears of a change only when some child reports one.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Not ReadOnly because Dispose sets it to Nothing. The first constructor reads the schema
    ''' through it, and MajorLinkObj calls GetPathSegment on it through Parent.
    ''' </summary>
    Private m_parent As PathSegmentsFeeder
    ''' <summary>
    ''' Assigned once, in a constructor. WriteText passes it to PermittedTrafficChecker to decide
    ''' whether anything is written, and a clone holds the very same schema object as its source.
    ''' </summary>
    Private ReadOnly m_schema As SchemaElement
    ''' <summary>
    ''' Only stored and returned through IsInCollection. No other code in this class reads or
    ''' changes it, so setting it has no effect here beyond that property.
    ''' </summary>
    Private m_IsInCollection As Boolean = False
    ''' <summary>
    ''' Every field from here to _ResultSetDataGroup is declared WithEvents so that the Handles
    ''' clause on OnChildDataChanged can bind to it. A new field must be added in the same way to
    ''' both constructors, Dispose, AddChild, WriteXml, WriteText and that Handles list, or it will
    ''' be silently missed by one of them.
    ''' </summary>
    Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
    ''' <summary>
    ''' Reached through Name by both INamedItem and ILink. Like the other MetaString fields, it
    ''' copies with CopyFrom, loads with ReadXml and writes with GetXmlText.
    ''' </summary>
    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    Private WithEvents _TrafficNode As Framework.DataModel.Types.MetaString
    ''' <summary>
    ''' DistanceNode and FlowPcuNode fields, such as this one and SaturationFlow, read through
    ''' LoadFromXml and write through ToXmlValue, while the string and ID items use ReadXml and
    ''' GetXmlText. Keep that pairing when adding a field of either kind.
    ''' </summary>
    Private WithEvents _Length As DistanceNode
    ''' <summary>
    ''' BoolDataItem fields load with ReadXml and copy with CopyFrom. Their writing side differs
    ''' from the string items, as WriteText shows.
    ''' </summary>
    Private WithEvents _HasRestrictedFlow As BoolDataItem
    Private WithEvents _UseRR67 As BoolDataItem
    Private WithEvents _SaturationFlow As FlowPcuNode
    Private WithEvents _CellSaturationFlow As FlowPcuNode
    ''' <summary>
    ''' IsSignalControlled does not gate Signals, and IsGiveWay does not gate GiveWayData. This
    ''' class copies, loads and writes each of these whatever the flags hold.
    ''' </summary>
    Private WithEvents _IsSignalControlled As BoolDataItem
    Private WithEvents _IsGiveWay As BoolDataItem
    ''' <summary>
    ''' The only field written through SaveToXml. It reads through LoadFromXml, like the distance
    ''' and flow fields.
    ''' </summary>
    Private WithEvents _TrafficType As LinkTrafficTypeSetting
    ''' <summary>
    ''' AllowWalkOnRed is kept apart from WalkOnRedData. Nothing in this class ties one to the
    ''' other, so both are copied, loaded and written whatever the flag holds.
    ''' </summary>
    Private WithEvents _AllowWalkOnRed As BoolDataItem
    ''' <summary>
    ''' MajorLinkObj returns a segment only when this item's Value is True. Otherwise MajorLink is
    ''' not consulted at all.
    ''' </summary>
    Private WithEvents _IsMinorShared As BoolDataItem
    ''' <summary>
    ''' Holds the text that MajorLinkObj passes to the parent's GetPathSegment. It plays no part in
    ''' that lookup while IsMinorShared is not True.
    ''' </summary>
    Private WithEvents _MajorLink As Framework.DataModel.Types.MetaString
    Private WithEvents _EnableTrafficTurningOnRed As BoolDataItem
    ''' <summary>
    ''' Stored and round-tripped whatever EnableTrafficTurningOnRed holds, because no code here
    ''' links the two.
    ''' </summary>
    Private WithEvents _TrafficTurningFlowOnRed As FlowPcuNode
    Private WithEvents _IncludeInTxC As BoolDataItem
    Private WithEvents _FirstDetectorLocation As DistanceNode
    ''' <summary>
    ''' From here to Netcon the fields are composite children. Each is built either with SetDefaults
    ''' or from the matching source child. Each copies through AddChild, loads through its own
    ''' WriteXml and writes its own element through WriteText.
    ''' </summary>
    Private WithEvents _Modelling As ModellingSettings
    Private WithEvents _Flows As FlowProfile
    Private WithEvents _Signals As FeederPathSegmentSignalSettings
    Private WithEvents _GiveWayData As FeederPathSegmentGiveWayData
    Private WithEvents _WalkOnRedData As FeederPathSegmentWalkOnRedData
    Private WithEvents _Sources As SourceSet
    Private WithEvents _Flares As FlareGroup
    Private WithEvents _Lanes As LaneGroup
    Private WithEvents _Netcon As FeederPathSegmentNetcon
    ''' <summary>
    ''' The only list field. Load and copy both clear it and rebuild it, so its entries never carry
    ''' over from before a WriteXml or AddChild call.
    ''' </summary>
    Private WithEvents _Resultss As TimeSegmentCollection(Of ResultsNode)
    ''' <summary>
    ''' The two data groups get no default in the first constructor. They copy through AddChild,
    ''' load through ReadXml and write through GetXmlText into an element this class names itself.
    ''' </summary>
    Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
    Private WithEvents _ResultSetDataGroup As ResultSetField
    ''' <summary>
    ''' Set by Dispose(Boolean) whatever its disposing argument is, and read back through
    ''' IsDisposed.
    ''' </summary>
    Private m_IsDisposed As Boolean

    ''' <summary>
    ''' Typed view of m_parent that MajorLinkObj calls GetPathSegment on. IHierarchyNode_Parent
    ''' hands out the same object as an IModelObject.
    ''' </summary>
    Public ReadOnly Property Parent As PathSegmentsFeeder
        Get
            Return Me.m_parent
        End Get
    End Property

    ''' <summary>
    ''' Private, so the untyped parent is reachable only through an IHierarchyNode reference.
    ''' Callers holding the class use Parent and get the PathSegmentsFeeder type.
    ''' </summary>
    Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
        Get
            Return Me.m_parent
        End Get
    End Property

    ''' <summary>
    ''' The clone constructor reads this from the source segment, which is how a clone ends up
    ''' sharing its source's schema object.
    ''' </summary>
    Public ReadOnly Property Schema As SchemaElement Implements IModelObject.Schema
        Get
            Return Me.m_schema
        End Get
    End Property

    Public Property IsInCollection As Boolean Implements IMembershipItem.IsInCollection
        Get
            Return Me.m_IsInCollection
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsInCollection = value
        End Set
    End Property

    ''' <summary>
    ''' The property, field and XML element names differ here: UniqueID returns _ID, which is stored
    ''' in an element named ID.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements IUniquelyIdentified.UniqueID
        Get
            Return Me._ID
        End Get
    End Property

    ''' <summary>
    ''' One property serves both INamedItem.Name and ILink.Name, so both interfaces see the same
    ''' MetaString object.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements INamedItem.Name, TRANSYTDataModel.TRANSYTData.ILink.Name
        Get
            Return Me._Name
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILink.Description
        Get
            Return Me._Description
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficNode As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILink.TrafficNode
        Get
            Return Me._TrafficNode
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Length As DistanceNode Implements TRANSYTDataModel.TRANSYTData.ILink.Length
        Get
            Return Me._Length
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property HasRestrictedFlow As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.HasRestrictedFlow
        Get
            Return Me._HasRestrictedFlow
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property UseRR67 As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.UseRR67
        Get
            Return Me._UseRR67
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property SaturationFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.ILink.SaturationFlow
        Get
            Return Me._SaturationFlow
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property CellSaturationFlow As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.ILink.CellSaturationFlow
        Get
            Return Me._CellSaturationFlow
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property IsSignalControlled As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.IsSignalControlled
        Get
            Return Me._IsSignalControlled
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property IsGiveWay As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.IsGiveWay
        Get
            Return Me._IsGiveWay
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficType As LinkTrafficTypeSetting Implements TRANSYTDataModel.TRANSYTData.ILink.TrafficType
        Get
            Return Me._TrafficType
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AllowWalkOnRed As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.AllowWalkOnRed
        Get
            Return Me._AllowWalkOnRed
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property IsMinorShared As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.IsMinorShared
        Get
            Return Me._IsMinorShared
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property MajorLink As Framework.DataModel.Types.MetaString Implements TRANSYTDataModel.TRANSYTData.ILink.MajorLink
        Get
            Return Me._MajorLink
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property EnableTrafficTurningOnRed As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.EnableTrafficTurningOnRed
        Get
            Return Me._EnableTrafficTurningOnRed
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property TrafficTurningFlowOnRed As FlowPcuNode Implements TRANSYTDataModel.TRANSYTData.ILink.TrafficTurningFlowOnRed
        Get
            Return Me._TrafficTurningFlowOnRed
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property IncludeInTxC As BoolDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.IncludeInTxC
        Get
            Return Me._IncludeInTxC
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property FirstDetectorLocation As DistanceNode Implements TRANSYTDataModel.TRANSYTData.ILink.FirstDetectorLocation
        Get
            Return Me._FirstDetectorLocation
        End Get
    End Property

    ''' <summary>
    ''' Each ILink member below returns the same object as the matching public property, typed to
    ''' the interface.
    ''' </summary>
    Private ReadOnly Property ILink_Modelling As ILinkTraffic Implements TRANSYTDataModel.TRANSYTData.ILink.Modelling
        Get
            Return Me._Modelling
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Modelling As ModellingSettings
        Get
            Return Me._Modelling
        End Get
    End Property

    Private ReadOnly Property ILink_Flows As IFlowOwner Implements TRANSYTDataModel.TRANSYTData.ILink.Flows
        Get
            Return Me._Flows
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Flows As FlowProfile
        Get
            Return Me._Flows
        End Get
    End Property

    Private ReadOnly Property ILink_Signals As ISignalSettings Implements TRANSYTDataModel.TRANSYTData.ILink.Signals
        Get
            Return Me._Signals
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Signals As FeederPathSegmentSignalSettings
        Get
            Return Me._Signals
        End Get
    End Property

    Private ReadOnly Property ILink_GiveWayData As IConflictHolder Implements TRANSYTDataModel.TRANSYTData.ILink.GiveWayData
        Get
            Return Me._GiveWayData
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property GiveWayData As FeederPathSegmentGiveWayData
        Get
            Return Me._GiveWayData
        End Get
    End Property

    Private ReadOnly Property ILink_WalkOnRedData As IConflictOwner Implements TRANSYTDataModel.TRANSYTData.ILink.WalkOnRedData
        Get
            Return Me._WalkOnRedData
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property WalkOnRedData As FeederPathSegmentWalkOnRedData
        Get
            Return Me._WalkOnRedData
        End Get
    End Property

    Private ReadOnly Property ILink_Sources As ILinkSources Implements TRANSYTDataModel.TRANSYTData.ILink.Sources
        Get
            Return Me._Sources
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Sources As SourceSet
        Get
            Return Me._Sources
        End Get
    End Property

    Private ReadOnly Property ILink_Flares As IFlareList Implements TRANSYTDataModel.TRANSYTData.ILink.Flares
        Get
            Return Me._Flares
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Flares As FlareGroup
        Get
            Return Me._Flares
        End Get
    End Property

    Private ReadOnly Property ILink_Lanes As ILaneOwner Implements TRANSYTDataModel.TRANSYTData.ILink.Lanes
        Get
            Return Me._Lanes
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Lanes As LaneGroup
        Get
            Return Me._Lanes
        End Get
    End Property

    Private ReadOnly Property ILink_Netcon As IMovementSettings Implements TRANSYTDataModel.TRANSYTData.ILink.Netcon
        Get
            Return Me._Netcon
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Netcon As FeederPathSegmentNetcon
        Get
            Return Me._Netcon
        End Get
    End Property

    Private ReadOnly Property ILink_Results As ISchemaEnumerable(Of TRANSYTDataModel.TRANSYTData.ILTSResults) Implements TRANSYTDataModel.TRANSYTData.ILink.Results
        Get
            Return Me._Resultss
        End Get
    End Property

    ''' <summary>
    ''' The only property here whose CollectionItem has True as its second argument; all the others
    ''' pass False.
    ''' </summary>
    <CollectionItem(True, True)>
    Public ReadOnly Property Resultss As ITimeSegmentList(Of ResultsNode)
        Get
            ' Returns the segment's own collection, not a copy. Callers therefore act on the same
            ' list that WriteText writes out and that load and copy clear.
            Return Me._Resultss
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements TRANSYTDataModel.TRANSYTData.ILink.AnalysisSetDataGroup
        Get
            Return Me._AnalysisSetDataGroup
        End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup As ResultSetField Implements TRANSYTDataModel.TRANSYTData.ILink.ResultSetDataGroup
        Get
            Return Me._ResultSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Builds a segment with defaults applied, including one results entry.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentsFeeder)
        ' Delegates with SetDefaults True, so the leaf items get InitializeFieldValue and the
        ' composite children are also built with defaults.
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' parentIn must not be Nothing, because its schema is read on the next line. With SetDefaults
    ''' False, the results list starts empty and no leaf item gets a default. Values then come only
    ''' from a later load or copy.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentsFeeder, ByVal SetDefaults As Boolean)

        ' Stored before the schema lookup on the next line, which reads the parent through this
        ' field.
        Me.m_parent = parentIn
        ' Resolves the schema from the parent. The clone constructor takes it from the source
        ' segment instead.
        Me.m_schema = Me.m_parent.Schema.Children("PathSegment")

        ' Each leaf item gets Me as owner and a name that matches the element name WriteXml
        ' selects and WriteText writes, such as ID here. The clone constructor passes a schema
        ' object instead of a name.
        Me._ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        Me._Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        Me._Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        Me._TrafficNode = New Framework.DataModel.Types.MetaString(Me, "TrafficNode")
        Me._Length = New DistanceNode(Me, "Length")
        Me._HasRestrictedFlow = New BoolDataItem(Me, "HasRestrictedFlow")
        Me._UseRR67 = New BoolDataItem(Me, "UseRR67")
        Me._SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
        Me._CellSaturationFlow = New FlowPcuNode(Me, "CellSaturationFlow")
        Me._IsSignalControlled = New BoolDataItem(Me, "IsSignalControlled")
        Me._IsGiveWay = New BoolDataItem(Me, "IsGiveWay")
        Me._TrafficType = New LinkTrafficTypeSetting(Me, "TrafficType")
        Me._AllowWalkOnRed = New BoolDataItem(Me, "AllowWalkOnRed")
        Me._IsMinorShared = New BoolDataItem(Me, "IsMinorShared")
        Me._MajorLink = New Framework.DataModel.Types.MetaString(Me, "MajorLink")
        Me._EnableTrafficTurningOnRed = New BoolDataItem(Me, "EnableTrafficTurningOnRed")
        Me._TrafficTurningFlowOnRed = New FlowPcuNode(Me, "TrafficTurningFlowOnRed")
        Me._IncludeInTxC = New BoolDataItem(Me, "IncludeInTxC")
        Me._FirstDetectorLocation = New DistanceNode(Me, "FirstDetectorLocation")
        ' Composite children get SetDefaults passed in, so they handle their own defaults.
        ' InitializeFieldValue below covers only the leaf items.
        Me._Modelling = New ModellingSettings(Me, SetDefaults)
        Me._Flows = New FlowProfile(Me, SetDefaults)
        Me._Signals = New FeederPathSegmentSignalSettings(Me, SetDefaults)
        Me._GiveWayData = New FeederPathSegmentGiveWayData(Me, SetDefaults)
        Me._WalkOnRedData = New FeederPathSegmentWalkOnRedData(Me, SetDefaults)
        Me._Sources = New SourceSet(Me, SetDefaults)
        Me._Flares = New FlareGroup(Me, SetDefaults)
        Me._Lanes = New LaneGroup(Me, SetDefaults)
        Me._Netcon = New FeederPathSegmentNetcon(Me, SetDefaults)
        ' "Results" is also the element name that WriteXml selects and that each results node
        ' writes.
        Me._Resultss = New TimeSegmentCollection(Of ResultsNode)(Me, "Results")
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
        Me._ResultSetDataGroup = New ResultSetField(Me, "ResultSetDataGroup")

        If SetDefaults Then
            ' A new defaulted segment always holds exactly one results entry.
            Me._Resultss.Add(New ResultsNode(Me, SetDefaults))
            ' AnalysisSetDataGroup and ResultSetDataGroup are left out of this list, so they keep
            ' whatever their constructors set.
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ID)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Name)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Description)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TrafficNode)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._Length)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._HasRestrictedFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._UseRR67)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._SaturationFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CellSaturationFlow)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._IsSignalControlled)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._IsGiveWay)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TrafficType)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AllowWalkOnRed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._IsMinorShared)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._MajorLink)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._EnableTrafficTurningOnRed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._TrafficTurningFlowOnRed)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._IncludeInTxC)
            DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._FirstDetectorLocation)
        End If

    End Sub

    ''' <summary>
    ''' Creates empty children that share the source's schemas. Leaf values are not copied here, and
    ''' the results list stays empty; Merge fills both through AddChild. The schema comes from
    ''' itemToClone, not from parentIn.
    ''' </summary>
    Public Sub New(ByVal parentIn As PathSegmentsFeeder, ByVal itemToClone As FeederPathSegment)

        ' parentIn is only stored here, and this constructor's own code never reads it. The first
        ' constructor, by contrast, looks up the schema through its parent.
        Me.m_parent = parentIn
        Me.m_schema = itemToClone.Schema

        ' Leaf items are built from the source item's schema objects, so source and clone share
        ' every child schema as well as the segment schema.
        Me._ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
        Me._Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        Me._Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        Me._TrafficNode = New Framework.DataModel.Types.MetaString(Me, itemToClone._TrafficNode.Schema)
        Me._Length = New DistanceNode(Me, itemToClone._Length.Schema)
        Me._HasRestrictedFlow = New BoolDataItem(Me, itemToClone._HasRestrictedFlow.Schema)
        Me._UseRR67 = New BoolDataItem(Me, itemToClone._UseRR67.Schema)
        Me._SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        Me._CellSaturationFlow = New FlowPcuNode(Me, itemToClone._CellSaturationFlow.Schema)
        Me._IsSignalControlled = New BoolDataItem(Me, itemToClone._IsSignalControlled.Schema)
        Me._IsGiveWay = New BoolDataItem(Me, itemToClone._IsGiveWay.Schema)
        Me._TrafficType = New LinkTrafficTypeSetting(Me, itemToClone._TrafficType.Schema)
        Me._AllowWalkOnRed = New BoolDataItem(Me, itemToClone._AllowWalkOnRed.Schema)
        Me._IsMinorShared = New BoolDataItem(Me, itemToClone._IsMinorShared.Schema)
        Me._MajorLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._MajorLink.Schema)
        Me._EnableTrafficTurningOnRed = New BoolDataItem(Me, itemToClone._EnableTrafficTurningOnRed.Schema)
        Me._TrafficTurningFlowOnRed = New FlowPcuNode(Me, itemToClone._TrafficTurningFlowOnRed.Schema)
        Me._IncludeInTxC = New BoolDataItem(Me, itemToClone._IncludeInTxC.Schema)
        Me._FirstDetectorLocation = New DistanceNode(Me, itemToClone._FirstDetectorLocation.Schema)
        ' Each composite child receives the matching source child and builds itself from it. Its
        ' values come later, when Merge calls AddChild, which in turn calls AddChild on each of
        ' these children.
        Me._Modelling = New ModellingSettings(Me, itemToClone._Modelling)
        Me._Flows = New FlowProfile(Me, itemToClone._Flows)
        Me._Signals = New FeederPathSegmentSignalSettings(Me, itemToClone._Signals)
        Me._GiveWayData = New FeederPathSegmentGiveWayData(Me, itemToClone._GiveWayData)
        Me._WalkOnRedData = New FeederPathSegmentWalkOnRedData(Me, itemToClone._WalkOnRedData)
        Me._Sources = New SourceSet(Me, itemToClone._Sources)
        Me._Flares = New FlareGroup(Me, itemToClone._Flares)
        Me._Lanes = New LaneGroup(Me, itemToClone._Lanes)
        Me._Netcon = New FeederPathSegmentNetcon(Me, itemToClone._Netcon)
        ' The list is created from the source list's schema only, so the clone starts with no
        ' entries. AddChild then merges one copy per source entry.
        Me._Resultss = New TimeSegmentCollection(Of ResultsNode)(Me, itemToClone._Resultss.Schema)
        Me._AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        Me._ResultSetDataGroup = New ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)

    End Sub

    ''' <summary>
    ''' True once Dispose(Boolean) has run with either argument. The child properties are Nothing
    ''' only after a run with disposing True.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
        Get
            Return Me.m_IsDisposed
        End Get
    End Property

    ''' <summary>
    ''' Disposes every child and drops each reference. Reassigning a WithEvents field detaches its
    ''' handler, so no change events are forwarded after this. Afterwards every child property and
    ''' Parent return Nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag check makes a repeat call skip the child disposal, which would otherwise call
        ' Dispose on fields already set to Nothing and throw NullReferenceException.
        If Not Me.m_IsDisposed Then
            ' With disposing False nothing is released, so the children and the parent stay
            ' referenced even though IsDisposed turns True.
            If disposing Then
                Me._ID.Dispose()
                Me._ID = Nothing
                Me._Name.Dispose()
                Me._Name = Nothing
                Me._Description.Dispose()
                Me._Description = Nothing
                Me._TrafficNode.Dispose()
                Me._TrafficNode = Nothing
                Me._Length.Dispose()
                Me._Length = Nothing
                Me._HasRestrictedFlow.Dispose()
                Me._HasRestrictedFlow = Nothing
                Me._UseRR67.Dispose()
                Me._UseRR67 = Nothing
                Me._SaturationFlow.Dispose()
                Me._SaturationFlow = Nothing
                Me._CellSaturationFlow.Dispose()
                Me._CellSaturationFlow = Nothing
                Me._IsSignalControlled.Dispose()
                Me._IsSignalControlled = Nothing
                Me._IsGiveWay.Dispose()
                Me._IsGiveWay = Nothing
                Me._TrafficType.Dispose()
                Me._TrafficType = Nothing
                Me._AllowWalkOnRed.Dispose()
                Me._AllowWalkOnRed = Nothing
                Me._IsMinorShared.Dispose()
                Me._IsMinorShared = Nothing
                Me._MajorLink.Dispose()
                Me._MajorLink = Nothing
                Me._EnableTrafficTurningOnRed.Dispose()
                Me._EnableTrafficTurningOnRed = Nothing
                Me._TrafficTurningFlowOnRed.Dispose()
                Me._TrafficTurningFlowOnRed = Nothing
                Me._IncludeInTxC.Dispose()
                Me._IncludeInTxC = Nothing
                Me._FirstDetectorLocation.Dispose()
                Me._FirstDetectorLocation = Nothing
                Me._Modelling.Dispose()
                Me._Modelling = Nothing
                Me._Flows.Dispose()
                Me._Flows = Nothing
                Me._Signals.Dispose()
                Me._Signals = Nothing
                Me._GiveWayData.Dispose()
                Me._GiveWayData = Nothing
                Me._WalkOnRedData.Dispose()
                Me._WalkOnRedData = Nothing
                Me._Sources.Dispose()
                Me._Sources = Nothing
                Me._Flares.Dispose()
                Me._Flares = Nothing
                Me._Lanes.Dispose()
                Me._Lanes = Nothing
                Me._Netcon.Dispose()
                Me._Netcon = Nothing
                ' Results nodes are disposed one by one, then the list is emptied before the field
                ' is dropped.
                For Each resultsItem As ResultsNode In Me._Resultss
                    resultsItem.Dispose()
                Next
                ' Clearing before the field is dropped means any caller still holding the
                ' collection through Resultss afterwards sees no entries, rather than disposed
                ' ones.
                Me._Resultss.Clear()
                Me._Resultss = Nothing
                Me._AnalysisSetDataGroup.Dispose()
                Me._AnalysisSetDataGroup = Nothing
                Me._ResultSetDataGroup.Dispose()
                Me._ResultSetDataGroup = Nothing
                ' Clearing the parent means MajorLinkObj fails on a disposed segment, because both
                ' Parent and IsMinorShared are Nothing by then.
                Me.m_parent = Nothing
            End If
        End If
        ' This is set outside the checks, so a call with disposing False also marks the object
        ' disposed. Any later call then does nothing.
        Me.m_IsDisposed = True
    End Sub

    ''' <summary>
    ''' Public entry point: it runs the full release with disposing True, then tells the garbage
    ''' collector not to finalize this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "ElementBase Implementation"

    ''' <summary>
    ''' Returns a copy placed under parentIn, which must be a PathSegmentsFeeder or the cast throws
    ''' InvalidCastException. The clone constructor builds the structure, and AddChild then copies
    ''' the values across from this segment.
    ''' </summary>
    Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge

        Dim parentSegments As PathSegmentsFeeder = CType(parentIn, PathSegmentsFeeder)
        ' The new segment has this segment's structure and schemas, but no values and no results
        ' yet.
        Dim itemToReturn As New FeederPathSegment(parentSegments, Me)
        ' Copies the values into the new segment. For example, a source with two results gives a
        ' clone with two ResultsNode copies, each made by Merge with the clone as its new parent.
        itemToReturn.AddChild(Me)

        Return itemToReturn

    End Function

    ''' <summary>
    ''' Copies all values from itemToCopyFrom, which must be a FeederPathSegment or the cast throws
    ''' InvalidCastException. Boolean items copy through CopyFrom; all other children go through
    ''' AddChild.
    ''' </summary>
    Public Sub AddChild(ByVal itemToCopyFrom As IHierarchyNode) Implements IHierarchyNode.AddChild

        Dim copyFromObject As FeederPathSegment = CType(itemToCopyFrom, FeederPathSegment)

        ' From here to FirstDetectorLocation, every leaf item copies through CopyFrom, whatever
        ' its type: the ID, strings, distances, flows, booleans and the traffic type setting
        ' alike.
        Me._ID.CopyFrom(copyFromObject._ID)
        Me._Name.CopyFrom(copyFromObject._Name)
        Me._Description.CopyFrom(copyFromObject._Description)
        Me._TrafficNode.CopyFrom(copyFromObject._TrafficNode)
        Me._Length.CopyFrom(copyFromObject._Length)
        Me._HasRestrictedFlow.CopyFrom(copyFromObject._HasRestrictedFlow)
        Me._UseRR67.CopyFrom(copyFromObject._UseRR67)
        Me._SaturationFlow.CopyFrom(copyFromObject._SaturationFlow)
        Me._CellSaturationFlow.CopyFrom(copyFromObject._CellSaturationFlow)
        Me._IsSignalControlled.CopyFrom(copyFromObject._IsSignalControlled)
        Me._IsGiveWay.CopyFrom(copyFromObject._IsGiveWay)
        Me._TrafficType.CopyFrom(copyFromObject._TrafficType)
        Me._AllowWalkOnRed.CopyFrom(copyFromObject._AllowWalkOnRed)
        Me._IsMinorShared.CopyFrom(copyFromObject._IsMinorShared)
        Me._MajorLink.CopyFrom(copyFromObject._MajorLink)
        Me._EnableTrafficTurningOnRed.CopyFrom(copyFromObject._EnableTrafficTurningOnRed)
        Me._TrafficTurningFlowOnRed.CopyFrom(copyFromObject._TrafficTurningFlowOnRed)
        Me._IncludeInTxC.CopyFrom(copyFromObject._IncludeInTxC)
        Me._FirstDetectorLocation.CopyFrom(copyFromObject._FirstDetectorLocation)
        ' From here to Netcon, each composite child takes AddChild with the source's matching
        ' child, so the copy recurses down through their own members.
        Me._Modelling.AddChild(copyFromObject._Modelling)
        Me._Flows.AddChild(copyFromObject._Flows)
        Me._Signals.AddChild(copyFromObject._Signals)
        Me._GiveWayData.AddChild(copyFromObject._GiveWayData)
        Me._WalkOnRedData.AddChild(copyFromObject._WalkOnRedData)
        Me._Sources.AddChild(copyFromObject._Sources)
        Me._Flares.AddChild(copyFromObject._Flares)
        Me._Lanes.AddChild(copyFromObject._Lanes)
        Me._Netcon.AddChild(copyFromObject._Netcon)

        ' Results are replaced rather than merged entry by entry. Afterwards this list holds one
        ' copy per source result, in source order. A source with no results leaves this list
        ' empty.
        Me._Resultss.Clear()
        For Each resultsItem As ResultsNode In copyFromObject._Resultss
            ' Merge(Me) makes each copy belong to this segment rather than to the source.
            Me._Resultss.Add(CType(resultsItem.Merge(Me), ResultsNode))
        Next

        ' The two data groups copy through AddChild, unlike the leaf fields above, which use
        ' CopyFrom.
        Me._AnalysisSetDataGroup.AddChild(copyFromObject._AnalysisSetDataGroup)
        Me._ResultSetDataGroup.AddChild(copyFromObject._ResultSetDataGroup)

    End Sub

    ''' <summary>
    ''' Reads values from loadDataXmlNode into this segment. Each child element is found by name,
    ''' and only the first match is used. A missing element leaves that field's current value
    ''' unchanged, so element order in the file does not matter. Composite children load through
    ''' their own WriteXml.
    ''' </summary>
    Public Sub WriteXml(ByVal loadDataXmlNode As XmlNode) Implements IModelObject.WriteXml

        ' Reused for every lookup below; each assignment replaces the previous match before it is
        ' tested.
        Dim xmlNodeToLoadFrom As XmlNode

        ' A plain name in SelectSingleNode is a relative XPath step, so only direct child elements
        ' of loadDataXmlNode match, never deeper descendants with the same name.
        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("ID")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._ID.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Name")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Name.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Description")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Description.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("TrafficNode")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._TrafficNode.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Length")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Length.LoadFromXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("HasRestrictedFlow")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._HasRestrictedFlow.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("UseRR67")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._UseRR67.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("SaturationFlow")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._SaturationFlow.LoadFromXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("CellSaturationFlow")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._CellSaturationFlow.LoadFromXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("IsSignalControlled")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._IsSignalControlled.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("IsGiveWay")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._IsGiveWay.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("TrafficType")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._TrafficType.LoadFromXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("AllowWalkOnRed")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._AllowWalkOnRed.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("IsMinorShared")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._IsMinorShared.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("MajorLink")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._MajorLink.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("EnableTrafficTurningOnRed")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._EnableTrafficTurningOnRed.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("TrafficTurningFlowOnRed")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._TrafficTurningFlowOnRed.LoadFromXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("IncludeInTxC")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._IncludeInTxC.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("FirstDetectorLocation")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._FirstDetectorLocation.LoadFromXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Modelling")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Modelling.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Flows")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Flows.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Signals")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Signals.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("GiveWayData")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._GiveWayData.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("WalkOnRedData")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._WalkOnRedData.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Sources")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Sources.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Flares")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Flares.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Lanes")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Lanes.WriteXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("Netcon")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._Netcon.WriteXml(xmlNodeToLoadFrom)
        End If

        ' Unlike the other fields, results are always cleared, even when the node has no Results
        ' elements. Loading a segment without results therefore leaves the list empty.
        Me._Resultss.Clear()
        ' SelectNodes gathers every direct child named Results, not only the first. A node holding
        ' three Results elements yields three entries.
        For Each resultNode As XmlNode In loadDataXmlNode.SelectNodes("Results")
            ' Created without defaults so the node holds only what is loaded from the element.
            ' Nodes are added in document order.
            Dim newResults As New ResultsNode(Me, False)
            ' Each node is loaded before it is added, so the list only ever receives a filled
            ' node.
            newResults.WriteXml(resultNode)
            Me._Resultss.Add(newResults)
        Next

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("AnalysisSetDataGroup")
        If Not xmlNodeToLoadFrom Is Nothing Then
            ' The two data groups load through ReadXml, matching the GetXmlText calls that write
            ' them.
            Me._AnalysisSetDataGroup.ReadXml(xmlNodeToLoadFrom)
        End If

        xmlNodeToLoadFrom = loadDataXmlNode.SelectSingleNode("ResultSetDataGroup")
        If Not xmlNodeToLoadFrom Is Nothing Then
            Me._ResultSetDataGroup.ReadXml(xmlNodeToLoadFrom)
        End If

    End Sub

    ''' <summary>
    ''' Writes the segment as XML text. Nothing at all is written when PermittedTrafficChecker
    ''' rejects this schema. Element names match the ones WriteXml selects, so the output can be
    ''' loaded back.
    ''' </summary>
    Public Sub WriteText(ByVal streamWriter As StreamWriter) Implements IModelObject.WriteText

        If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.m_schema) Then

            ' The opening and closing tags end lines; the fields between them are written without
            ' line breaks.
            streamWriter.WriteLine("<PathSegment>")

            ' Field text is placed between the tags exactly as the item returns it, with no
            ' escaping in this method. For example, a Name whose text is A gives <Name>A</Name>.
            Dim xmlToWrite As String = Me._ID.GetXmlText()
            ' An empty value becomes a self-closing tag, such as "<ID/>", rather than being
            ' omitted.
            If xmlToWrite = "" Then
                streamWriter.Write("<ID/>")
            Else
                streamWriter.Write("<ID>" & xmlToWrite & "</ID>")
            End If

            xmlToWrite = Me._Name.GetXmlText()
            If xmlToWrite = "" Then
                streamWriter.Write("<Name/>")
            Else
                streamWriter.Write("<Name>" & xmlToWrite & "</Name>")
            End If

            xmlToWrite = Me._Description.GetXmlText()
            If xmlToWrite = "" Then
                streamWriter.Write("<Description/>")
            Else
                streamWriter.Write("<Description>" & xmlToWrite & "</Description>")
            End If

            xmlToWrite = Me._TrafficNode.GetXmlText()
            If xmlToWrite = "" Then
                streamWriter.Write("<TrafficNode/>")
            Else
                streamWriter.Write("<TrafficNode>" & xmlToWrite & "</TrafficNode>")
            End If

            xmlToWrite = Me._Length.ToXmlValue()
            If xmlToWrite = "" Then
                streamWriter.Write("<Length/>")
            Else
                streamWriter.Write("<Length>" & xmlToWrite & "</Length>")
            End If

            ' Boolean items produce their text through WriteXml(), which returns a string. The
            ' other leaf items use GetXmlText.
            xmlToWrite = Me._HasRestrictedFlow.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<HasRestrictedFlow/>")
            Else
                streamWriter.Write("<HasRestrictedFlow>" & xmlToWrite & "</HasRestrictedFlow>")
            End If

            xmlToWrite = Me._UseRR67.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<UseRR67/>")
            Else
                streamWriter.Write("<UseRR67>" & xmlToWrite & "</UseRR67>")
            End If

            xmlToWrite = Me._SaturationFlow.ToXmlValue()
            If xmlToWrite = "" Then
                streamWriter.Write("<SaturationFlow/>")
            Else
                streamWriter.Write("<SaturationFlow>" & xmlToWrite & "</SaturationFlow>")
            End If

            xmlToWrite = Me._CellSaturationFlow.ToXmlValue()
            If xmlToWrite = "" Then
                streamWriter.Write("<CellSaturationFlow/>")
            Else
                streamWriter.Write("<CellSaturationFlow>" & xmlToWrite & "</CellSaturationFlow>")
            End If

            xmlToWrite = Me._IsSignalControlled.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<IsSignalControlled/>")
            Else
                streamWriter.Write("<IsSignalControlled>" & xmlToWrite & "</IsSignalControlled>")
            End If

            xmlToWrite = Me._IsGiveWay.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<IsGiveWay/>")
            Else
                streamWriter.Write("<IsGiveWay>" & xmlToWrite & "</IsGiveWay>")
            End If

            xmlToWrite = Me._TrafficType.SaveToXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<TrafficType/>")
            Else
                streamWriter.Write("<TrafficType>" & xmlToWrite & "</TrafficType>")
            End If

            xmlToWrite = Me._AllowWalkOnRed.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<AllowWalkOnRed/>")
            Else
                streamWriter.Write("<AllowWalkOnRed>" & xmlToWrite & "</AllowWalkOnRed>")
            End If

            xmlToWrite = Me._IsMinorShared.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<IsMinorShared/>")
            Else
                streamWriter.Write("<IsMinorShared>" & xmlToWrite & "</IsMinorShared>")
            End If

            xmlToWrite = Me._MajorLink.GetXmlText()
            If xmlToWrite = "" Then
                streamWriter.Write("<MajorLink/>")
            Else
                streamWriter.Write("<MajorLink>" & xmlToWrite & "</MajorLink>")
            End If

            xmlToWrite = Me._EnableTrafficTurningOnRed.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<EnableTrafficTurningOnRed/>")
            Else
                streamWriter.Write("<EnableTrafficTurningOnRed>" & xmlToWrite & "</EnableTrafficTurningOnRed>")
            End If

            xmlToWrite = Me._TrafficTurningFlowOnRed.ToXmlValue()
            If xmlToWrite = "" Then
                streamWriter.Write("<TrafficTurningFlowOnRed/>")
            Else
                streamWriter.Write("<TrafficTurningFlowOnRed>" & xmlToWrite & "</TrafficTurningFlowOnRed>")
            End If

            xmlToWrite = Me._IncludeInTxC.WriteXml()
            If xmlToWrite = "" Then
                streamWriter.Write("<IncludeInTxC/>")
            Else
                streamWriter.Write("<IncludeInTxC>" & xmlToWrite & "</IncludeInTxC>")
            End If

            xmlToWrite = Me._FirstDetectorLocation.ToXmlValue()
            If xmlToWrite = "" Then
                streamWriter.Write("<FirstDetectorLocation/>")
            Else
                streamWriter.Write("<FirstDetectorLocation>" & xmlToWrite & "</FirstDetectorLocation>")
            End If

            ' Composite children write their own elements, including the tags.
            Me._Modelling.WriteText(streamWriter)

            Me._Flows.WriteText(streamWriter)

            Me._Signals.WriteText(streamWriter)

            Me._GiveWayData.WriteText(streamWriter)

            Me._WalkOnRedData.WriteText(streamWriter)

            Me._Sources.WriteText(streamWriter)

            Me._Flares.WriteText(streamWriter)

            Me._Lanes.WriteText(streamWriter)

            Me._Netcon.WriteText(streamWriter)

            ' One element is written per results node, in list order. WriteXml reads them back in
            ' the same order.
            For Each Results As ResultsNode In Me._Resultss
                ' Each node writes its own Results element, tags included. A segment with no
                ' results writes none, and reading that text back gives an empty list.
                Results.WriteText(streamWriter)
            Next

            xmlToWrite = Me._AnalysisSetDataGroup.GetXmlText()
            If xmlToWrite = "" Then
                streamWriter.Write("<AnalysisSetDataGroup/>")
            Else
                streamWriter.Write("<AnalysisSetDataGroup>" & xmlToWrite & "</AnalysisSetDataGroup>")
            End If

            xmlToWrite = Me._ResultSetDataGroup.GetXmlText()
            If xmlToWrite = "" Then
                streamWriter.Write("<ResultSetDataGroup/>")
            Else
                streamWriter.Write("<ResultSetDataGroup>" & xmlToWrite & "</ResultSetDataGroup>")
            End If

            ' Closes the element opened by the WriteLine above. Both are written inside the
            ' permission check, so the pair is written together or not at all.
            streamWriter.WriteLine("</PathSegment>")

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Forwards each child's change event with the child's own sender and arguments, so listeners
    ''' see which item changed rather than this segment.
    ''' </summary>
    Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _TrafficNode.DataChangedEvent, _Length.DataChangedEvent, _HasRestrictedFlow.DataChangedEvent, _UseRR67.DataChangedEvent, _SaturationFlow.DataChangedEvent, _CellSaturationFlow.DataChangedEvent, _IsSignalControlled.DataChangedEvent, _IsGiveWay.DataChangedEvent, _TrafficType.DataChangedEvent, _AllowWalkOnRed.DataChangedEvent, _IsMinorShared.DataChangedEvent, _MajorLink.DataChangedEvent, _EnableTrafficTurningOnRed.DataChangedEvent, _TrafficTurningFlowOnRed.DataChangedEvent, _IncludeInTxC.DataChangedEvent, _FirstDetectorLocation.DataChangedEvent, _Modelling.DataChangedEvent, _Flows.DataChangedEvent, _Signals.DataChangedEvent, _GiveWayData.DataChangedEvent, _WalkOnRedData.DataChangedEvent, _Sources.DataChangedEvent, _Flares.DataChangedEvent, _Lanes.DataChangedEvent, _Netcon.DataChangedEvent, _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
        ' sender is passed through unchanged, so a notice relayed by a composite child arrives
        ' with whatever sender that child gave it.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Returns Nothing unless IsMinorShared is True. Otherwise it looks up the segment named by
    ''' MajorLink in the parent, and the result of that lookup is returned as is.
    ''' </summary>
    Public ReadOnly Property MajorLinkObj As FeederPathSegment
        Get
            Dim majorLinkToReturn As FeederPathSegment

            ' Any value other than True returns Nothing without reading MajorLink or touching
            ' Parent.
            If Me.IsMinorShared.Value <> True Then
                majorLinkToReturn = Nothing
            Else
                ' The MajorLink text is passed unchanged to the parent's GetPathSegment. What
                ' comes back for an empty or unmatched name depends on that method.
                majorLinkToReturn = Me.Parent.GetPathSegment(Me._MajorLink.Value)
            End If

            Return majorLinkToReturn
        End Get
    End Property

End Class
End Namespace
