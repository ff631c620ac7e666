' Holds the run summary for one Network: seventeen scalar result fields plus nine nested result
' sections, each constructed with this object as its owner argument. An instance is built either
' from a Network, optionally applying defaults at every level, or from another instance's schemas.
' Merge pairs that clone constructor with AddChild, so the structure is built first and the values
' are copied second. WriteXml reads values in from an XML node, WriteText streams them back out as
' matching elements, and both recurse into each section in turn. Change events from every field
' and section pass through a single handler to this object's own DataChangedEvent, and Dispose
' tears the whole tree down.
Imports System.Xml
Imports Core
Imports DataTypes
Imports TransytResults
Imports Utilities
Imports SchemaModel

Namespace TRANSYTDataModel.TRANSYTData
  ''' <summary>
  ''' Implements five interfaces. IRunSummary is met partly by the public typed properties and
  ''' partly by private members that return the same instances under interface types, so callers
  ''' holding either view reach the same objects.
  ''' </summary>
  Public Class NetworkResults
    Implements IDisposable, IModelObject, IMembershipItem, ITimeSegmentItem, IRunSummary

    ''' <summary>
    ''' Raised only from Child_DataChanged, carrying the arguments of whichever field or section
    ''' changed, so a listener here hears about changes anywhere below this object.
    ''' </summary>
    Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

    ''' <summary>
    ''' Set by every constructor and cleared to Nothing in Dispose, so Parent returns Nothing after
    ''' disposal.
    ''' </summary>
    Private _Parent As Network
    Public ReadOnly Property Parent As Network
      Get
        Return Me._Parent
      End Get
    End Property
    ''' <summary>
    ''' Private, so it can be reached only through IHierarchyNode. It returns the same Network as
    ''' Parent, widened to IModelObject.
    ''' </summary>
    Private ReadOnly Property Parent1() As IModelObject Implements IHierarchyNode.Parent
      Get
        Return Me._Parent
      End Get
    End Property

    ''' <summary>
    ''' Fixed at construction: either looked up by name from the parent's schema or taken from the
    ''' instance being cloned. WriteText passes it to PermittedTrafficChecker to decide whether
    ''' anything is written.
    ''' </summary>
    Private ReadOnly _Schema As SchemaElement
    Public ReadOnly Property Schema As SchemaElement Implements IHierarchyNode.Schema
      Get
        Return Me._Schema
      End Get
    End Property

    ''' <summary>
    ''' Starts False. Nothing in this class assigns it, so its value depends entirely on outside
    ''' callers.
    ''' </summary>
    Public Property IsInCollection As Boolean = False Implements IMembershipItem.IsInCollection

