' Holds one path segment of the traffic model: a fixed set of scalar data items, nested
' sub-sections and a list of results sections, each created with this segment as owner. The
' two-argument constructor builds members by name under the parent's "PathSegment" schema and can
' apply defaults. The copy constructor instead reuses another segment's schemas and sub-section
' structure. Merge pairs that copy constructor with AddChild to produce a full copy under a new
' parent. WriteXml loads member values from an XML node, WriteText streams them back as XML text
' in the same member order, and ForwardEvent relays every member's change event upward. Dispose
' releases each member and the parent link in turn.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Framework.DataModel.Types
Imports Core
Imports Utilities
Imports SchemaModel
Imports DataTypes
Imports TransytResults

Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' One path segment. It owns every member below, passes their change events up, and can be
    ''' copied, merged, read from XML and written as text.
    ''' </summary>
    Public Class PathSegmentsPathSegment
        Implements System.IDisposable
        Implements IModelObject
        Implements IMembershipItem
        Implements INamedItem
        Implements IUniquelyIdentified
        Implements ILink

#Region " Events "
        ''' <summary>
        ''' Raised for a change in any member, forwarded by ForwardEvent with that member as sender.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent
#End Region

#Region " Per Instance Data "
        ''' <summary>
        ''' Typed link to the owning collection, set by every constructor and cleared by Dispose.
        ''' The first constructor reads the parent's schema through it, and MajorLinkObj uses it to
        ''' find a sibling segment.
        ''' </summary>
        Dim mParent As PathSegmentCollection
        ''' <summary>
        ''' Assigned only in the constructors, either from the parent's schema children or from the
        ''' cloned item. WriteText hands it to PermittedTrafficChecker to decide whether anything is
        ''' written at all.
        ''' </summary>
        Private ReadOnly mSchema As SchemaElement
        ''' <summary>
        ''' The typed view of mParent; ParentA1 returns the same field, so both views always agree.
        ''' </summary>
        Public ReadOnly Property Parent() As PathSegmentCollection
            Get
                Return mParent
            End Get
        End Property
        ''' <summary>
        ''' Exposes the same parent through IHierarchyNode, typed as IModelObject.
        ''' </summary>
        Private ReadOnly Property ParentA1() As IModelObject Implements IHierarchyNode.Parent
            Get
                ' Declared Private, so the IModelObject-typed parent is reachable only through
                ' IHierarchyNode.Parent. It reads mParent directly, so it too returns Nothing once
                ' Dispose has run.
                Return mParent
            End Get
        End Property
        ''' <summary>
        ''' Returns the schema fixed at construction; Dispose never clears mSchema, so it stays
        ''' readable after disposal.
        ''' </summary>
        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return mSchema
            End Get
        End Property

        ''' <summary>
        ''' Starts False in every constructor, the copy constructor included, so a segment made by
        ''' Merge starts False whatever the source held. Within this class only the setter below
        ''' changes it.
        ''' </summary>
        Private mbIsInCollection As Boolean = False
        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return (mbIsInCollection)
            End Get
            Set(ByVal value As Boolean)
                ' Only stores the flag; nothing in this class reacts to the change or raises
                ' DataChangedEvent for it.
                mbIsInCollection = value
            End Set
        End Property
        ''' <summary>
        ''' Declared WithEvents, like every member field here, so the Handles clause on ForwardEvent
        ''' follows whichever object the field currently holds and drops it when the field is
        ''' reassigned.
        ''' </summary>
        Private WithEvents _ID As MetaUniqueID
        <CollectionItem(True, False)>
        Public ReadOnly Property UniqueID() As MetaUniqueID Implements IUniquelyIdentified.UniqueID
            Get
                Return (_ID)
            End Get
        End Property

        ''' <summary>
        ''' One MetaString serves both INamedItem.Name and ILink.Name, so the two interfaces always
        ''' see the same object.
        ''' </summary>
        Private WithEvents _Name As MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property Name() As MetaString Implements INamedItem.Name, ILink.Name
            Get
                Return (_Name)
            End Get
        End Property

        Private WithEvents _Description As MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property Description() As MetaString Implements ILink.Description
            Get
                Return (_Description)
            End Get
        End Property

        Private WithEvents _TrafficNode As MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficNode() As MetaString Implements ILink.TrafficNode
            Get
                Return (_TrafficNode)
            End Get
        End Property

        ''' <summary>
        ''' DistanceNode and FlowPcuNode members use a different pair of calls from the MetaString
        ''' and BoolDataItem members: LoadFromXml when this class reads XML, and ToXmlValue when it
        ''' writes text.
        ''' </summary>
        Private WithEvents _Length As DistanceNode
        <CollectionItem(True, False)>
        Public ReadOnly Property Length() As DistanceNode Implements ILink.Length
            Get
                Return (_Length)
            End Get
        End Property

        ''' <summary>
        ''' BoolDataItem members are read with ReadXml and written with their own WriteXml, which
        ''' returns the element's text as a string rather than reading anything.
        ''' </summary>
        Private WithEvents _HasRestrictedFlow As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property HasRestrictedFlow() As BoolDataItem Implements ILink.HasRestrictedFlow
            Get
                Return (_HasRestrictedFlow)
            End Get
        End Property

        Private WithEvents _UseRR67 As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property UseRR67() As BoolDataItem Implements ILink.UseRR67
            Get
                Return (_UseRR67)
            End Get
        End Property

        Private WithEvents _SaturationFlow As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property SaturationFlow() As FlowPcuNode Implements ILink.SaturationFlow
            Get
                Return (_SaturationFlow)
            End Get
        End Property

        ''' <summary>
        ''' A second FlowPcuNode, separate from SaturationFlow, with its own element name, its own
        ''' default and its own text in WriteText.
        ''' </summary>
        Private WithEvents _CellSaturationFlow As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property CellSaturationFlow() As FlowPcuNode Implements ILink.CellSaturationFlow
            Get
                Return (_CellSaturationFlow)
            End Get
        End Property

        Private WithEvents _IsSignalControlled As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property IsSignalControlled() As BoolDataItem Implements ILink.IsSignalControlled
            Get
                Return (_IsSignalControlled)
            End Get
        End Property

        Private WithEvents _IsGiveWay As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property IsGiveWay() As BoolDataItem Implements ILink.IsGiveWay
            Get
                Return (_IsGiveWay)
            End Get
        End Property

        ''' <summary>
        ''' Read with LoadFromXml and written by casting to DataTypes.StringNodeBase and calling
        ''' SaveToXml; it is the only member written that way in WriteText.
        ''' </summary>
        Private WithEvents _TrafficType As LinkTrafficTypeSetting
        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficType() As LinkTrafficTypeSetting Implements ILink.TrafficType
            Get
                Return (_TrafficType)
            End Get
        End Property

        Private WithEvents _AllowWalkOnRed As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AllowWalkOnRed() As BoolDataItem Implements ILink.AllowWalkOnRed
            Get
                Return (_AllowWalkOnRed)
            End Get
        End Property

        ''' <summary>
        ''' MajorLinkObj tests this flag's Value before it reads Parent or MajorLink.
        ''' </summary>
        Private WithEvents _IsMinorShared As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property IsMinorShared() As BoolDataItem Implements ILink.IsMinorShared
            Get
                Return (_IsMinorShared)
            End Get
        End Property

        ''' <summary>
        ''' Its Value is the key handed to the parent's PathSegments lookup in MajorLinkObj.
        ''' </summary>
        Private WithEvents _MajorLink As MetaString
        <CollectionItem(True, False)>
        Public ReadOnly Property MajorLink() As MetaString Implements ILink.MajorLink
            Get
                Return (_MajorLink)
            End Get
        End Property

        Private WithEvents _EnableTrafficTurningOnRed As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property EnableTrafficTurningOnRed() As BoolDataItem Implements ILink.EnableTrafficTurningOnRed
            Get
                Return (_EnableTrafficTurningOnRed)
            End Get
        End Property

        Private WithEvents _TrafficTurningFlowOnRed As FlowPcuNode
        <CollectionItem(True, False)>
        Public ReadOnly Property TrafficTurningFlowOnRed() As FlowPcuNode Implements ILink.TrafficTurningFlowOnRed
            Get
                Return (_TrafficTurningFlowOnRed)
            End Get
        End Property

        Private WithEvents _IncludeInTxC As BoolDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property IncludeInTxC() As BoolDataItem Implements ILink.IncludeInTxC
            Get
                Return (_IncludeInTxC)
            End Get
        End Property

        ''' <summary>
        ''' A DistanceNode like Length, so it follows the same LoadFromXml and ToXmlValue pair and
        ''' is merged with CopyFrom.
        ''' </summary>
        Private WithEvents _FirstDetectorLocation As DistanceNode
        <CollectionItem(True, False)>
        Public ReadOnly Property FirstDetectorLocation() As DistanceNode Implements ILink.FirstDetectorLocation
            Get
                Return (_FirstDetectorLocation)
            End Get
        End Property

        ''' <summary>
        ''' Sub-section fields such as this one are built from this object plus a flag or a source
        ''' item rather than a member name. They are merged with AddChild, read with WriteXml and
        ''' written with WriteText.
        ''' </summary>
        Private WithEvents _Modelling As PathSegmentModelling
        ''' <summary>
        ''' The A1 properties hand out the same objects as the public ones, typed as the ILink
        ''' interfaces.
        ''' </summary>
        Private ReadOnly Property ModellingA1() As ILinkTraffic Implements ILink.Modelling
            Get
                Return (_Modelling)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Modelling() As PathSegmentModelling
            Get
                Return (_Modelling)
            End Get
        End Property

        ''' <summary>
        ''' Exposed through ILink as IFlowOwner; that property and the public Flows return the same
        ''' object.
        ''' </summary>
        Private WithEvents _Flows As PathSegmentFlow
        Private ReadOnly Property FlowsA1() As IFlowOwner Implements ILink.Flows
            Get
                Return (_Flows)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Flows() As PathSegmentFlow
            Get
                Return (_Flows)
            End Get
        End Property

        Private WithEvents _Signals As SignalSettings
        Private ReadOnly Property SignalsA1() As ISignalSettings Implements ILink.Signals
            Get
                Return (_Signals)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Signals() As SignalSettings
            Get
                Return (_Signals)
            End Get
        End Property

        Private WithEvents _GiveWayData As PathSegmentGiveWayData
        Private ReadOnly Property GiveWayDataA1() As IConflictHolder Implements ILink.GiveWayData
            Get
                Return (_GiveWayData)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property GiveWayData() As PathSegmentGiveWayData
            Get
                Return (_GiveWayData)
            End Get
        End Property

        ''' <summary>
        ''' Exposed as IConflictOwner through ILink and as ConflictCollection publicly; both return
        ''' this same field.
        ''' </summary>
        Private WithEvents _WalkOnRedData As ConflictCollection
        Private ReadOnly Property WalkOnRedDataA1() As IConflictOwner Implements ILink.WalkOnRedData
            Get
                Return (_WalkOnRedData)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property WalkOnRedData() As ConflictCollection
            Get
                Return (_WalkOnRedData)
            End Get
        End Property

        Private WithEvents _Sources As PathSegmentsPathSegmentSources
        Private ReadOnly Property SourcesA1() As ILinkSources Implements ILink.Sources
            Get
                Return (_Sources)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Sources() As PathSegmentsPathSegmentSources
            Get
                Return (_Sources)
            End Get
        End Property

        ''' <summary>
        ''' Backs GetFlare at the end of the class, which indexes into this sub-section.
        ''' </summary>
        Private WithEvents _Flares As PathSegmentFlares
        Private ReadOnly Property FlaresA1() As IFlareList Implements ILink.Flares
            Get
                Return (_Flares)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Flares() As PathSegmentFlares
            Get
                Return (_Flares)
            End Get
        End Property

        Private WithEvents _Lanes As PathSegmentLanes
        Private ReadOnly Property LanesA1() As ILaneOwner Implements ILink.Lanes
            Get
                Return (_Lanes)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Lanes() As PathSegmentLanes
            Get
                Return (_Lanes)
            End Get
        End Property

        Private WithEvents _Netcon As PathSegmentNetcon
        Private ReadOnly Property NetconA1() As IMovementSettings Implements ILink.Netcon
            Get
                Return (_Netcon)
            End Get
        End Property
        <CollectionItem(True, False)>
        Public ReadOnly Property Netcon() As PathSegmentNetcon
            Get
                Return (_Netcon)
            End Get
        End Property

        ''' <summary>
        ''' Filled in three places: one defaulted section in the first constructor, merged sections
        ''' in AddChild, and sections read in WriteXml. The last two clear the list before adding.
        ''' </summary>
        Private WithEvents _Resultss As TimeSegmentCollection(Of PathSegmentResults)
        ''' <summary>
        ''' The same collection seen as ISchemaEnumerable(Of ILTSResults), so callers going through
        ''' ILink see exactly the sections in the public list.
        ''' </summary>
        Private ReadOnly Property ResultsA1() As ISchemaEnumerable(Of ILTSResults) Implements ILink.Results
            Get
                Return (_Resultss)
            End Get
        End Property
        ''' <summary>
        ''' A list of results sections rather than a single item, and the only member marked with
        ''' True as the attribute's second argument.
        ''' </summary>
        <CollectionItem(True, True)>
        Public ReadOnly Property Resultss() As ITimeSegmentList(Of PathSegmentResults)
            Get
                Return (_Resultss)
            End Get
        End Property

        ''' <summary>
        ''' Read with ReadXml and written with GetXmlText like a MetaString, but taken from another
        ''' segment with AddChild, and never passed to InitializeFieldValue.
        ''' </summary>
        Private WithEvents _AnalysisSetDataGroup As SimpleDataItem
        <CollectionItem(True, False)>
        Public ReadOnly Property AnalysisSetDataGroup() As SimpleDataItem Implements ILink.AnalysisSetDataGroup
            Get
                Return (_AnalysisSetDataGroup)
            End Get
        End Property

        ''' <summary>
        ''' Handled like AnalysisSetDataGroup in every method: ReadXml, GetXmlText and AddChild,
        ''' with no defaulting step.
        ''' </summary>
        Private WithEvents _ResultSetDataGroup As ResultSetField
        <CollectionItem(True, False)>
        Public ReadOnly Property ResultSetDataGroup() As ResultSetField Implements ILink.ResultSetDataGroup
            Get
                Return (_ResultSetDataGroup)
            End Get
        End Property

#End Region


#Region "Constructors"
        ''' <summary>
        ''' Shorthand for the two-argument constructor with defaults applied.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentCollection)
            Me.New(parentIn, True)
        End Sub

        ''' <summary>
        ''' The parent must be non-null and its schema must hold a "PathSegment" child, because that
        ''' lookup happens before any member exists. All members are created before any default is
        ''' applied.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentCollection, ByVal SetDefaults As Boolean)
            MyBase.new()

            mParent = parentIn

            ' The key must match the child name in the parent's schema; the same text is the
            ' element name WriteText writes around this segment.
            mSchema = mParent.Schema.Children.Item("PathSegment")

            ' Each member is created from a name string, and that same string is the element name
            ' in WriteXml and WriteText, so renaming a member means changing all three places
            ' together.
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
            ' Sub-sections receive SetDefaults and handle their own defaults. The scalar members
            ' above get theirs from InitializeFieldValue below.
            _Modelling = New PathSegmentModelling(Me, SetDefaults)
            _Flows = New PathSegmentFlow(Me, SetDefaults)
            _Signals = New SignalSettings(Me, SetDefaults)
            _GiveWayData = New PathSegmentGiveWayData(Me, SetDefaults)
            _WalkOnRedData = New ConflictCollection(Me, SetDefaults)
            _Sources = New PathSegmentsPathSegmentSources(Me, SetDefaults)
            _Flares = New PathSegmentFlares(Me, SetDefaults)
            _Lanes = New PathSegmentLanes(Me, SetDefaults)
            _Netcon = New PathSegmentNetcon(Me, SetDefaults)
            ' The collection is named Results, which is also the element name WriteXml selects for
            ' each section.
            _Resultss = New TimeSegmentCollection(Of PathSegmentResults)(Me, "Results")
            _AnalysisSetDataGroup = New SimpleDataItem(Me, "AnalysisSetDataGroup")
            _ResultSetDataGroup = New ResultSetField(Me, "ResultSetDataGroup")

            ' With SetDefaults False the scalar members keep whatever state their own constructors
            ' give them.
            If SetDefaults Then
                ' A defaulted segment starts with exactly one results section. Without defaults
                ' the list stays empty until WriteXml or AddChild fills it.
                _Resultss.Add(New PathSegmentResults(Me, SetDefaults))

                ' Defaults are applied member by member in declaration order; AnalysisSetDataGroup
                ' and ResultSetDataGroup do not appear in this list.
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
        ''' Copy constructor. Every member reuses the schema of its counterpart in the item, and
        ''' mSchema comes from the item rather than from parentIn, so the two parents need not
        ''' agree. Scalar members get no values here; Merge fills them through AddChild. The results
        ''' list starts empty.
        ''' </summary>
        Public Sub New(ByVal parentIn As PathSegmentCollection, ByVal itemToClone As PathSegmentsPathSegment)
            MyBase.new()

            mParent = parentIn

            mSchema = itemToClone.Schema

            ' Only the schema object is read from the source member here. Values arrive later
            ' through AddChild, which Merge calls straight after this constructor.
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
            ' Sub-sections receive the source member itself instead of its schema; what each takes
            ' from it is decided by its own class.
            _Modelling = New PathSegmentModelling(Me, itemToClone._Modelling)
            _Flows = New PathSegmentFlow(Me, itemToClone._Flows)
            _Signals = New SignalSettings(Me, itemToClone._Signals)
            _GiveWayData = New PathSegmentGiveWayData(Me, itemToClone._GiveWayData)
            _WalkOnRedData = New ConflictCollection(Me, itemToClone._WalkOnRedData)
            _Sources = New PathSegmentsPathSegmentSources(Me, itemToClone._Sources)
            _Flares = New PathSegmentFlares(Me, itemToClone._Flares)
            _Lanes = New PathSegmentLanes(Me, itemToClone._Lanes)
            _Netcon = New PathSegmentNetcon(Me, itemToClone._Netcon)
            _Resultss = New TimeSegmentCollection(Of PathSegmentResults)(Me, itemToClone._Resultss.Schema)
            _AnalysisSetDataGroup = New SimpleDataItem(Me, itemToClone._AnalysisSetDataGroup.Schema)
            _ResultSetDataGroup = New ResultSetField(Me, itemToClone._ResultSetDataGroup.Schema)
        End Sub

