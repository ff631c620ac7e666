' Holds one link of the model as a tree node. Scalar values are wrapped in field objects,
' composite parts (modelling, flows, signals, give-way, walk-on-red, sources, flares, lanes,
' Netcon) are sub-objects, and results sit in a time-segment list. A link is built in one of two
' ways: fresh from the parent's schema, optionally with defaults and one results entry, or as an
' empty shape sharing another link's schemas, which Merge then fills through AddChild. WriteXml
' loads values from an XML element, WriteText streams them back out as tags in the same order, and
' every child's DataChangedEvent is re-raised by this link. The navigation properties climb
' through Parent.Parent and Parent.Parent.Parent's cache to resolve traffic nodes, controller
' streams, phases, stoplines and upstream or downstream connections.
Option Explicit On

Namespace TRANSYTDataModel.TRANSYTData

'''Class representing Link object
    Public Class Link
        Implements IDisposable, Core.IModelObject, Core.IMembershipItem, Core.INamedItem, Core.IUniquelyIdentified, Framework.DataModel.IisConnectableObject, ILink

        ''' <summary>
        ''' Owning collection, assigned once in either constructor and cleared by Dispose. Every
        ''' navigation property below climbs from here (Parent.Parent for node, stream and link
        ''' lookups, Parent.Parent.Parent for the connection cache), so those properties only work
        ''' while the link sits in a populated hierarchy.
        ''' </summary>
        Private _parent As TransytResults.LinkCollection
        ''' <summary>
        ''' Schema node for this link. A fresh link takes the parent schema's "Link" child and a
        ''' clone takes the source link's schema. WriteText passes it to the permission check that
        ''' decides whether anything is written.
        ''' </summary>
        Private ReadOnly _schema As SchemaModel.SchemaElement
        ''' <summary>
        ''' Starts False in both constructors and changes only through the IsInCollection property.
        ''' </summary>
        Private _isInCollection As Boolean
        ''' <summary>
        ''' All WithEvents fields from here on are listed in the Handles clause of
        ''' Child_DataChanged, so every change they raise bubbles up through this link. Dispose sets
        ''' them to Nothing, which also detaches those handlers. UniqueID is the value that
        ''' MinorLinkObj compares against other links' MajorLink and that IisConnectableObject.ID
        ''' returns.
        ''' </summary>
        Private WithEvents _ID As Framework.DataModel.Types.MetaUniqueID
        Private WithEvents _Name As Framework.DataModel.Types.MetaString
        Private WithEvents _Description As Framework.DataModel.Types.MetaString
        ''' <summary>
        ''' Holds the ID of a traffic node as text. DownstreamTrafficNodeObj resolves it to an
        ''' object through the grandparent.
        ''' </summary>
        Private WithEvents _TrafficNode As Framework.DataModel.Types.MetaString
        Private WithEvents _Length As DataTypes.DistanceNode
        Private WithEvents _HasRestrictedFlow As DataTypes.BoolDataItem
        Private WithEvents _UseRR67 As DataTypes.BoolDataItem
        Private WithEvents _SaturationFlow As DataTypes.FlowPcuNode
        Private WithEvents _CellSaturationFlow As DataTypes.FlowPcuNode
        Private WithEvents _IsSignalControlled As DataTypes.BoolDataItem
        Private WithEvents _IsGiveWay As DataTypes.BoolDataItem
        Private WithEvents _TrafficType As TransytResults.LinkTrafficTypeSetting
        Private WithEvents _AllowWalkOnRed As DataTypes.BoolDataItem
        Private WithEvents _IsMinorShared As DataTypes.BoolDataItem
        ''' <summary>
        ''' Holds the ID of another link as text. MajorLinkObj resolves it only when IsMinorShared
        ''' is True, and MinorLinkObj on the other link matches it against that link's UniqueID.
        ''' </summary>
        Private WithEvents _MajorLink As Framework.DataModel.Types.MetaString
        Private WithEvents _EnableTrafficTurningOnRed As DataTypes.BoolDataItem
        Private WithEvents _TrafficTurningFlowOnRed As DataTypes.FlowPcuNode
        Private WithEvents _IncludeInTxC As DataTypes.BoolDataItem
        Private WithEvents _FirstDetectorLocation As DataTypes.DistanceNode
        ''' <summary>
        ''' Composite sub-objects. Each is built either with the SetDefaults flag or from the
        ''' matching sub-object of a link being cloned, and each copies, loads, writes and disposes
        ''' itself when this link does.
        ''' </summary>
        Private WithEvents _Modelling As LinkModelling
        Private WithEvents _Flows As TransytResults.LinkFlowSet
        Private WithEvents _Signals As LinkSignals
        Private WithEvents _GiveWayData As LinkGiveWayData
        Private WithEvents _WalkOnRedData As TransytResults.LinkWalkOnRedData
        Private WithEvents _Sources As LinkSources
        Private WithEvents _Flares As TransytResults.LinkFlaresCollection
        Private WithEvents _Lanes As TransytResults.LinkLaneSet
        Private WithEvents _Netcon As TransytResults.LinkNetcon
        ''' <summary>
        ''' Per-time-segment results. The defaults constructor adds exactly one LinkResults and the
        ''' clone constructor leaves the list empty. WriteXml and AddChild clear it and refill it,
        ''' one entry per source entry.
        ''' </summary>
        Private WithEvents _Resultss As Core.TimeSegmentCollection(Of LinkResults)
        Private WithEvents _AnalysisSetDataGroup As DataTypes.SimpleDataItem
        Private WithEvents _ResultSetDataGroup As DataTypes.ResultSetField
        ''' <summary>
        ''' Set True at the end of every Dispose(Boolean) call, which makes later calls skip the
        ''' child teardown.
        ''' </summary>
        Private _disposed As Boolean

        ''' <summary>
        ''' Raised by Child_DataChanged with the originating child as sender, so listeners see which
        ''' field changed rather than this link.
        ''' </summary>
        Public Event DataChangedEvent As Core.IHierarchyNode.DataChangedHandler Implements Core.IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' The typed collection this link belongs to. It is Nothing after Dispose.
        ''' </summary>
        Public ReadOnly Property Parent As TransytResults.LinkCollection
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' IHierarchyNode view of the same parent, typed as IModelObject for generic tree walking.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent As Core.IModelObject Implements Core.IHierarchyNode.Parent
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
            Set(ByVal value As Boolean)
                _isInCollection = value
            End Set
        End Property

        ''' <summary>
        ''' The scalar properties below only expose their field objects and have no setters. Callers
        ''' read and change values through those objects and never replace them.
        ''' </summary>
        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UniqueID As Framework.DataModel.Types.MetaUniqueID Implements Core.IUniquelyIdentified.UniqueID
            Get
                Return _ID
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Name As Framework.DataModel.Types.MetaString Implements Core.INamedItem.Name, ILink.Name
            Get
                Return _Name
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Description As Framework.DataModel.Types.MetaString Implements ILink.Description
            Get
                Return _Description
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TrafficNode As Framework.DataModel.Types.MetaString Implements ILink.TrafficNode
            Get
                Return _TrafficNode
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Length As DataTypes.DistanceNode Implements ILink.Length
            Get
                Return _Length
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property HasRestrictedFlow As DataTypes.BoolDataItem Implements ILink.HasRestrictedFlow
            Get
                Return _HasRestrictedFlow
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property UseRR67 As DataTypes.BoolDataItem Implements ILink.UseRR67
            Get
                Return _UseRR67
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow As DataTypes.FlowPcuNode Implements ILink.SaturationFlow
            Get
                Return _SaturationFlow
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property CellSaturationFlow As DataTypes.FlowPcuNode Implements ILink.CellSaturationFlow
            Get
                Return _CellSaturationFlow
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property IsSignalControlled As DataTypes.BoolDataItem Implements ILink.IsSignalControlled
            Get
                Return _IsSignalControlled
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property IsGiveWay As DataTypes.BoolDataItem Implements ILink.IsGiveWay
            Get
                Return _IsGiveWay
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TrafficType As TransytResults.LinkTrafficTypeSetting Implements ILink.TrafficType
            Get
                Return _TrafficType
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AllowWalkOnRed As DataTypes.BoolDataItem Implements ILink.AllowWalkOnRed
            Get
                Return _AllowWalkOnRed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property IsMinorShared As DataTypes.BoolDataItem Implements ILink.IsMinorShared
            Get
                Return _IsMinorShared
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property MajorLink As Framework.DataModel.Types.MetaString Implements ILink.MajorLink
            Get
                Return _MajorLink
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property EnableTrafficTurningOnRed As DataTypes.BoolDataItem Implements ILink.EnableTrafficTurningOnRed
            Get
                Return _EnableTrafficTurningOnRed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property TrafficTurningFlowOnRed As DataTypes.FlowPcuNode Implements ILink.TrafficTurningFlowOnRed
            Get
                Return _TrafficTurningFlowOnRed
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property IncludeInTxC As DataTypes.BoolDataItem Implements ILink.IncludeInTxC
            Get
                Return _IncludeInTxC
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property FirstDetectorLocation As DataTypes.DistanceNode Implements ILink.FirstDetectorLocation
            Get
                Return _FirstDetectorLocation
            End Get
        End Property

        ''' <summary>
        ''' Each private ILink_ member returns the same instance as the public property of the same
        ''' name, typed as the interface that ILink asks for.
        ''' </summary>
        Private ReadOnly Property ILink_Modelling As TransytResults.ILinkTraffic Implements ILink.Modelling
            Get
                Return _Modelling
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Modelling As LinkModelling
            Get
                Return _Modelling
            End Get
        End Property

        Private ReadOnly Property ILink_Flows As TransytResults.IFlowOwner Implements ILink.Flows
            Get
                Return _Flows
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Flows As TransytResults.LinkFlowSet
            Get
                Return _Flows
            End Get
        End Property

        Private ReadOnly Property ILink_Signals As TransytResults.ISignalSettings Implements ILink.Signals
            Get
                Return _Signals
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Signals As LinkSignals
            Get
                Return _Signals
            End Get
        End Property

        Private ReadOnly Property ILink_GiveWayData As TransytResults.IConflictHolder Implements ILink.GiveWayData
            Get
                Return _GiveWayData
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property GiveWayData As LinkGiveWayData
            Get
                Return _GiveWayData
            End Get
        End Property

        Private ReadOnly Property ILink_WalkOnRedData As TransytResults.IConflictOwner Implements ILink.WalkOnRedData
            Get
                Return _WalkOnRedData
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property WalkOnRedData As TransytResults.LinkWalkOnRedData
            Get
                Return _WalkOnRedData
            End Get
        End Property

        Private ReadOnly Property ILink_Sources As TransytResults.ILinkSources Implements ILink.Sources
            Get
                Return _Sources
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Sources As LinkSources
            Get
                Return _Sources
            End Get
        End Property

        Private ReadOnly Property ILink_Flares As TransytResults.IFlareList Implements ILink.Flares
            Get
                Return _Flares
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Flares As TransytResults.LinkFlaresCollection
            Get
                Return _Flares
            End Get
        End Property

        Private ReadOnly Property ILink_Lanes As TransytResults.ILaneOwner Implements ILink.Lanes
            Get
                Return _Lanes
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Lanes As TransytResults.LinkLaneSet
            Get
                Return _Lanes
            End Get
        End Property

        Private ReadOnly Property ILink_Netcon As TransytResults.IMovementSettings Implements ILink.Netcon
            Get
                Return _Netcon
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property Netcon As TransytResults.LinkNetcon
            Get
                Return _Netcon
            End Get
        End Property

        ''' <summary>
        ''' ILink sees the results list as ISchemaEnumerable(Of ILTSResults). The same collection
        ''' also backs Resultss.
        ''' </summary>
        Private ReadOnly Property ILink_Results As Core.ISchemaEnumerable(Of ILTSResults) Implements ILink.Results
            Get
                Return _Resultss
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other members, this property carries CollectionItem(True, True).
        ''' </summary>
        <Core.CollectionItem(True, True)>
        Public ReadOnly Property Resultss As Core.ITimeSegmentList(Of LinkResults)
            Get
                Return _Resultss
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem Implements ILink.AnalysisSetDataGroup
            Get
                Return _AnalysisSetDataGroup
            End Get
        End Property

        <Core.CollectionItem(True, False)>
        Public ReadOnly Property ResultSetDataGroup As DataTypes.ResultSetField Implements ILink.ResultSetDataGroup
            Get
                Return _ResultSetDataGroup
            End Get
        End Property

        ''' <summary>
        ''' Same as passing SetDefaults True, so the new link gets initialised field values and one
        ''' results entry.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.LinkCollection)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' Builds every child object for a brand new link. _parent must be assigned before _schema
        ''' because the schema is looked up through parentIn.Schema, so passing Nothing for parentIn
        ''' throws NullReferenceException here.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.LinkCollection, ByVal SetDefaults As Boolean)
            _isInCollection = False
            _parent = parentIn
            _schema = _parent.Schema.Children("Link")
            ' Scalar fields are created by element name. WriteXml and WriteText use the same names
            ' for the tags they read and write.
            _ID = New Framework.DataModel.Types.MetaUniqueID(Me, "ID")
            _Name = New Framework.DataModel.Types.MetaString(Me, "Name")
            _Description = New Framework.DataModel.Types.MetaString(Me, "Description")
            _TrafficNode = New Framework.DataModel.Types.MetaString(Me, "TrafficNode")
            _Length = New DataTypes.DistanceNode(Me, "Length")
            _HasRestrictedFlow = New DataTypes.BoolDataItem(Me, "HasRestrictedFlow")
            _UseRR67 = New DataTypes.BoolDataItem(Me, "UseRR67")
            _SaturationFlow = New DataTypes.FlowPcuNode(Me, "SaturationFlow")
            _CellSaturationFlow = New DataTypes.FlowPcuNode(Me, "CellSaturationFlow")
            _IsSignalControlled = New DataTypes.BoolDataItem(Me, "IsSignalControlled")
            _IsGiveWay = New DataTypes.BoolDataItem(Me, "IsGiveWay")
            _TrafficType = New TransytResults.LinkTrafficTypeSetting(Me, "TrafficType")
            _AllowWalkOnRed = New DataTypes.BoolDataItem(Me, "AllowWalkOnRed")
            _IsMinorShared = New DataTypes.BoolDataItem(Me, "IsMinorShared")
            _MajorLink = New Framework.DataModel.Types.MetaString(Me, "MajorLink")
            _EnableTrafficTurningOnRed = New DataTypes.BoolDataItem(Me, "EnableTrafficTurningOnRed")
            _TrafficTurningFlowOnRed = New DataTypes.FlowPcuNode(Me, "TrafficTurningFlowOnRed")
            _IncludeInTxC = New DataTypes.BoolDataItem(Me, "IncludeInTxC")
            _FirstDetectorLocation = New DataTypes.DistanceNode(Me, "FirstDetectorLocation")
            ' Sub-objects receive the same SetDefaults flag, so one construction applies
            ' defaulting at every level of the tree.
            _Modelling = New LinkModelling(Me, SetDefaults)
            _Flows = New TransytResults.LinkFlowSet(Me, SetDefaults)
            _Signals = New LinkSignals(Me, SetDefaults)
            _GiveWayData = New LinkGiveWayData(Me, SetDefaults)
            _WalkOnRedData = New TransytResults.LinkWalkOnRedData(Me, SetDefaults)
            _Sources = New LinkSources(Me, SetDefaults)
            _Flares = New TransytResults.LinkFlaresCollection(Me, SetDefaults)
            _Lanes = New TransytResults.LinkLaneSet(Me, SetDefaults)
            _Netcon = New TransytResults.LinkNetcon(Me, SetDefaults)
            ' Created empty. Entries are only added by the SetDefaults branch below, by AddChild
            ' or by WriteXml.
            _Resultss = New Core.TimeSegmentCollection(Of LinkResults)(Me, "Results")
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, "AnalysisSetDataGroup")
            _ResultSetDataGroup = New DataTypes.ResultSetField(Me, "ResultSetDataGroup")
            ' Runs only when defaults are wanted: it adds a single results entry and gives each
            ' scalar field its initial value. With SetDefaults False the fields stay as their
            ' constructors left them and the results list stays empty. Sub-objects are not listed
            ' here because they already got the flag.
            If SetDefaults Then
                _Resultss.Add(New LinkResults(Me, SetDefaults))
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_ID)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Name)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Description)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficNode)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_Length)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_HasRestrictedFlow)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_UseRR67)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_SaturationFlow)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_CellSaturationFlow)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsSignalControlled)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsGiveWay)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficType)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_AllowWalkOnRed)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IsMinorShared)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_MajorLink)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_EnableTrafficTurningOnRed)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_TrafficTurningFlowOnRed)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_IncludeInTxC)
                Global.Utilities.DataModelUtilities.UtilDataModel.InitializeFieldValue(_FirstDetectorLocation)
            End If
        End Sub

        ''' <summary>
        ''' Clone constructor used by Merge. Each field is built against the source field's schema
        ''' object rather than by name, so the new link has the same shape as itemToClone. Scalar
        ''' values are not copied here and the results list stays empty; Merge follows this with
        ''' AddChild to copy the values.
        ''' </summary>
        Public Sub New(ByVal parentIn As TransytResults.LinkCollection, ByVal itemToClone As Link)
            _isInCollection = False
            _parent = parentIn
            ' parentIn.Schema is never read here, so the clone keeps the source's schema even when
            ' it is placed under a different collection.
            _schema = itemToClone.Schema
            _ID = New Framework.DataModel.Types.MetaUniqueID(Me, itemToClone._ID.Schema)
            _Name = New Framework.DataModel.Types.MetaString(Me, itemToClone._Name.Schema)
            _Description = New Framework.DataModel.Types.MetaString(Me, itemToClone._Description.Schema)
            _TrafficNode = New Framework.DataModel.Types.MetaString(Me, itemToClone._TrafficNode.Schema)
            _Length = New DataTypes.DistanceNode(Me, itemToClone._Length.Schema)
            _HasRestrictedFlow = New DataTypes.BoolDataItem(Me, itemToClone._HasRestrictedFlow.Schema)
            _UseRR67 = New DataTypes.BoolDataItem(Me, itemToClone._UseRR67.Schema)
            _SaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._SaturationFlow.Schema)
            _CellSaturationFlow = New DataTypes.FlowPcuNode(Me, itemToClone._CellSaturationFlow.Schema)
            _IsSignalControlled = New DataTypes.BoolDataItem(Me, itemToClone._IsSignalControlled.Schema)
            _IsGiveWay = New DataTypes.BoolDataItem(Me, itemToClone._IsGiveWay.Schema)
            _TrafficType = New TransytResults.LinkTrafficTypeSetting(Me, itemToClone._TrafficType.Schema)
            _AllowWalkOnRed = New DataTypes.BoolDataItem(Me, itemToClone._AllowWalkOnRed.Schema)
            _IsMinorShared = New DataTypes.BoolDataItem(Me, itemToClone._IsMinorShared.Schema)
            _MajorLink = New Framework.DataModel.Types.MetaString(Me, itemToClone._MajorLink.Schema)
            _EnableTrafficTurningOnRed = New DataTypes.BoolDataItem(Me, itemToClone._EnableTrafficTurningOnRed.Schema)
            _TrafficTurningFlowOnRed = New DataTypes.FlowPcuNode(Me, itemToClone._TrafficTurningFlowOnRed.Schema)
            _IncludeInTxC = New DataTypes.BoolDataItem(Me, itemToClone._IncludeInTxC.Schema)
            _FirstDetectorLocation = New DataTypes.DistanceNode(Me, itemToClone._FirstDetectorLocation.Schema)
            ' Sub-objects are handed their counterparts from itemToClone and build their own
            ' structure from them.
            _Modelling = New LinkModelling(Me, itemToClone._Modelling)
            _Flows = New TransytResults.LinkFlowSet(Me, itemToClone._Flows)
            _Signals = New LinkSignals(Me, itemToClone._Signals)
            _GiveWayData = New LinkGiveWayData(Me, itemToClone._GiveWayData)
            _WalkOnRedData = New TransytResults.LinkWalkOnRedData(Me, itemToClone._WalkOnRedData)
            _Sources = New LinkSources(Me, itemToClone._Sources)
            _Flares = New TransytResults.LinkFlaresCollection(Me, itemToClone._Flares)
            _Lanes = New TransytResults.LinkLaneSet(Me, itemToClone._Lanes)
            _Netcon = New TransytResults.LinkNetcon(Me, itemToClone._Netcon)
            _Resultss = New Core.TimeSegmentCollection(Of LinkResults)(Me, itemToClone._Resultss.Schema)
            _AnalysisSetDataGroup = New DataTypes.SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _ResultSetDataGroup = New DataTypes.ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        End Sub

        Public ReadOnly Property IsDisposed As Boolean Implements Core.IModelObject.IsDisposed
            Get
                Return _disposed
            End Get
        End Property

        ''' <summary>
        ''' Dispose pattern. On the first call with disposing True, each child is disposed and its
        ''' field set to Nothing, which also unhooks Child_DataChanged from it, and the parent
        ''' reference is dropped last. After that the link cannot be written, copied or navigated,
        ''' since those paths dereference the cleared fields.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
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
                    ' Each results entry is disposed before Clear empties the list, so no entry is
                    ' left undisposed when the list reference is dropped.
                    For Each result As LinkResults In _Resultss
                        result.Dispose()
                    Next
                    _Resultss.Clear()
                    _Resultss = Nothing
                    _AnalysisSetDataGroup.Dispose()
                    _AnalysisSetDataGroup = Nothing
                    _ResultSetDataGroup.Dispose()
                    _ResultSetDataGroup = Nothing
                    _parent = Nothing
                End If
            End If
            ' Set outside the disposing check, so a call with disposing False also marks the link
            ' disposed without touching its children.
            _disposed = True
        End Sub

        ''' <summary>
        ''' Public entry point. It disposes the children and tells the garbage collector that this
        ''' instance needs no finalization.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Produces a copy of this link owned by parentIn, which must be a LinkCollection or CType
        ''' throws InvalidCastException. The clone constructor shapes the copy from this link's
        ''' schemas, then AddChild(Me) copies every value and rebuilds the results. The returned
        ''' link and this one end up with equal data but separate child objects.
        ''' </summary>
        Public Function Merge(ByVal parentIn As Core.IModelObject) As Core.IModelObject Implements Core.IModelObject.Merge
            Dim collection As TransytResults.LinkCollection = CType(parentIn, TransytResults.LinkCollection)
            Dim clone As New Link(collection, Me)
            clone.AddChild(Me)
            Return clone
        End Function

        ''' <summary>
        ''' Copies all data from source into this link, which must already have matching child
        ''' objects. source must be a Link or CType throws. Scalars use CopyFrom, composite
        ''' sub-objects recurse through their own AddChild, and results are replaced wholesale.
        ''' </summary>
        Public Sub AddChild(ByVal source As Core.IHierarchyNode) Implements Core.IHierarchyNode.AddChild
            Dim item As Link = CType(source, Link)
            _ID.CopyFrom(item._ID)
            _Name.CopyFrom(item._Name)
            _Description.CopyFrom(item._Description)
            _TrafficNode.CopyFrom(item._TrafficNode)
            _Length.CopyFrom(item._Length)
            _HasRestrictedFlow.CopyFrom(item._HasRestrictedFlow)
            _UseRR67.CopyFrom(item._UseRR67)
            _SaturationFlow.CopyFrom(item._SaturationFlow)
            _CellSaturationFlow.CopyFrom(item._CellSaturationFlow)
            _IsSignalControlled.CopyFrom(item._IsSignalControlled)
            _IsGiveWay.CopyFrom(item._IsGiveWay)
            _TrafficType.CopyFrom(item._TrafficType)
            _AllowWalkOnRed.CopyFrom(item._AllowWalkOnRed)
            _IsMinorShared.CopyFrom(item._IsMinorShared)
            _MajorLink.CopyFrom(item._MajorLink)
            _EnableTrafficTurningOnRed.CopyFrom(item._EnableTrafficTurningOnRed)
            _TrafficTurningFlowOnRed.CopyFrom(item._TrafficTurningFlowOnRed)
            _IncludeInTxC.CopyFrom(item._IncludeInTxC)
            _FirstDetectorLocation.CopyFrom(item._FirstDetectorLocation)
            ' Sub-objects copy recursively, so each level handles its own children, including any
            ' collections inside it.
            _Modelling.AddChild(item._Modelling)
            _Flows.AddChild(item._Flows)
            _Signals.AddChild(item._Signals)
            _GiveWayData.AddChild(item._GiveWayData)
            _WalkOnRedData.AddChild(item._WalkOnRedData)
            _Sources.AddChild(item._Sources)
            _Flares.AddChild(item._Flares)
            _Lanes.AddChild(item._Lanes)
            _Netcon.AddChild(item._Netcon)
            ' Existing results are cleared first and each source entry is merged with this link as
            ' its new owner, so the count ends equal to the source's. For example, a link holding
            ' 1 entry that copies from one holding 3 ends with 3.
            _Resultss.Clear()
            For Each result As LinkResults In item._Resultss
                _Resultss.Add(CType(result.Merge(Me), LinkResults))
            Next
            _AnalysisSetDataGroup.AddChild(item._AnalysisSetDataGroup)
            _ResultSetDataGroup.AddChild(item._ResultSetDataGroup)
        End Sub

        ''' <summary>
        ''' Loads this link from the child elements of node: each known element is found by name and
        ''' read into the matching field. An absent element leaves its field at its current value,
        ''' so loading a partial element over a defaulted link keeps the defaults for the missing
        ''' parts.
        ''' </summary>
        Public Sub WriteXml(ByVal node As System.Xml.XmlNode) Implements Core.IModelObject.WriteXml
            Dim idNode As System.Xml.XmlNode = node.SelectSingleNode("ID")
            If idNode IsNot Nothing Then
                _ID.ReadXml(idNode)
            End If
            Dim nameNode As System.Xml.XmlNode = node.SelectSingleNode("Name")
            If nameNode IsNot Nothing Then
                _Name.ReadXml(nameNode)
            End If
            Dim descriptionNode As System.Xml.XmlNode = node.SelectSingleNode("Description")
            If descriptionNode IsNot Nothing Then
                _Description.ReadXml(descriptionNode)
            End If
            Dim trafficNodeNode As System.Xml.XmlNode = node.SelectSingleNode("TrafficNode")
            If trafficNodeNode IsNot Nothing Then
                _TrafficNode.ReadXml(trafficNodeNode)
            End If
            ' Distance, flow and traffic-type fields load through LoadFromXml, while strings and
            ' flags use ReadXml; the choice follows the field's type.
            Dim lengthNode As System.Xml.XmlNode = node.SelectSingleNode("Length")
            If lengthNode IsNot Nothing Then
                _Length.LoadFromXml(lengthNode)
            End If
            Dim restrictedFlowNode As System.Xml.XmlNode = node.SelectSingleNode("HasRestrictedFlow")
            If restrictedFlowNode IsNot Nothing Then
                _HasRestrictedFlow.ReadXml(restrictedFlowNode)
            End If
            Dim useRR67Node As System.Xml.XmlNode = node.SelectSingleNode("UseRR67")
            If useRR67Node IsNot Nothing Then
                _UseRR67.ReadXml(useRR67Node)
            End If
            Dim saturationFlowNode As System.Xml.XmlNode = node.SelectSingleNode("SaturationFlow")
            If saturationFlowNode IsNot Nothing Then
                _SaturationFlow.LoadFromXml(saturationFlowNode)
            End If
            Dim cellSaturationFlowNode As System.Xml.XmlNode = node.SelectSingleNode("CellSaturationFlow")
            If cellSaturationFlowNode IsNot Nothing Then
                _CellSaturationFlow.LoadFromXml(cellSaturationFlowNode)
            End If
            Dim signalControlledNode As System.Xml.XmlNode = node.SelectSingleNode("IsSignalControlled")
            If signalControlledNode IsNot Nothing Then
                _IsSignalControlled.ReadXml(signalControlledNode)
            End If
            Dim giveWayNode As System.Xml.XmlNode = node.SelectSingleNode("IsGiveWay")
            If giveWayNode IsNot Nothing Then
                _IsGiveWay.ReadXml(giveWayNode)
            End If
            Dim trafficTypeNode As System.Xml.XmlNode = node.SelectSingleNode("TrafficType")
            If trafficTypeNode IsNot Nothing Then
                _TrafficType.LoadFromXml(trafficTypeNode)
            End If
            Dim walkOnRedNode As System.Xml.XmlNode = node.SelectSingleNode("AllowWalkOnRed")
            If walkOnRedNode IsNot Nothing Then
                _AllowWalkOnRed.ReadXml(walkOnRedNode)
            End If
            Dim minorSharedNode As System.Xml.XmlNode = node.SelectSingleNode("IsMinorShared")
            If minorSharedNode IsNot Nothing Then
                _IsMinorShared.ReadXml(minorSharedNode)
            End If
            Dim majorLinkNode As System.Xml.XmlNode = node.SelectSingleNode("MajorLink")
            If majorLinkNode IsNot Nothing Then
                _MajorLink.ReadXml(majorLinkNode)
            End If
            Dim turningOnRedNode As System.Xml.XmlNode = node.SelectSingleNode("EnableTrafficTurningOnRed")
            If turningOnRedNode IsNot Nothing Then
                _EnableTrafficTurningOnRed.ReadXml(turningOnRedNode)
            End If
            Dim turningFlowOnRedNode As System.Xml.XmlNode = node.SelectSingleNode("TrafficTurningFlowOnRed")
            If turningFlowOnRedNode IsNot Nothing Then
                _TrafficTurningFlowOnRed.LoadFromXml(turningFlowOnRedNode)
            End If
            Dim includeInTxCNode As System.Xml.XmlNode = node.SelectSingleNode("IncludeInTxC")
            If includeInTxCNode IsNot Nothing Then
                _IncludeInTxC.ReadXml(includeInTxCNode)
            End If
            Dim detectorNode As System.Xml.XmlNode = node.SelectSingleNode("FirstDetectorLocation")
            If detectorNode IsNot Nothing Then
                _FirstDetectorLocation.LoadFromXml(detectorNode)
            End If
            ' Composite sub-objects receive their own element and load their children the same
            ' way.
            Dim modellingNode As System.Xml.XmlNode = node.SelectSingleNode("Modelling")
            If modellingNode IsNot Nothing Then
                _Modelling.WriteXml(modellingNode)
            End If
            Dim flowsNode As System.Xml.XmlNode = node.SelectSingleNode("Flows")
            If flowsNode IsNot Nothing Then
                _Flows.WriteXml(flowsNode)
            End If
            Dim signalsNode As System.Xml.XmlNode = node.SelectSingleNode("Signals")
            If signalsNode IsNot Nothing Then
                _Signals.WriteXml(signalsNode)
            End If
            Dim giveWayDataNode As System.Xml.XmlNode = node.SelectSingleNode("GiveWayData")
            If giveWayDataNode IsNot Nothing Then
                _GiveWayData.WriteXml(giveWayDataNode)
            End If
            Dim walkOnRedDataNode As System.Xml.XmlNode = node.SelectSingleNode("WalkOnRedData")
            If walkOnRedDataNode IsNot Nothing Then
                _WalkOnRedData.WriteXml(walkOnRedDataNode)
            End If
            Dim sourcesNode As System.Xml.XmlNode = node.SelectSingleNode("Sources")
            If sourcesNode IsNot Nothing Then
                _Sources.WriteXml(sourcesNode)
            End If
            Dim flaresNode As System.Xml.XmlNode = node.SelectSingleNode("Flares")
            If flaresNode IsNot Nothing Then
                _Flares.WriteXml(flaresNode)
            End If
            Dim lanesNode As System.Xml.XmlNode = node.SelectSingleNode("Lanes")
            If lanesNode IsNot Nothing Then
                _Lanes.WriteXml(lanesNode)
            End If
            Dim netconNode As System.Xml.XmlNode = node.SelectSingleNode("Netcon")
            If netconNode IsNot Nothing Then
                _Netcon.WriteXml(netconNode)
            End If
            ' Unlike the other fields, results are always cleared, even when node has no Results
            ' elements. A link loaded from an element without any Results therefore ends with an
            ' empty list, even if the defaults constructor had added one.
            _Resultss.Clear()
            Dim analysisSetNode, resultSetNode As System.Xml.XmlNode
            ' Every Results element becomes a new entry, in document order. Each entry is built
            ' with SetDefaults False, so it starts without defaults before loading its element.
            For Each resultsNode As System.Xml.XmlNode In node.SelectNodes("Results")
                Dim results As New LinkResults(Me, False)
                results.WriteXml(resultsNode)
                _Resultss.Add(results)
            Next
            analysisSetNode = node.SelectSingleNode("AnalysisSetDataGroup")
            If analysisSetNode IsNot Nothing Then
                _AnalysisSetDataGroup.ReadXml(analysisSetNode)
            End If
            resultSetNode = node.SelectSingleNode("ResultSetDataGroup")
            If resultSetNode IsNot Nothing Then
                _ResultSetDataGroup.ReadXml(resultSetNode)
            End If
        End Sub

        ''' <summary>
        ''' Streams this link as tagged text. Nothing is written, not even the enclosing Link tags,
        ''' when PermittedTrafficChecker rejects this link's schema. A scalar whose text is an empty
        ''' string becomes a self-closing tag, and any other text is wrapped in an open and close
        ''' pair; for example a Name of A1 gives &lt;Name&gt;A1&lt;/Name&gt; and an empty Name gives
        ''' &lt;Name/&gt;.
        ''' </summary>
        Public Sub WriteText(ByVal writer As System.IO.StreamWriter) Implements Core.IModelObject.WriteText
            Dim value As String
            If TransytResults.PermittedTrafficChecker.IsSchemaPermitted(Me, _schema) Then
                ' The opening tag ends with a line break, but the scalar tags use Write, so they
                ' all share one line after it.
                writer.WriteLine("<Link>")
                value = _ID.GetXmlText()
                If value = "" Then
                    writer.Write("<ID/>")
                Else
                    writer.Write("<ID>" & value & "</ID>")
                End If
                value = _Name.GetXmlText()
                If value = "" Then
                    writer.Write("<Name/>")
                Else
                    writer.Write("<Name>" & value & "</Name>")
                End If
                value = _Description.GetXmlText()
                If value = "" Then
                    writer.Write("<Description/>")
                Else
                    writer.Write("<Description>" & value & "</Description>")
                End If
                value = _TrafficNode.GetXmlText()
                If value = "" Then
                    writer.Write("<TrafficNode/>")
                Else
                    writer.Write("<TrafficNode>" & value & "</TrafficNode>")
                End If
                ' Each field type has its own text method (GetXmlText, ToXmlValue, WriteXml,
                ' SaveToXml), and the same empty-string test applies to all of them.
                value = _Length.ToXmlValue()
                If value = "" Then
                    writer.Write("<Length/>")
                Else
                    writer.Write("<Length>" & value & "</Length>")
                End If
                value = _HasRestrictedFlow.WriteXml()
                If value = "" Then
                    writer.Write("<HasRestrictedFlow/>")
                Else
                    writer.Write("<HasRestrictedFlow>" & value & "</HasRestrictedFlow>")
                End If
                value = _UseRR67.WriteXml()
                If value = "" Then
                    writer.Write("<UseRR67/>")
                Else
                    writer.Write("<UseRR67>" & value & "</UseRR67>")
                End If
                value = _SaturationFlow.ToXmlValue()
                If value = "" Then
                    writer.Write("<SaturationFlow/>")
                Else
                    writer.Write("<SaturationFlow>" & value & "</SaturationFlow>")
                End If
                value = _CellSaturationFlow.ToXmlValue()
                If value = "" Then
                    writer.Write("<CellSaturationFlow/>")
                Else
                    writer.Write("<CellSaturationFlow>" & value & "</CellSaturationFlow>")
                End If
                value = _IsSignalControlled.WriteXml()
                If value = "" Then
                    writer.Write("<IsSignalControlled/>")
                Else
                    writer.Write("<IsSignalControlled>" & value & "</IsSignalControlled>")
                End If
                value = _IsGiveWay.WriteXml()
                If value = "" Then
                    writer.Write("<IsGiveWay/>")
                Else
                    writer.Write("<IsGiveWay>" & value & "</IsGiveWay>")
                End If
                value = _TrafficType.SaveToXml()
                If value = "" Then
                    writer.Write("<TrafficType/>")
                Else
                    writer.Write("<TrafficType>" & value & "</TrafficType>")
                End If
                value = _AllowWalkOnRed.WriteXml()
                If value = "" Then
                    writer.Write("<AllowWalkOnRed/>")
                Else
                    writer.Write("<AllowWalkOnRed>" & value & "</AllowWalkOnRed>")
                End If
                value = _IsMinorShared.WriteXml()
                If value = "" Then
                    writer.Write("<IsMinorShared/>")
                Else
                    writer.Write("<IsMinorShared>" & value & "</IsMinorShared>")
                End If
                value = _MajorLink.GetXmlText()
                If value = "" Then
                    writer.Write("<MajorLink/>")
                Else
                    writer.Write("<MajorLink>" & value & "</MajorLink>")
                End If
                value = _EnableTrafficTurningOnRed.WriteXml()
                If value = "" Then
                    writer.Write("<EnableTrafficTurningOnRed/>")
                Else
                    writer.Write("<EnableTrafficTurningOnRed>" & value & "</EnableTrafficTurningOnRed>")
                End If
                value = _TrafficTurningFlowOnRed.ToXmlValue()
                If value = "" Then
                    writer.Write("<TrafficTurningFlowOnRed/>")
                Else
                    writer.Write("<TrafficTurningFlowOnRed>" & value & "</TrafficTurningFlowOnRed>")
                End If
                value = _IncludeInTxC.WriteXml()
                If value = "" Then
                    writer.Write("<IncludeInTxC/>")
                Else
                    writer.Write("<IncludeInTxC>" & value & "</IncludeInTxC>")
                End If
                value = _FirstDetectorLocation.ToXmlValue()
                If value = "" Then
                    writer.Write("<FirstDetectorLocation/>")
                Else
                    writer.Write("<FirstDetectorLocation>" & value & "</FirstDetectorLocation>")
                End If
                ' Sub-objects then write themselves in the same order WriteXml reads them,
                ' followed by one block per results entry in list order.
                _Modelling.WriteText(writer)
                _Flows.WriteText(writer)
                _Signals.WriteText(writer)
                _GiveWayData.WriteText(writer)
                _WalkOnRedData.WriteText(writer)
                _Sources.WriteText(writer)
                _Flares.WriteText(writer)
                _Lanes.WriteText(writer)
                _Netcon.WriteText(writer)
                For Each result As LinkResults In _Resultss
                    result.WriteText(writer)
                Next
                ' The two data-group fields come after the results, matching the order in which
                ' WriteXml reads them.
                value = _AnalysisSetDataGroup.GetXmlText()
                If value = "" Then
                    writer.Write("<AnalysisSetDataGroup/>")
                Else
                    writer.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
                End If
                value = _ResultSetDataGroup.GetXmlText()
                If value = "" Then
                    writer.Write("<ResultSetDataGroup/>")
                Else
                    writer.Write("<ResultSetDataGroup>" & value & "</ResultSetDataGroup>")
                End If
                writer.WriteLine("</Link>")
            End If
        End Sub

        ''' <summary>
        ''' One handler serves every child listed in Handles and forwards sender and args unchanged
        ''' through DataChangedEvent. A new WithEvents field must be added to this list, or its
        ''' changes will not reach listeners of the link.
        ''' </summary>
        Private Sub Child_DataChanged(ByVal sender As Core.IHierarchyNode, ByVal args As Core.IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _TrafficNode.DataChangedEvent, _Length.DataChangedEvent, _HasRestrictedFlow.DataChangedEvent, _UseRR67.DataChangedEvent, _SaturationFlow.DataChangedEvent, _CellSaturationFlow.DataChangedEvent, _IsSignalControlled.DataChangedEvent, _IsGiveWay.DataChangedEvent, _TrafficType.DataChangedEvent, _AllowWalkOnRed.DataChangedEvent, _IsMinorShared.DataChangedEvent, _MajorLink.DataChangedEvent, _EnableTrafficTurningOnRed.DataChangedEvent, _TrafficTurningFlowOnRed.DataChangedEvent, _IncludeInTxC.DataChangedEvent, _FirstDetectorLocation.DataChangedEvent, _Modelling.DataChangedEvent, _Flows.DataChangedEvent, _Signals.DataChangedEvent, _GiveWayData.DataChangedEvent, _WalkOnRedData.DataChangedEvent, _Sources.DataChangedEvent, _Flares.DataChangedEvent, _Lanes.DataChangedEvent, _Netcon.DataChangedEvent, _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, args)
        End Sub

        ''' <summary>
        ''' The connection identity for IisConnectableObject is the text value of UniqueID.
        ''' </summary>
        Private ReadOnly Property IisConnectableObject_ID As String Implements Framework.DataModel.IisConnectableObject.ID
            Get
                Return UniqueID.Value
            End Get
        End Property


        ''' <summary>
        ''' Both connector lists come from the cache three levels up (Parent.Parent.Parent), keyed
        ''' by this link; the link computes nothing itself.
        ''' </summary>
        Public ReadOnly Property Downstreams As System.Collections.Generic.IEnumerable(Of Core.IConnectable) Implements Framework.DataModel.IisConnectableObject.Downstreams
            Get
                Return Parent.Parent.Parent.cache.DownstreamConnectors(Me)
            End Get
        End Property

        Public ReadOnly Property Upstreams As System.Collections.Generic.IEnumerable(Of Core.IConnectable) Implements Framework.DataModel.IisConnectableObject.Upstreams
            Get
                Return Parent.Parent.Parent.cache.UpstreamConnectors(Me)
            End Get
        End Property

        '''<summary>
        ''' Gets the traffic node most often reached by the sources that feed this link
        '''</summary>
        '''<DisplayName>Traffic Node Name</DisplayName>    
        '''<MemberOf>Link</MemberOf>    
        Public Function GetMostConnectedDownstreamNode() As TRANSYTDataModel.TRANSYTData.TrafficNode
            ' Counts, for each traffic node, how many upstream sources start at it, then returns
            ' the node with the highest count.
            Dim NodeFrequency As Dictionary(Of TrafficNode, Integer)
            Dim FinalOrigin As TrafficNode
            Dim CountMax As Integer

            NodeFrequency = New Dictionary(Of TrafficNode, Integer)()


            ' Upstream links contribute their own downstream traffic node. The loop relies on
            ' every entry's UpstreamObj being a Link, and CType throws InvalidCastException
            ' otherwise.
            For Each linkSource As LinkSourcesSource In UpstreamLinkObj


                Dim nodeOrigin As TRANSYTDataModel.TRANSYTData.TrafficNode
                nodeOrigin = CType(linkSource.UpstreamObj, Link).DownstreamTrafficNodeObj

                ' Sources with no resolvable node are skipped and add nothing to any count.
                If (nodeOrigin IsNot Nothing) Then

                    If Not NodeFrequency.ContainsKey(nodeOrigin) Then
                        NodeFrequency.Add(nodeOrigin, 0)
                    End If

                    NodeFrequency(nodeOrigin) += 1

                End If

            Next

            ' Upstream traffic streams contribute the traffic node reached through the stream's
            ' Parent.Parent.
            For Each trafficstreamSource As LinkSourcesSource In UpstreamTrafficStreamObj

                Dim NodeO As TRANSYTDataModel.TRANSYTData.TrafficNode

                NodeO = CType(trafficstreamSource.UpstreamObj, TrafficStream).Parent.Parent.TrafficNodeObj

                If (NodeO IsNot Nothing) Then

                    If Not NodeFrequency.ContainsKey(NodeO) Then
                        NodeFrequency.Add(NodeO, 0)
                    End If

                    NodeFrequency(NodeO) += 1

                End If

            Next

            ' Nothing is returned when there is no countable origin at all, including for a link
            ' with no upstream sources.
            If (NodeFrequency.Count = 0) Then

                Return Nothing

            Else

                ' Find which is the most frequent traffic node
                FinalOrigin = Nothing
                ' CountMax starts at 0 and every count is at least 1, so the first entry always
                ' replaces it and FinalOrigin is never Nothing here. The strict greater-than keeps
                ' the first node to reach the top count on a tie: with N1 counted 2 and N2 counted
                ' 2, whichever the dictionary enumerates first is returned.
                CountMax = 0

                For Each kVP As KeyValuePair(Of TrafficNode, Integer) In NodeFrequency
                    If (kVP.Value > CountMax) Then
                        CountMax = kVP.Value
                        FinalOrigin = kVP.Key
                    End If
                Next

                Return FinalOrigin

            End If

        End Function


        '''<summary>
        ''' Gets the major link that this minor link is fed from (if this minor link is staged), 
        ''' nothing if this link is not a staged minor link.
        '''</summary>
        '''<DisplayName>Name of Major Link for this Loigcally Staged Minor Link</DisplayName>    
        '''<MemberOf>Link</MemberOf>         
        Public ReadOnly Property MajorLinkObj() As TRANSYTDataModel.TRANSYTData.Link
            Get

                ' Only a link flagged IsMinorShared has a major link. Its MajorLink text is
                ' resolved through the grandparent's FindLink.
                If (IsMinorShared.Value = False) Then

                    ' Link is a major link or a not staged minor link
                    Return Nothing

                Else
                    ' Link is a staged minor link
                    Return Parent.Parent.FindLink(_MajorLink.Value)

                End If
            End Get
        End Property

        '''<summary>
        ''' Gets a collection of minor links that this link can be fed from - will be populated only for major links
        '''</summary>
        '''<DisplayName>Minor Links of this Major Link</DisplayName>    
        '''<MemberOf>Link</MemberOf>         
        Public ReadOnly Property MinorLinkObj() As System.Collections.Generic.ICollection(Of Link)
            Get
                ' Scans every link in the owning collection for minor-shared links whose MajorLink
                ' equals this link's ID and returns them as a snapshot array, which is empty when
                ' none match. The scan repeats on every read.
                Return (From link In Parent.Links Where (link.IsMinorShared.Value = True And link.MajorLink.Value = UniqueID.Value)).ToArray()
            End Get
        End Property

        '''<summary>
        ''' Gets a collection of stoplines linked to this link - the minor links followed by the major link
        '''</summary>
        '''<DisplayName>Stoplines linked to this link</DisplayName>    
        '''<MemberOf>Link</MemberOf>                                 
        Public ReadOnly Property StoplineLinkObj() As System.Collections.Generic.ICollection(Of Link)
            Get

                ' Groups the minor links and their major link into one list, minors first and then
                ' the major, whichever member of the group this link is. For a major M with minors
                ' A and B, reading it from M, A or B gives A, B, M, with A and B in collection
                ' order. Whenever MajorLinkObj yields Nothing, this link is treated as the major.
                Dim stopline As New List(Of Link)

                ' MajorLinkObj is evaluated again on each use below, so FindLink can run up to
                ' three times per read.
                If MajorLinkObj Is Nothing Then
                    stopline.AddRange(MinorLinkObj)
                    stopline.Add(Me)
                Else
                    ' The major's MinorLinkObj scan finds this link too, since its MajorLink
                    ' matches, so it is not added separately.
                    stopline.AddRange(MajorLinkObj.MinorLinkObj)
                    stopline.Add(MajorLinkObj)
                End If

                Return stopline

            End Get
        End Property

        '''<summary>
        ''' Gets the controller stream this link is linked to, nothing if the link is not signal controlled
        '''</summary>
        '''<DisplayName>Controller Stream this link is linked to</DisplayName>    
        '''<MemberOf>Link</MemberOf>         
        Public ReadOnly Property ControllerStreamObj() As ControllerStream
            Get

                ' A link that is not signal controlled has no controller stream, whatever
                ' Signals.ControllerStream holds.
                If (IsSignalControlled.Value = False) Then
                    Return Nothing
                End If


                ' The controller stream reference stored in Signals is resolved through the
                ' grandparent.
                Return Parent.Parent.GetControllerStream(Signals.ControllerStream.Value)
            End Get
        End Property

        '''<summary>
        ''' Gets the phase '1' (or the only phase for a single phase controller stream) that this stopline is under
        '''</summary>
        '''<DisplayName>Phase linked to this link</DisplayName>    
        '''<MemberOf>Link</MemberOf>                     
        Public ReadOnly Property PhaseObj() As SignalPhase
            Get
                Dim linkedStream As ControllerStream
                Dim Returnedphase As SignalPhase
                Dim CSI As Integer


                ' The controller stream is resolved first and Nothing is returned when there is
                ' none, so a link that is not signal controlled has no phase.
                linkedStream = ControllerStreamObj

                If (linkedStream Is Nothing) Then
                    Return Nothing

                End If

                ' The phase number stored in Signals is the index passed to the controller
                ' stream's default member.
                CSI = Signals.Phase.Value

                Returnedphase = linkedStream(CSI)

                Return Returnedphase

            End Get
        End Property

        '''<summary>
        ''' Gets the phase '2' that this stopline is under if it can serve two phases
        '''</summary>
        '''<DisplayName>Phase 2 linked to this link</DisplayName>    
        '''<MemberOf>Link</MemberOf>                     
        Public ReadOnly Property Phase2Obj() As SignalPhase
            Get
                Dim linkedStream As ControllerStream
                Dim Returnedphase As SignalPhase
                Dim CSI As Integer


                ' Same lookup as PhaseObj, but indexed by Signals.Phase2 for a stopline that can
                ' serve a second phase.
                linkedStream = ControllerStreamObj

                If (linkedStream Is Nothing) Then
                    Return Nothing

                End If

                CSI = Signals.Phase2.Value

                Returnedphase = linkedStream(CSI)

                Return Returnedphase

            End Get
        End Property

        ''' <summary>
        ''' Indexes the results list directly. With the defaults constructor the list holds one
        ''' entry, and after WriteXml one per Results element, so the valid indices follow from that
        ''' count.
        ''' </summary>
        Public Function GetResult(ByVal index As Integer) As LinkResults
            Return Resultss(index)
        End Function

        ''' <summary>
        ''' A link counts as a bus link when any of its sources carries bus traffic. Only a link
        ''' with no sources at all falls back to the Sources.Entry traffic type. A link with, say,
        ''' two normal-traffic sources is not a bus link even if Entry says buses.
        ''' </summary>
        Public ReadOnly Property IsBusLink() As Boolean
            Get

                For Each lksource As LinkSourcesSource In Sources.Sources
                    If (lksource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses) Then
                        Return True
                    End If
                Next

                ' This fallback is reached only when the loop above had nothing to scan.
                If (Sources.Sources.Count = 0) Then
                    If (Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses) Then
                        Return True
                    End If
                End If

                Return False

            End Get
        End Property


        ''' <summary>
        ''' Same rule as IsBusLink, but for trams: any tram source, or, when there are no sources at
        ''' all, an Entry marked as trams.
        ''' </summary>
        Public ReadOnly Property IsTramLink() As Boolean
            Get

                For Each lksource As LinkSourcesSource In Sources.Sources
                    If (lksource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams) Then
                        Return True
                    End If
                Next

                If (Sources.Sources.Count = 0) Then
                    If (Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams) Then
                        Return True
                    End If
                End If

                Return False

            End Get
        End Property




        ''' <summary>
        ''' Or evaluates both properties, so both source scans run on every read.
        ''' </summary>
        Public ReadOnly Property isPublicTransportLink() As Boolean
            Get
                Return Me.IsBusLink Or Me.IsTramLink
            End Get
        End Property

        ''' <summary>
        ''' The node whose ID is stored in TrafficNode, looked up on the grandparent.
        ''' </summary>
        Public ReadOnly Property DownstreamTrafficNodeObj() As TRANSYTDataModel.TRANSYTData.TrafficNode
            Get
                Return Parent.Parent.GetTrafficNode(TrafficNode.Value)
            End Get
        End Property

        ''' <summary>
        ''' The upstream and downstream lists below come from the shared cache three levels up,
        ''' keyed by this link. UpstreamLinkObj and UpstreamTrafficStreamObj split the upstream side
        ''' by source kind.
        ''' </summary>
        Public ReadOnly Property UpstreamLinkObj() As System.Collections.Generic.ICollection(Of LinkSourcesSource)
            Get
                Return Parent.Parent.Parent.cache.LinkUpstreamLinks(Me)
            End Get
        End Property

        Public ReadOnly Property UpstreamTrafficStreamObj As System.Collections.Generic.ICollection(Of LinkSourcesSource)
            Get
                Return Parent.Parent.Parent.cache.LinkUpstreamTrafficstreams(Me)
            End Get
        End Property

        ''' <summary>
        ''' Unlike the cache-based lists, this returns this link's own source entries of every kind.
        ''' </summary>
        Public ReadOnly Property UpstreamObj() As System.Collections.Generic.ICollection(Of LinkSourcesSource)
            Get
                Return Sources.Sources
            End Get
        End Property

        Public ReadOnly Property DownstreamLinkObjs() As System.Collections.Generic.ICollection(Of LinkSourcesSource)
            Get
                Return Parent.Parent.Parent.cache.LinkDownstreamLinks(Me)
            End Get
        End Property

        Public ReadOnly Property DownstreamTrafficStreamObjs() As System.Collections.Generic.ICollection(Of TrafficStreamSourcesSource)
            Get
                Return Parent.Parent.Parent.cache.LinkDownstreamTrafficstreams(Me)
            End Get
        End Property

        ''' <summary>
        ''' Builds a fresh list on each read: downstream link sources first, then downstream traffic
        ''' stream sources.
        ''' </summary>
        Public ReadOnly Property DownstreamObj() As System.Collections.Generic.ICollection(Of Core.IModelObject)
            Get
                Dim idsList As New List(Of Core.IModelObject)
                idsList.AddRange(DownstreamLinkObjs)
                idsList.AddRange(DownstreamTrafficStreamObjs)
                Return idsList
            End Get
        End Property

        ''' <summary>
        ''' Returns one bend collection per downstream source, links first and traffic streams
        ''' after, each taken from the source's Netcon. Traffic stream bends are cast to
        ''' IBendCollection, and CType throws InvalidCastException if that conversion does not hold.
        ''' </summary>
        Public ReadOnly Property DownstreamBendsObj() As System.Collections.Generic.ICollection(Of TransytResults.IBendCollection)
            Get
                Dim bends As New List(Of TransytResults.IBendCollection)

                For Each source In DownstreamLinkObjs
                    bends.Add(source.Netcon.Bends)
                Next

                For Each source In DownstreamTrafficStreamObjs
                    bends.Add(CType(source.Netcon.Bends, TransytResults.IBendCollection))
                Next

                Return bends
            End Get
        End Property

        ''' <summary>
        ''' Positional access into this link's Flares collection.
        ''' </summary>
        Public Function GetFlare(ByVal index As Integer) As LinkFlaresFlare
            Return Flares.Flares(index)
        End Function

        ''' <summary>
        ''' Returns the first source matching sourceID, or Nothing. An ID containing the
        ''' ArmTrafficStreamId separator is matched only against traffic-stream sources'
        ''' SourceTrafficStream, and any other ID only against link sources' SourceLink. A link
        ''' source and a traffic-stream source with the same text therefore never match the same
        ''' query.
        ''' </summary>
        Public Function FindSource(ByVal sourceID As String) As LinkSourcesSource
            For Each source As LinkSourcesSource In Sources.Sources
                If (App.TransytHelpers.ArmTrafficStreamId.HasSeparator(sourceID) = True) Then
                    If (source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.TrafficStream AndAlso source.SourceTrafficStream.Value = sourceID) Then
                        Return source
                    End If
                Else
                    If (source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Link AndAlso source.SourceLink.Value = sourceID) Then
                        Return source
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Reports whether any source carries the traffic kind the flow object stands for: normal,
        ''' bus and tram flows map to Normal, Buses and Trams sources. Unlike IsBusLink there is no
        ''' Entry fallback, so a link without sources gives False. Any other implementer, and
        ''' Nothing (for which TypeOf is False), throws NotImplementedException.
        ''' </summary>
        Public Function HasFlowType(ByVal Type As IOdpathFlows) As Boolean
            If (TypeOf Type Is ODMatrixPathsPathNormalFlows) Then
                For Each lksource As LinkSourcesSource In Sources.Sources
                    If (lksource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Normal) Then
                        Return True
                    End If

                Next

            ElseIf (TypeOf Type Is ODMatrixPathsPathBusFlows) Then
                For Each lksource As LinkSourcesSource In Sources.Sources
                    If (lksource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses) Then
                        Return True
                    End If
                Next

            ElseIf (TypeOf Type Is ODMatrixPathsPathTramFlows) Then
                For Each lksource As LinkSourcesSource In Sources.Sources
                    If (lksource.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Trams) Then
                        Return True
                    End If
                Next

            Else
                Throw New NotImplementedException("Not a recognised implementer of INormalFlows.")
            End If

            ' Reached when a recognised flow type finds no matching source.
            Return False

        End Function

    End Class

End Namespace
