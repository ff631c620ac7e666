' Represents one entry link in a hierarchical traffic data model. It owns a fixed set of typed
' value fields, several composite sub-sections and a list of per-time-segment result sections, all
' bound to schema elements under the parent Side. Data comes in through WriteXml, which fills the
' members from a matching XML element, and goes out through WriteText, which streams them back as
' XML text in constructor order. Merge builds a structural clone with the copy constructor and
' then calls AddChild to copy values into it, so the two steps must run in that order. Every
' member's change event is funnelled through one handler and re-raised, and Dispose releases the
' members in the same order they were built.
#Region "Imports"

Imports System.IO
Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports DataTypes
Imports TransytResults
Imports SchemaModel
Imports Utilities


#End Region ' Imports

Namespace TRANSYTDataModel.TRANSYTData
    Public Class EntryLink
        Implements IDisposable, IModelObject, INamedItem, IUniquelyIdentified, Framework.DataModel.IisConnectableObject, ILink

#Region " Fields "

        ''' <summary>
        ''' The owning Side. The first constructor takes its schema from here, and Upstreams and
        ''' Downstreams start their five-step walk up to the connector cache from here. Dispose sets
        ''' it to Nothing.
        ''' </summary>
        Private m_parent As Side
        ''' <summary>
        ''' Schema element for this link, fixed at construction. It is looked up as the "EntryLink"
        ''' child of the parent's schema, or taken from the link being cloned.
        ''' </summary>
        Private ReadOnly m_schema As SchemaElement
        ''' <summary>
        ''' Each member below is declared WithEvents, so OnChildDataChanged is wired to it
        ''' automatically. Assigning a new instance moves the handler to that instance, and
        ''' assigning Nothing detaches it.
        ''' </summary>
        Private WithEvents _ID As MetaUniqueID
        Private WithEvents _Name As MetaString
        Private WithEvents _Description As MetaString
        Private WithEvents _TrafficNode As MetaString
        Private WithEvents _Length As DistanceNode
        Private WithEvents _HasRestrictedFlow As BoolDataItem
        Private WithEvents _UseRR67 As BoolDataItem
        Private WithEvents _SaturationFlow As FlowPcuNode
        Private WithEvents _CellSaturationFlow As FlowPcuNode
        Private WithEvents _IsSignalControlled As BoolDataItem
        Private WithEvents _IsGiveWay As BoolDataItem
        Private WithEvents _TrafficType As LinkTrafficTypeSetting
        Private WithEvents _AllowWalkOnRed As BoolDataItem
        Private WithEvents _IsMinorShared As BoolDataItem
        Private WithEvents _MajorLink As MetaString
        Private WithEvents _EnableTrafficTurningOnRed As BoolDataItem
        Private WithEvents _TrafficTurningFlowOnRed As FlowPcuNode
        Private WithEvents _IncludeInTxC As BoolDataItem
        Private WithEvents _FirstDetectorLocation As DistanceNode
        ''' <summary>
        ''' The composite sections from here down to _Netcon receive the SetDefaults flag or a
        ''' source object in their constructors. They are merged, loaded and written through their
        ''' own AddChild, WriteXml and WriteText.
        ''' </summary>
        Private WithEvents _Modelling As LinkModelSettings
        Private WithEvents _Flows As EntryLinkFlowSet
        Private WithEvents _Signals As EntryLinkSignalSettings
        Private WithEvents _GiveWayData As GiveWayEntry
        Private WithEvents _WalkOnRedData As WalkOnRedSettings
        Private WithEvents _Sources As EntryLinkSources
        Private WithEvents _Flares As FlareContainer
        Private WithEvents _Lanes As LaneList
        Private WithEvents _Netcon As NetconNode
        ''' <summary>
        ''' Holds one EntryLinkResults per time segment and may be empty. AddChild and WriteXml both
        ''' clear and rebuild it instead of merging into it.
        ''' </summary>
        Private WithEvents _Resultss As TimeSegmentCollection(Of EntryLinkResults)
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        Private WithEvents _ResultSetDataGroup As ResultSetField
        ''' <summary>
        ''' Set by Dispose(Boolean). Once it is True, IsDisposed reports True and later Dispose
        ''' calls skip the member teardown.
        ''' </summary>
        Private m_disposed As Boolean

#End Region

#Region " Events "

        ''' <summary>
        ''' Raised for a change in any member, carrying the original sender and arguments unchanged;
        ''' see OnChildDataChanged.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