#End Region

#Region " IDisposable Support "
        ''' <summary>
        ''' Checked only by Dispose(Boolean) and exposed through IsDisposed; the other members here
        ''' do not consult it.
        ''' </summary>
        Private mbDisposed As Boolean = False

        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return (Me.mbDisposed)
            End Get
        End Property

        ''' <summary>
        ''' Each child is disposed and then released. After this, every member getter and Parent
        ''' return Nothing.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' Makes repeated Dispose calls harmless: a second call finds the flag set and skips
            ' the releases, which would otherwise dereference fields already set to Nothing.
            If Not Me.mbDisposed Then
                If disposing Then
                    ' Dispose managed resources.
                    Me._ID.Dispose()
                    ' Each member is disposed before its field is cleared. Both constructors
                    ' assign every field, so none is Nothing on the first pass.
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
                    ' Each results section is disposed on its own before the list itself is
                    ' cleared and released.
                    For Each disposable In _Resultss
                        ' Sections are disposed through the loop variable while the list still
                        ' holds them, then the list itself is emptied.
                        disposable.Dispose()
                    Next
                    Me._Resultss.Clear()
                    Me._Resultss = Nothing
                    Me._AnalysisSetDataGroup.Dispose()
                    Me._AnalysisSetDataGroup = Nothing
                    Me._ResultSetDataGroup.Dispose()
                    Me._ResultSetDataGroup = Nothing

                    Me.mParent = Nothing

                End If
            End If
            ' This flag is set outside both checks. A call with disposing False therefore marks
            ' the object disposed without releasing any child, and a later Dispose(True) then does
            ' nothing.
            Me.mbDisposed = True
        End Sub

        ''' <summary>
        ''' The public entry point always passes True, so IDisposable callers release every member
        ''' and the parent link.
        ''' </summary>
        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in the above Dispose(ByVal disposing As Boolean) method
            Dispose(True)
            ' Keeps the runtime from finalizing an object that has already been disposed.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Initialisation"

        ''' <summary>
        ''' Builds a new segment under the given parent. The constructor takes schemas and
        ''' sub-section structure from this one, then AddChild pulls the member values across. The
        ''' constructor must run first because AddChild works on the fields it creates. The parent
        ''' must be a PathSegmentCollection or the cast throws.
        ''' </summary>
        Public Function Merge(ByVal parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim newParent As PathSegmentCollection = CType(parent, PathSegmentCollection)
            Dim copy As New PathSegmentsPathSegment(newParent, Me)
            copy.AddChild(Me)
            ' This method does not add the copy to newParent, and the copy's IsInCollection is
            ' still False when it is returned.
            Return copy
        End Function

        ''' <summary>
        ''' Takes values from another segment into this one. The item must be a
        ''' PathSegmentsPathSegment or the cast throws InvalidCastException. Results are replaced,
        ''' not combined: with three sections here and two in the source, two remain, each merged
        ''' with this object as parent.
        ''' </summary>
        Public Sub AddChild(ByVal item As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim clone As PathSegmentsPathSegment = CType(item, PathSegmentsPathSegment)

            ' Values are taken member by member in declaration order. The call depends on the
            ' member's type: every MetaUniqueID, MetaString, DistanceNode, FlowPcuNode,
            ' BoolDataItem and LinkTrafficTypeSetting member uses CopyFrom.
            Me._ID.CopyFrom(clone._ID)
            Me._Name.CopyFrom(clone._Name)
            Me._Description.CopyFrom(clone._Description)
            Me._TrafficNode.CopyFrom(clone._TrafficNode)
            ' From here, scalar values are copied with CopyFrom, while MetaString and MetaUniqueID
            ' members and sub-sections use AddChild. A new member should use the same call as
            ' others of its type.
            Me._Length.CopyFrom(clone._Length)
            Me._HasRestrictedFlow.CopyFrom(clone._HasRestrictedFlow)
            Me._UseRR67.CopyFrom(clone._UseRR67)
            Me._SaturationFlow.CopyFrom(clone._SaturationFlow)
            Me._CellSaturationFlow.CopyFrom(clone._CellSaturationFlow)
            Me._IsSignalControlled.CopyFrom(clone._IsSignalControlled)
            Me._IsGiveWay.CopyFrom(clone._IsGiveWay)
            Me._TrafficType.CopyFrom(clone._TrafficType)
            Me._AllowWalkOnRed.CopyFrom(clone._AllowWalkOnRed)
            Me._IsMinorShared.CopyFrom(clone._IsMinorShared)
            Me._MajorLink.CopyFrom(clone._MajorLink)
            Me._EnableTrafficTurningOnRed.CopyFrom(clone._EnableTrafficTurningOnRed)
            Me._TrafficTurningFlowOnRed.CopyFrom(clone._TrafficTurningFlowOnRed)
            Me._IncludeInTxC.CopyFrom(clone._IncludeInTxC)
            Me._FirstDetectorLocation.CopyFrom(clone._FirstDetectorLocation)
            ' Each sub-section merges from the matching sub-section of clone through its own
            ' AddChild.
            Me._Modelling.AddChild(clone._Modelling)
            Me._Flows.AddChild(clone._Flows)
            Me._Signals.AddChild(clone._Signals)
            Me._GiveWayData.AddChild(clone._GiveWayData)
            Me._WalkOnRedData.AddChild(clone._WalkOnRedData)
            Me._Sources.AddChild(clone._Sources)
            Me._Flares.AddChild(clone._Flares)
            Me._Lanes.AddChild(clone._Lanes)
            Me._Netcon.AddChild(clone._Netcon)
            ' Sections already here are dropped from the list by this call, not disposed, before
            ' the source's sections are merged in.
            Me._Resultss.Clear()
            For Each source In clone._Resultss
                ' Merge(Me) creates each section under this segment. DirectCast requires the
                ' returned object to be a PathSegmentResults, or it throws InvalidCastException.
                ' Two source sections give two new sections in the same order.
                Me._Resultss.Add(DirectCast(source.Merge(Me), PathSegmentResults))
            Next
            ' The two data-group members use AddChild rather than CopyFrom, unlike the scalar
            ' members above.
            Me._AnalysisSetDataGroup.AddChild(clone._AnalysisSetDataGroup)
            Me._ResultSetDataGroup.AddChild(clone._ResultSetDataGroup)
        End Sub

        ''' <summary>
        ''' Despite its name, this reads values from the given node into this object. Each member is
        ''' found by element name with SelectSingleNode, so only the first match counts and later
        ''' duplicates are ignored. A missing element leaves that member as it was, whether that is
        ''' a default or an earlier value.
        ''' </summary>
        Public Sub WriteXml(ByVal xmlNode As XmlNode) Implements IModelObject.WriteXml
            ' A bare name in XPath matches only direct child elements with no namespace. An
            ' element nested one level deeper, or one in a default namespace, is not found, and
            ' the member is left unchanged.
            Dim elem As XmlNode = xmlNode.SelectSingleNode("ID")
            ' Reads as "elem is not Nothing"; the same test guards every single-member lookup
            ' below.
            If (elem Is Nothing = False) Then
                Me._ID.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Name")
            If (elem Is Nothing = False) Then
                Me._Name.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Description")
            If (elem Is Nothing = False) Then
                Me._Description.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("TrafficNode")
            If (elem Is Nothing = False) Then
                Me._TrafficNode.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Length")
            If (elem Is Nothing = False) Then
                ' Length is loaded with LoadFromXml rather than ReadXml; each member must use the
                ' call that matches its type.
                Me._Length.LoadFromXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("HasRestrictedFlow")
            If (elem Is Nothing = False) Then
                Me._HasRestrictedFlow.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("UseRR67")
            If (elem Is Nothing = False) Then
                Me._UseRR67.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("SaturationFlow")
            If (elem Is Nothing = False) Then
                Me._SaturationFlow.LoadFromXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("CellSaturationFlow")
            If (elem Is Nothing = False) Then
                Me._CellSaturationFlow.LoadFromXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("IsSignalControlled")
            If (elem Is Nothing = False) Then
                Me._IsSignalControlled.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("IsGiveWay")
            If (elem Is Nothing = False) Then
                Me._IsGiveWay.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("TrafficType")
            If (elem Is Nothing = False) Then
                Me._TrafficType.LoadFromXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("AllowWalkOnRed")
            If (elem Is Nothing = False) Then
                Me._AllowWalkOnRed.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("IsMinorShared")
            If (elem Is Nothing = False) Then
                Me._IsMinorShared.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("MajorLink")
            If (elem Is Nothing = False) Then
                Me._MajorLink.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("EnableTrafficTurningOnRed")
            If (elem Is Nothing = False) Then
                Me._EnableTrafficTurningOnRed.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("TrafficTurningFlowOnRed")
            If (elem Is Nothing = False) Then
                Me._TrafficTurningFlowOnRed.LoadFromXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("IncludeInTxC")
            If (elem Is Nothing = False) Then
                Me._IncludeInTxC.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("FirstDetectorLocation")
            If (elem Is Nothing = False) Then
                Me._FirstDetectorLocation.LoadFromXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Modelling")
            If (elem Is Nothing = False) Then
                ' Each sub-section gets its own element and reads it through its WriteXml, the
                ' same reading direction as this method.
                Me._Modelling.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Flows")
            If (elem Is Nothing = False) Then
                Me._Flows.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Signals")
            If (elem Is Nothing = False) Then
                Me._Signals.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("GiveWayData")
            If (elem Is Nothing = False) Then
                Me._GiveWayData.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("WalkOnRedData")
            If (elem Is Nothing = False) Then
                Me._WalkOnRedData.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Sources")
            If (elem Is Nothing = False) Then
                Me._Sources.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Flares")
            If (elem Is Nothing = False) Then
                Me._Flares.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Lanes")
            If (elem Is Nothing = False) Then
                Me._Lanes.WriteXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("Netcon")
            If (elem Is Nothing = False) Then
                Me._Netcon.WriteXml(elem)
            End If

            ' Unlike the single members above, the results list is always emptied first, even when
            ' the node has no Results element. A node with three Results children yields exactly
            ' three sections, and a node with none leaves the list empty.
            Me._Resultss.Clear()
            ' SelectNodes returns the matching children in document order, so sections are added
            ' in the order they appear, which is also the order WriteText writes them.
            Dim elemNodes As XmlNodeList = xmlNode.SelectNodes("Results")
            For Each xmlAdd As XmlNode In elemNodes
                ' Sections are built without defaults, so only the values read from the node end
                ' up in them.
                Dim newChild As New PathSegmentResults(Me, False)
                ' Each section reads its element before being added, so the list never holds a
                ' half-read section.
                newChild.WriteXml(xmlAdd)
                Me._Resultss.Add(newChild)
            Next
            ' Every member is found by name, so the order of elements inside the node does not
            ' matter for reading; placing Results before AnalysisSetDataGroup here only mirrors
            ' the writing order.
            elem = xmlNode.SelectSingleNode("AnalysisSetDataGroup")
            If (elem Is Nothing = False) Then
                Me._AnalysisSetDataGroup.ReadXml(elem)
            End If

            elem = xmlNode.SelectSingleNode("ResultSetDataGroup")
            If (elem Is Nothing = False) Then
                Me._ResultSetDataGroup.ReadXml(elem)
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing at all, not even the PathSegment tags, when the schema is not permitted
        ''' for this object. Values go between the tags exactly as returned, so each member's text
        ''' method must return text that is already valid XML content.
        ''' </summary>
        Public Sub WriteText(ByVal streamWriter As IO.StreamWriter) Implements IModelObject.WriteText
            ' The check takes both this object and its schema. When it returns False, the method
            ' returns without touching the writer.
            If PermittedTrafficChecker.IsSchemaPermitted(Me, Me.mSchema) Then
                ' The opening and closing tags end with a line break, but members are written with
                ' Write, so all member elements between them share one line.
                streamWriter.WriteLine("<PathSegment>")

                ' One variable is reused for every member. Each member assigns it before the test,
                ' so no text carries over from one element to the next.
                Dim value As String
                ' The MetaUniqueID and MetaString members, and later the two data-group members,
                ' supply their text through GetXmlText.
                value = Me._ID.GetXmlText()
                ' In Visual Basic, comparing a string with "" is also True when it is Nothing, so
                ' both empty and missing text give a self-closing tag. An empty name writes
                ' <Name/>, and a name of North writes <Name>North</Name>.
                If value = "" Then
                    streamWriter.Write("<ID/>")
                Else
                    streamWriter.Write("<ID>" & value & "</ID>")
                End If

                value = Me._Name.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<Name/>")
                Else
                    streamWriter.Write("<Name>" & value & "</Name>")
                End If

                value = Me._Description.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<Description/>")
                Else
                    streamWriter.Write("<Description>" & value & "</Description>")
                End If

                value = Me._TrafficNode.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<TrafficNode/>")
                Else
                    streamWriter.Write("<TrafficNode>" & value & "</TrafficNode>")
                End If

                ' DistanceNode and FlowPcuNode members supply text through ToXmlValue; an empty
                ' result gives a self-closing element such as <Length/>.
                value = Me._Length.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<Length/>")
                Else
                    streamWriter.Write("<Length>" & value & "</Length>")
                End If

                ' Here WriteXml on a BoolDataItem returns the text to write, unlike this class's
                ' WriteXml, which reads.
                value = Me._HasRestrictedFlow.WriteXml()
                If value = "" Then
                    streamWriter.Write("<HasRestrictedFlow/>")
                Else
                    streamWriter.Write("<HasRestrictedFlow>" & value & "</HasRestrictedFlow>")
                End If

                value = Me._UseRR67.WriteXml()
                If value = "" Then
                    streamWriter.Write("<UseRR67/>")
                Else
                    streamWriter.Write("<UseRR67>" & value & "</UseRR67>")
                End If

                value = Me._SaturationFlow.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<SaturationFlow/>")
                Else
                    streamWriter.Write("<SaturationFlow>" & value & "</SaturationFlow>")
                End If

                value = Me._CellSaturationFlow.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<CellSaturationFlow/>")
                Else
                    streamWriter.Write("<CellSaturationFlow>" & value & "</CellSaturationFlow>")
                End If

                value = Me._IsSignalControlled.WriteXml()
                If value = "" Then
                    streamWriter.Write("<IsSignalControlled/>")
                Else
                    streamWriter.Write("<IsSignalControlled>" & value & "</IsSignalControlled>")
                End If

                value = Me._IsGiveWay.WriteXml()
                If value = "" Then
                    streamWriter.Write("<IsGiveWay/>")
                Else
                    streamWriter.Write("<IsGiveWay>" & value & "</IsGiveWay>")
                End If

                ' The cast lets SaveToXml be called through the DataTypes.StringNodeBase type.
                value = CType(Me._TrafficType, DataTypes.StringNodeBase).SaveToXml()
                If value = "" Then
                    streamWriter.Write("<TrafficType/>")
                Else
                    streamWriter.Write("<TrafficType>" & value & "</TrafficType>")
                End If

                value = Me._AllowWalkOnRed.WriteXml()
                If value = "" Then
                    streamWriter.Write("<AllowWalkOnRed/>")
                Else
                    streamWriter.Write("<AllowWalkOnRed>" & value & "</AllowWalkOnRed>")
                End If

                value = Me._IsMinorShared.WriteXml()
                If value = "" Then
                    streamWriter.Write("<IsMinorShared/>")
                Else
                    streamWriter.Write("<IsMinorShared>" & value & "</IsMinorShared>")
                End If

                value = Me._MajorLink.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<MajorLink/>")
                Else
                    streamWriter.Write("<MajorLink>" & value & "</MajorLink>")
                End If

                value = Me._EnableTrafficTurningOnRed.WriteXml()
                If value = "" Then
                    streamWriter.Write("<EnableTrafficTurningOnRed/>")
                Else
                    streamWriter.Write("<EnableTrafficTurningOnRed>" & value & "</EnableTrafficTurningOnRed>")
                End If

                value = Me._TrafficTurningFlowOnRed.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<TrafficTurningFlowOnRed/>")
                Else
                    streamWriter.Write("<TrafficTurningFlowOnRed>" & value & "</TrafficTurningFlowOnRed>")
                End If

                value = Me._IncludeInTxC.WriteXml()
                If value = "" Then
                    streamWriter.Write("<IncludeInTxC/>")
                Else
                    streamWriter.Write("<IncludeInTxC>" & value & "</IncludeInTxC>")
                End If

                value = Me._FirstDetectorLocation.ToXmlValue()
                If value = "" Then
                    streamWriter.Write("<FirstDetectorLocation/>")
                Else
                    streamWriter.Write("<FirstDetectorLocation>" & value & "</FirstDetectorLocation>")
                End If

                ' Each sub-section writes its own element tags.
                _Modelling.WriteText(streamWriter)
                ' Sub-sections are written in the same order WriteXml reads them, between
                ' FirstDetectorLocation and the results sections.
                _Flows.WriteText(streamWriter)
                _Signals.WriteText(streamWriter)
                _GiveWayData.WriteText(streamWriter)
                _WalkOnRedData.WriteText(streamWriter)
                _Sources.WriteText(streamWriter)
                _Flares.WriteText(streamWriter)
                _Lanes.WriteText(streamWriter)
                _Netcon.WriteText(streamWriter)
                ' Results sections are written in list order. An empty list writes no Results
                ' element, which WriteXml reads back as an empty list.
                For Each x In _Resultss
                    ' Each section writes its own markup; a segment built with defaults and not
                    ' since reloaded writes exactly one.
                    x.WriteText(streamWriter)
                Next

                ' The two data-group elements close the segment's content, after every Results
                ' section.
                value = Me._AnalysisSetDataGroup.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<AnalysisSetDataGroup/>")
                Else
                    streamWriter.Write("<AnalysisSetDataGroup>" & value & "</AnalysisSetDataGroup>")
                End If

                value = Me._ResultSetDataGroup.GetXmlText()
                If value = "" Then
                    streamWriter.Write("<ResultSetDataGroup/>")
                Else
                    streamWriter.Write("<ResultSetDataGroup>" & value & "</ResultSetDataGroup>")
                End If

                ' Ends the line the members were written on, so each segment ends with a line
                ' break.
                streamWriter.WriteLine("</PathSegment>")
            End If

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Relays a change from any member, keeping the member as sender so listeners can tell
        ''' which one changed. A member added to this class must also be added to this Handles list,
        ''' or its changes will not reach the parent. Because the fields are WithEvents, assigning
        ''' them Nothing in Dispose detaches these handlers.
        ''' </summary>
        Private Sub ForwardEvent(ByVal sender As IHierarchyNode, ByVal e As IDataChangeArgs) Handles _ID.DataChangedEvent, _Name.DataChangedEvent, _Description.DataChangedEvent, _TrafficNode.DataChangedEvent, _Length.DataChangedEvent, _HasRestrictedFlow.DataChangedEvent, _UseRR67.DataChangedEvent, _SaturationFlow.DataChangedEvent, _CellSaturationFlow.DataChangedEvent, _IsSignalControlled.DataChangedEvent, _IsGiveWay.DataChangedEvent, _TrafficType.DataChangedEvent, _AllowWalkOnRed.DataChangedEvent, _IsMinorShared.DataChangedEvent, _MajorLink.DataChangedEvent, _EnableTrafficTurningOnRed.DataChangedEvent, _TrafficTurningFlowOnRed.DataChangedEvent, _IncludeInTxC.DataChangedEvent, _FirstDetectorLocation.DataChangedEvent, _Modelling.DataChangedEvent, _Flows.DataChangedEvent, _Signals.DataChangedEvent, _GiveWayData.DataChangedEvent, _WalkOnRedData.DataChangedEvent, _Sources.DataChangedEvent, _Flares.DataChangedEvent, _Lanes.DataChangedEvent, _Netcon.DataChangedEvent, _Resultss.DataChangedEvent, _AnalysisSetDataGroup.DataChangedEvent, _ResultSetDataGroup.DataChangedEvent
            ' Raised with the member, not this segment, as sender. With no handler attached,
            ' RaiseEvent does nothing.
            RaiseEvent DataChangedEvent(sender, e)
        End Sub