#Region "  Fields  "

    ''' <summary>
    ''' Declared WithEvents like every field below. Assigning a new object in a constructor hooks it
    ''' to Child_DataChanged, and assigning Nothing in Dispose unhooks it. Unlike the other scalars,
    ''' it is serialised as an XML attribute rather than an element.
    ''' </summary>
    Private WithEvents _AttTimeSegment As ReportedIntField

    ''' <summary>
    ''' One property satisfies both IRunSummary.AttTimesegment and ITimeSegmentItem.AttTimesegment,
    ''' so both interfaces see the same field object.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property AttTimesegment As ReportedIntField Implements IRunSummary.AttTimesegment, ITimeSegmentItem.AttTimesegment
      Get
        Return Me._AttTimeSegment
      End Get
    End Property

    ''' <summary>
    ''' MetaString fields are read with ReadXml and written with GetXmlText. The numeric fields use
    ''' LoadFromXml to read and ToXmlValue or SaveToXml to write.
    ''' </summary>
    Private WithEvents _AnalysisSetUsed As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property AnalysisSetUsed As Framework.DataModel.Types.MetaString Implements IRunSummary.AnalysisSetUsed
      Get
        Return Me._AnalysisSetUsed
      End Get
    End Property

    Private WithEvents _RunStartTime As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property RunStartTime As Framework.DataModel.Types.MetaString Implements IRunSummary.RunStartTime
      Get
        Return Me._RunStartTime
      End Get
    End Property

    Private WithEvents _RunFinishTime As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property RunFinishTime As Framework.DataModel.Types.MetaString Implements IRunSummary.RunFinishTime
      Get
        Return Me._RunFinishTime
      End Get
    End Property

    ''' <summary>
    ''' DoubleField is loaded with LoadFromXml and written with ToXmlValue; PerformanceIndex and
    ''' HighestDOS use the same pairing.
    ''' </summary>
    Private WithEvents _RunDuration As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property RunDuration As DoubleField Implements IRunSummary.RunDuration
      Get
        Return Me._RunDuration
      End Get
    End Property

    ''' <summary>
    ''' DateTimeNode and the IntNode fields below are written with SaveToXml rather than ToXmlValue,
    ''' though all of them are loaded with LoadFromXml.
    ''' </summary>
    Private WithEvents _ModellingStartTime As DateTimeNode

    <CollectionItem(True, False)>
    Public ReadOnly Property ModellingStartTime As DateTimeNode Implements IRunSummary.ModellingStartTime
      Get
        Return Me._ModellingStartTime
      End Get
    End Property

    Private WithEvents _CycleTimeUsed As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property CycleTimeUsed As IntNode Implements IRunSummary.CycleTimeUsed
      Get
        Return Me._CycleTimeUsed
      End Get
    End Property

    Private WithEvents _PerformanceIndex As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property PerformanceIndex As DoubleField Implements IRunSummary.PerformanceIndex
      Get
        Return Me._PerformanceIndex
      End Get
    End Property

    ''' <summary>
    ''' Unlike the other scalar fields, it is not passed to InitializeFieldValue when SetDefaults is
    ''' True. Its starting value is therefore whatever the NestedMeasureNode constructor gives it.
    ''' </summary>
    Private WithEvents _TotalNetworkDelay As NestedMeasureNode

    <CollectionItem(True, False)>
    Public ReadOnly Property TotalNetworkDelay As NestedMeasureNode Implements IRunSummary.TotalNetworkDelay
      Get
        Return Me._TotalNetworkDelay
      End Get
    End Property

    Private WithEvents _HighestDOS As DoubleField

    <CollectionItem(True, False)>
    Public ReadOnly Property HighestDOS As DoubleField Implements IRunSummary.HighestDOS
      Get
        Return Me._HighestDOS
      End Get
    End Property

    Private WithEvents _LTSWithHighestDOS As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property LTSWithHighestDOS As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithHighestDOS
      Get
        Return Me._LTSWithHighestDOS
      End Get
    End Property

    Private WithEvents _NumberOfOversaturatedLTS As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property NumberOfOversaturatedLTS As IntNode Implements IRunSummary.NumberOfOversaturatedLTS
      Get
        Return Me._NumberOfOversaturatedLTS
      End Get
    End Property

    Private WithEvents _PercentageOfOversaturatedLTS As IntNode

    <CollectionItem(True, False)>
    Public ReadOnly Property PercentageOfOversaturatedLTS As IntNode Implements IRunSummary.PercentageOfOversaturatedLTS
      Get
        Return Me._PercentageOfOversaturatedLTS
      End Get
    End Property

    Private WithEvents _LTSWithWorstSignalisedPRC As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property LTSWithWorstSignalisedPRC As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithWorstSignalisedPRC
      Get
        Return Me._LTSWithWorstSignalisedPRC
      End Get
    End Property

    Private WithEvents _LTSWithWorstUnsignalisedPRC As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property LTSWithWorstUnsignalisedPRC As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithWorstUnsignalisedPRC
      Get
        Return Me._LTSWithWorstUnsignalisedPRC
      End Get
    End Property

    Private WithEvents _LTSWithWorstOverallPRC As Framework.DataModel.Types.MetaString

    <CollectionItem(True, False)>
    Public ReadOnly Property LTSWithWorstOverallPRC As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithWorstOverallPRC
      Get
        Return Me._LTSWithWorstOverallPRC
      End Get
    End Property

    ''' <summary>
    ''' BoolDataItem is loaded with ReadXml. Its WriteXml returns the text that WriteText places
    ''' inside the element, the reverse of this class's own WriteXml, which reads.
    ''' </summary>
    Private WithEvents _NetworkWithinCapacity As BoolDataItem

    <CollectionItem(True, False)>
    Public ReadOnly Property NetworkWithinCapacity As BoolDataItem Implements IRunSummary.NetworkWithinCapacity
      Get
        Return Me._NetworkWithinCapacity
      End Get
    End Property


#End Region