#End Region

#Region " Properties "

        ''' <summary>
        ''' Typed access to the owning Side. It returns Nothing once Dispose(True) has run.
        ''' </summary>
        Public ReadOnly Property Parent() As Side
            Get
                Return m_parent
            End Get
        End Property

        ''' <summary>
        ''' Exposes the same parent through IHierarchyNode, typed as IModelObject, so generic tree
        ''' code can walk upward without knowing about Side.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return m_parent
            End Get
        End Property

        ''' <summary>
        ''' Returns the schema captured at construction. The field is ReadOnly, so this value never
        ''' changes for the life of the link.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IHierarchyNode.Schema
            Get
                Return m_schema
            End Get
        End Property

        ''' <summary>
        ''' The unique identifier field. Its Value is also what the private ID property returns as
        ''' the connectable identity.
        ''' </summary>
        <CollectionItem(True, False)>
        Public ReadOnly Property UniqueID() As MetaUniqueID Implements IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Name() As MetaString Implements INamedItem.Name, ILink.Name
            Get
                Return _Name
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Description() As MetaString Implements ILink.Description
            Get
                Return _Description
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficNode() As MetaString Implements ILink.TrafficNode
            Get
                Return _TrafficNode
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Length() As DistanceNode Implements ILink.Length
            Get
                Return _Length
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property HasRestrictedFlow() As BoolDataItem Implements ILink.HasRestrictedFlow
            Get
                Return _HasRestrictedFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property UseRR67() As BoolDataItem Implements ILink.UseRR67
            Get
                Return _UseRR67
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow() As FlowPcuNode Implements ILink.SaturationFlow
            Get
                Return _SaturationFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property CellSaturationFlow() As FlowPcuNode Implements ILink.CellSaturationFlow
            Get
                Return _CellSaturationFlow
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IsSignalControlled() As BoolDataItem Implements ILink.IsSignalControlled
            Get
                Return _IsSignalControlled
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IsGiveWay() As BoolDataItem Implements ILink.IsGiveWay
            Get
                Return _IsGiveWay
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficType() As LinkTrafficTypeSetting Implements ILink.TrafficType
            Get
                Return _TrafficType
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AllowWalkOnRed() As BoolDataItem Implements ILink.AllowWalkOnRed
            Get
                Return _AllowWalkOnRed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IsMinorShared() As BoolDataItem Implements ILink.IsMinorShared
            Get
                Return _IsMinorShared
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property MajorLink() As MetaString Implements ILink.MajorLink
            Get
                Return _MajorLink
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property EnableTrafficTurningOnRed() As BoolDataItem Implements ILink.EnableTrafficTurningOnRed
            Get
                Return _EnableTrafficTurningOnRed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficTurningFlowOnRed() As FlowPcuNode Implements ILink.TrafficTurningFlowOnRed
            Get
                Return _TrafficTurningFlowOnRed
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property IncludeInTxC() As BoolDataItem Implements ILink.IncludeInTxC
            Get
                Return _IncludeInTxC
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property FirstDetectorLocation() As DistanceNode Implements ILink.FirstDetectorLocation
            Get
                Return _FirstDetectorLocation
            End Get
        End Property

        ''' <summary>
        ''' Each private ILink_ property returns the same object as the public property of the same
        ''' name. ILink callers see the interface type, while code using EntryLink directly gets the
        ''' concrete type.
        ''' </summary>
        Private ReadOnly Property ILink_Modelling() As ILinkTraffic Implements ILink.Modelling
            Get
                Return _Modelling
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Modelling() As LinkModelSettings
            Get
                Return _Modelling
            End Get
        End Property

        Private ReadOnly Property ILink_Flows() As IFlowOwner Implements ILink.Flows
            Get
                Return _Flows
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Flows() As EntryLinkFlowSet
            Get
                Return _Flows
            End Get
        End Property

        Private ReadOnly Property ILink_Signals() As ISignalSettings Implements ILink.Signals
            Get
                Return _Signals
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Signals() As EntryLinkSignalSettings
            Get
                Return _Signals
            End Get
        End Property

        Private ReadOnly Property ILink_GiveWayData() As IConflictHolder Implements ILink.GiveWayData
            Get
                Return _GiveWayData
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property GiveWayData() As GiveWayEntry
            Get
                Return _GiveWayData
            End Get
        End Property

        Private ReadOnly Property ILink_WalkOnRedData() As IConflictOwner Implements ILink.WalkOnRedData
            Get
                Return _WalkOnRedData
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property WalkOnRedData() As WalkOnRedSettings
            Get
                Return _WalkOnRedData
            End Get
        End Property

        Private ReadOnly Property ILink_Sources() As ILinkSources Implements ILink.Sources
            Get
                Return _Sources
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Sources() As EntryLinkSources
            Get
                Return _Sources
            End Get
        End Property

        Private ReadOnly Property ILink_Flares() As IFlareList Implements ILink.Flares
            Get
                Return _Flares
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Flares() As FlareContainer
            Get
                Return _Flares
            End Get
        End Property

        Private ReadOnly Property ILink_Lanes() As ILaneOwner Implements ILink.Lanes
            Get
                Return _Lanes
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Lanes() As LaneList
            Get
                Return _Lanes
            End Get
        End Property

        Private ReadOnly Property ILink_Netcon() As IMovementSettings Implements ILink.Netcon
            Get
                Return _Netcon
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property Netcon() As NetconNode
            Get
                Return _Netcon
            End Get
        End Property

        ''' <summary>
        ''' Hands ILink the same results collection object, seen as an enumerable of ILTSResults
        ''' instead of the concrete time-segment collection.
        ''' </summary>
        Private ReadOnly Property ILink_Results() As ISchemaEnumerable(Of ILTSResults) Implements ILink.Results
            Get
                Return _Resultss
            End Get
        End Property

        ''' <summary>
        ''' Exposed through ITimeSegmentList rather than the concrete collection type used in the
        ''' field.
        ''' </summary>
        <CollectionItem(True, True)>
        Public ReadOnly Property Resultss() As ITimeSegmentList(Of EntryLinkResults)
            Get
                Return _Resultss
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements ILink.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        <CollectionItem(True, False)>
        Public ReadOnly Property ResultSetDataGroup() As ResultSetField Implements ILink.ResultSetDataGroup
            Get
                Return _ResultSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Reports the flag set by Dispose. After Dispose() returns, it is True and every member
        ''' property returns Nothing.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return m_disposed
            End Get
        End Property

        ''' <summary>
        ''' Delegates to the connector cache reached by walking Parent five levels up, so the cache,
        ''' not this link, works out the downstream connectables. It needs an intact parent chain
        ''' and therefore cannot be used after Dispose, which clears m_parent.
        ''' </summary>
        Public ReadOnly Property Downstreams As IEnumerable(Of IConnectable) Implements Framework.DataModel.IisConnectableObject.Downstreams
            Get
                Return Parent.Parent.Parent.Parent.Parent.cache.DownstreamConnectors(Me)
            End Get
        End Property

        ''' <summary>
        ''' Private implementation of the connectable ID. It reads _ID.Value on every call, so the
        ''' identity always reflects the current value of the unique ID field.
        ''' </summary>
        Private ReadOnly Property ID As String Implements Framework.DataModel.IisConnectableObject.ID
            Get
                Return _ID.Value
            End Get
        End Property

        ''' <summary>
        ''' Mirror of Downstreams for the upstream direction, using the same five-level walk and the
        ''' same need for an intact parent chain.
        ''' </summary>
        Public ReadOnly Property Upstreams As IEnumerable(Of IConnectable) Implements Framework.DataModel.IisConnectableObject.Upstreams
            Get
                Return Parent.Parent.Parent.Parent.Parent.cache.UpstreamConnectors(Me)
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Convenience constructor that always applies defaults, so a link built this way starts
        ''' with one results section.
        ''' </summary>
        Public Sub New(ByVal parentIn As Side)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds every member bound to this link by schema child name. These names are the same
        ''' element names that WriteXml selects and WriteText writes, so renaming one means changing
        ''' all three places.
        ''' </summary>
        Public Sub New(ByVal parentIn As Side, ByVal SetDefaults As Boolean)
            m_parent = parentIn
            ' Requires the parent's schema to have an "EntryLink" child. This runs first so that
            ' m_schema is set before any member is created with Me as its owner.
            m_schema = m_parent.Schema.Children("EntryLink")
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
            ' Composite members get SetDefaults directly, so the caller's choice reaches each
            ' sub-section's own constructor.
            _Modelling = New LinkModelSettings(Me, SetDefaults)
            _Flows = New EntryLinkFlowSet(Me, SetDefaults)
            _Signals = New EntryLinkSignalSettings(Me, SetDefaults)
            _GiveWayData = New GiveWayEntry(Me, SetDefaults)
            _WalkOnRedData = New WalkOnRedSettings(Me, SetDefaults)
            _Sources = New EntryLinkSources(Me, SetDefaults)
            _Flares = New FlareContainer(Me, SetDefaults)
            _Lanes = New LaneList(Me, SetDefaults)
            _Netcon = New NetconNode(Me, SetDefaults)
            ' Created empty in both modes; a default results section is added only in the If block
            ' below.
            _Resultss = New TimeSegmentCollection(Of EntryLinkResults)(Me, "Results")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            _ResultSetDataGroup = New ResultSetField(Me, "ResultSetDataGroup")
            ' With SetDefaults True, the link starts with one results section and defaulted simple
            ' fields. With False, the results collection is empty and no defaults are applied; the
            ' loader relies on this. Composite members receive the flag through their constructors
            ' instead of through InitializeFieldValue.
            If SetDefaults Then
                _Resultss.Add(New EntryLinkResults(Me, SetDefaults))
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
        ''' Structural copy constructor. Each simple member is rebuilt from the source member's
        ''' schema object rather than a name, so the copy is bound to the same schema elements, but
        ''' no values are copied here. Values arrive later through AddChild, which Merge calls
        ''' straight after this.
        ''' </summary>
        Public Sub New(ByVal parentIn As Side, ByVal itemToClone As EntryLink)
            m_parent = parentIn
            m_schema = itemToClone.Schema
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
            ' Composite members are given the source member itself; what they take from it is
            ' decided by their own constructors.
            _Modelling = New LinkModelSettings(Me, itemToClone._Modelling)
            _Flows = New EntryLinkFlowSet(Me, itemToClone._Flows)
            _Signals = New EntryLinkSignalSettings(Me, itemToClone._Signals)
            _GiveWayData = New GiveWayEntry(Me, itemToClone._GiveWayData)
            _WalkOnRedData = New WalkOnRedSettings(Me, itemToClone._WalkOnRedData)
            _Sources = New EntryLinkSources(Me, itemToClone._Sources)
            _Flares = New FlareContainer(Me, itemToClone._Flares)
            _Lanes = New LaneList(Me, itemToClone._Lanes)
            _Netcon = New NetconNode(Me, itemToClone._Netcon)
            ' The results collection starts empty even when the source has sections; AddChild
            ' refills it by merging each source section.
            _Resultss = New TimeSegmentCollection(Of EntryLinkResults)(Me, itemToClone._Resultss.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _ResultSetDataGroup = New ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Follows the dispose pattern. With disposing True, every member is disposed and released
        ''' in constructor order and the parent reference is dropped. With False, only the flag is
        ''' set.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not m_disposed Then
                If disposing Then
                    ' Setting each WithEvents field to Nothing after disposing it also detaches
                    ' OnChildDataChanged from that member.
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
                    ' The loop must finish before Clear below. Iterating after the collection has
                    ' been cleared would visit nothing, and the sections would never be disposed.
                    For Each result As EntryLinkResults In _Resultss
                        result.Dispose()
                    Next
                    _Resultss.Clear()
                    _Resultss = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _ResultSetDataGroup.Dispose()
                    _ResultSetDataGroup = Nothing
                    ' Dropping the parent makes Parent return Nothing, and Upstreams and
                    ' Downstreams unusable from here on.
                    m_parent = Nothing
                End If
            End If
            ' Set outside both checks, so the flag is raised on every call, including
            ' Dispose(False).
            m_disposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the runtime not to finalize this object, since Dispose(True) has already
            ' released its members.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a copy of this link owned by parentIn. The copy constructor builds the
        ''' structure, then AddChild copies this link's values into it, and the new object is
        ''' returned.
        ''' </summary>
        Public Function Merge(ByVal parentIn As IModelObject) As IModelObject Implements IModelObject.Merge
            ' parentIn must be a Side; any other IModelObject raises an InvalidCastException here
            ' before anything is built.
            Dim parentSide As Side = DirectCast(parentIn, Side)
            Dim clone As New EntryLink(parentSide, Me)
            ' Values are copied in a separate step because the copy constructor only builds
            ' structure.
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Copies data from source into this link's existing members. Simple fields use CopyFrom,
        ''' composite sections use their own AddChild, and results are handled by replacing the
        ''' whole list.
        ''' </summary>
        Public Sub AddChild(ByVal source As IHierarchyNode) Implements IHierarchyNode.AddChild
            ' source must be an EntryLink; any other node type fails this cast.
            Dim other As EntryLink = DirectCast(source, EntryLink)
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
            ' Composite sections are combined through their own AddChild, so how deep the copy
            ' goes is decided inside each section.
            _Modelling.AddChild(other._Modelling)
            _Flows.AddChild(other._Flows)
            _Signals.AddChild(other._Signals)
            _GiveWayData.AddChild(other._GiveWayData)
            _WalkOnRedData.AddChild(other._WalkOnRedData)
            _Sources.AddChild(other._Sources)
            _Flares.AddChild(other._Flares)
            _Lanes.AddChild(other._Lanes)
            _Netcon.AddChild(other._Netcon)
            ' Results are cleared first so the list ends with exactly the source's sections. For
            ' example, with two source sections and three existing ones, the link ends up with
            ' two.
            _Resultss.Clear()
            For Each result As EntryLinkResults In other._Resultss
                ' Each source section is merged with this link as the new parent, and the object
                ' that Merge returns is what gets stored here.
                _Resultss.Add(DirectCast(result.Merge(Me), EntryLinkResults))
            Next
            _AnalysisSetDataGroup.AddChild(other._AnalysisSetDataGroup)
            _ResultSetDataGroup.AddChild(other._ResultSetDataGroup)
        End Sub

        ''' <summary>
        ''' Fills this link from an XML element. Each member whose child element is present is
        ''' loaded from it; a member whose element is missing keeps its current value. Children are
        ''' found by name with SelectSingleNode, so their order in the document does not matter, and
        ''' only the first element of each name is used.
        ''' </summary>
        Public Sub WriteXml(ByVal node As XmlNode) Implements IModelObject.WriteXml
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
                ' Distance, flow and traffic-type members load through LoadFromXml, while strings
                ' and booleans use ReadXml. This pairs with ToXmlValue, SaveToXml, GetXmlText and
                ' WriteXml on the same types in WriteText.
                _Length.LoadFromXml(lengthNode)
            End If
            Dim hasRestrictedFlowNode As XmlNode = node.SelectSingleNode("HasRestrictedFlow")
            If hasRestrictedFlowNode IsNot Nothing Then
                _HasRestrictedFlow.ReadXml(hasRestrictedFlowNode)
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
            Dim allowWalkOnRedNode As XmlNode = node.SelectSingleNode("AllowWalkOnRed")
            If allowWalkOnRedNode IsNot Nothing Then
                _AllowWalkOnRed.ReadXml(allowWalkOnRedNode)
            End If
            Dim isMinorSharedNode As XmlNode = node.SelectSingleNode("IsMinorShared")
            If isMinorSharedNode IsNot Nothing Then
                _IsMinorShared.ReadXml(isMinorSharedNode)
            End If
            Dim majorLinkNode As XmlNode = node.SelectSingleNode("MajorLink")
            If majorLinkNode IsNot Nothing Then
                _MajorLink.ReadXml(majorLinkNode)
            End If
            Dim enableTrafficTurningOnRedNode As XmlNode = node.SelectSingleNode("EnableTrafficTurningOnRed")
            If enableTrafficTurningOnRedNode IsNot Nothing Then
                _EnableTrafficTurningOnRed.ReadXml(enableTrafficTurningOnRedNode)
            End If
            Dim trafficTurningFlowOnRedNode As XmlNode = node.SelectSingleNode("TrafficTurningFlowOnRed")
            If trafficTurningFlowOnRedNode IsNot Nothing Then
                _TrafficTurningFlowOnRed.LoadFromXml(trafficTurningFlowOnRedNode)
            End If
            Dim includeInTxCNode As XmlNode = node.SelectSingleNode("IncludeInTxC")
            If includeInTxCNode IsNot Nothing Then
                _IncludeInTxC.ReadXml(includeInTxCNode)
            End If
            Dim firstDetectorLocationNode As XmlNode = node.SelectSingleNode("FirstDetectorLocation")
            If firstDetectorLocationNode IsNot Nothing Then
                _FirstDetectorLocation.LoadFromXml(firstDetectorLocationNode)
            End If
            Dim modellingNode As XmlNode = node.SelectSingleNode("Modelling")
            If modellingNode IsNot Nothing Then
                ' Composite sections are handed their own child element and process its contents
                ' through their WriteXml.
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
            ' Unlike the other members, results are always cleared, even when the element has no
            ' Results children. A load without results therefore leaves the list empty.
            _Resultss.Clear()
            Dim analysisNode, resultSetNode As XmlNode
            ' Every Results child is read in document order, one section each; two Results
            ' elements give two sections.
            For Each resultNode As XmlNode In node.SelectNodes("Results")
                ' Built with SetDefaults False so the section gets its contents only from the XML,
                ' with no default contents added first.
                Dim newResult As New EntryLinkResults(Me, False)
                newResult.WriteXml(resultNode)
                _Resultss.Add(newResult)
            Next
            ' The two data-group fields are read after the results, matching the order in which
            ' WriteText emits them.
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
        ''' Serialises the link as an EntryLink element in constructor member order. Only the
        ''' opening and closing tags end with a line break; members are written with Write, so they
        ''' run together on the line between.
        ''' </summary>
        Public Sub WriteText(ByVal writer As StreamWriter) Implements IModelObject.WriteText
            Dim text As String
            ' The permission check is made against this link and its schema. When it returns
            ' False, the whole link, results included, is skipped, so the element is absent from
            ' the output rather than empty.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, m_schema) Then
                writer.WriteLine("<EntryLink>")
                text = _ID.GetXmlText()
                ' An empty value becomes a self-closing tag. For example, a Name of "A1" is
                ' written as <Name>A1</Name>, and an empty Name as <Name/>. The text is inserted
                ' exactly as the member returns it.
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
                ' Each field type supplies its text through its own method: ToXmlValue for
                ' distance and flow nodes, WriteXml for booleans, SaveToXml for the traffic type
                ' and GetXmlText for strings and data groups.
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
                ' Composite sections write their own elements in the same order WriteXml reads
                ' them, and each one supplies its own tags.
                _Modelling.WriteText(writer)
                _Flows.WriteText(writer)
                _Signals.WriteText(writer)
                _GiveWayData.WriteText(writer)
                _WalkOnRedData.WriteText(writer)
                _Sources.WriteText(writer)
                _Flares.WriteText(writer)
                _Lanes.WriteText(writer)
                _Netcon.WriteText(writer)
                ' Writes one element per results section in list order. An empty list writes
                ' nothing between the Netcon output and AnalysisSetDataGroup.
                For Each result As EntryLinkResults In _Resultss
                    result.WriteText(writer)
                Next
                ' The data groups follow the results, so any reader that depends on element order
                ' must expect them last.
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
                ' Closes the element with WriteLine, so the next link written to the same stream
                ' starts on a new line.
                writer.WriteLine("</EntryLink>")
            End If
        End Sub

        ''' <summary>
        ''' Single handler for the change events of every member, attached through the WithEvents
        ''' fields. A new member needs both a WithEvents field and an entry in this Handles list
        ''' before its changes reach listeners on this link.
        ''' </summary>
        Private Sub OnChildDataChanged(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ID.DataChangedEvent,
                _Name.DataChangedEvent, _Description.DataChangedEvent, _TrafficNode.DataChangedEvent,
                _Length.DataChangedEvent, _HasRestrictedFlow.DataChangedEvent, _UseRR67.DataChangedEvent,
                _SaturationFlow.DataChangedEvent, _CellSaturationFlow.DataChangedEvent,
                _IsSignalControlled.DataChangedEvent, _IsGiveWay.DataChangedEvent, _TrafficType.DataChangedEvent,
                _AllowWalkOnRed.DataChangedEvent, _IsMinorShared.DataChangedEvent, _MajorLink.DataChangedEvent,
                _EnableTrafficTurningOnRed.DataChangedEvent, _TrafficTurningFlowOnRed.DataChangedEvent,
                _IncludeInTxC.DataChangedEvent, _FirstDetectorLocation.DataChangedEvent,
                _Modelling.DataChangedEvent, _Flows.DataChangedEvent, _Signals.DataChangedEvent,
                _GiveWayData.DataChangedEvent, _WalkOnRedData.DataChangedEvent, _Sources.DataChangedEvent,
                _Flares.DataChangedEvent, _Lanes.DataChangedEvent, _Netcon.DataChangedEvent,
                _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
            ' Passes the original sender and arguments upward unchanged, so a listener on this
            ' link learns which member changed, not just that the link did.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

        ''' <summary>
        ''' Returns the results section at the given position in Resultss; the valid index range is
        ''' whatever the time-segment list accepts. A link built with SetDefaults True has one
        ''' section, at index 0.
        ''' </summary>
        Public Function GetResult(ByVal index As Integer) As EntryLinkResults
            Return Resultss(index)
        End Function

        ''' <summary>
        ''' Reaches into the flow set's Flowss list for the flow at the given position. It needs
        ''' _Flows to be present, so it cannot be used after Dispose(True).
        ''' </summary>
        Public Function GetFlow(ByVal index As Integer) As EntryLinkTimeSegmentFlow
            Return Flows.Flowss(index)
        End Function

#End Region

    End Class
End Namespace