#End Region
        ''' <summary>
        ''' Nothing unless IsMinorShared is True. In that case the segment whose ID matches
        ''' MajorLink is looked up in the parent collection, which needs Parent, and Dispose sets
        ''' Parent to Nothing.
        ''' </summary>
        Public ReadOnly Property MajorLinkObj() As PathSegmentsPathSegment
            Get
                ' If() evaluates only the chosen branch, so with IsMinorShared False neither
                ' Parent nor MajorLink is read and the result is Nothing. With it True and
                ' MajorLink holding L2, the result is whatever Parent.PathSegments("L2") returns.
                Return If(Me.IsMinorShared.Value = True, Me.Parent.PathSegments(_MajorLink.Value), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' A segment built with defaults holds exactly one results section until XML or a merge
        ''' replaces the list.
        ''' </summary>
        Public Function GetResult(index As Integer) As PathSegmentResults
            ' The index goes to GetItemByTimeSegment as its only argument; how it is matched to a
            ' section is up to that collection.
            Return Me.Resultss.GetItemByTimeSegment(index)
        End Function
        Public Function GetFlare(index As Integer) As PathSegmentFlare
            ' Delegates to the Flares sub-section's own Flares lookup with the same index, adding
            ' no checks of its own.
            Return Me.Flares.Flares(index)
        End Function
    End Class


End Namespace