#Region "  Child Properties  "

    ''' <summary>
    ''' Each nested section is a full object that takes this instance as its parent. It is built
    ''' with the same SetDefaults flag, or cloned from the matching section of the source. It
    ''' receives AddChild, WriteXml, WriteText and Dispose calls from the matching methods here.
    ''' </summary>
    Private WithEvents _VehicleSummary As NetworkResultsVehicleSummary

    ''' <summary>
    ''' Private implementation of IRunSummary.VehicleSummary. It returns the same object as the
    ''' public VehicleSummary property, typed as IResultsVehicleSummary, so interface callers need
    ''' not know the concrete section type.
    ''' </summary>
    Private ReadOnly Property IRunSummary_VehicleSummary As IResultsVehicleSummary Implements IRunSummary.VehicleSummary
      Get
        Return Me._VehicleSummary
      End Get
    End Property

    ''' <summary>
    ''' Public view with the concrete type. This pairing of a private interface property with a
    ''' public typed property repeats for each of the nine sections.
    ''' </summary>
    <CollectionItem(True, False)>
    Public ReadOnly Property VehicleSummary As NetworkResultsVehicleSummary
      Get
        Return Me._VehicleSummary
      End Get
    End Property

    Private WithEvents _PedestrianSummary As NetworkResultsPedestrianSummary

    Private ReadOnly Property IRunSummary_PedestrianSummary As IResultsPedestrianSummary Implements IRunSummary.PedestrianSummary
      Get
        Return Me._PedestrianSummary
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property PedestrianSummary As NetworkResultsPedestrianSummary
      Get
        Return Me._PedestrianSummary
      End Get
    End Property

    Private WithEvents _FlowsAndSignals As NetworkResultsFlowsAndSignals

    Private ReadOnly Property IRunSummary_FlowsAndSignals As IResultsFlowsAndSignals Implements IRunSummary.FlowsAndSignals
      Get
        Return Me._FlowsAndSignals
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property FlowsAndSignals As NetworkResultsFlowsAndSignals
      Get
        Return Me._FlowsAndSignals
      End Get
    End Property

    Private WithEvents _StopsAndDelays As NetworkResultsStopsAndDelays

    Private ReadOnly Property IRunSummary_StopsAndDelays As IResultsStopsAndDelays Implements IRunSummary.StopsAndDelays
      Get
        Return Me._StopsAndDelays
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property StopsAndDelays As NetworkResultsStopsAndDelays
      Get
        Return Me._StopsAndDelays
      End Get
    End Property

    Private WithEvents _QueuesAndBlocking As NetworkResultsQueuesAndBlocking

    Private ReadOnly Property IRunSummary_QueuesAndBlocking As IResultsQueuesAndBlocking Implements IRunSummary.QueuesAndBlocking
      Get
        Return Me._QueuesAndBlocking
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property QueuesAndBlocking As NetworkResultsQueuesAndBlocking
      Get
        Return Me._QueuesAndBlocking
      End Get
    End Property

    Private WithEvents _FuelConsumption As NetworkResultsFuelConsumption

    Private ReadOnly Property IRunSummary_FuelConsumption As IResultsFuelConsumption Implements IRunSummary.FuelConsumption
      Get
        Return Me._FuelConsumption
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property FuelConsumption As NetworkResultsFuelConsumption
      Get
        Return Me._FuelConsumption
      End Get
    End Property

    Private WithEvents _JourneyTimes As NetworkResultsJourneyTimes

    Private ReadOnly Property IRunSummary_JourneyTimes As IResultsJourneyTimes Implements IRunSummary.JourneyTimes
      Get
        Return Me._JourneyTimes
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property JourneyTimes As NetworkResultsJourneyTimes
      Get
        Return Me._JourneyTimes
      End Get
    End Property

    Private WithEvents _Flare As NetworkResultsFlare

    Private ReadOnly Property IRunSummary_Flare As IResultsFlare Implements IRunSummary.Flare
      Get
        Return Me._Flare
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Flare As NetworkResultsFlare
      Get
        Return Me._Flare
      End Get
    End Property

    ''' <summary>
    ''' Last section in every ordered pass here: it is constructed, copied, loaded, written and
    ''' disposed after Flare.
    ''' </summary>
    Private WithEvents _Advanced As NetworkResultsAdvanced

    Private ReadOnly Property IRunSummary_Advanced As IResultsAdvanced Implements IRunSummary.Advanced
      Get
        Return Me._Advanced
      End Get
    End Property

    <CollectionItem(True, False)>
    Public ReadOnly Property Advanced As NetworkResultsAdvanced
      Get
        Return Me._Advanced
      End Get
    End Property


#End Region


