' Represents one exit link of a Side in the data model. The link holds a fixed set of scalar meta
' items, a set of composite child objects and a time-segmented list of results, each built against
' a child of this link's schema. Values come in three ways: from the constructors, with defaults
' or empty; from WriteXml, which loads them from an XmlNode; or from Merge, which builds an empty
' clone and fills it from this link through AddChild. WriteText writes the same items back as XML
' text in a fixed order, and Dispose tears every child down. Change events from every child pass
' through one handler to this link's own DataChangedEvent. Connection queries go to a cache held
' by an ancestor four levels above the parent Side.
#Region "Imports"

Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports Framework.DataModel
Imports Framework.DataModel.Types
Imports SchemaModel
Imports TransytResults
Imports Utilities

#End Region

Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Every item is listed in the fields, the event handler, both constructors, AddChild,
    ''' WriteXml, WriteText and Dispose. Adding an item means touching each of these lists, and the
    ''' read and write calls used for it must be a matching pair for its type.
    ''' </summary>
    Public Class ExitLink
        Implements IDisposable, IModelObject, INamedItem, IUniquelyIdentified, IisConnectableObject, ILink

        ''' <summary>
        ''' Not ReadOnly because Dispose sets it to Nothing; after that, Parent returns Nothing and
        ''' the ancestor walk in Upstreams and Downstreams fails.
        ''' </summary>
        Private _parentSide As Side
        ''' <summary>
        ''' Set once at construction: looked up by name as the parent schema's "ExitLink" child, or
        ''' taken from the link being cloned.
        ''' </summary>
        Private ReadOnly _schema As SchemaElement
        ''' <summary>
        ''' Every child item is declared WithEvents so OnChildDataChanged can handle it. Assigning
        ''' Nothing to one of these fields, as Dispose does, also removes that handler from the old
        ''' object.
        ''' </summary>
        Private WithEvents _ID As MetaUniqueID
        Private WithEvents _Name As MetaString
        Private WithEvents _Description As MetaString
        Private WithEvents _TrafficNode As MetaString
        Private WithEvents _Length As DistanceNode
        Private WithEvents _HasRestrictedFlow As BoolDataItem
        Private WithEvents _UseRR67 As BoolDataItem
        ''' <summary>
        ''' Flow and distance items, typed FlowPcuNode and DistanceNode, load with LoadFromXml and
        ''' write with ToXmlValue, unlike the MetaString and BoolDataItem fields, which use ReadXml
        ''' with GetXmlText or WriteXml().
        ''' </summary>
        Private WithEvents _SaturationFlow As FlowPcuNode
        Private WithEvents _CellSaturationFlow As FlowPcuNode
        Private WithEvents _IsSignalControlled As BoolDataItem
        Private WithEvents _IsGiveWay As BoolDataItem
        ''' <summary>
        ''' The traffic type setting loads with LoadFromXml and writes with SaveToXml, a pairing no
        ''' other item here uses.
        ''' </summary>
        Private WithEvents _TrafficType As LinkTrafficTypeSetting
        Private WithEvents _AllowWalkOnRed As BoolDataItem
        Private WithEvents _IsMinorShared As BoolDataItem
        Private WithEvents _MajorLink As MetaString
        Private WithEvents _EnableTrafficTurningOnRed As BoolDataItem
        Private WithEvents _TrafficTurningFlowOnRed As FlowPcuNode
        Private WithEvents _IncludeInTxC As BoolDataItem
        Private WithEvents _FirstDetectorLocation As DistanceNode
        ''' <summary>
        ''' Composite children from here to _Netcon are built with this link as owner and serialise
        ''' themselves through their own WriteXml, WriteText, AddChild and Dispose.
        ''' </summary>
        Private WithEvents _Modelling As ExitLinkModel
        Private WithEvents _Flows As ExitLinkDetail
        Private WithEvents _Signals As SignalsSettings
        Private WithEvents _GiveWayData As GiveWayRecord
        Private WithEvents _WalkOnRedData As WalkOnRedItem
        Private WithEvents _Sources As ExitLinkSources
        Private WithEvents _Flares As ExitLinkFlares
        Private WithEvents _Lanes As ExitLinkLanes
        Private WithEvents _Netcon As ExitLinkNetcon
        ''' <summary>
        ''' The only child that holds several entries, one per time segment, so WriteXml, AddChild,
        ''' WriteText and Dispose each loop over it.
        ''' </summary>
        Private WithEvents _Resultss As TimeSegmentCollection(Of ExitLinkResults)
        ''' <summary>
        ''' Read and written after the results, using ReadXml and GetXmlText, but copied with
        ''' AddChild rather than CopyFrom.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        Private WithEvents _ResultSetDataGroup As ResultSetField
        ''' <summary>
        ''' Set by the first Dispose call; later calls skip the teardown.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' Raised with the sender and arguments of whichever child changed, so a listener sees the
        ''' changed item itself rather than this link.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        Public ReadOnly Property Parent As Side
            Get
                Return _parentSide
            End Get
        End Property

        ''' <summary>
        ''' Returns the same Side as Parent, widened to IModelObject for callers working through
        ''' IHierarchyNode.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _parentSide
            End Get
        End Property

        Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return _schema
            End Get
        End Property

        ''' <summary>
        ''' The Value of this item is also the string returned by IisConnectableObject.ID.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property UniqueID As MetaUniqueID Implements IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Name As MetaString Implements INamedItem.Name, ILink.Name
            Get
                Return _Name
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Description As MetaString Implements ILink.Description
            Get
                Return _Description
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficNode As MetaString Implements ILink.TrafficNode
            Get
                Return _TrafficNode
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Length As DistanceNode Implements ILink.Length
            Get
                Return _Length
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property HasRestrictedFlow As BoolDataItem Implements ILink.HasRestrictedFlow
            Get
                Return _HasRestrictedFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UseRR67 As BoolDataItem Implements ILink.UseRR67
            Get
                Return _UseRR67
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow As FlowPcuNode Implements ILink.SaturationFlow
            Get
                Return _SaturationFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CellSaturationFlow As FlowPcuNode Implements ILink.CellSaturationFlow
            Get
                Return _CellSaturationFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IsSignalControlled As BoolDataItem Implements ILink.IsSignalControlled
            Get
                Return _IsSignalControlled
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IsGiveWay As BoolDataItem Implements ILink.IsGiveWay
            Get
                Return _IsGiveWay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficType As LinkTrafficTypeSetting Implements ILink.TrafficType
            Get
                Return _TrafficType
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AllowWalkOnRed As BoolDataItem Implements ILink.AllowWalkOnRed
            Get
                Return _AllowWalkOnRed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IsMinorShared As BoolDataItem Implements ILink.IsMinorShared
            Get
                Return _IsMinorShared
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MajorLink As MetaString Implements ILink.MajorLink
            Get
                Return _MajorLink
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property EnableTrafficTurningOnRed As BoolDataItem Implements ILink.EnableTrafficTurningOnRed
            Get
                Return _EnableTrafficTurningOnRed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficTurningFlowOnRed As FlowPcuNode Implements ILink.TrafficTurningFlowOnRed
            Get
                Return _TrafficTurningFlowOnRed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IncludeInTxC As BoolDataItem Implements ILink.IncludeInTxC
            Get
                Return _IncludeInTxC
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FirstDetectorLocation As DistanceNode Implements ILink.FirstDetectorLocation
            Get
                Return _FirstDetectorLocation
            End Get
        End Property

        ''' <summary>
        ''' Each ILink member below returns the same object as the public property of the same name,
        ''' only typed as the interface, so callers through ILink and through ExitLink share one
        ''' instance.
        ''' </summary>
        Private ReadOnly Property ILink_Modelling As ILinkTraffic Implements ILink.Modelling
            Get
                Return _Modelling
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Modelling As ExitLinkModel
            Get
                Return _Modelling
            End Get
        End Property

        Private ReadOnly Property ILink_Flows As IFlowOwner Implements ILink.Flows
            Get
                Return _Flows
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Flows As ExitLinkDetail
            Get
                Return _Flows
            End Get
        End Property

        Private ReadOnly Property ILink_Signals As ISignalSettings Implements ILink.Signals
            Get
                Return _Signals
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Signals As SignalsSettings
            Get
                Return _Signals
            End Get
        End Property

        ''' <summary>
        ''' The give-way record is exposed as an IConflictHolder, while the walk-on-red item below
        ''' is exposed as an IConflictOwner.
        ''' </summary>
        Private ReadOnly Property ILink_GiveWayData As IConflictHolder Implements ILink.GiveWayData
            Get
                Return _GiveWayData
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property GiveWayData As GiveWayRecord
            Get
                Return _GiveWayData
            End Get
        End Property

        Private ReadOnly Property ILink_WalkOnRedData As IConflictOwner Implements ILink.WalkOnRedData
            Get
                Return _WalkOnRedData
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WalkOnRedData As WalkOnRedItem
            Get
                Return _WalkOnRedData
            End Get
        End Property

        Private ReadOnly Property ILink_Sources As ILinkSources Implements ILink.Sources
            Get
                Return _Sources
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Sources As ExitLinkSources
            Get
                Return _Sources
            End Get
        End Property

        Private ReadOnly Property ILink_Flares As IFlareList Implements ILink.Flares
            Get
                Return _Flares
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Flares As ExitLinkFlares
            Get
                Return _Flares
            End Get
        End Property

        Private ReadOnly Property ILink_Lanes As ILaneOwner Implements ILink.Lanes
            Get
                Return _Lanes
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Lanes As ExitLinkLanes
            Get
                Return _Lanes
            End Get
        End Property

        Private ReadOnly Property ILink_Netcon As IMovementSettings Implements ILink.Netcon
            Get
                Return _Netcon
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Netcon As ExitLinkNetcon
            Get
                Return _Netcon
            End Get
        End Property

        ''' <summary>
        ''' The results collection seen as an enumerable of ILTSResults; it is the same object
        ''' Resultss returns.
        ''' </summary>
        Private ReadOnly Property ILink_Results As ISchemaEnumerable(Of ILTSResults) Implements ILink.Results
            Get
                Return _Resultss
            End Get
        End Property

        ''' <summary>
        ''' The only property whose attribute passes True as its second argument; it returns the
        ''' field typed as ITimeSegmentList rather than as the concrete collection.
        ''' </summary>
        <CollectionItem(True, True)>
        Public ReadOnly Property Resultss As ITimeSegmentList(Of ExitLinkResults)
            Get
                Return _Resultss
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As SimpleDataItem Implements ILink.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ResultSetDataGroup As ResultSetField Implements ILink.ResultSetDataGroup
            Get
                Return _ResultSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Delegates with SetDefaults True, so a link made this way starts with one default result
        ''' and initialised scalar items.
        ''' </summary>
        Public Sub New(parentIn As Side)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The parent must be non-null and its schema must have an "ExitLink" child, or
        ''' construction fails. Composite children receive SetDefaults and apply their own defaults.
        ''' Scalar items get defaults only through the InitializeFieldValue calls below.
        ''' </summary>
        Public Sub New(parentIn As Side, SetDefaults As Boolean)
            ' The parent must be stored first, because the schema lookup on the next line reads
            ' its Schema.
            _parentSide = parentIn
            ' Looking up by name ties each new link to its parent's current schema, whereas the
            ' clone constructor reuses the source link's schema element.
            _schema = _parentSide.Schema.Children("ExitLink")
            ' Each scalar item gets Me as owner and its name, the same string used for its element
            ' in WriteXml and WriteText.
            _ID = New MetaUniqueID(Me, "ID")
            _Name = New MetaString(Me, "Name")
            _Description = New MetaString(Me, "Description")
            _TrafficNode = New MetaString(Me, "TrafficNode")
            _Length = New DistanceNode(Me, "Length")
            _HasRestrictedFlow = New BoolDataItem(Me, "HasRestrictedFlow")
            _UseRR67 = New BoolDataItem(Me, "UseRR67")
            _SaturationFlow = New FlowPcuNode(Me, "SaturationFlow")
            _CellSaturationFlow = New FlowPcuNode(Me, "CellSaturationFlow")
            _IsSignalControlled = New BoolDataItem(Me, "IsSignalControlled")
            _IsGiveWay = New BoolDataItem(Me, "IsGiveWay")
            _TrafficType = New LinkTrafficTypeSetting(Me, "TrafficType")
            _AllowWalkOnRed = New BoolDataItem(Me, "AllowWalkOnRed")
            _IsMinorShared = New BoolDataItem(Me, "IsMinorShared")
            _MajorLink = New MetaString(Me, "MajorLink")
            _EnableTrafficTurningOnRed = New BoolDataItem(Me, "EnableTrafficTurningOnRed")
            _TrafficTurningFlowOnRed = New FlowPcuNode(Me, "TrafficTurningFlowOnRed")
            _IncludeInTxC = New BoolDataItem(Me, "IncludeInTxC")
            _FirstDetectorLocation = New DistanceNode(Me, "FirstDetectorLocation")
            ' Composite children receive the SetDefaults flag itself, so they apply or skip their
            ' own defaults in step with this link.
            _Modelling = New ExitLinkModel(Me, SetDefaults)
            _Flows = New ExitLinkDetail(Me, SetDefaults)
            _Signals = New SignalsSettings(Me, SetDefaults)
            _GiveWayData = New GiveWayRecord(Me, SetDefaults)
            _WalkOnRedData = New WalkOnRedItem(Me, SetDefaults)
            _Sources = New ExitLinkSources(Me, SetDefaults)
            _Flares = New ExitLinkFlares(Me, SetDefaults)
            _Lanes = New ExitLinkLanes(Me, SetDefaults)
            _Netcon = New ExitLinkNetcon(Me, SetDefaults)
            ' No result is added at this point. With SetDefaults False the collection receives
            ' nothing from this constructor, leaving it to be filled by a caller.
            _Resultss = New TimeSegmentCollection(Of ExitLinkResults)(Me, "Results")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            _ResultSetDataGroup = New ResultSetField(Me, "ResultSetDataGroup")
            ' With SetDefaults True exactly one default result is added, and each scalar item is
            ' passed to InitializeFieldValue. With False the scalars are left exactly as their
            ' constructors made them.
            If SetDefaults Then
                _Resultss.Add(New ExitLinkResults(Me, SetDefaults))
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficNode)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_Length)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasRestrictedFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseRR67)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_CellSaturationFlow)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsSignalControlled)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsGiveWay)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficType)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowWalkOnRed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsMinorShared)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_MajorLink)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableTrafficTurningOnRed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficTurningFlowOnRed)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeInTxC)
                DataModelUtilities.UtilDataModel.InitializeFieldValue(_FirstDetectorLocation)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor used by Merge. It builds fresh items that share the source's schema
        ''' elements, so the new parent's schema is never consulted. Scalar values are not copied
        ''' and no result is added here; Merge fills both in afterwards through AddChild.
        ''' </summary>
        Public Sub New(parentIn As Side, itemToClone As ExitLink)
            _parentSide = parentIn
            _schema = itemToClone.Schema
            _ID = New MetaUniqueID(Me, itemToClone._ID.Schema)
            _Name = New MetaString(Me, itemToClone._Name.Schema)
            _Description = New MetaString(Me, itemToClone._Description.Schema)
            _TrafficNode = New MetaString(Me, itemToClone._TrafficNode.Schema)
            _Length = New DistanceNode(Me, itemToClone._Length.Schema)
            _HasRestrictedFlow = New BoolDataItem(Me, itemToClone._HasRestrictedFlow.Schema)
            _UseRR67 = New BoolDataItem(Me, itemToClone._UseRR67.Schema)
            _SaturationFlow = New FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
            _CellSaturationFlow = New FlowPcuNode(Me, itemToClone._CellSaturationFlow.Schema)
            _IsSignalControlled = New BoolDataItem(Me, itemToClone._IsSignalControlled.Schema)
            _IsGiveWay = New BoolDataItem(Me, itemToClone._IsGiveWay.Schema)
            _TrafficType = New LinkTrafficTypeSetting(Me, itemToClone._TrafficType.Schema)
            _AllowWalkOnRed = New BoolDataItem(Me, itemToClone._AllowWalkOnRed.Schema)
            _IsMinorShared = New BoolDataItem(Me, itemToClone._IsMinorShared.Schema)
            _MajorLink = New MetaString(Me, itemToClone._MajorLink.Schema)
            _EnableTrafficTurningOnRed = New BoolDataItem(Me, itemToClone._EnableTrafficTurningOnRed.Schema)
            _TrafficTurningFlowOnRed = New FlowPcuNode(Me, itemToClone._TrafficTurningFlowOnRed.Schema)
            _IncludeInTxC = New BoolDataItem(Me, itemToClone._IncludeInTxC.Schema)
            _FirstDetectorLocation = New DistanceNode(Me, itemToClone._FirstDetectorLocation.Schema)
            ' Each composite child is built with its own clone constructor from the matching child
            ' of the source.
            _Modelling = New ExitLinkModel(Me, itemToClone._Modelling)
            _Flows = New ExitLinkDetail(Me, itemToClone._Flows)
            _Signals = New SignalsSettings(Me, itemToClone._Signals)
            _GiveWayData = New GiveWayRecord(Me, itemToClone._GiveWayData)
            _WalkOnRedData = New WalkOnRedItem(Me, itemToClone._WalkOnRedData)
            _Sources = New ExitLinkSources(Me, itemToClone._Sources)
            _Flares = New ExitLinkFlares(Me, itemToClone._Flares)
            _Lanes = New ExitLinkLanes(Me, itemToClone._Lanes)
            _Netcon = New ExitLinkNetcon(Me, itemToClone._Netcon)
            ' The collection reuses the source collection's schema; its entries are added later by
            ' AddChild.
            _Resultss = New TimeSegmentCollection(Of ExitLinkResults)(Me, itemToClone._Resultss.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _ResultSetDataGroup = New ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Teardown runs once. The first call with disposing True disposes each child and sets its
        ''' field to Nothing, which also unhooks the WithEvents handler. After that, members that
        ''' touch the fields, such as WriteText or AddChild, throw NullReferenceException.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposed Then
                If disposing Then
                    _ID.Dispose()
                    _ID = Nothing
                    _Name.Dispose()
                    _Name = Nothing
                    _Description.Dispose()
                    _Description = Nothing
                    _TrafficNode.Dispose()
                    _TrafficNode = Nothing
                    _Length.Dispose()
                    _Length = Nothing
                    _HasRestrictedFlow.Dispose()
                    _HasRestrictedFlow = Nothing
                    _UseRR67.Dispose()
                    _UseRR67 = Nothing
                    _SaturationFlow.Dispose()
                    _SaturationFlow = Nothing
                    _CellSaturationFlow.Dispose()
                    _CellSaturationFlow = Nothing
                    _IsSignalControlled.Dispose()
                    _IsSignalControlled = Nothing
                    _IsGiveWay.Dispose()
                    _IsGiveWay = Nothing
                    _TrafficType.Dispose()
                    _TrafficType = Nothing
                    _AllowWalkOnRed.Dispose()
                    _AllowWalkOnRed = Nothing
                    _IsMinorShared.Dispose()
                    _IsMinorShared = Nothing
                    _MajorLink.Dispose()
                    _MajorLink = Nothing
                    _EnableTrafficTurningOnRed.Dispose()
                    _EnableTrafficTurningOnRed = Nothing
                    _TrafficTurningFlowOnRed.Dispose()
                    _TrafficTurningFlowOnRed = Nothing
                    _IncludeInTxC.Dispose()
                    _IncludeInTxC = Nothing
                    _FirstDetectorLocation.Dispose()
                    _FirstDetectorLocation = Nothing
                    _Modelling.Dispose()
                    _Modelling = Nothing
                    _Flows.Dispose()
                    _Flows = Nothing
                    _Signals.Dispose()
                    _Signals = Nothing
                    _GiveWayData.Dispose()
                    _GiveWayData = Nothing
                    _WalkOnRedData.Dispose()
                    _WalkOnRedData = Nothing
                    _Sources.Dispose()
                    _Sources = Nothing
                    _Flares.Dispose()
                    _Flares = Nothing
                    _Lanes.Dispose()
                    _Lanes = Nothing
                    _Netcon.Dispose()
                    _Netcon = Nothing
                    ' Each result is disposed before Clear, since after Clear this class holds no
                    ' reference to them.
                    For Each result As ExitLinkResults In _Resultss
                        result.Dispose()
                    Next
                    _Resultss.Clear()
                    _Resultss = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _ResultSetDataGroup.Dispose()
                    _ResultSetDataGroup = Nothing
                    ' The parent reference is cleared last, after all children are released.
                    _parentSide = Nothing
                End If
            End If
            ' Set outside both checks, so it is True after any call, whatever the disposing
            ' argument.
            _disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the runtime not to run a finalizer for this object, because the teardown has
            ' already happened.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Copies this link under a new parent in two steps: the clone constructor creates items on
        ''' the same schemas, then AddChild copies this link's values and results into them. The
        ''' parent must be a Side or DirectCast throws InvalidCastException. For example, merging
        ''' link L under side S2 gives a new link whose Parent is S2 and whose values equal L's,
        ''' while L keeps its own parent and values.
        ''' </summary>
        Public Function Merge(parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim parentSide As Side = DirectCast(parent, Side)
            Dim clone As New ExitLink(parentSide, Me)
            ' Copying through AddChild rather than in the constructor lets Merge and a plain
            ' AddChild share one copy path.
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Copies another ExitLink into this one. Scalar items use CopyFrom, composite children use
        ''' their own AddChild, and results are merged one by one with this link as parent. The
        ''' source must be an ExitLink or the DirectCast throws InvalidCastException.
        ''' </summary>
        Public Sub AddChild(source As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim other As ExitLink = DirectCast(source, ExitLink)
            ' CopyFrom overwrites this item's value with the source item's; the two items stay
            ' separate objects.
            _ID.CopyFrom(other._ID)
            _Name.CopyFrom(other._Name)
            _Description.CopyFrom(other._Description)
            _TrafficNode.CopyFrom(other._TrafficNode)
            _Length.CopyFrom(other._Length)
            _HasRestrictedFlow.CopyFrom(other._HasRestrictedFlow)
            _UseRR67.CopyFrom(other._UseRR67)
            _SaturationFlow.CopyFrom(other._SaturationFlow)
            _CellSaturationFlow.CopyFrom(other._CellSaturationFlow)
            _IsSignalControlled.CopyFrom(other._IsSignalControlled)
            _IsGiveWay.CopyFrom(other._IsGiveWay)
            _TrafficType.CopyFrom(other._TrafficType)
            _AllowWalkOnRed.CopyFrom(other._AllowWalkOnRed)
            _IsMinorShared.CopyFrom(other._IsMinorShared)
            _MajorLink.CopyFrom(other._MajorLink)
            _EnableTrafficTurningOnRed.CopyFrom(other._EnableTrafficTurningOnRed)
            _TrafficTurningFlowOnRed.CopyFrom(other._TrafficTurningFlowOnRed)
            _IncludeInTxC.CopyFrom(other._IncludeInTxC)
            _FirstDetectorLocation.CopyFrom(other._FirstDetectorLocation)
            ' Composite children each do their own copying through AddChild, so their rules for
            ' merging apply here unchanged.
            _Modelling.AddChild(other._Modelling)
            _Flows.AddChild(other._Flows)
            _Signals.AddChild(other._Signals)
            _GiveWayData.AddChild(other._GiveWayData)
            _WalkOnRedData.AddChild(other._WalkOnRedData)
            _Sources.AddChild(other._Sources)
            _Flares.AddChild(other._Flares)
            _Lanes.AddChild(other._Lanes)
            _Netcon.AddChild(other._Netcon)
            ' Existing results are cleared first, so this link ends with exactly the source's
            ' results in the source's order. Calling AddChild twice does not duplicate them.
            _Resultss.Clear()
            For Each result As ExitLinkResults In other._Resultss
                ' Each result is merged with this link as its parent, so the copies belong here
                ' and not to the source. The result of Merge must be a ExitLinkResults, or the
                ' cast throws.
                _Resultss.Add(DirectCast(result.Merge(Me), ExitLinkResults))
            Next
            _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
            _ResultSetDataGroup.AddChild(other._ResultSetDataGroup)
        End Sub

        ''' <summary>
        ''' Loads this link from an XmlNode, the reverse of WriteText. Each child element is found
        ''' by name with SelectSingleNode on the child axis, so element order does not matter and
        ''' the first match wins if a name repeats. A missing element leaves that item's current
        ''' value untouched. Scalars use ReadXml or LoadFromXml according to their type; composite
        ''' children are handed their matching element through their own WriteXml.
        ''' </summary>
        Public Sub WriteXml(node As XmlNode) Implements IModelObject.WriteXml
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
            Dim trafficNodeNode As XmlNode = node.SelectSingleNode("TrafficNode")
            If trafficNodeNode IsNot Nothing Then
                _TrafficNode.ReadXml(trafficNodeNode)
            End If
            Dim lengthNode As XmlNode = node.SelectSingleNode("Length")
            If lengthNode IsNot Nothing Then
                _Length.LoadFromXml(lengthNode)
            End If
            Dim restrictedFlowNode As XmlNode = node.SelectSingleNode("HasRestrictedFlow")
            If restrictedFlowNode IsNot Nothing Then
                _HasRestrictedFlow.ReadXml(restrictedFlowNode)
            End If
            Dim useRR67Node As XmlNode = node.SelectSingleNode("UseRR67")
            If useRR67Node IsNot Nothing Then
                _UseRR67.ReadXml(useRR67Node)
            End If
            Dim saturationFlowNode As XmlNode = node.SelectSingleNode("SaturationFlow")
            If saturationFlowNode IsNot Nothing Then
                _SaturationFlow.LoadFromXml(saturationFlowNode)
            End If
            Dim cellSaturationFlowNode As XmlNode = node.SelectSingleNode("CellSaturationFlow")
            If cellSaturationFlowNode IsNot Nothing Then
                _CellSaturationFlow.LoadFromXml(cellSaturationFlowNode)
            End If
            Dim signalControlledNode As XmlNode = node.SelectSingleNode("IsSignalControlled")
            If signalControlledNode IsNot Nothing Then
                _IsSignalControlled.ReadXml(signalControlledNode)
            End If
            Dim giveWayNode As XmlNode = node.SelectSingleNode("IsGiveWay")
            If giveWayNode IsNot Nothing Then
                _IsGiveWay.ReadXml(giveWayNode)
            End If
            Dim trafficTypeNode As XmlNode = node.SelectSingleNode("TrafficType")
            If trafficTypeNode IsNot Nothing Then
                _TrafficType.LoadFromXml(trafficTypeNode)
            End If
            Dim walkOnRedNode As XmlNode = node.SelectSingleNode("AllowWalkOnRed")
            If walkOnRedNode IsNot Nothing Then
                _AllowWalkOnRed.ReadXml(walkOnRedNode)
            End If
            Dim minorSharedNode As XmlNode = node.SelectSingleNode("IsMinorShared")
            If minorSharedNode IsNot Nothing Then
                _IsMinorShared.ReadXml(minorSharedNode)
            End If
            Dim majorLinkNode As XmlNode = node.SelectSingleNode("MajorLink")
            If majorLinkNode IsNot Nothing Then
                _MajorLink.ReadXml(majorLinkNode)
            End If
            Dim turningOnRedNode As XmlNode = node.SelectSingleNode("EnableTrafficTurningOnRed")
            If turningOnRedNode IsNot Nothing Then
                _EnableTrafficTurningOnRed.ReadXml(turningOnRedNode)
            End If
            Dim turningFlowOnRedNode As XmlNode = node.SelectSingleNode("TrafficTurningFlowOnRed")
            If turningFlowOnRedNode IsNot Nothing Then
                _TrafficTurningFlowOnRed.LoadFromXml(turningFlowOnRedNode)
            End If
            Dim includeInTxCNode As XmlNode = node.SelectSingleNode("IncludeInTxC")
            If includeInTxCNode IsNot Nothing Then
                _IncludeInTxC.ReadXml(includeInTxCNode)
            End If
            Dim detectorNode As XmlNode = node.SelectSingleNode("FirstDetectorLocation")
            If detectorNode IsNot Nothing Then
                _FirstDetectorLocation.LoadFromXml(detectorNode)
            End If
            ' From here on, each composite child is given its whole element to read from, rather
            ' than a value.
            Dim modellingNode As XmlNode = node.SelectSingleNode("Modelling")
            If modellingNode IsNot Nothing Then
                _Modelling.WriteXml(modellingNode)
            End If
            Dim flowsNode As XmlNode = node.SelectSingleNode("Flows")
            If flowsNode IsNot Nothing Then
                _Flows.WriteXml(flowsNode)
            End If
            Dim signalsNode As XmlNode = node.SelectSingleNode("Signals")
            If signalsNode IsNot Nothing Then
                _Signals.WriteXml(signalsNode)
            End If
            Dim giveWayDataNode As XmlNode = node.SelectSingleNode("GiveWayData")
            If giveWayDataNode IsNot Nothing Then
                _GiveWayData.WriteXml(giveWayDataNode)
            End If
            Dim walkOnRedDataNode As XmlNode = node.SelectSingleNode("WalkOnRedData")
            If walkOnRedDataNode IsNot Nothing Then
                _WalkOnRedData.WriteXml(walkOnRedDataNode)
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
            Dim netconNode As XmlNode = node.SelectSingleNode("Netcon")
            If netconNode IsNot Nothing Then
                _Netcon.WriteXml(netconNode)
            End If
            ' The collection is always cleared, then one ExitLinkResults is built for each
            ' "Results" element in document order. For example, a node with three Results elements
            ' yields three results; a node with none leaves the collection empty, even if the
            ' constructor had added a default result.
            _Resultss.Clear()
            Dim analysisNode As XmlNode, resultSetNode As XmlNode
            For Each resultNode As XmlNode In node.SelectNodes("Results")
                ' Each result is created with False, loaded from its own element, and only then
                ' added to the collection.
                Dim result As New ExitLinkResults(Me, False)
                result.WriteXml(resultNode)
                _Resultss.Add(result)
            Next
            analysisNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If analysisNode IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(analysisNode)
            End If
            resultSetNode = node.SelectSingleNode("ResultSetDataGroup")
            If resultSetNode IsNot Nothing Then
                _ResultSetDataGroup.ReadXml(resultSetNode)
            End If
        End Sub

        ''' <summary>
        ''' Writes this link as XML text: an opening line, each scalar as an element on the same
        ''' line, then each composite child's and each result's own text, and finally a closing
        ''' line. If PermittedTrafficChecker rejects the schema, nothing is written at all, not even
        ''' the outer element. The order here is the order a reader of the file sees.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            Dim text As String
            If PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                writer.WriteLine("<ExitLink>")
                text = _ID.GetXmlText()
                ' Empty text gives a self-closing element. For example, a Name whose text is "L1"
                ' writes <Name>L1</Name>, and an empty Name writes <Name/>. This method inserts
                ' the text exactly as the item returns it.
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
                text = _TrafficNode.GetXmlText()
                If text = "" Then
                    writer.Write("<TrafficNode/>")
                Else
                    writer.Write("<TrafficNode>" & text & "</TrafficNode>")
                End If
                ' Distance and flow items write through ToXmlValue, booleans through WriteXml(),
                ' the traffic type through SaveToXml and text items through GetXmlText. Each of
                ' these pairs with the read call WriteXml uses for the same item.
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
                text = _UseRR67.WriteXml()
                If text = "" Then
                    writer.Write("<UseRR67/>")
                Else
                    writer.Write("<UseRR67>" & text & "</UseRR67>")
                End If
                text = _SaturationFlow.ToXmlValue()
                If text = "" Then
                    writer.Write("<SaturationFlow/>")
                Else
                    writer.Write("<SaturationFlow>" & text & "</SaturationFlow>")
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
                text = _AllowWalkOnRed.WriteXml()
                If text = "" Then
                    writer.Write("<AllowWalkOnRed/>")
                Else
                    writer.Write("<AllowWalkOnRed>" & text & "</AllowWalkOnRed>")
                End If
                text = _IsMinorShared.WriteXml()
                If text = "" Then
                    writer.Write("<IsMinorShared/>")
                Else
                    writer.Write("<IsMinorShared>" & text & "</IsMinorShared>")
                End If
                text = _MajorLink.GetXmlText()
                If text = "" Then
                    writer.Write("<MajorLink/>")
                Else
                    writer.Write("<MajorLink>" & text & "</MajorLink>")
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
                text = _IncludeInTxC.WriteXml()
                If text = "" Then
                    writer.Write("<IncludeInTxC/>")
                Else
                    writer.Write("<IncludeInTxC>" & text & "</IncludeInTxC>")
                End If
                text = _FirstDetectorLocation.ToXmlValue()
                If text = "" Then
                    writer.Write("<FirstDetectorLocation/>")
                Else
                    writer.Write("<FirstDetectorLocation>" & text & "</FirstDetectorLocation>")
                End If
                ' Composite children write their own tags and content; this method adds nothing
                ' around them.
                _Modelling.WriteText(writer)
                _Flows.WriteText(writer)
                _Signals.WriteText(writer)
                _GiveWayData.WriteText(writer)
                _WalkOnRedData.WriteText(writer)
                _Sources.WriteText(writer)
                _Flares.WriteText(writer)
                _Lanes.WriteText(writer)
                _Netcon.WriteText(writer)
                ' One block per result, in collection order, which is the order WriteXml rebuilds
                ' them in.
                For Each result As ExitLinkResults In _Resultss
                    result.WriteText(writer)
                Next
                ' These two items are written after the results, the same place they are read in
                ' WriteXml.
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
                ' The closing tag is written only inside the permission check, so the output
                ' always has both tags or neither.
                writer.WriteLine("</ExitLink>")
            End If
        End Sub

        ''' <summary>
        ''' A single handler serves the DataChangedEvent of every child. A new child field must be
        ''' added to this Handles list, or its changes will not reach listeners of this link.
        ''' </summary>
        Private Sub OnChildDataChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _ID.DataChangedEvent,
                _Name.DataChangedEvent, _Description.DataChangedEvent, _TrafficNode.DataChangedEvent,
                _Length.DataChangedEvent, _HasRestrictedFlow.DataChangedEvent, _UseRR67.DataChangedEvent,
                _SaturationFlow.DataChangedEvent, _CellSaturationFlow.DataChangedEvent, _IsSignalControlled.DataChangedEvent,
                _IsGiveWay.DataChangedEvent, _TrafficType.DataChangedEvent, _AllowWalkOnRed.DataChangedEvent,
                _IsMinorShared.DataChangedEvent, _MajorLink.DataChangedEvent, _EnableTrafficTurningOnRed.DataChangedEvent,
                _TrafficTurningFlowOnRed.DataChangedEvent, _IncludeInTxC.DataChangedEvent, _FirstDetectorLocation.DataChangedEvent,
                _Modelling.DataChangedEvent, _Flows.DataChangedEvent, _Signals.DataChangedEvent,
                _GiveWayData.DataChangedEvent, _WalkOnRedData.DataChangedEvent, _Sources.DataChangedEvent,
                _Flares.DataChangedEvent, _Lanes.DataChangedEvent, _Netcon.DataChangedEvent,
                _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
            ' The sender and arguments are passed on unchanged rather than replaced by this link.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        ''' <summary>
        ''' Connections are not stored on the link; the cache on the object reached through five
        ''' Parent steps computes them from this link. If any object along that chain is Nothing,
        ''' including after Dispose, the call throws NullReferenceException.
        ''' </summary>
        Public ReadOnly Property Downstreams As IEnumerable(Of IConnectable) Implements IisConnectableObject.Downstreams
            Get
                Return Parent.Parent.Parent.Parent.Parent.cache.DownstreamConnectors(Me)
            End Get
        End Property

        Private ReadOnly Property IisConnectableObject_ID As String Implements IisConnectableObject.ID
            Get
                ' The connection ID is the string value of the UniqueID item, so the two always
                ' agree.
                Return _ID.Value
            End Get
        End Property

        ''' <summary>
        ''' Walks the same ancestor chain as Downstreams, but asks the cache for upstream connectors
        ''' instead.
        ''' </summary>
        Public ReadOnly Property Upstreams As IEnumerable(Of IConnectable) Implements IisConnectableObject.Upstreams
            Get
                Return Parent.Parent.Parent.Parent.Parent.cache.UpstreamConnectors(Me)
            End Get
        End Property

        ''' <summary>
        ''' Passes the index straight to Resultss, so index 0 gives the first result and range
        ''' checking is left to the collection.
        ''' </summary>
        Public Function GetResult(index As Integer) As ExitLinkResults
            Return Resultss(index)
        End Function

        ''' <summary>
        ''' Passes the index straight to the Flowss list of the Flows child, with no checking in
        ''' this method.
        ''' </summary>
        Public Function GetFlow(index As Integer) As FlowEntry
            Return Flows.Flowss(index)
        End Function
    End Class
End Namespace
