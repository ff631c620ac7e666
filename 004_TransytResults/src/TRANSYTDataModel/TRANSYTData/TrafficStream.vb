' Holds one traffic stream of a results model: its scalar settings, its child data groups, and
' five per-time-segment lists of flows and results, all built against the schema element named
' "TrafficStream". One constructor builds fresh members, and when SetDefaults is set it gives them
' values and puts one default entry in each time-segment list. Another constructor copies only the
' schema of an existing stream, and Merge uses it before AddChild copies the values across.
' WriteXml loads state from an XML node, WriteText writes it out as element text, and every
' member's change event is forwarded through DataChangedEvent. Connection and signal lookups go up
' the Parent chain to a shared cache or controller list.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Xml
Imports Framework.DataModel


Namespace TRANSYTDataModel.TRANSYTData

''' <summary>
''' Each member field is declared WithEvents, so OnMemberDataChanged receives their change events; a
''' field set to Nothing during Dispose stops delivering events.
''' </summary>
Public Class TrafficStream
    Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.INamedItem, Core.IUniquelyIdentified, Framework.DataModel.IisConnectableObject

    ''' <summary>
    ''' Raised only by OnMemberDataChanged, with the sender and arguments passed through unchanged
    ''' from the member that changed.
    ''' </summary>
    Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by each constructor and cleared at the end of Dispose. Parent, HierarchyParent and every
    ''' Parent-chain lookup read it, so those lookups fail after disposal.
    ''' </summary>
    Private _parent As TransytResults.TrafficStreamCollection
    ''' <summary>
    ''' Fixed at construction. It is either the "TrafficStream" child of the parent collection's
    ''' schema, or the schema of the stream being cloned. WriteText passes it to the permission
    ''' check.
    ''' </summary>
    Private ReadOnly _schema As SchemaModel.SchemaElement
    ''' <summary>
    ''' Only this property reads or writes the flag; the object itself never sets it to True.
    ''' </summary>
    Private _isInCollection As Boolean = False
    ''' <summary>
    ''' Set True by Dispose(Boolean) whether or not members were disposed, so a second Dispose call
    ''' does nothing.
    ''' </summary>
    Private _isDisposed As Boolean

    Public ReadOnly Property Parent As TransytResults.TrafficStreamCollection
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Exposes the same parent through the hierarchy interface, typed as a plain model object for
    ''' generic tree walks.
    ''' </summary>
    Private ReadOnly Property HierarchyParent As Core.IModelObject Implements Core.IHierarchyNode.Parent
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Schema As SchemaModel.SchemaElement Implements Core.IModelObject.Schema
        Get
            Return _schema
        End Get
    End Property

    Public Property IsInCollection As Boolean Implements Core.IMembershipItem.IsInCollection
        Get
            Return _isInCollection
        End Get
        Set(value As Boolean)
            _isInCollection = value
        End Set
    End Property

    Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
        Get
            Return _ID
        End Get
    End Property

    Private WithEvents _Name As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name
        Get
            Return _Name
        End Get
    End Property

    Private WithEvents _Description As Framework.DataModel.Types.MetaString
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Description As Framework.DataModel.Types.MetaString
        Get
            Return _Description
        End Get
    End Property

    Private WithEvents _AutoLength As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AutoLength As DataTypes.BoolDataItem
        Get
            Return _AutoLength
        End Get
    End Property

    Private WithEvents _Length As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Length As DataTypes.DistanceNode
        Get
            Return _Length
        End Get
    End Property

    Private WithEvents _HasRestrictedFlow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property HasRestrictedFlow As DataTypes.BoolDataItem
        Get
            Return _HasRestrictedFlow
        End Get
    End Property

    Private WithEvents _SaturationFlowSource As TransytResults.SaturationFlowSourceSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SaturationFlowSource As TransytResults.SaturationFlowSourceSetting
        Get
            Return _SaturationFlowSource
        End Get
    End Property

    Private WithEvents _SaturationFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property SaturationFlow As DataTypes.FlowPcuNode
        Get
            Return _SaturationFlow
        End Get
    End Property

    Private WithEvents _AutoCalculateCellSaturationFlow As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AutoCalculateCellSaturationFlow As DataTypes.BoolDataItem
        Get
            Return _AutoCalculateCellSaturationFlow
        End Get
    End Property

    Private WithEvents _CellSaturationFlow As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property CellSaturationFlow As DataTypes.FlowPcuNode
        Get
            Return _CellSaturationFlow
        End Get
    End Property

    Private WithEvents _IsSignalControlled As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IsSignalControlled As DataTypes.BoolDataItem
        Get
            Return _IsSignalControlled
        End Get
    End Property

    Private WithEvents _IsGiveWay As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property IsGiveWay As DataTypes.BoolDataItem
        Get
            Return _IsGiveWay
        End Get
    End Property

    Private WithEvents _TrafficType As TransytResults.TrafficTypeSetting
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficType As TransytResults.TrafficTypeSetting
        Get
            Return _TrafficType
        End Get
    End Property

    Private WithEvents _FirstDetectorLocation As DataTypes.DistanceNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property FirstDetectorLocation As DataTypes.DistanceNode
        Get
            Return _FirstDetectorLocation
        End Get
    End Property

    Private WithEvents _EnableTrafficTurningOnRed As DataTypes.BoolDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property EnableTrafficTurningOnRed As DataTypes.BoolDataItem
        Get
            Return _EnableTrafficTurningOnRed
        End Get
    End Property

    Private WithEvents _TrafficTurningFlowOnRed As DataTypes.FlowPcuNode
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property TrafficTurningFlowOnRed As DataTypes.FlowPcuNode
        Get
            Return _TrafficTurningFlowOnRed
        End Get
    End Property

    Private WithEvents _Modelling As TrafficStreamModelling
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Modelling As TrafficStreamModelling
        Get
            Return _Modelling
        End Get
    End Property

    Private WithEvents _Flowss As Core.TimeSegmentCollection(Of TransytResults.FlowSummary)
    ''' <summary>
    ''' The second attribute argument is True only on the five time-segment lists (Flows,
    ''' NormalResults, BusResults, TramResults, Results). Every other member uses False.
    ''' </summary>
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Flowss As Core.ITimeSegmentList(Of TransytResults.FlowSummary)
        Get
            Return _Flowss
        End Get
    End Property

    Private WithEvents _Signals As TrafficStreamSignals
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Signals As TrafficStreamSignals
        Get
            Return _Signals
        End Get
    End Property

    Private WithEvents _GiveWayData As TrafficStreamGiveWayData
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property GiveWayData As TrafficStreamGiveWayData
        Get
            Return _GiveWayData
        End Get
    End Property

    Private WithEvents _Normal As Normal
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Normal As Normal
        Get
            Return _Normal
        End Get
    End Property

    Private WithEvents _Buses As Buses
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Buses As Buses
        Get
            Return _Buses
        End Get
    End Property

    Private WithEvents _Trams As Trams
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Trams As Trams
        Get
            Return _Trams
        End Get
    End Property

    Private WithEvents _Sources As TrafficStreamSources
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Sources As TrafficStreamSources
        Get
            Return _Sources
        End Get
    End Property

    Private WithEvents _Flares As TransytResults.FlareCollection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Flares As TransytResults.FlareCollection
        Get
            Return _Flares
        End Get
    End Property

    Private WithEvents _Lanes As TransytResults.LaneCollection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property Lanes As TransytResults.LaneCollection
        Get
            Return _Lanes
        End Get
    End Property

    Private WithEvents _PathSegments As TransytResults.PathSegmentCollection
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PathSegments As TransytResults.PathSegmentCollection
        Get
            Return _PathSegments
        End Get
    End Property

    Private WithEvents _PathSegmentsFeeder As TransytResults.PathSegmentsFeeder
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property PathSegmentsFeeder As TransytResults.PathSegmentsFeeder
        Get
            Return _PathSegmentsFeeder
        End Get
    End Property

    Private WithEvents _NormalResultss As Core.TimeSegmentCollection(Of TransytResults.NormalResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property NormalResultss As Core.ITimeSegmentList(Of TransytResults.NormalResults)
        Get
            Return _NormalResultss
        End Get
    End Property

    Private WithEvents _BusResultss As Core.TimeSegmentCollection(Of TransytResults.BusResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property BusResultss As Core.ITimeSegmentList(Of TransytResults.BusResults)
        Get
            Return _BusResultss
        End Get
    End Property

    Private WithEvents _TramResultss As Core.TimeSegmentCollection(Of TransytResults.TramResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property TramResultss As Core.ITimeSegmentList(Of TransytResults.TramResults)
        Get
            Return _TramResultss
        End Get
    End Property

    Private WithEvents _Resultss As Core.TimeSegmentCollection(Of TrafficStreamResults)
    <Core.CollectionItem(True, True)>
    Public ReadOnly Property Resultss As Core.ITimeSegmentList(Of TrafficStreamResults)
        Get
            Return _Resultss
        End Get
    End Property

    Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem
        Get
            Return _AnalysisSetDataGroup
        End Get
    End Property

    Private WithEvents _ResultSetDataGroup As DataTypes.ResultSetField
    <Core.CollectionItem(True, False)>
    Public ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField
        Get
            Return _ResultSetDataGroup
        End Get
    End Property

    ''' <summary>
    ''' Shortcut for the normal case: it gives default values to every field and adds one default
    ''' entry to each time-segment list.
    ''' </summary>
    Public Sub New(parentIn As TransytResults.TrafficStreamCollection)
        Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Pass SetDefaults False when values will be loaded right after, as WriteXml does for its
    ''' nested entries. Otherwise default entries would have to be cleared again.
    ''' </summary>
    Public Sub New(parentIn As TransytResults.TrafficStreamCollection, SetDefaults As Boolean)
        _parent = parentIn
        ' The parent must already have a schema with a "TrafficStream" child before this runs,
        ' because every member below is created against the schema looked up here.
        _schema = _parent.Schema.Children("TrafficStream")
        ' Each leaf member is created with its element name. The same string is the tag WriteXml
        ' looks for and WriteText writes, so renaming one side alone breaks round-tripping.
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
        _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
        _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
        _AutoLength = New DataTypes.BoolDataItem(Me, "AutoLength")
        _Length = New DataTypes.DistanceNode(Me, "Length")
        _HasRestrictedFlow = New DataTypes.BoolDataItem(Me, "HasRestrictedFlow")
        _SaturationFlowSource = New TransytResults.SaturationFlowSourceSetting(Me, "SaturationFlowSource")
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, "SaturationFlow")
        _AutoCalculateCellSaturationFlow = New DataTypes.BoolDataItem(Me, "AutoCalculateCellSaturationFlow")
        _CellSaturationFlow = New DataTypes.FlowPcuNode(Me, "CellSaturationFlow")
        _IsSignalControlled = New DataTypes.BoolDataItem(Me, "IsSignalControlled")
        _IsGiveWay = New DataTypes.BoolDataItem(Me, "IsGiveWay")
        _TrafficType = New TransytResults.TrafficTypeSetting(Me, "TrafficType")
        _FirstDetectorLocation = New DataTypes.DistanceNode(Me, "FirstDetectorLocation")
        _EnableTrafficTurningOnRed = New DataTypes.BoolDataItem(Me, "EnableTrafficTurningOnRed")
        _TrafficTurningFlowOnRed = New DataTypes.FlowPcuNode(Me, "TrafficTurningFlowOnRed")
        ' Child groups and collections get the SetDefaults flag, so each one decides its own
        ' defaults in the same pass.
        _Modelling = New TrafficStreamModelling(Me, SetDefaults)
        ' The time-segment collections take only a name. They start empty in every case and are
        ' filled only in the SetDefaults branch below.
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowSummary)(Me, "Flows")
        _Signals = New TrafficStreamSignals(Me, SetDefaults)
        _GiveWayData = New TrafficStreamGiveWayData(Me, SetDefaults)
        _Normal = New Normal(Me, SetDefaults)
        _Buses = New Buses(Me, SetDefaults)
        _Trams = New Trams(Me, SetDefaults)
        _Sources = New TrafficStreamSources(Me, SetDefaults)
        _Flares = New TransytResults.FlareCollection(Me, SetDefaults)
        _Lanes = New TransytResults.LaneCollection(Me, SetDefaults)
        _PathSegments = New TransytResults.PathSegmentCollection(Me, SetDefaults)
        _PathSegmentsFeeder = New TransytResults.PathSegmentsFeeder(Me, SetDefaults)
        _NormalResultss = New Core.TimeSegmentCollection(Of TransytResults.NormalResults)(Me, "NormalResults")
        _BusResultss = New Core.TimeSegmentCollection(Of TransytResults.BusResults)(Me, "BusResults")
        _TramResultss = New Core.TimeSegmentCollection(Of TransytResults.TramResults)(Me, "TramResults")
        _Resultss = New Core.TimeSegmentCollection(Of TrafficStreamResults)(Me, "Results")
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
        ' With SetDefaults False, every time-segment list stays empty and no field is initialised.
        ' The caller must load or copy values before indexing, for example with GetFlowAt(0).
        If SetDefaults Then
            ' Each list gets exactly one entry here. After default construction, Flowss,
            ' NormalResultss, BusResultss, TramResultss and Resultss each hold a count of 1.
            _Flowss.Add(New TransytResults.FlowSummary(Me, SetDefaults))
            _NormalResultss.Add(New TransytResults.NormalResults(Me, SetDefaults))
            _BusResultss.Add(New TransytResults.BusResults(Me, SetDefaults))
            _TramResultss.Add(New TransytResults.TramResults(Me, SetDefaults))
            _Resultss.Add(New TrafficStreamResults(Me, SetDefaults))
            ' The sixteen scalar fields are initialised in the same order they are declared. The
            ' grouped children and the two data-group items at the end are not initialised here.
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoLength)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Length)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasRestrictedFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlowSource)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AutoCalculateCellSaturationFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CellSaturationFlow)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsSignalControlled)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsGiveWay)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficType)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FirstDetectorLocation)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableTrafficTurningOnRed)
            Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficTurningFlowOnRed)
        End If
    End Sub

    ''' <summary>
    ''' Builds an empty structural twin of itemToClone. Each member reuses the clone's member
    ''' schema, and grouped children are built from their counterparts. No field value is copied and
    ''' the time-segment lists stay empty; Merge follows this with AddChild to copy the data.
    ''' </summary>
    Public Sub New(parentIn As TransytResults.TrafficStreamCollection, itemToClone As TrafficStream)
        _parent = parentIn
        ' Takes the schema object from the source stream instead of looking it up through
        ' parentIn. This lets the copy sit under a different parent collection whose schema lookup
        ' might not be used.
        _schema = itemToClone.Schema
        _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
        _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
        _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
        _AutoLength = New DataTypes.BoolDataItem(Me, itemToClone._AutoLength.Schema)
        _Length = New DataTypes.DistanceNode(Me, itemToClone._Length.Schema)
        _HasRestrictedFlow = New DataTypes.BoolDataItem(Me, itemToClone._HasRestrictedFlow.Schema)
        _SaturationFlowSource = New TransytResults.SaturationFlowSourceSetting(Me, itemToClone._SaturationFlowSource.Schema)
        _SaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
        _AutoCalculateCellSaturationFlow = New DataTypes.BoolDataItem(Me, itemToClone._AutoCalculateCellSaturationFlow.Schema)
        _CellSaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CellSaturationFlow.Schema)
        _IsSignalControlled = New DataTypes.BoolDataItem(Me, itemToClone._IsSignalControlled.Schema)
        _IsGiveWay = New DataTypes.BoolDataItem(Me, itemToClone._IsGiveWay.Schema)
        _TrafficType = New TransytResults.TrafficTypeSetting(Me, itemToClone._TrafficType.Schema)
        _FirstDetectorLocation = New DataTypes.DistanceNode(Me, itemToClone._FirstDetectorLocation.Schema)
        _EnableTrafficTurningOnRed = New DataTypes.BoolDataItem(Me, itemToClone._EnableTrafficTurningOnRed.Schema)
        _TrafficTurningFlowOnRed = New DataTypes.FlowPcuNode(Me, itemToClone._TrafficTurningFlowOnRed.Schema)
        ' Child groups get the whole source object, so each one decides how much of it to clone in
        ' its own constructor.
        _Modelling = New TrafficStreamModelling(Me, itemToClone._Modelling)
        ' Only the schema is taken from the source list. The entries are added later by AddChild,
        ' each merged under this stream.
        _Flowss = New Core.TimeSegmentCollection(Of TransytResults.FlowSummary)(Me, itemToClone._Flowss.Schema)
        _Signals = New TrafficStreamSignals(Me, itemToClone._Signals)
        _GiveWayData = New TrafficStreamGiveWayData(Me, itemToClone._GiveWayData)
        _Normal = New Normal(Me, itemToClone._Normal)
        _Buses = New Buses(Me, itemToClone._Buses)
        _Trams = New Trams(Me, itemToClone._Trams)
        _Sources = New TrafficStreamSources(Me, itemToClone._Sources)
        _Flares = New TransytResults.FlareCollection(Me, itemToClone._Flares)
        _Lanes = New TransytResults.LaneCollection(Me, itemToClone._Lanes)
        _PathSegments = New TransytResults.PathSegmentCollection(Me, itemToClone._PathSegments)
        _PathSegmentsFeeder = New TransytResults.PathSegmentsFeeder(Me, itemToClone._PathSegmentsFeeder)
        _NormalResultss = New Core.TimeSegmentCollection(Of TransytResults.NormalResults)(Me, itemToClone._NormalResultss.Schema)
        _BusResultss = New Core.TimeSegmentCollection(Of TransytResults.BusResults)(Me, itemToClone._BusResultss.Schema)
        _TramResultss = New Core.TimeSegmentCollection(Of TransytResults.TramResults)(Me, itemToClone._TramResultss.Schema)
        _Resultss = New Core.TimeSegmentCollection(Of TrafficStreamResults)(Me, itemToClone._Resultss.Schema)
        _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
        _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
    End Sub

    ''' <summary>
    ''' Becomes True after the first Dispose call, including a call with disposing False, which
    ''' releases nothing.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' With disposing True, each member is disposed and then set to Nothing. Setting a WithEvents
    ''' field to Nothing also detaches its handler, so no change events arrive after disposal.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The guard makes repeated calls harmless. A second call skips all member access, which
        ' matters because the fields are already Nothing by then.
        If Not _isDisposed Then
            If disposing Then
                _ID.Dispose()
                _ID = Nothing
                _Name.Dispose()
                _Name = Nothing
                _Description.Dispose()
                _Description = Nothing
                _AutoLength.Dispose()
                _AutoLength = Nothing
                _Length.Dispose()
                _Length = Nothing
                _HasRestrictedFlow.Dispose()
                _HasRestrictedFlow = Nothing
                _SaturationFlowSource.Dispose()
                _SaturationFlowSource = Nothing
                _SaturationFlow.Dispose()
                _SaturationFlow = Nothing
                _AutoCalculateCellSaturationFlow.Dispose()
                _AutoCalculateCellSaturationFlow = Nothing
                _CellSaturationFlow.Dispose()
                _CellSaturationFlow = Nothing
                _IsSignalControlled.Dispose()
                _IsSignalControlled = Nothing
                _IsGiveWay.Dispose()
                _IsGiveWay = Nothing
                _TrafficType.Dispose()
                _TrafficType = Nothing
                _FirstDetectorLocation.Dispose()
                _FirstDetectorLocation = Nothing
                _EnableTrafficTurningOnRed.Dispose()
                _EnableTrafficTurningOnRed = Nothing
                _TrafficTurningFlowOnRed.Dispose()
                _TrafficTurningFlowOnRed = Nothing
                _Modelling.Dispose()
                _Modelling = Nothing
                ' The entries inside each time-segment list are disposed one by one before Clear,
                ' because clearing the collection is not relied on to dispose what it holds.
                For Each flow As TransytResults.FlowSummary In _Flowss
                    flow.Dispose()
                Next
                _Flowss.Clear()
                _Flowss = Nothing
                _Signals.Dispose()
                _Signals = Nothing
                _GiveWayData.Dispose()
                _GiveWayData = Nothing
                _Normal.Dispose()
                _Normal = Nothing
                _Buses.Dispose()
                _Buses = Nothing
                _Trams.Dispose()
                _Trams = Nothing
                _Sources.Dispose()
                _Sources = Nothing
                _Flares.Dispose()
                _Flares = Nothing
                _Lanes.Dispose()
                _Lanes = Nothing
                _PathSegments.Dispose()
                _PathSegments = Nothing
                _PathSegmentsFeeder.Dispose()
                _PathSegmentsFeeder = Nothing
                For Each normalResult As TransytResults.NormalResults In _NormalResultss
                    normalResult.Dispose()
                Next
                _NormalResultss.Clear()
                _NormalResultss = Nothing
                For Each busResult As TransytResults.BusResults In _BusResultss
                    busResult.Dispose()
                Next
                _BusResultss.Clear()
                _BusResultss = Nothing
                For Each tramResult As TransytResults.TramResults In _TramResultss
                    tramResult.Dispose()
                Next
                _TramResultss.Clear()
                _TramResultss = Nothing
                For Each result As TrafficStreamResults In _Resultss
                    result.Dispose()
                Next
                _Resultss.Clear()
                _Resultss = Nothing
                _AnalysisSetDataGroup.Dispose()
                _AnalysisSetDataGroup = Nothing
                _ResultSetDataGroup.Dispose()
                _ResultSetDataGroup = Nothing
                ' The parent link is cut last. Until this point the members being disposed can
                ' still reach the stream's parent.
                _parent = Nothing
            End If
        End If
        ' Outside both If blocks, so the flag is set even when disposing is False or the object
        ' was already disposed.
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' Runs the managed cleanup path, then tells the garbage collector not to finalize this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Produces a full copy of this stream under parentObject. parentObject must be a
    ''' TrafficStreamCollection, or the CType throws InvalidCastException.
    ''' </summary>
    Public Function Merge(parentObject As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
        Dim newParent As TransytResults.TrafficStreamCollection = CType(parentObject, TransytResults.TrafficStreamCollection)
        ' First builds the empty structural copy with the same schemas, whose time-segment lists
        ' are still empty.
        Dim copy As New TrafficStream(newParent, Me)
        ' Then fills that copy from this stream. The copy ends up with equal field values and
        ' freshly merged list entries, rather than sharing entries with this stream.
        copy.AddChild(Me)
        Return copy
    End Function

    ''' <summary>
    ''' Overwrites this stream's data with node's data. Scalars use CopyFrom, groups recurse through
    ''' their own AddChild, and each time-segment list is rebuilt from the source. node must be a
    ''' TrafficStream.
    ''' </summary>
    Public Sub AddChild(node As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
        Dim source As TrafficStream = CType(node, TrafficStream)
        ' Field values are copied, not objects. Each field stays owned by this stream and keeps
        ' its change-event wiring.
        _ID.CopyFrom(source._ID)
        _Name.CopyFrom(source._Name)
        _Description.CopyFrom(source._Description)
        _AutoLength.CopyFrom(source._AutoLength)
        _Length.CopyFrom(source._Length)
        _HasRestrictedFlow.CopyFrom(source._HasRestrictedFlow)
        _SaturationFlowSource.CopyFrom(source._SaturationFlowSource)
        _SaturationFlow.CopyFrom(source._SaturationFlow)
        _AutoCalculateCellSaturationFlow.CopyFrom(source._AutoCalculateCellSaturationFlow)
        _CellSaturationFlow.CopyFrom(source._CellSaturationFlow)
        _IsSignalControlled.CopyFrom(source._IsSignalControlled)
        _IsGiveWay.CopyFrom(source._IsGiveWay)
        _TrafficType.CopyFrom(source._TrafficType)
        _FirstDetectorLocation.CopyFrom(source._FirstDetectorLocation)
        _EnableTrafficTurningOnRed.CopyFrom(source._EnableTrafficTurningOnRed)
        _TrafficTurningFlowOnRed.CopyFrom(source._TrafficTurningFlowOnRed)
        ' Grouped children are merged in place instead of replaced, so the instances this stream
        ' owns, and their event hookups, survive.
        _Modelling.AddChild(source._Modelling)
        ' Clearing first makes the result a replacement, not an append. A source with 3 flow
        ' entries leaves exactly 3 here, whatever was there before.
        _Flowss.Clear()
        For Each flow As TransytResults.FlowSummary In source._Flowss
            ' Each source entry is merged with this stream as its new parent, so the added entry
            ' belongs to this stream rather than to the source.
            _Flowss.Add(CType(flow.Merge(Me), TransytResults.FlowSummary))
        Next
        _Signals.AddChild(source._Signals)
        _GiveWayData.AddChild(source._GiveWayData)
        _Normal.AddChild(source._Normal)
        _Buses.AddChild(source._Buses)
        _Trams.AddChild(source._Trams)
        _Sources.AddChild(source._Sources)
        _Flares.AddChild(source._Flares)
        _Lanes.AddChild(source._Lanes)
        _PathSegments.AddChild(source._PathSegments)
        _PathSegmentsFeeder.AddChild(source._PathSegmentsFeeder)
        ' The other time-segment lists follow the same clear-then-merge pattern as Flows. An empty
        ' source list leaves the target list empty.
        _NormalResultss.Clear()
        For Each normalResult As TransytResults.NormalResults In source._NormalResultss
            _NormalResultss.Add(CType(normalResult.Merge(Me), TransytResults.NormalResults))
        Next
        _BusResultss.Clear()
        For Each busResult As TransytResults.BusResults In source._BusResultss
            _BusResultss.Add(CType(busResult.Merge(Me), TransytResults.BusResults))
        Next
        _TramResultss.Clear()
        For Each tramResult As TransytResults.TramResults In source._TramResultss
            _TramResultss.Add(CType(tramResult.Merge(Me), TransytResults.TramResults))
        Next
        _Resultss.Clear()
        For Each result As TrafficStreamResults In source._Resultss
            _Resultss.Add(CType(result.Merge(Me), TrafficStreamResults))
        Next
        _AnalysisSetDataGroup.AddChild(source._AnalysisSetDataGroup)
        _ResultSetDataGroup.AddChild(source._ResultSetDataGroup)
    End Sub

    ''' <summary>
    ''' Loads this stream from node by selecting each child element by name. Element order in the
    ''' XML does not matter for single values. A missing single element leaves that member's current
    ''' value as it was.
    ''' </summary>
    Public Sub WriteXml(node As XmlNode) Implements Core.IModelObject.WriteXml
        ' The simple values use ReadXml, while the distance, flow and setting nodes use
        ' LoadFromXml. The choice follows the member's type, so a new member must use the method
        ' its type provides.
        Dim idNode As XmlNode = node.SelectSingleNode("ID")
        If idNode IsNot Nothing Then
            _ID.ReadXml(idNode)
        End If
        Dim nameNode As XmlNode = node.SelectSingleNode("Name")
        If nameNode IsNot Nothing Then
            _Name.ReadXml(nameNode)
        End If
        Dim descriptionNode As XmlNode = node.SelectSingleNode("Description")
        If descriptionNode IsNot Nothing Then
            _Description.ReadXml(descriptionNode)
        End If
        Dim autoLengthNode As XmlNode = node.SelectSingleNode("AutoLength")
        If autoLengthNode IsNot Nothing Then
            _AutoLength.ReadXml(autoLengthNode)
        End If
        Dim lengthNode As XmlNode = node.SelectSingleNode("Length")
        If lengthNode IsNot Nothing Then
            _Length.LoadFromXml(lengthNode)
        End If
        Dim hasRestrictedFlowNode As XmlNode = node.SelectSingleNode("HasRestrictedFlow")
        If hasRestrictedFlowNode IsNot Nothing Then
            _HasRestrictedFlow.ReadXml(hasRestrictedFlowNode)
        End If
        Dim saturationFlowSourceNode As XmlNode = node.SelectSingleNode("SaturationFlowSource")
        If saturationFlowSourceNode IsNot Nothing Then
            _SaturationFlowSource.LoadFromXml(saturationFlowSourceNode)
        End If
        Dim saturationFlowNode As XmlNode = node.SelectSingleNode("SaturationFlow")
        If saturationFlowNode IsNot Nothing Then
            _SaturationFlow.LoadFromXml(saturationFlowNode)
        End If
        Dim autoCalculateNode As XmlNode = node.SelectSingleNode("AutoCalculateCellSaturationFlow")
        If autoCalculateNode IsNot Nothing Then
            _AutoCalculateCellSaturationFlow.ReadXml(autoCalculateNode)
        End If
        Dim cellSaturationFlowNode As XmlNode = node.SelectSingleNode("CellSaturationFlow")
        If cellSaturationFlowNode IsNot Nothing Then
            _CellSaturationFlow.LoadFromXml(cellSaturationFlowNode)
        End If
        Dim isSignalControlledNode As XmlNode = node.SelectSingleNode("IsSignalControlled")
        If isSignalControlledNode IsNot Nothing Then
            _IsSignalControlled.ReadXml(isSignalControlledNode)
        End If
        Dim isGiveWayNode As XmlNode = node.SelectSingleNode("IsGiveWay")
        If isGiveWayNode IsNot Nothing Then
            _IsGiveWay.ReadXml(isGiveWayNode)
        End If
        Dim trafficTypeNode As XmlNode = node.SelectSingleNode("TrafficType")
        If trafficTypeNode IsNot Nothing Then
            _TrafficType.LoadFromXml(trafficTypeNode)
        End If
        Dim firstDetectorLocationNode As XmlNode = node.SelectSingleNode("FirstDetectorLocation")
        If firstDetectorLocationNode IsNot Nothing Then
            _FirstDetectorLocation.LoadFromXml(firstDetectorLocationNode)
        End If
        Dim enableTurningOnRedNode As XmlNode = node.SelectSingleNode("EnableTrafficTurningOnRed")
        If enableTurningOnRedNode IsNot Nothing Then
            _EnableTrafficTurningOnRed.ReadXml(enableTurningOnRedNode)
        End If
        Dim turningFlowOnRedNode As XmlNode = node.SelectSingleNode("TrafficTurningFlowOnRed")
        If turningFlowOnRedNode IsNot Nothing Then
            _TrafficTurningFlowOnRed.LoadFromXml(turningFlowOnRedNode)
        End If
        ' Grouped children load themselves from their own sub-node by calling the same WriteXml
        ' method on that node.
        Dim modellingNode As XmlNode = node.SelectSingleNode("Modelling")
        If modellingNode IsNot Nothing Then
            _Modelling.WriteXml(modellingNode)
        End If
        ' Repeated lists are always cleared, even when the XML has no matching elements. A node
        ' with no Flows elements therefore leaves Flowss empty rather than keeping the defaults.
        _Flowss.Clear()
        For Each flowNode As XmlNode In node.SelectNodes("Flows")
            ' Entries are built without defaults because their values come straight from the
            ' element. They are then added in the order SelectNodes returns them, which is
            ' document order, so index 0 is the first Flows element.
            Dim newFlow As New TransytResults.FlowSummary(Me, False)
            newFlow.WriteXml(flowNode)
            _Flowss.Add(newFlow)
        Next
        Dim signalsNode As XmlNode = node.SelectSingleNode("Signals")
        If signalsNode IsNot Nothing Then
            _Signals.WriteXml(signalsNode)
        End If
        Dim giveWayDataNode As XmlNode = node.SelectSingleNode("GiveWayData")
        If giveWayDataNode IsNot Nothing Then
            _GiveWayData.WriteXml(giveWayDataNode)
        End If
        Dim normalNode As XmlNode = node.SelectSingleNode("Normal")
        If normalNode IsNot Nothing Then
            _Normal.WriteXml(normalNode)
        End If
        Dim busesNode As XmlNode = node.SelectSingleNode("Buses")
        If busesNode IsNot Nothing Then
            _Buses.WriteXml(busesNode)
        End If
        Dim tramsNode As XmlNode = node.SelectSingleNode("Trams")
        If tramsNode IsNot Nothing Then
            _Trams.WriteXml(tramsNode)
        End If
        Dim sourcesNode As XmlNode = node.SelectSingleNode("Sources")
        If sourcesNode IsNot Nothing Then
            _Sources.WriteXml(sourcesNode)
        End If
        Dim flaresNode As XmlNode = node.SelectSingleNode("Flares")
        If flaresNode IsNot Nothing Then
            _Flares.WriteXml(flaresNode)
        End If
        Dim lanesNode As XmlNode = node.SelectSingleNode("Lanes")
        If lanesNode IsNot Nothing Then
            _Lanes.WriteXml(lanesNode)
        End If
        Dim pathSegmentsNode As XmlNode = node.SelectSingleNode("PathSegments")
        If pathSegmentsNode IsNot Nothing Then
            _PathSegments.WriteXml(pathSegmentsNode)
        End If
        Dim pathSegmentsFeederNode As XmlNode = node.SelectSingleNode("PathSegmentsFeeder")
        If pathSegmentsFeederNode IsNot Nothing Then
            _PathSegmentsFeeder.WriteXml(pathSegmentsFeederNode)
        End If
        ' The same clear-and-rebuild pattern is used for NormalResults, BusResults, TramResults
        ' and Results, each read from the element with that name.
        _NormalResultss.Clear()
        For Each normalResultNode As XmlNode In node.SelectNodes("NormalResults")
            Dim newNormalResult As New TransytResults.NormalResults(Me, False)
            newNormalResult.WriteXml(normalResultNode)
            _NormalResultss.Add(newNormalResult)
        Next
        _BusResultss.Clear()
        For Each busResultNode As XmlNode In node.SelectNodes("BusResults")
            Dim newBusResult As New TransytResults.BusResults(Me, False)
            newBusResult.WriteXml(busResultNode)
            _BusResultss.Add(newBusResult)
        Next
        _TramResultss.Clear()
        For Each tramResultNode As XmlNode In node.SelectNodes("TramResults")
            Dim newTramResult As New TransytResults.TramResults(Me, False)
            newTramResult.WriteXml(tramResultNode)
            _TramResultss.Add(newTramResult)
        Next
        _Resultss.Clear()
        For Each resultNode As XmlNode In node.SelectNodes("Results")
            Dim newResult As New TrafficStreamResults(Me, False)
            newResult.WriteXml(resultNode)
            _Resultss.Add(newResult)
        Next
        ' The two data-group fields are read last, but because lookup is by name this has no
        ' effect on the result.
        Dim analysisSetNode As XmlNode = node.SelectSingleNode("AnalysisSetDataGroup")
        If analysisSetNode IsNot Nothing Then
            _AnalysisSetDataGroup.ReadXml(analysisSetNode)
        End If
        Dim resultSetNode As XmlNode = node.SelectSingleNode("ResultSetDataGroup")
        If resultSetNode IsNot Nothing Then
            _ResultSetDataGroup.ReadXml(resultSetNode)
        End If
    End Sub

    ''' <summary>
    ''' Writes the stream as element text into writer, in a fixed order: scalar fields, grouped
    ''' children and lists, then the two data-group fields. Nothing at all is written when the
    ''' permission check fails.
    ''' </summary>
    Public Sub WriteText(writer As StreamWriter) Implements Core.IModelObject.WriteText
        Dim text As String
        ' When the check fails, the whole stream and all its children are left out of the output,
        ' not just its fields.
        If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
            ' The opening and closing tags use WriteLine, while each field uses Write, so all
            ' field elements of one stream end up on a single line.
            writer.WriteLine("<TrafficStream>")
            ' A field that produces empty text is written as a self-closing element. For example,
            ' an empty Name gives "<Name/>" instead of "<Name></Name>".
            text = _ID.GetXmlText()
            If text = "" Then
                writer.Write("<ID/>")
            Else
                writer.Write("<ID>" & text & "</ID>")
            End If
            text = _Name.GetXmlText()
            If text = "" Then
                writer.Write("<Name/>")
            Else
                writer.Write("<Name>" & text & "</Name>")
            End If
            text = _Description.GetXmlText()
            If text = "" Then
                writer.Write("<Description/>")
            Else
                writer.Write("<Description>" & text & "</Description>")
            End If
            ' Each member type provides its text through its own method: GetXmlText, WriteXml,
            ' ToXmlValue or SaveToXml. The method used here must match the member's type.
            text = _AutoLength.WriteXml()
            If text = "" Then
                writer.Write("<AutoLength/>")
            Else
                writer.Write("<AutoLength>" & text & "</AutoLength>")
            End If
            text = _Length.ToXmlValue()
            If text = "" Then
                writer.Write("<Length/>")
            Else
                writer.Write("<Length>" & text & "</Length>")
            End If
            text = _HasRestrictedFlow.WriteXml()
            If text = "" Then
                writer.Write("<HasRestrictedFlow/>")
            Else
                writer.Write("<HasRestrictedFlow>" & text & "</HasRestrictedFlow>")
            End If
            text = _SaturationFlowSource.SaveToXml()
            If text = "" Then
                writer.Write("<SaturationFlowSource/>")
            Else
                writer.Write("<SaturationFlowSource>" & text & "</SaturationFlowSource>")
            End If
            text = _SaturationFlow.ToXmlValue()
            If text = "" Then
                writer.Write("<SaturationFlow/>")
            Else
                writer.Write("<SaturationFlow>" & text & "</SaturationFlow>")
            End If
            text = _AutoCalculateCellSaturationFlow.WriteXml()
            If text = "" Then
                writer.Write("<AutoCalculateCellSaturationFlow/>")
            Else
                writer.Write("<AutoCalculateCellSaturationFlow>" & text & "</AutoCalculateCellSaturationFlow>")
            End If
            text = _CellSaturationFlow.ToXmlValue()
            If text = "" Then
                writer.Write("<CellSaturationFlow/>")
            Else
                writer.Write("<CellSaturationFlow>" & text & "</CellSaturationFlow>")
            End If
            text = _IsSignalControlled.WriteXml()
            If text = "" Then
                writer.Write("<IsSignalControlled/>")
            Else
                writer.Write("<IsSignalControlled>" & text & "</IsSignalControlled>")
            End If
            text = _IsGiveWay.WriteXml()
            If text = "" Then
                writer.Write("<IsGiveWay/>")
            Else
                writer.Write("<IsGiveWay>" & text & "</IsGiveWay>")
            End If
            text = _TrafficType.SaveToXml()
            If text = "" Then
                writer.Write("<TrafficType/>")
            Else
                writer.Write("<TrafficType>" & text & "</TrafficType>")
            End If
            text = _FirstDetectorLocation.ToXmlValue()
            If text = "" Then
                writer.Write("<FirstDetectorLocation/>")
            Else
                writer.Write("<FirstDetectorLocation>" & text & "</FirstDetectorLocation>")
            End If
            text = _EnableTrafficTurningOnRed.WriteXml()
            If text = "" Then
                writer.Write("<EnableTrafficTurningOnRed/>")
            Else
                writer.Write("<EnableTrafficTurningOnRed>" & text & "</EnableTrafficTurningOnRed>")
            End If
            text = _TrafficTurningFlowOnRed.ToXmlValue()
            If text = "" Then
                writer.Write("<TrafficTurningFlowOnRed/>")
            Else
                writer.Write("<TrafficTurningFlowOnRed>" & text & "</TrafficTurningFlowOnRed>")
            End If
            ' Children write their own tags. This class adds no wrapper around them and no wrapper
            ' around each time-segment list.
            _Modelling.WriteText(writer)
            ' Each list entry is written as its own element in list order. WriteXml reads them
            ' back into the same order, so index positions survive a round trip.
            For Each flow As TransytResults.FlowSummary In _Flowss
                flow.WriteText(writer)
            Next
            _Signals.WriteText(writer)
            _GiveWayData.WriteText(writer)
            _Normal.WriteText(writer)
            _Buses.WriteText(writer)
            _Trams.WriteText(writer)
            _Sources.WriteText(writer)
            _Flares.WriteText(writer)
            _Lanes.WriteText(writer)
            _PathSegments.WriteText(writer)
            _PathSegmentsFeeder.WriteText(writer)
            For Each normalResult As TransytResults.NormalResults In _NormalResultss
                normalResult.WriteText(writer)
            Next
            For Each busResult As TransytResults.BusResults In _BusResultss
                busResult.WriteText(writer)
            Next
            For Each tramResult As TransytResults.TramResults In _TramResultss
                tramResult.WriteText(writer)
            Next
            For Each result As TrafficStreamResults In _Resultss
                result.WriteText(writer)
            Next
            ' The two data-group fields are written after all children, just before the closing
            ' tag.
            text = _AnalysisSetDataGroup.GetXmlText()
            If text = "" Then
                writer.Write("<AnalysisSetDataGroup/>")
            Else
                writer.Write("<AnalysisSetDataGroup>" & text & "</AnalysisSetDataGroup>")
            End If
            text = _ResultSetDataGroup.GetXmlText()
            If text = "" Then
                writer.Write("<ResultSetDataGroup/>")
            Else
                writer.Write("<ResultSetDataGroup>" & text & "</ResultSetDataGroup>")
            End If
            ' Closing tag of the block opened at the start; it is written only when the permission
            ' check passed.
            writer.WriteLine("</TrafficStream>")
        End If
    End Sub

    ''' <summary>
    ''' A single handler covers every member's change event. It re-raises the event so that
    ''' listeners on the stream hear about any change inside it.
    ''' </summary>
    Private Sub OnMemberDataChanged(sender As Core.IHierarchyNode, e As Core.IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _AutoLength.DataChangedEvent, _Length.DataChangedEvent, _HasRestrictedFlow.DataChangedEvent, _SaturationFlowSource.DataChangedEvent, _SaturationFlow.DataChangedEvent, _AutoCalculateCellSaturationFlow.DataChangedEvent, _CellSaturationFlow.DataChangedEvent, _IsSignalControlled.DataChangedEvent, _IsGiveWay.DataChangedEvent, _TrafficType.DataChangedEvent, _FirstDetectorLocation.DataChangedEvent, _EnableTrafficTurningOnRed.DataChangedEvent, _TrafficTurningFlowOnRed.DataChangedEvent, _Modelling.DataChangedEvent, _Flowss.DataChangedEvent, _Signals.DataChangedEvent, _GiveWayData.DataChangedEvent, _Normal.DataChangedEvent, _Buses.DataChangedEvent, _Trams.DataChangedEvent, _Sources.DataChangedEvent, _Flares.DataChangedEvent, _Lanes.DataChangedEvent, _PathSegments.DataChangedEvent, _PathSegmentsFeeder.DataChangedEvent, _NormalResultss.DataChangedEvent, _BusResultss.DataChangedEvent, _TramResultss.DataChangedEvent, _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
        ' The original sender is kept, not replaced with Me, so a listener can tell which member
        ' changed.
        RaiseEvent DataChangedEvent(sender, e)
    End Sub

    ''' <summary>
    ''' The connection ID is the string form of DisplayID. It is rebuilt on each read, so it follows
    ''' any change to the data that BuildTrafficStreamId uses.
    ''' </summary>
    Private ReadOnly Property ConnectableID As String Implements Framework.DataModel.IisConnectableObject.ID
        Get
            Return DisplayID.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Looks up connections in the Cache found five Parent steps up. The stream must be attached
    ''' through the full chain, or a null reference is hit partway up.
    ''' </summary>
    Public ReadOnly Property Downstreams As IEnumerable(Of Core.IConnectable) Implements Framework.DataModel.IisConnectableObject.Downstreams
        Get
            ' The cache is keyed by this stream object itself, not by its ID.
            Return Parent.Parent.Parent.Parent.Parent.Cache.DownstreamConnectors(Me)
        End Get
    End Property

    ''' <summary>
    ''' Same lookup path as Downstreams, asking the cache for the upstream side instead.
    ''' </summary>
    Public ReadOnly Property Upstreams As IEnumerable(Of Core.IConnectable) Implements Framework.DataModel.IisConnectableObject.Upstreams
        Get
            Return Parent.Parent.Parent.Parent.Parent.Cache.UpstreamConnectors(Me)
        End Get
    End Property

    ''' <summary>
    ''' Helper method to retrieve flow definition at level i.
    ''' </summary>
    ''' <param name="i"></param>
    ''' <returns>The flow definition at level i.</returns>
    Public Function GetFlowAt(ByVal i As Integer) As TransytResults.FlowSummary
        ' Indexes the list directly, so i counts from 0.
        Return Flowss(i)
    End Function

    ''' <summary>
    ''' Zero-based index into Resultss; the other Get…At helpers below work the same way on their
    ''' own lists.
    ''' </summary>
    Public Function GetResultAt(ByVal i As Integer) As TrafficStreamResults
        Return Resultss(i)
    End Function

    Public Function GetNormalResultAt(ByVal i As Integer) As TransytResults.NormalResults
        Return NormalResultss(i)
    End Function

    Public Function GetBusResultAt(ByVal i As Integer) As TransytResults.BusResults
        Return BusResultss(i)
    End Function

    Public Function GetTramResultAt(ByVal i As Integer) As TransytResults.TramResults
        Return TramResultss(i)
    End Function

    ''' <summary>
    ''' Returns the first source whose kind is TrafficStream and whose SourceTrafficStream text
    ''' equals the string form of streamId. It returns Nothing when no source matches, including
    ''' when Sources is empty.
    ''' </summary>
    Public Function FindSourceByDisplayId(streamId As App.TransytHelpers.ArmTrafficStreamId) As TrafficStreamSourcesSource
        Return Sources.Sources.Select(Function(s) s).Where(Function(s) s.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream And s.SourceTrafficStream.Value = streamId.ToString()).FirstOrDefault()
    End Function

    ''' <summary>
    ''' A new ArmTrafficStreamId is built on every access from BuildTrafficStreamId(Me, False), so
    ''' callers should not expect the same instance twice.
    ''' </summary>
    Public ReadOnly Property DisplayID() As App.TransytHelpers.ArmTrafficStreamId
        Get
            Return New App.TransytHelpers.ArmTrafficStreamId(App.TransytHelpers.ArmTrafficStreamId.BuildTrafficStreamId(Me, False))
        End Get
    End Property


    ''' <summary>
    ''' Upstream links and upstream traffic streams come from the shared cache. UpstreamObj below
    ''' reads this stream's own Sources instead.
    ''' </summary>
    Public ReadOnly Property UpstreamLinkObj() As ICollection(Of TrafficStreamSourcesSource)
        Get
            Return Parent.Parent.Parent.Parent.Parent.Cache.TrafficstreamUpstreamLinks(Me)
        End Get
    End Property

    Public ReadOnly Property UpstreamTrafficStreamObj() As ICollection(Of TrafficStreamSourcesSource)
        Get
            Return Parent.Parent.Parent.Parent.Parent.Cache.TrafficstreamUpstreamTrafficstreams(Me)
        End Get
    End Property

    ''' <summary>
    ''' Returns the object Sources.Sources gives back, without wrapping it in a new list as
    ''' DownstreamObj does.
    ''' </summary>
    Public ReadOnly Property UpstreamObj() As ICollection(Of TrafficStreamSourcesSource)
        Get
            Return Sources.Sources
        End Get
    End Property

    ''' <summary>
    ''' Downstream lookups all go through the cache five Parent steps up, like the connection
    ''' properties above.
    ''' </summary>
    Public ReadOnly Property DownstreamLinkObjs() As ICollection(Of LinkSourcesSource)
        Get
            Return Parent.Parent.Parent.Parent.Parent.Cache.TrafficstreamDownstreamLinks(Me)
        End Get
    End Property

    Public ReadOnly Property DownstreamTrafficStreamObjs() As ICollection(Of TrafficStreamSourcesSource)
        Get
            Return Parent.Parent.Parent.Parent.Parent.Cache.TrafficstreamDownstreamTrafficstreams(Me)
        End Get
    End Property
    ''' <summary>
    ''' Builds a new list on each read, with downstream links first and then downstream traffic
    ''' streams. For 2 links and 1 stream, the list holds 3 items in that order.
    ''' </summary>
    Public ReadOnly Property DownstreamObj() As ICollection(Of Core.IModelObject)
        Get
            Dim ret As New List(Of Core.IModelObject)
            ' AddRange copies the references into this list, so changes to the returned list do
            ' not reach the cache.
            ret.AddRange(DownstreamLinkObjs)
            ret.AddRange(DownstreamTrafficStreamObjs)
            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Collects the Bends of each downstream source's Netcon, links first and then traffic streams.
    ''' The result has one entry per downstream source.
    ''' </summary>
    Public ReadOnly Property DownstreamBendsObj() As ICollection(Of TransytResults.IBendCollection)
        Get
            Dim ret As New List(Of TransytResults.IBendCollection)
            For Each s As LinkSourcesSource In DownstreamLinkObjs
                ret.Add(s.Netcon.Bends)
            Next

            For Each t As TrafficStreamSourcesSource In DownstreamTrafficStreamObjs
                ' Traffic-stream bends are cast to IBendCollection. A bend collection that cannot
                ' be cast throws InvalidCastException.
                ret.Add(CType(t.Netcon.Bends, TransytResults.IBendCollection))
            Next
            Return ret
        End Get
    End Property


    ''' <summary>
    ''' If the key names a traffic stream, return the source coming from that traffic stream;
    ''' otherwise return the source coming from the link of that name.
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns>Nothing when no source matches.</returns>
    Public Function FindSourceByKey(key As String) As TrafficStreamSourcesSource
        ' Checks sources in order and returns the first match, so if two sources share a key the
        ' earlier one wins.
        For Each s As TrafficStreamSourcesSource In Sources.Sources
            ' The separator test depends only on key, so every source is matched the same way. A
            ' key with the separator matches only traffic-stream sources by SourceTrafficStream; a
            ' key without it matches only link sources by SourceLink.
            If App.TransytHelpers.ArmTrafficStreamId.HasSeparator(key) Then
                If s.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream AndAlso s.SourceTrafficStream.Value = key Then
                    Return s
                End If
            ElseIf s.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.Link AndAlso s.SourceLink.Value = key Then
                Return s
            End If
        Next
        ' Reached when Sources is empty or no source of the chosen kind has a matching value.
        Return Nothing
    End Function

    ''' <summary>
    ''' Return null when not signalled. Retrieves current signal phase when signalled is ON i.e. green.
    ''' </summary>
    Public ReadOnly Property PhaseObj As SignalPhase
        Get
            ' ControllerStreamObj is Nothing whenever the stream is not signal controlled, which
            ' gives this property its Nothing result.
            Dim c As ControllerStream = ControllerStreamObj
            If c Is Nothing Then
                Return Nothing
            Else
                ' Uses the controller stream's default indexer with the Phase value from Signals.
                Return c(Signals.Phase.Value)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Return null when not signalled or if phase2enabled is off (ie. we have simple two phase setup). Retrieve current phase 2 when signals are ON.
    ''' </summary>
    Public ReadOnly Property Phase2Obj As SignalPhase
        Get
            ' Requires both signal control and Phase2Enabled. Failing either check returns Nothing
            ' before any index is read.
            Dim c As ControllerStream = ControllerStreamObj
            If c Is Nothing Then
                Return Nothing
            Else
                ' The check comes after the controller lookup, so a disabled second phase still
                ' costs one controller lookup.
                If Not Signals.Phase2Enabled.Value Then Return Nothing
                Return c(Signals.Phase2.Value)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Return what controller stream its associated with.
    ''' Return null when the traffic stream is not signalled
    ''' </summary>
    Public ReadOnly Property ControllerStreamObj As ControllerStream
        Get
            ' Only the IsSignalControlled flag is checked here. A stream marked controlled with a
            ' ControllerStream value that does not resolve gets whatever GetControllerStream
            ' returns.
            If IsSignalControlled.Value = False Then
                Return Nothing
            Else
                ' Goes four Parent steps up, one fewer than the Cache lookups, and finds the
                ' controller stream by the value stored in Signals.
                Return Parent.Parent.Parent.Parent.GetControllerStream(Signals.ControllerStream.Value)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Decides whether this stream carries the vehicle class of flows. Normal, bus and tram flows
    ''' each match the four TrafficType values that include that class. For example, NormalBus
    ''' matches normal and bus flows but returns False for tram flows.
    ''' </summary>
    Public Function MatchesFlowType(ByVal flows As IOdpathFlows) As Boolean
        ' The check is on the runtime type of flows, so only these three concrete types are
        ' recognised.
        If TypeOf flows Is ODMatrixPathsPathNormalFlows Then
            Select Case TrafficType.Value
                Case TransytResults.TrafficTypeSetting.TrafficType.NormalBusTram, TransytResults.TrafficTypeSetting.TrafficType.Normal, TransytResults.TrafficTypeSetting.TrafficType.NormalBus, TransytResults.TrafficTypeSetting.TrafficType.NormalTram
                    Return True
                Case Else
                    Return False
            End Select
        ElseIf TypeOf flows Is ODMatrixPathsPathBusFlows Then
            Select Case TrafficType.Value
                Case TransytResults.TrafficTypeSetting.TrafficType.NormalBusTram, TransytResults.TrafficTypeSetting.TrafficType.Bus, TransytResults.TrafficTypeSetting.TrafficType.NormalBus, TransytResults.TrafficTypeSetting.TrafficType.BusTram
                    Return True
                Case Else
                    Return False
            End Select
        ElseIf TypeOf flows Is ODMatrixPathsPathTramFlows Then
            Select Case TrafficType.Value
                Case TransytResults.TrafficTypeSetting.TrafficType.NormalBusTram, TransytResults.TrafficTypeSetting.TrafficType.Tram, TransytResults.TrafficTypeSetting.TrafficType.NormalTram, TransytResults.TrafficTypeSetting.TrafficType.BusTram
                    Return True
                Case Else
                    Return False
            End Select
        Else
            ' Any other IOdpathFlows implementation throws instead of returning False, so a new
            ' flow type needs its own branch here.
            Throw New NotImplementedException("Not a recognised implementer of INormalFlows.")
        End If
    End Function

    ''' <summary>
    ''' Helper method to retrieve the flare at level i.
    ''' </summary>
    ''' <param name="i"></param>
    ''' <returns></returns>
    Public Function GetFlareAt(ByVal i As Integer) As TrafficStreamFlaresFlare
        ' Reads the Flares list inside the Flares collection member with a zero-based index.
        Return Me.Flares.Flares(i)
    End Function

End Class

End Namespace