#Region "  Constructors  "

    ''' <summary>
    ''' Delegates with SetDefaults True, so callers of this overload always get initialised fields
    ''' throughout the tree.
    ''' </summary>
    Public Sub New(ByVal parentIn As Network)
      Me.New(parentIn, True)
    End Sub

    ''' <summary>
    ''' Builds the complete tree for a new result set. Each field is given this object and its name;
    ''' each section is given this object and the SetDefaults flag, so the choice reaches every
    ''' level. parentIn must not be Nothing, because its Schema is read straight away.
    ''' </summary>
    Public Sub New(ByVal parentIn As Network, ByVal SetDefaults As Boolean)
      MyBase.New()
      Me._Parent = parentIn
      ' The lookup name is the same as the root element WriteText emits, and the schema found here
      ' is the one PermittedTrafficChecker later tests.
      Me._Schema = parentIn.Schema.Children("NetworkResults")

      ' Each name string is the same one WriteXml selects and WriteText emits for that field. Keep
      ' all three places in step when renaming.
      Me._AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
      Me._AnalysisSetUsed = New Framework.DataModel.Types.MetaString(Me, "AnalysisSetUsed")
      Me._RunStartTime = New Framework.DataModel.Types.MetaString(Me, "RunStartTime")
      Me._RunFinishTime = New Framework.DataModel.Types.MetaString(Me, "RunFinishTime")
      Me._RunDuration = New DoubleField(Me, "RunDuration")
      Me._ModellingStartTime = New DateTimeNode(Me, "ModellingStartTime")
      Me._CycleTimeUsed = New IntNode(Me, "CycleTimeUsed")
      Me._PerformanceIndex = New DoubleField(Me, "PerformanceIndex")
      Me._TotalNetworkDelay = New NestedMeasureNode(Me, "TotalNetworkDelay")
      Me._HighestDOS = New DoubleField(Me, "HighestDOS")
      Me._LTSWithHighestDOS = New Framework.DataModel.Types.MetaString(Me, "LTSWithHighestDOS")
      Me._NumberOfOversaturatedLTS = New IntNode(Me, "NumberOfOversaturatedLTS")
      Me._PercentageOfOversaturatedLTS = New IntNode(Me, "PercentageOfOversaturatedLTS")
      Me._LTSWithWorstSignalisedPRC = New Framework.DataModel.Types.MetaString(Me, "LTSWithWorstSignalisedPRC")
      Me._LTSWithWorstUnsignalisedPRC = New Framework.DataModel.Types.MetaString(Me, "LTSWithWorstUnsignalisedPRC")
      Me._LTSWithWorstOverallPRC = New Framework.DataModel.Types.MetaString(Me, "LTSWithWorstOverallPRC")
      Me._NetworkWithinCapacity = New BoolDataItem(Me, "NetworkWithinCapacity")
      ' Sections are created only after all scalar fields exist, and each receives the same
      ' SetDefaults value this constructor was given.
      Me._VehicleSummary = New NetworkResultsVehicleSummary(Me, SetDefaults)
      Me._PedestrianSummary = New NetworkResultsPedestrianSummary(Me, SetDefaults)
      Me._FlowsAndSignals = New NetworkResultsFlowsAndSignals(Me, SetDefaults)
      Me._StopsAndDelays = New NetworkResultsStopsAndDelays(Me, SetDefaults)
      Me._QueuesAndBlocking = New NetworkResultsQueuesAndBlocking(Me, SetDefaults)
      Me._FuelConsumption = New NetworkResultsFuelConsumption(Me, SetDefaults)
      Me._JourneyTimes = New NetworkResultsJourneyTimes(Me, SetDefaults)
      Me._Flare = New NetworkResultsFlare(Me, SetDefaults)
      Me._Advanced = New NetworkResultsAdvanced(Me, SetDefaults)
      ' Only when SetDefaults is True are the scalar fields passed to InitializeFieldValue, one at
      ' a time in declaration order. With False, no initialisation call is made at this level, and
      ' the sections also receive False.
      If SetDefaults = True Then
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AnalysisSetUsed)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RunStartTime)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RunFinishTime)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._RunDuration)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._ModellingStartTime)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._CycleTimeUsed)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PerformanceIndex)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._HighestDOS)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LTSWithHighestDOS)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NumberOfOversaturatedLTS)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._PercentageOfOversaturatedLTS)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LTSWithWorstSignalisedPRC)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LTSWithWorstUnsignalisedPRC)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._LTSWithWorstOverallPRC)
        DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._NetworkWithinCapacity)
      End If
    End Sub

    ''' <summary>
    ''' Clone constructor used by Merge. It recreates every field from the source field's Schema
    ''' object rather than by name, and every section through that section's own clone constructor.
    ''' It copies no values and applies no defaults; Merge follows it with AddChild to fill them in.
    ''' parentIn is used only as the new parent, never for schema lookup.
    ''' </summary>
    Public Sub New(ByVal parentIn As Network, ByVal itemToClone As NetworkResults)
      MyBase.New()
      Me._Parent = parentIn
      ' _Schema is the same reference the source holds, so PermittedTrafficChecker sees identical
      ' schema for both objects.
      Me._Schema = itemToClone.Schema

      Me._AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
      Me._AnalysisSetUsed = New Framework.DataModel.Types.MetaString(Me, itemToClone._AnalysisSetUsed.Schema)
      Me._RunStartTime = New Framework.DataModel.Types.MetaString(Me, itemToClone._RunStartTime.Schema)
      Me._RunFinishTime = New Framework.DataModel.Types.MetaString(Me, itemToClone._RunFinishTime.Schema)
      Me._RunDuration = New DoubleField(Me, itemToClone._RunDuration.Schema)
      Me._ModellingStartTime = New DateTimeNode(Me, itemToClone._ModellingStartTime.Schema)
      Me._CycleTimeUsed = New IntNode(Me, itemToClone._CycleTimeUsed.Schema)
      Me._PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
      Me._TotalNetworkDelay = New NestedMeasureNode(Me, itemToClone._TotalNetworkDelay.Schema)
      Me._HighestDOS = New DoubleField(Me, itemToClone._HighestDOS.Schema)
      Me._LTSWithHighestDOS = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithHighestDOS.Schema)
      Me._NumberOfOversaturatedLTS = New IntNode(Me, itemToClone._NumberOfOversaturatedLTS.Schema)
      Me._PercentageOfOversaturatedLTS = New IntNode(Me, itemToClone._PercentageOfOversaturatedLTS.Schema)
      Me._LTSWithWorstSignalisedPRC = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithWorstSignalisedPRC.Schema)
      Me._LTSWithWorstUnsignalisedPRC = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithWorstUnsignalisedPRC.Schema)
      Me._LTSWithWorstOverallPRC = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithWorstOverallPRC.Schema)
      Me._NetworkWithinCapacity = New BoolDataItem(Me, itemToClone._NetworkWithinCapacity.Schema)
      Me._VehicleSummary = New NetworkResultsVehicleSummary(Me, itemToClone._VehicleSummary)
      Me._PedestrianSummary = New NetworkResultsPedestrianSummary(Me, itemToClone._PedestrianSummary)
      Me._FlowsAndSignals = New NetworkResultsFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
      Me._StopsAndDelays = New NetworkResultsStopsAndDelays(Me, itemToClone._StopsAndDelays)
      Me._QueuesAndBlocking = New NetworkResultsQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
      Me._FuelConsumption = New NetworkResultsFuelConsumption(Me, itemToClone._FuelConsumption)
      Me._JourneyTimes = New NetworkResultsJourneyTimes(Me, itemToClone._JourneyTimes)
      Me._Flare = New NetworkResultsFlare(Me, itemToClone._Flare)
      Me._Advanced = New NetworkResultsAdvanced(Me, itemToClone._Advanced)
    End Sub

#End Region

#Region " Implementation of IDisposable "

    ''' <summary>
    ''' Auto-implemented read-only property. Its hidden backing field _IsDisposed is what Dispose
    ''' assigns, which the language allows from inside the class.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IModelObject.IsDisposed

    ''' <summary>
    ''' Standard disposable pattern. With disposing True, every field and section is disposed and
    ''' set to Nothing, and then the parent link is dropped; with False, only the flag is set.
    ''' Either way _IsDisposed ends True, so a second call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me._IsDisposed Then
        If disposing Then
          Me._AttTimeSegment.Dispose()
          ' Setting a WithEvents field to Nothing also removes its Child_DataChanged handler, so a
          ' disposed object stops forwarding events from that field.
          Me._AttTimeSegment = Nothing
          Me._AnalysisSetUsed.Dispose()
          Me._AnalysisSetUsed = Nothing
          Me._RunStartTime.Dispose()
          Me._RunStartTime = Nothing
          Me._RunFinishTime.Dispose()
          Me._RunFinishTime = Nothing
          Me._RunDuration.Dispose()
          Me._RunDuration = Nothing
          Me._ModellingStartTime.Dispose()
          Me._ModellingStartTime = Nothing
          Me._CycleTimeUsed.Dispose()
          Me._CycleTimeUsed = Nothing
          Me._PerformanceIndex.Dispose()
          Me._PerformanceIndex = Nothing
          Me._TotalNetworkDelay.Dispose()
          Me._TotalNetworkDelay = Nothing
          Me._HighestDOS.Dispose()
          Me._HighestDOS = Nothing
          Me._LTSWithHighestDOS.Dispose()
          Me._LTSWithHighestDOS = Nothing
          Me._NumberOfOversaturatedLTS.Dispose()
          Me._NumberOfOversaturatedLTS = Nothing
          Me._PercentageOfOversaturatedLTS.Dispose()
          Me._PercentageOfOversaturatedLTS = Nothing
          Me._LTSWithWorstSignalisedPRC.Dispose()
          Me._LTSWithWorstSignalisedPRC = Nothing
          Me._LTSWithWorstUnsignalisedPRC.Dispose()
          Me._LTSWithWorstUnsignalisedPRC = Nothing
          Me._LTSWithWorstOverallPRC.Dispose()
          Me._LTSWithWorstOverallPRC = Nothing
          Me._NetworkWithinCapacity.Dispose()
          Me._NetworkWithinCapacity = Nothing
          ' Sections are disposed after the scalar fields, each through its own Dispose, and then
          ' released.
          Me._VehicleSummary.Dispose()
          Me._VehicleSummary = Nothing
          Me._PedestrianSummary.Dispose()
          Me._PedestrianSummary = Nothing
          Me._FlowsAndSignals.Dispose()
          Me._FlowsAndSignals = Nothing
          Me._StopsAndDelays.Dispose()
          Me._StopsAndDelays = Nothing
          Me._QueuesAndBlocking.Dispose()
          Me._QueuesAndBlocking = Nothing
          Me._FuelConsumption.Dispose()
          Me._FuelConsumption = Nothing
          Me._JourneyTimes.Dispose()
          Me._JourneyTimes = Nothing
          Me._Flare.Dispose()
          Me._Flare = Nothing
          Me._Advanced.Dispose()
          Me._Advanced = Nothing

          ' After this, Parent and the IHierarchyNode Parent both return Nothing.
          Me._Parent = Nothing

        End If
      End If
      ' Note disposing has been done.
      Me._IsDisposed = True
    End Sub

    ''' <summary>
    ''' Public entry point. It disposes members through Dispose(True), then tells the garbage
    ''' collector not to run a finaliser for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub

#End Region

    ' Create an instance copy of this object initialised to the same values
    Public Function Merge(ByVal NewParent As IModelObject) As IModelObject Implements IModelObject.Merge
      Dim Result As NetworkResults
      Dim TypedParent As Network
      ' CType throws InvalidCastException when NewParent is not a Network. A Nothing NewParent
      ' passes through as Nothing and becomes the clone's parent.
      TypedParent = CType(NewParent, Network)

      ' Order matters: the clone constructor must build the fields before AddChild can copy values
      ' into them. Passing Me makes this instance first the schema source and then the value
      ' source.
      Result = New NetworkResults(TypedParent, Me)
      ' Despite its name, AddChild copies values here rather than linking a child. Result ends up
      ' with the same values as Me but its own field objects.
      Result.AddChild(Me)
      Return Result
    End Function

    ' Copy the values of another instance into this instance
    Public Sub AddChild(ByVal sourceInstanceIn As IHierarchyNode) Implements IHierarchyNode.AddChild

      Dim sourceInstance As NetworkResults
      ' CType throws InvalidCastException if the source is not a NetworkResults, so only a node of
      ' this same type is accepted despite the IHierarchyNode parameter.
      sourceInstance = CType(sourceInstanceIn, NetworkResults)

      ' Scalar fields are copied with CopyFrom in declaration order. Dispose sets every field on
      ' both sides to Nothing, so calling this on or from a disposed instance fails with a null
      ' reference.
      Me._AttTimeSegment.CopyFrom(sourceInstance._AttTimeSegment)
      Me._AnalysisSetUsed.CopyFrom(sourceInstance._AnalysisSetUsed)
      Me._RunStartTime.CopyFrom(sourceInstance._RunStartTime)
      Me._RunFinishTime.CopyFrom(sourceInstance._RunFinishTime)
      Me._RunDuration.CopyFrom(sourceInstance._RunDuration)
      Me._ModellingStartTime.CopyFrom(sourceInstance._ModellingStartTime)
      Me._CycleTimeUsed.CopyFrom(sourceInstance._CycleTimeUsed)
      Me._PerformanceIndex.CopyFrom(sourceInstance._PerformanceIndex)
      Me._TotalNetworkDelay.CopyFrom(sourceInstance._TotalNetworkDelay)
      Me._HighestDOS.CopyFrom(sourceInstance._HighestDOS)
      Me._LTSWithHighestDOS.CopyFrom(sourceInstance._LTSWithHighestDOS)
      Me._NumberOfOversaturatedLTS.CopyFrom(sourceInstance._NumberOfOversaturatedLTS)
      Me._PercentageOfOversaturatedLTS.CopyFrom(sourceInstance._PercentageOfOversaturatedLTS)
      Me._LTSWithWorstSignalisedPRC.CopyFrom(sourceInstance._LTSWithWorstSignalisedPRC)
      Me._LTSWithWorstUnsignalisedPRC.CopyFrom(sourceInstance._LTSWithWorstUnsignalisedPRC)
      Me._LTSWithWorstOverallPRC.CopyFrom(sourceInstance._LTSWithWorstOverallPRC)
      Me._NetworkWithinCapacity.CopyFrom(sourceInstance._NetworkWithinCapacity)
      ' Sections copy recursively through their own AddChild, so this single pass copies values
      ' through the whole result tree.
      Me._VehicleSummary.AddChild(sourceInstance._VehicleSummary)
      Me._PedestrianSummary.AddChild(sourceInstance._PedestrianSummary)
      Me._FlowsAndSignals.AddChild(sourceInstance._FlowsAndSignals)
      Me._StopsAndDelays.AddChild(sourceInstance._StopsAndDelays)
      Me._QueuesAndBlocking.AddChild(sourceInstance._QueuesAndBlocking)
      Me._FuelConsumption.AddChild(sourceInstance._FuelConsumption)
      Me._JourneyTimes.AddChild(sourceInstance._JourneyTimes)
      Me._Flare.AddChild(sourceInstance._Flare)
      Me._Advanced.AddChild(sourceInstance._Advanced)
    End Sub

    ' Load this instance from the given xmlSourceIn
    Public Sub WriteXml(ByVal xmlSourceIn As System.Xml.XmlNode) Implements IModelObject.WriteXml

      ' Each lookup is independent. A missing element or attribute gives Nothing and leaves that
      ' field with its current value, so a partial document updates only the fields it contains.
      Dim CurrentNode As System.Xml.XmlNode
      ' The @ prefix selects the TimeSegment attribute of xmlSourceIn itself, matching the
      ' attribute WriteText puts on the opening tag. Every other lookup selects a direct child
      ' element by name.
      CurrentNode = xmlSourceIn.SelectSingleNode("@TimeSegment")
      If CurrentNode Is Nothing = False Then Me._AttTimeSegment.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("AnalysisSetUsed")
      ' MetaString and BoolDataItem fields use ReadXml; the numeric, date and nested-measure
      ' fields use LoadFromXml. The field's type, not the element name, decides which method is
      ' called.
      If CurrentNode Is Nothing = False Then Me._AnalysisSetUsed.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("RunStartTime")
      If CurrentNode Is Nothing = False Then Me._RunStartTime.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("RunFinishTime")
      If CurrentNode Is Nothing = False Then Me._RunFinishTime.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("RunDuration")
      If CurrentNode Is Nothing = False Then Me._RunDuration.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("ModellingStartTime")
      If CurrentNode Is Nothing = False Then Me._ModellingStartTime.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("CycleTimeUsed")
      If CurrentNode Is Nothing = False Then Me._CycleTimeUsed.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("PerformanceIndex")
      If CurrentNode Is Nothing = False Then Me._PerformanceIndex.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("TotalNetworkDelay")
      If CurrentNode Is Nothing = False Then Me._TotalNetworkDelay.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("HighestDOS")
      If CurrentNode Is Nothing = False Then Me._HighestDOS.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("LTSWithHighestDOS")
      If CurrentNode Is Nothing = False Then Me._LTSWithHighestDOS.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("NumberOfOversaturatedLTS")
      If CurrentNode Is Nothing = False Then Me._NumberOfOversaturatedLTS.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("PercentageOfOversaturatedLTS")
      If CurrentNode Is Nothing = False Then Me._PercentageOfOversaturatedLTS.LoadFromXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("LTSWithWorstSignalisedPRC")
      If CurrentNode Is Nothing = False Then Me._LTSWithWorstSignalisedPRC.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("LTSWithWorstUnsignalisedPRC")
      If CurrentNode Is Nothing = False Then Me._LTSWithWorstUnsignalisedPRC.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("LTSWithWorstOverallPRC")
      If CurrentNode Is Nothing = False Then Me._LTSWithWorstOverallPRC.ReadXml(CurrentNode)

      CurrentNode = xmlSourceIn.SelectSingleNode("NetworkWithinCapacity")
      If CurrentNode Is Nothing = False Then Me._NetworkWithinCapacity.ReadXml(CurrentNode)

      ' Each section loads itself from its own element through its WriteXml, which, as here, reads
      ' rather than writes. Only the first element of each name is used, because SelectSingleNode
      ' returns a single node.
      CurrentNode = xmlSourceIn.SelectSingleNode("VehicleSummary")
      If CurrentNode Is Nothing = False Then
        Me._VehicleSummary.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("PedestrianSummary")
      If CurrentNode Is Nothing = False Then
        Me._PedestrianSummary.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("FlowsAndSignals")
      If CurrentNode Is Nothing = False Then
        Me._FlowsAndSignals.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("StopsAndDelays")
      If CurrentNode Is Nothing = False Then
        Me._StopsAndDelays.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("QueuesAndBlocking")
      If CurrentNode Is Nothing = False Then
        Me._QueuesAndBlocking.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("FuelConsumption")
      If CurrentNode Is Nothing = False Then
        Me._FuelConsumption.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("JourneyTimes")
      If CurrentNode Is Nothing = False Then
        Me._JourneyTimes.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("Flare")
      If CurrentNode Is Nothing = False Then
        Me._Flare.WriteXml(CurrentNode)
      End If

      CurrentNode = xmlSourceIn.SelectSingleNode("Advanced")
      If CurrentNode Is Nothing = False Then
        Me._Advanced.WriteXml(CurrentNode)
      End If

    End Sub

    ' Write out this instance as XML data
    Public Sub WriteText(ByVal streamWriter As System.IO.StreamWriter) Implements IModelObject.WriteText

      ' Holds the text of each scalar in turn; an empty result means the element is written
      ' self-closing.
      Dim CurrentValue As String
      ' If the schema is not permitted, nothing is written at all, including the wrapper element
      ' and every section below it, so the output holds no trace of this object.
      If PermittedTrafficChecker.IsSchemaPermitted(Me, Me._Schema) = True Then

        ' The opening tag is left unclosed here so the TimeSegment attribute can be appended
        ' before it is closed with >.
        streamWriter.Write("<NetworkResults")

        ' Write attributes
        streamWriter.Write(" TimeSegment=" & Chr(34) & Me._AttTimeSegment.ToXmlValue & Chr(34))
        ' A line break follows only the opening tag; the scalar elements after it are written back
        ' to back with no line breaks between them.
        streamWriter.WriteLine(">")

        CurrentValue = _AnalysisSetUsed.GetXmlText
        ' Empty text becomes a self-closing element rather than being skipped, so the element is
        ' always present and WriteXml will find it and call the reader on an empty node. For
        ' example, an empty AnalysisSetUsed writes <AnalysisSetUsed/>, while the text abc writes
        ' <AnalysisSetUsed>abc</AnalysisSetUsed>.
        If CurrentValue = "" Then
          streamWriter.Write("<AnalysisSetUsed/>")
        Else
          streamWriter.Write("<AnalysisSetUsed>" & CurrentValue & "</AnalysisSetUsed>")
        End If

        CurrentValue = _RunStartTime.GetXmlText
        If CurrentValue = "" Then
          streamWriter.Write("<RunStartTime/>")
        Else
          streamWriter.Write("<RunStartTime>" & CurrentValue & "</RunStartTime>")
        End If

        CurrentValue = _RunFinishTime.GetXmlText
        If CurrentValue = "" Then
          streamWriter.Write("<RunFinishTime/>")
        Else
          streamWriter.Write("<RunFinishTime>" & CurrentValue & "</RunFinishTime>")
        End If

        ' Double fields supply their text through ToXmlValue, the same method that formats the
        ' TimeSegment attribute.
        CurrentValue = _RunDuration.ToXmlValue
        If CurrentValue = "" Then
          streamWriter.Write("<RunDuration/>")
        Else
          streamWriter.Write("<RunDuration>" & CurrentValue & "</RunDuration>")
        End If

        ' Date and integer nodes use SaveToXml instead. Every serialiser here returns a string
        ' that is tested for emptiness in the same way.
        CurrentValue = _ModellingStartTime.SaveToXml
        If CurrentValue = "" Then
          streamWriter.Write("<ModellingStartTime/>")
        Else
          streamWriter.Write("<ModellingStartTime>" & CurrentValue & "</ModellingStartTime>")
        End If

        CurrentValue = _CycleTimeUsed.SaveToXml
        If CurrentValue = "" Then
          streamWriter.Write("<CycleTimeUsed/>")
        Else
          streamWriter.Write("<CycleTimeUsed>" & CurrentValue & "</CycleTimeUsed>")
        End If

        CurrentValue = _PerformanceIndex.ToXmlValue
        If CurrentValue = "" Then
          streamWriter.Write("<PerformanceIndex/>")
        Else
          streamWriter.Write("<PerformanceIndex>" & CurrentValue & "</PerformanceIndex>")
        End If

        ' The nested measure node is written as the text of a single element through ToXmlValue,
        ' like the double fields.
        CurrentValue = _TotalNetworkDelay.ToXmlValue
        If CurrentValue = "" Then
          streamWriter.Write("<TotalNetworkDelay/>")
        Else
          streamWriter.Write("<TotalNetworkDelay>" & CurrentValue & "</TotalNetworkDelay>")
        End If

        CurrentValue = _HighestDOS.ToXmlValue
        If CurrentValue = "" Then
          streamWriter.Write("<HighestDOS/>")
        Else
          streamWriter.Write("<HighestDOS>" & CurrentValue & "</HighestDOS>")
        End If

        CurrentValue = _LTSWithHighestDOS.GetXmlText
        If CurrentValue = "" Then
          streamWriter.Write("<LTSWithHighestDOS/>")
        Else
          streamWriter.Write("<LTSWithHighestDOS>" & CurrentValue & "</LTSWithHighestDOS>")
        End If

        CurrentValue = _NumberOfOversaturatedLTS.SaveToXml
        If CurrentValue = "" Then
          streamWriter.Write("<NumberOfOversaturatedLTS/>")
        Else
          streamWriter.Write("<NumberOfOversaturatedLTS>" & CurrentValue & "</NumberOfOversaturatedLTS>")
        End If

        CurrentValue = _PercentageOfOversaturatedLTS.SaveToXml
        If CurrentValue = "" Then
          streamWriter.Write("<PercentageOfOversaturatedLTS/>")
        Else
          streamWriter.Write("<PercentageOfOversaturatedLTS>" & CurrentValue & "</PercentageOfOversaturatedLTS>")
        End If

        CurrentValue = _LTSWithWorstSignalisedPRC.GetXmlText
        If CurrentValue = "" Then
          streamWriter.Write("<LTSWithWorstSignalisedPRC/>")
        Else
          streamWriter.Write("<LTSWithWorstSignalisedPRC>" & CurrentValue & "</LTSWithWorstSignalisedPRC>")
        End If

        CurrentValue = _LTSWithWorstUnsignalisedPRC.GetXmlText
        If CurrentValue = "" Then
          streamWriter.Write("<LTSWithWorstUnsignalisedPRC/>")
        Else
          streamWriter.Write("<LTSWithWorstUnsignalisedPRC>" & CurrentValue & "</LTSWithWorstUnsignalisedPRC>")
        End If

        CurrentValue = _LTSWithWorstOverallPRC.GetXmlText
        If CurrentValue = "" Then
          streamWriter.Write("<LTSWithWorstOverallPRC/>")
        Else
          streamWriter.Write("<LTSWithWorstOverallPRC>" & CurrentValue & "</LTSWithWorstOverallPRC>")
        End If

        ' For BoolDataItem, WriteXml returns text to embed. It is the only scalar whose reader and
        ' writer are named ReadXml and WriteXml.
        CurrentValue = _NetworkWithinCapacity.WriteXml
        If CurrentValue = "" Then
          streamWriter.Write("<NetworkWithinCapacity/>")
        Else
          streamWriter.Write("<NetworkWithinCapacity>" & CurrentValue & "</NetworkWithinCapacity>")
        End If

        'Write child nodes
        Me._VehicleSummary.WriteText(streamWriter)
        Me._PedestrianSummary.WriteText(streamWriter)
        Me._FlowsAndSignals.WriteText(streamWriter)
        Me._StopsAndDelays.WriteText(streamWriter)
        Me._QueuesAndBlocking.WriteText(streamWriter)
        Me._FuelConsumption.WriteText(streamWriter)
        Me._JourneyTimes.WriteText(streamWriter)
        Me._Flare.WriteText(streamWriter)
        Me._Advanced.WriteText(streamWriter)

        ' Sections are written between the scalar elements and this closing tag, in the same order
        ' as WriteXml reads them.
        streamWriter.WriteLine("</NetworkResults>")
      End If
    End Sub

    ' Pass change notifications from the contained items on to listeners of this instance
    Private Sub Child_DataChanged(ByVal CallingObject As IHierarchyNode, ByVal CallingObjectParent As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _AnalysisSetUsed.DataChangedEvent, _RunStartTime.DataChangedEvent, _RunFinishTime.DataChangedEvent, _RunDuration.DataChangedEvent, _ModellingStartTime.DataChangedEvent, _CycleTimeUsed.DataChangedEvent, _PerformanceIndex.DataChangedEvent, _TotalNetworkDelay.DataChangedEvent, _HighestDOS.DataChangedEvent, _LTSWithHighestDOS.DataChangedEvent, _NumberOfOversaturatedLTS.DataChangedEvent, _PercentageOfOversaturatedLTS.DataChangedEvent, _LTSWithWorstSignalisedPRC.DataChangedEvent, _LTSWithWorstUnsignalisedPRC.DataChangedEvent, _LTSWithWorstOverallPRC.DataChangedEvent, _NetworkWithinCapacity.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
      ' Re-raises with the original arguments unchanged, so a listener sees the field or section
      ' that actually changed rather than this object. One handler serves all 26 WithEvents fields
      ' listed in its Handles clause.
      RaiseEvent DataChangedEvent(CallingObject, CallingObjectParent)
    End Sub

  End Class
End Namespace
