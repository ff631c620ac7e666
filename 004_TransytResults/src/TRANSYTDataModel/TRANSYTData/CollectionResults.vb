' Holds one set of run results for a Collection: scalar summary fields such as the time segment,
' run times, cycle time, performance index and saturation and capacity indicators, plus nine
' result subsections that each own their own fields. Every field and subsection is created in a
' constructor with this object as owner and is declared WithEvents, so their change events pass
' through ChildChanged and are raised again as this object's DataChangedEvent. WriteXml loads
' values from an existing XML node, and WriteText streams the same structure out as XML text.
' Merge builds a structural copy under another parent with the cloning constructor, then AddChild
' copies the values across. Dispose releases every field and subsection and drops the parent link,
' leaving the field references as Nothing.
Imports System.IO
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel
Imports TransytResults
Imports Utilities

Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Implements IRunSummary in two ways: summary fields are returned directly by public
    ''' properties, and each subsection is also exposed through a private property typed as its
    ''' results interface. Callers holding an IRunSummary and callers holding a CollectionResults
    ''' therefore reach the same objects.
    ''' </summary>
    Public Class CollectionResults
        Implements IDisposable
        Implements IModelObject
        Implements IMembershipItem
        Implements ITimeSegmentItem
        Implements IRunSummary

        ''' <summary>
        ''' Owning collection. The default constructor reads this object's schema from it, and
        ''' Dispose sets it to Nothing.
        ''' </summary>
        Private _Parent As Collection
        ''' <summary>
        ''' Schema element for the Results node, fixed once construction finishes; the cloning
        ''' constructor reuses the source's SchemaElement object rather than looking it up again.
        ''' </summary>
        Private ReadOnly _Schema As SchemaElement

        ''' <summary>
        ''' Membership flag exposed through IMembershipItem. It starts False, only the property
        ''' setter changes it, and neither constructor copies it from a source instance.
        ''' </summary>
        Private _IsInCollection As Boolean = False

        ''' <summary>
        ''' Raised by ChildChanged whenever any field or subsection reports a change, passing on the
        ''' original sender and arguments unchanged.
        ''' </summary>
        Public Event DataChangedEvent As IHierarchyNode.DataChangedHandler Implements IHierarchyNode.DataChangedEvent

        ''' <summary>
        ''' Convenience constructor that always initialises field defaults; it behaves exactly like
        ''' New(parentIn, True).
        ''' </summary>
        Public Sub New(parentIn As Collection)
            Me.New(parentIn, True)
        End Sub
        ''' <summary>
        ''' Builds a fresh results node beneath parentIn, which must not be Nothing because its
        ''' Schema is dereferenced before any field exists. With SetDefaults False the fields are
        ''' constructed but InitializeFieldValue is never called, and the subsections receive the
        ''' same False flag.
        ''' </summary>
        Public Sub New(parentIn As Collection, SetDefaults As Boolean)
            _Parent = parentIn
            _Schema = _Parent.Schema.Children("Results")

            ' Each field is assigned to a WithEvents variable, so its DataChanged is wired to
            ' ChildChanged from this point on. Any change event raised later in the constructor,
            ' including during InitializeFieldValue, is already relayed.
            _AttTimeSegment = New ReportedIntField(Me, "TimeSegment")
            ' Each scalar field gets this object as owner and a name string. The names match the
            ' element names that WriteXml looks up and WriteText emits, so keep all three places
            ' in step when renaming a field.
            _AnalysisSetUsed = New Framework.DataModel.Types.MetaString(Me, "AnalysisSetUsed")
            _RunStartTime = New Framework.DataModel.Types.MetaString(Me, "RunStartTime")
            _RunFinishTime = New Framework.DataModel.Types.MetaString(Me, "RunFinishTime")
            _RunDuration = New DoubleField(Me, "RunDuration")
            _ModellingStartTime = New DateTimeNode(Me, "ModellingStartTime")
            _CycleTimeUsed = New IntNode(Me, "CycleTimeUsed")
            _PerformanceIndex = New DoubleField(Me, "PerformanceIndex")
            _TotalNetworkDelay = New NestedMeasureNode(Me, "TotalNetworkDelay")
            _HighestDOS = New DoubleField(Me, "HighestDOS")
            _LTSWithHighestDOS = New Framework.DataModel.Types.MetaString(Me, "LTSWithHighestDOS")
            _NumberOfOversaturatedLTS = New IntNode(Me, "NumberOfOversaturatedLTS")
            _PercentageOfOversaturatedLTS = New IntNode(Me, "PercentageOfOversaturatedLTS")
            _LTSWithWorstSignalisedPRC = New Framework.DataModel.Types.MetaString(Me, "LTSWithWorstSignalisedPRC")
            _LTSWithWorstUnsignalisedPRC = New Framework.DataModel.Types.MetaString(Me, "LTSWithWorstUnsignalisedPRC")
            _LTSWithWorstOverallPRC = New Framework.DataModel.Types.MetaString(Me, "LTSWithWorstOverallPRC")
            _NetworkWithinCapacity = New BoolDataItem(Me, "NetworkWithinCapacity")

            ' Subsections are handed the same SetDefaults flag and take care of initialising their
            ' own fields.
            _VehicleSummary = New CollectionResultsVehicleSummary(Me, SetDefaults)
            _PedestrianSummary = New PedestrianSummaryResults(Me, SetDefaults)
            _FlowsAndSignals = New CollectionResultsFlowsAndSignals(Me, SetDefaults)
            _StopsAndDelays = New CollectionResultsStopsAndDelays(Me, SetDefaults)
            _QueuesAndBlocking = New CollectionResultsQueuesAndBlocking(Me, SetDefaults)
            _FuelConsumption = New CollectionResultsFuelConsumption(Me, SetDefaults)
            _JourneyTimes = New CollectionResultsJourneyTimes(Me, SetDefaults)
            _Flare = New FlareResults(Me, SetDefaults)
            _Advanced = New AdvancedResults(Me, SetDefaults)


            ' Runs after every field and subsection exists, so each InitializeFieldValue call has a
            ' constructed field to work on.
            If SetDefaults Then
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(Me._AttTimeSegment)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_AnalysisSetUsed)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_RunStartTime)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_RunFinishTime)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_RunDuration)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_ModellingStartTime)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_CycleTimeUsed)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_PerformanceIndex)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_HighestDOS)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSWithHighestDOS)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_NumberOfOversaturatedLTS)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_PercentageOfOversaturatedLTS)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSWithWorstSignalisedPRC)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSWithWorstUnsignalisedPRC)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_LTSWithWorstOverallPRC)
                Call DataModelUtilities.UtilDataModel.InitializeFieldValue(_NetworkWithinCapacity)


            End If
        End Sub
        ''' <summary>
        ''' Constructor that clones from an existing instance to create a new instance
        ''' </summary>
        Public Sub New(parentIn As Collection, itemToClone As CollectionResults)
            ' Copies structure, not scalar values. Each scalar field is built from the source
            ' field's schema only, so its value is not carried over here, and no
            ' InitializeFieldValue runs. Each subsection is passed the source subsection for its
            ' own cloning constructor. Merge follows this constructor with AddChild to bring the
            ' values across.
            _Parent = parentIn
            ' Reuses the source's schema object instead of looking up "Results" through parentIn,
            ' so parentIn is not dereferenced in this constructor.
            _Schema = itemToClone.Schema

            ' Assigning these WithEvents fields connects ChildChanged here exactly as in the other
            ' constructor.
            _AttTimeSegment = New ReportedIntField(Me, itemToClone._AttTimeSegment.Schema)
            _AnalysisSetUsed = New Framework.DataModel.Types.MetaString(Me, itemToClone._AnalysisSetUsed.Schema)
            _RunStartTime = New Framework.DataModel.Types.MetaString(Me, itemToClone._RunStartTime.Schema)
            _RunFinishTime = New Framework.DataModel.Types.MetaString(Me, itemToClone._RunFinishTime.Schema)
            _RunDuration = New DoubleField(Me, itemToClone._RunDuration.Schema)
            _ModellingStartTime = New DateTimeNode(Me, itemToClone._ModellingStartTime.Schema)
            _CycleTimeUsed = New IntNode(Me, itemToClone._CycleTimeUsed.Schema)
            _PerformanceIndex = New DoubleField(Me, itemToClone._PerformanceIndex.Schema)
            _TotalNetworkDelay = New NestedMeasureNode(Me, itemToClone._TotalNetworkDelay.Schema)
            _HighestDOS = New DoubleField(Me, itemToClone._HighestDOS.Schema)
            _LTSWithHighestDOS = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithHighestDOS.Schema)
            _NumberOfOversaturatedLTS = New IntNode(Me, itemToClone._NumberOfOversaturatedLTS.Schema)
            _PercentageOfOversaturatedLTS = New IntNode(Me, itemToClone._PercentageOfOversaturatedLTS.Schema)
            _LTSWithWorstSignalisedPRC = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithWorstSignalisedPRC.Schema)
            _LTSWithWorstUnsignalisedPRC = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithWorstUnsignalisedPRC.Schema)
            _LTSWithWorstOverallPRC = New Framework.DataModel.Types.MetaString(Me, itemToClone._LTSWithWorstOverallPRC.Schema)
            _NetworkWithinCapacity = New BoolDataItem(Me, itemToClone._NetworkWithinCapacity.Schema)

            _VehicleSummary = New CollectionResultsVehicleSummary(Me, itemToClone._VehicleSummary)
            _PedestrianSummary = New PedestrianSummaryResults(Me, itemToClone._PedestrianSummary)
            _FlowsAndSignals = New CollectionResultsFlowsAndSignals(Me, itemToClone._FlowsAndSignals)
            _StopsAndDelays = New CollectionResultsStopsAndDelays(Me, itemToClone._StopsAndDelays)
            _QueuesAndBlocking = New CollectionResultsQueuesAndBlocking(Me, itemToClone._QueuesAndBlocking)
            _FuelConsumption = New CollectionResultsFuelConsumption(Me, itemToClone._FuelConsumption)
            _JourneyTimes = New CollectionResultsJourneyTimes(Me, itemToClone._JourneyTimes)
            _Flare = New FlareResults(Me, itemToClone._Flare)
            _Advanced = New AdvancedResults(Me, itemToClone._Advanced)

        End Sub

#Region " IHierarchyNode Interface "
        ''' <summary>
        ''' Typed access to the owning Collection; after Dispose it returns Nothing.
        ''' </summary>
        Public ReadOnly Property Parent() As Collection
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' Explicit IHierarchyNode implementation that returns the same parent object typed as
        ''' IModelObject.
        ''' </summary>
        Private ReadOnly Property IHierarchyNode_Parent() As IModelObject Implements IHierarchyNode.Parent
            Get
                Return _Parent
            End Get
        End Property

        Public ReadOnly Property Schema() As SchemaElement Implements IModelObject.Schema
            Get
                Return _Schema
            End Get
        End Property

        Public Property IsInCollection() As Boolean Implements IMembershipItem.IsInCollection
            Get
                Return _IsInCollection
            End Get
            Set(value As Boolean)
                _IsInCollection = value
            End Set
        End Property


#End Region
#Region " IDataNode Interface "
        ''' <summary>
        ''' Relays every change event from the scalar fields and subsections, keeping the original
        ''' sender so a listener higher up can tell which leaf changed. A Handles clause only works
        ''' on a WithEvents field, so a newly added field must be declared WithEvents and appended
        ''' to this list, or its changes will never reach subscribers of DataChangedEvent.
        ''' </summary>
        Private Sub ChildChanged(sender As IHierarchyNode, e As IDataChangeArgs) Handles _AttTimeSegment.DataChangedEvent, _AnalysisSetUsed.DataChangedEvent, _RunStartTime.DataChangedEvent, _RunFinishTime.DataChangedEvent, _RunDuration.DataChangedEvent, _ModellingStartTime.DataChangedEvent, _CycleTimeUsed.DataChangedEvent, _PerformanceIndex.DataChangedEvent, _TotalNetworkDelay.DataChangedEvent, _HighestDOS.DataChangedEvent, _LTSWithHighestDOS.DataChangedEvent, _NumberOfOversaturatedLTS.DataChangedEvent, _PercentageOfOversaturatedLTS.DataChangedEvent, _LTSWithWorstSignalisedPRC.DataChangedEvent, _LTSWithWorstUnsignalisedPRC.DataChangedEvent, _LTSWithWorstOverallPRC.DataChangedEvent, _NetworkWithinCapacity.DataChangedEvent, _VehicleSummary.DataChangedEvent, _PedestrianSummary.DataChangedEvent, _FlowsAndSignals.DataChangedEvent, _StopsAndDelays.DataChangedEvent, _QueuesAndBlocking.DataChangedEvent, _FuelConsumption.DataChangedEvent, _JourneyTimes.DataChangedEvent, _Flare.DataChangedEvent, _Advanced.DataChangedEvent
            RaiseEvent DataChangedEvent(sender, e)
        End Sub
#End Region
#Region " Collection Children "
        ''' <summary>
        ''' The time segment is the only value held as an XML attribute on the Results element
        ''' rather than as a child element, both when WriteXml reads it and when WriteText writes
        ''' it.
        ''' </summary>
        Private WithEvents _AttTimeSegment As ReportedIntField
        <CollectionItem(True, False)> _
        Public ReadOnly Property AttTimesegment() As ReportedIntField Implements IRunSummary.AttTimesegment, ITimeSegmentItem.AttTimesegment
            Get
                Return Me._AttTimeSegment
            End Get
        End Property

        Private WithEvents _AnalysisSetUsed As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property AnalysisSetUsed() As Framework.DataModel.Types.MetaString Implements IRunSummary.AnalysisSetUsed
            Get
                Return _AnalysisSetUsed
            End Get
        End Property

        Private WithEvents _RunStartTime As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property RunStartTime() As Framework.DataModel.Types.MetaString Implements IRunSummary.RunStartTime
            Get
                Return _RunStartTime
            End Get
        End Property

        Private WithEvents _RunFinishTime As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property RunFinishTime() As Framework.DataModel.Types.MetaString Implements IRunSummary.RunFinishTime
            Get
                Return _RunFinishTime
            End Get
        End Property

        Private WithEvents _RunDuration As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property RunDuration() As DoubleField Implements IRunSummary.RunDuration
            Get
                Return _RunDuration
            End Get
        End Property

        Private WithEvents _ModellingStartTime As DateTimeNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property ModellingStartTime() As DateTimeNode Implements IRunSummary.ModellingStartTime
            Get
                Return _ModellingStartTime
            End Get
        End Property

        Private WithEvents _CycleTimeUsed As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property CycleTimeUsed() As IntNode Implements IRunSummary.CycleTimeUsed
            Get
                Return _CycleTimeUsed
            End Get
        End Property

        Private WithEvents _PerformanceIndex As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property PerformanceIndex() As DoubleField Implements IRunSummary.PerformanceIndex
            Get
                Return _PerformanceIndex
            End Get
        End Property

        ''' <summary>
        ''' Nested measure node; like the double fields it is written with ToXmlValue and read with
        ''' LoadFromXml.
        ''' </summary>
        Private WithEvents _TotalNetworkDelay As NestedMeasureNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property TotalNetworkDelay() As NestedMeasureNode Implements IRunSummary.TotalNetworkDelay
            Get
                Return _TotalNetworkDelay
            End Get
        End Property

        Private WithEvents _HighestDOS As DoubleField
        <CollectionItem(True, False)> _
        Public ReadOnly Property HighestDOS() As DoubleField Implements IRunSummary.HighestDOS
            Get
                Return _HighestDOS
            End Get
        End Property

        Private WithEvents _LTSWithHighestDOS As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property LTSWithHighestDOS() As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithHighestDOS
            Get
                Return _LTSWithHighestDOS
            End Get
        End Property

        Private WithEvents _NumberOfOversaturatedLTS As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property NumberOfOversaturatedLTS() As IntNode Implements IRunSummary.NumberOfOversaturatedLTS
            Get
                Return _NumberOfOversaturatedLTS
            End Get
        End Property

        Private WithEvents _PercentageOfOversaturatedLTS As IntNode
        <CollectionItem(True, False)> _
        Public ReadOnly Property PercentageOfOversaturatedLTS() As IntNode Implements IRunSummary.PercentageOfOversaturatedLTS
            Get
                Return _PercentageOfOversaturatedLTS
            End Get
        End Property

        Private WithEvents _LTSWithWorstSignalisedPRC As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property LTSWithWorstSignalisedPRC() As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithWorstSignalisedPRC
            Get
                Return _LTSWithWorstSignalisedPRC
            End Get
        End Property

        Private WithEvents _LTSWithWorstUnsignalisedPRC As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property LTSWithWorstUnsignalisedPRC() As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithWorstUnsignalisedPRC
            Get
                Return _LTSWithWorstUnsignalisedPRC
            End Get
        End Property

        Private WithEvents _LTSWithWorstOverallPRC As Framework.DataModel.Types.MetaString
        <CollectionItem(True, False)> _
        Public ReadOnly Property LTSWithWorstOverallPRC() As Framework.DataModel.Types.MetaString Implements IRunSummary.LTSWithWorstOverallPRC
            Get
                Return _LTSWithWorstOverallPRC
            End Get
        End Property

        ''' <summary>
        ''' Boolean item whose text comes from its parameterless WriteXml and is read back with
        ''' ReadXml, unlike the numeric fields that pair SaveToXml or ToXmlValue with LoadFromXml.
        ''' </summary>
        Private WithEvents _NetworkWithinCapacity As BoolDataItem
        <CollectionItem(True, False)> _
        Public ReadOnly Property NetworkWithinCapacity() As BoolDataItem Implements IRunSummary.NetworkWithinCapacity
            Get
                Return _NetworkWithinCapacity
            End Get
        End Property

        ''' <summary>
        ''' Subsection pattern repeated below: the public property returns the concrete type, and a
        ''' private property returns the same object through the matching IRunSummary interface
        ''' type.
        ''' </summary>
        Private WithEvents _VehicleSummary As CollectionResultsVehicleSummary
        <CollectionItem(True, False)> _
        Public ReadOnly Property VehicleSummary() As CollectionResultsVehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property
        ''' <summary>
        ''' Satisfies IRunSummary.VehicleSummary with the same instance the public VehicleSummary
        ''' property returns; no copy is made.
        ''' </summary>
        Private ReadOnly Property IRunSummary_VehicleSummary() As IResultsVehicleSummary Implements IRunSummary.VehicleSummary
            Get
                Return _VehicleSummary
            End Get
        End Property

        Private WithEvents _PedestrianSummary As PedestrianSummaryResults
        <CollectionItem(True, False)> _
        Public ReadOnly Property PedestrianSummary() As PedestrianSummaryResults
            Get
                Return _PedestrianSummary
            End Get
        End Property
        Private ReadOnly Property IRunSummary_PedestrianSummary() As IResultsPedestrianSummary Implements IRunSummary.PedestrianSummary
            Get
                Return _PedestrianSummary
            End Get
        End Property

        Private WithEvents _FlowsAndSignals As CollectionResultsFlowsAndSignals
        <CollectionItem(True, False)> _
        Public ReadOnly Property FlowsAndSignals() As CollectionResultsFlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property
        Private ReadOnly Property IRunSummary_FlowsAndSignals() As IResultsFlowsAndSignals Implements IRunSummary.FlowsAndSignals
            Get
                Return _FlowsAndSignals
            End Get
        End Property

        Private WithEvents _StopsAndDelays As CollectionResultsStopsAndDelays
        <CollectionItem(True, False)> _
        Public ReadOnly Property StopsAndDelays() As CollectionResultsStopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property
        Private ReadOnly Property IRunSummary_StopsAndDelays() As IResultsStopsAndDelays Implements IRunSummary.StopsAndDelays
            Get
                Return _StopsAndDelays
            End Get
        End Property

        Private WithEvents _QueuesAndBlocking As CollectionResultsQueuesAndBlocking
        <CollectionItem(True, False)> _
        Public ReadOnly Property QueuesAndBlocking() As CollectionResultsQueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property
        Private ReadOnly Property IRunSummary_QueuesAndBlocking() As IResultsQueuesAndBlocking Implements IRunSummary.QueuesAndBlocking
            Get
                Return _QueuesAndBlocking
            End Get
        End Property

        Private WithEvents _FuelConsumption As CollectionResultsFuelConsumption
        <CollectionItem(True, False)> _
        Public ReadOnly Property FuelConsumption() As CollectionResultsFuelConsumption
            Get
                Return _FuelConsumption
            End Get
        End Property
        Private ReadOnly Property IRunSummary_FuelConsumption() As IResultsFuelConsumption Implements IRunSummary.FuelConsumption
            Get
                Return _FuelConsumption
            End Get
        End Property

        Private WithEvents _JourneyTimes As CollectionResultsJourneyTimes
        <CollectionItem(True, False)> _
        Public ReadOnly Property JourneyTimes() As CollectionResultsJourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property
        Private ReadOnly Property IRunSummary_JourneyTimes() As IResultsJourneyTimes Implements IRunSummary.JourneyTimes
            Get
                Return _JourneyTimes
            End Get
        End Property

        Private WithEvents _Flare As FlareResults
        <CollectionItem(True, False)> _
        Public ReadOnly Property Flare() As FlareResults
            Get
                Return _Flare
            End Get
        End Property
        Private ReadOnly Property IRunSummary_Flare() As IResultsFlare Implements IRunSummary.Flare
            Get
                Return _Flare
            End Get
        End Property


        ''' <summary>
        ''' Last subsection; it is also the last one read, written, disposed and merged in the
        ''' methods below.
        ''' </summary>
        Private WithEvents _Advanced As AdvancedResults
        <CollectionItem(True, False)> _
        Public ReadOnly Property Advanced() As AdvancedResults
            Get
                Return _Advanced
            End Get
        End Property
        Private ReadOnly Property IRunSummary_Advanced() As IResultsAdvanced Implements IRunSummary.Advanced
            Get
                Return _Advanced
            End Get
        End Property

#End Region


#Region " Xml Interface "
        ''' <summary>
        ''' Despite its name, this reads values from xmlData, the Results element, into the existing
        ''' fields and subsections. Each lookup uses SelectSingleNode with a name relative to
        ''' xmlData, which returns the first match or Nothing. A missing node leaves that field's
        ''' current value untouched, so construction defaults survive for anything absent. Because
        ''' lookups go by name, the order of elements in the input does not matter.
        ''' </summary>
        Public Sub WriteXml(xmlData As XmlNode) Implements IModelObject.WriteXml
            Dim childNode As XmlNode

            ' The @ prefix selects the TimeSegment attribute on xmlData itself rather than a child
            ' element.
            childNode = xmlData.SelectSingleNode("@TimeSegment")
            If childNode IsNot Nothing Then
                _AttTimeSegment.LoadFromXml(childNode)
            End If

            ' MetaString fields load through ReadXml, while the numeric and date fields use
            ' LoadFromXml; each load call pairs with the serializer WriteText uses for the same
            ' field.
            childNode = xmlData.SelectSingleNode("AnalysisSetUsed")
            If childNode IsNot Nothing Then
                _AnalysisSetUsed.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("RunStartTime")
            If childNode IsNot Nothing Then
                _RunStartTime.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("RunFinishTime")
            If childNode IsNot Nothing Then
                _RunFinishTime.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("RunDuration")
            If childNode IsNot Nothing Then
                _RunDuration.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("ModellingStartTime")
            If childNode IsNot Nothing Then
                _ModellingStartTime.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("CycleTimeUsed")
            If childNode IsNot Nothing Then
                _CycleTimeUsed.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("PerformanceIndex")
            If childNode IsNot Nothing Then
                _PerformanceIndex.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("TotalNetworkDelay")
            If childNode IsNot Nothing Then
                _TotalNetworkDelay.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("HighestDOS")
            If childNode IsNot Nothing Then
                _HighestDOS.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("LTSWithHighestDOS")
            If childNode IsNot Nothing Then
                _LTSWithHighestDOS.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("NumberOfOversaturatedLTS")
            If childNode IsNot Nothing Then
                _NumberOfOversaturatedLTS.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("PercentageOfOversaturatedLTS")
            If childNode IsNot Nothing Then
                _PercentageOfOversaturatedLTS.LoadFromXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("LTSWithWorstSignalisedPRC")
            If childNode IsNot Nothing Then
                _LTSWithWorstSignalisedPRC.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("LTSWithWorstUnsignalisedPRC")
            If childNode IsNot Nothing Then
                _LTSWithWorstUnsignalisedPRC.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("LTSWithWorstOverallPRC")
            If childNode IsNot Nothing Then
                _LTSWithWorstOverallPRC.ReadXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("NetworkWithinCapacity")
            If childNode IsNot Nothing Then
                _NetworkWithinCapacity.ReadXml(childNode)
            End If

            ' Each subsection is given its own element and loads its contents through its
            ' WriteXml, which works the same way as this method; a missing subsection element
            ' leaves that subsection as it was.
            childNode = xmlData.SelectSingleNode("VehicleSummary")
            If childNode IsNot Nothing Then
                _VehicleSummary.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("PedestrianSummary")
            If childNode IsNot Nothing Then
                _PedestrianSummary.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("FlowsAndSignals")
            If childNode IsNot Nothing Then
                _FlowsAndSignals.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("StopsAndDelays")
            If childNode IsNot Nothing Then
                _StopsAndDelays.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("QueuesAndBlocking")
            If childNode IsNot Nothing Then
                _QueuesAndBlocking.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("FuelConsumption")
            If childNode IsNot Nothing Then
                _FuelConsumption.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("JourneyTimes")
            If childNode IsNot Nothing Then
                _JourneyTimes.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("Flare")
            If childNode IsNot Nothing Then
                _Flare.WriteXml(childNode)
            End If

            childNode = xmlData.SelectSingleNode("Advanced")
            If childNode IsNot Nothing Then
                _Advanced.WriteXml(childNode)
            End If


        End Sub

        ''' <summary>
        ''' Streams this node as XML text: a Results start tag carrying TimeSegment, one child
        ''' element per scalar field, each subsection's own output, then the closing tag. Values are
        ''' inserted exactly as each field's serializer returns them.
        ''' </summary>
        Public Sub WriteText(writer As StreamWriter) Implements IModelObject.WriteText
            Dim strXml As String

            ' When the permission check rejects this schema, the method returns before writing
            ' anything. The whole Results element, subsections included, is then absent from the
            ' output.
            If Not PermittedTrafficChecker.IsSchemaPermitted(Me, _Schema) Then
                Return
            End If

            ' Only the start tag and the closing tag end with a line break, so the scalar elements
            ' are written back to back on a single line.
            writer.Write("<Results")
            writer.Write(" TimeSegment=""")
            writer.Write(_AttTimeSegment.ToXmlValue)
            writer.Write("""")
            writer.WriteLine(">")

            ' An empty serializer result produces a self-closing element. For example, "" gives
            ' <AnalysisSetUsed/>, while a value of A gives <AnalysisSetUsed>A</AnalysisSetUsed>.
            ' The same rule repeats for every scalar field below.
            strXml = _AnalysisSetUsed.GetXmlText
            If strXml = "" Then
                writer.Write("<AnalysisSetUsed/>")
            Else
                writer.Write("<AnalysisSetUsed>" & strXml & "</AnalysisSetUsed>")
            End If

            strXml = _RunStartTime.GetXmlText
            If strXml = "" Then
                writer.Write("<RunStartTime/>")
            Else
                writer.Write("<RunStartTime>" & strXml & "</RunStartTime>")
            End If

            strXml = _RunFinishTime.GetXmlText
            If strXml = "" Then
                writer.Write("<RunFinishTime/>")
            Else
                writer.Write("<RunFinishTime>" & strXml & "</RunFinishTime>")
            End If

            ' Double fields render with ToXmlValue, int and date nodes with SaveToXml, and
            ' MetaString fields with GetXmlText. Changing a field's type means changing both this
            ' call and the matching load call in WriteXml.
            strXml = _RunDuration.ToXmlValue()
            If strXml = "" Then
                writer.Write("<RunDuration/>")
            Else
                writer.Write("<RunDuration>" & strXml & "</RunDuration>")
            End If

            strXml = _ModellingStartTime.SaveToXml()
            If strXml = "" Then
                writer.Write("<ModellingStartTime/>")
            Else
                writer.Write("<ModellingStartTime>" & strXml & "</ModellingStartTime>")
            End If

            strXml = _CycleTimeUsed.SaveToXml()
            If strXml = "" Then
                writer.Write("<CycleTimeUsed/>")
            Else
                writer.Write("<CycleTimeUsed>" & strXml & "</CycleTimeUsed>")
            End If

            strXml = _PerformanceIndex.ToXmlValue()
            If strXml = "" Then
                writer.Write("<PerformanceIndex/>")
            Else
                writer.Write("<PerformanceIndex>" & strXml & "</PerformanceIndex>")
            End If

            strXml = _TotalNetworkDelay.ToXmlValue
            If strXml = "" Then
                writer.Write("<TotalNetworkDelay/>")
            Else
                writer.Write("<TotalNetworkDelay>" & strXml & "</TotalNetworkDelay>")
            End If

            strXml = _HighestDOS.ToXmlValue()
            If strXml = "" Then
                writer.Write("<HighestDOS/>")
            Else
                writer.Write("<HighestDOS>" & strXml & "</HighestDOS>")
            End If

            strXml = _LTSWithHighestDOS.GetXmlText
            If strXml = "" Then
                writer.Write("<LTSWithHighestDOS/>")
            Else
                writer.Write("<LTSWithHighestDOS>" & strXml & "</LTSWithHighestDOS>")
            End If

            strXml = _NumberOfOversaturatedLTS.SaveToXml()
            If strXml = "" Then
                writer.Write("<NumberOfOversaturatedLTS/>")
            Else
                writer.Write("<NumberOfOversaturatedLTS>" & strXml & "</NumberOfOversaturatedLTS>")
            End If

            strXml = _PercentageOfOversaturatedLTS.SaveToXml()
            If strXml = "" Then
                writer.Write("<PercentageOfOversaturatedLTS/>")
            Else
                writer.Write("<PercentageOfOversaturatedLTS>" & strXml & "</PercentageOfOversaturatedLTS>")
            End If

            strXml = _LTSWithWorstSignalisedPRC.GetXmlText
            If strXml = "" Then
                writer.Write("<LTSWithWorstSignalisedPRC/>")
            Else
                writer.Write("<LTSWithWorstSignalisedPRC>" & strXml & "</LTSWithWorstSignalisedPRC>")
            End If

            strXml = _LTSWithWorstUnsignalisedPRC.GetXmlText
            If strXml = "" Then
                writer.Write("<LTSWithWorstUnsignalisedPRC/>")
            Else
                writer.Write("<LTSWithWorstUnsignalisedPRC>" & strXml & "</LTSWithWorstUnsignalisedPRC>")
            End If

            strXml = _LTSWithWorstOverallPRC.GetXmlText
            If strXml = "" Then
                writer.Write("<LTSWithWorstOverallPRC/>")
            Else
                writer.Write("<LTSWithWorstOverallPRC>" & strXml & "</LTSWithWorstOverallPRC>")
            End If

            ' Here the boolean item's parameterless WriteXml returns the value text instead of
            ' writing to a node.
            strXml = _NetworkWithinCapacity.WriteXml()
            If strXml = "" Then
                writer.Write("<NetworkWithinCapacity/>")
            Else
                writer.Write("<NetworkWithinCapacity>" & strXml & "</NetworkWithinCapacity>")
            End If

            ' Each subsection writes its own complete element after the scalar fields, and the
            ' order of these calls fixes their order in the output.
            _VehicleSummary.WriteText(writer)
            _PedestrianSummary.WriteText(writer)
            _FlowsAndSignals.WriteText(writer)
            _StopsAndDelays.WriteText(writer)
            _QueuesAndBlocking.WriteText(writer)
            _FuelConsumption.WriteText(writer)
            _JourneyTimes.WriteText(writer)
            _Flare.WriteText(writer)
            _Advanced.WriteText(writer)

            ' Closes the element opened by the start tag; an exception thrown by any serializer
            ' above leaves the writer with an unclosed Results element.
            writer.WriteLine("</Results>")


        End Sub

#End Region


#Region "IDisposable Support"
        ''' <summary>
        ''' Set by Dispose(disposing); once it is True, later Dispose calls skip all cleanup.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Reports whether Dispose has run; after that, the field and subsection properties return
        ''' Nothing.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean Implements IModelObject.IsDisposed
            Get
                Return Me.disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Disposes each field and subsection, sets each reference to Nothing, then clears the
        ''' parent link. Setting a WithEvents field to Nothing also unhooks ChildChanged from it, so
        ''' disposed children stop feeding DataChangedEvent. Calling Dispose a second time does
        ''' nothing, because the outer check sees disposedValue already True.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    _AttTimeSegment.Dispose()
                    _AttTimeSegment = Nothing
                    _AnalysisSetUsed.Dispose()
                    _AnalysisSetUsed = Nothing
                    _RunStartTime.Dispose()
                    _RunStartTime = Nothing
                    _RunFinishTime.Dispose()
                    _RunFinishTime = Nothing
                    _RunDuration.Dispose()
                    _RunDuration = Nothing
                    _ModellingStartTime.Dispose()
                    _ModellingStartTime = Nothing
                    _CycleTimeUsed.Dispose()
                    _CycleTimeUsed = Nothing
                    _PerformanceIndex.Dispose()
                    _PerformanceIndex = Nothing
                    _TotalNetworkDelay.Dispose()
                    _TotalNetworkDelay = Nothing
                    _HighestDOS.Dispose()
                    _HighestDOS = Nothing
                    _LTSWithHighestDOS.Dispose()
                    _LTSWithHighestDOS = Nothing
                    _NumberOfOversaturatedLTS.Dispose()
                    _NumberOfOversaturatedLTS = Nothing
                    _PercentageOfOversaturatedLTS.Dispose()
                    _PercentageOfOversaturatedLTS = Nothing
                    _LTSWithWorstSignalisedPRC.Dispose()
                    _LTSWithWorstSignalisedPRC = Nothing
                    _LTSWithWorstUnsignalisedPRC.Dispose()
                    _LTSWithWorstUnsignalisedPRC = Nothing
                    _LTSWithWorstOverallPRC.Dispose()
                    _LTSWithWorstOverallPRC = Nothing
                    _NetworkWithinCapacity.Dispose()
                    _NetworkWithinCapacity = Nothing

                    _VehicleSummary.Dispose()
                    _VehicleSummary = Nothing
                    _PedestrianSummary.Dispose()
                    _PedestrianSummary = Nothing
                    _FlowsAndSignals.Dispose()
                    _FlowsAndSignals = Nothing
                    _StopsAndDelays.Dispose()
                    _StopsAndDelays = Nothing
                    _QueuesAndBlocking.Dispose()
                    _QueuesAndBlocking = Nothing
                    _FuelConsumption.Dispose()
                    _FuelConsumption = Nothing
                    _JourneyTimes.Dispose()
                    _JourneyTimes = Nothing
                    _Flare.Dispose()
                    _Flare = Nothing
                    _Advanced.Dispose()
                    _Advanced = Nothing

                    _Parent = Nothing
                End If

            End If
            ' Set outside both checks, so a call with disposing False also marks the object
            ' disposed even though the children are kept.
            Me.disposedValue = True
        End Sub


        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            ' Runs after Dispose(True) so the runtime skips any finalization for this object.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region " IModelObject Interface "

        ''' <summary>
        ''' Returns a new CollectionResults owned by the given parent. Inside this function the
        ''' parameter named Parent hides the Parent property, so Parent refers to the argument. The
        ''' argument must be a Collection, or DirectCast throws InvalidCastException. The returned
        ''' object, not this one, belongs to that parent.
        ''' </summary>
        Public Function Merge(Parent As IModelObject) As IModelObject Implements IModelObject.Merge
            Dim moNewChild As CollectionResults

            ' The cloning constructor builds matching fields and subsections from this instance,
            ' using this instance's schema objects.
            moNewChild = New CollectionResults(DirectCast(Parent, Collection), Me)
            ' Fills the new structure with this instance's values; without this step the clone
            ' would hold only freshly constructed fields.
            moNewChild.AddChild(Me)

            Return moNewChild
        End Function

        ''' <summary>
        ''' Copies values from data into this instance rather than attaching a child. Scalar fields
        ''' are filled through CopyFrom, and subsections are filled recursively through their own
        ''' AddChild. data must be a CollectionResults: CType throws InvalidCastException for any
        ''' other type, and Nothing fails on the first field access.
        ''' </summary>
        Public Sub AddChild(data As IHierarchyNode) Implements IHierarchyNode.AddChild
            Dim moGiven As CollectionResults

            moGiven = CType(data, CollectionResults)

            ' The field objects themselves are not replaced, so the WithEvents wiring to
            ' ChildChanged stays in place and any change event CopyFrom raises is relayed.
            _AttTimeSegment.CopyFrom(moGiven._AttTimeSegment)
            _AnalysisSetUsed.CopyFrom(moGiven._AnalysisSetUsed)
            _RunStartTime.CopyFrom(moGiven._RunStartTime)
            _RunFinishTime.CopyFrom(moGiven._RunFinishTime)
            _RunDuration.CopyFrom(moGiven._RunDuration)
            _ModellingStartTime.CopyFrom(moGiven._ModellingStartTime)
            _CycleTimeUsed.CopyFrom(moGiven._CycleTimeUsed)
            _PerformanceIndex.CopyFrom(moGiven._PerformanceIndex)
            _TotalNetworkDelay.CopyFrom(moGiven._TotalNetworkDelay)
            _HighestDOS.CopyFrom(moGiven._HighestDOS)
            _LTSWithHighestDOS.CopyFrom(moGiven._LTSWithHighestDOS)
            _NumberOfOversaturatedLTS.CopyFrom(moGiven._NumberOfOversaturatedLTS)
            _PercentageOfOversaturatedLTS.CopyFrom(moGiven._PercentageOfOversaturatedLTS)
            _LTSWithWorstSignalisedPRC.CopyFrom(moGiven._LTSWithWorstSignalisedPRC)
            _LTSWithWorstUnsignalisedPRC.CopyFrom(moGiven._LTSWithWorstUnsignalisedPRC)
            _LTSWithWorstOverallPRC.CopyFrom(moGiven._LTSWithWorstOverallPRC)
            _NetworkWithinCapacity.CopyFrom(moGiven._NetworkWithinCapacity)

            ' Subsections copy through AddChild rather than CopyFrom, so each one applies the same
            ' value-copy pattern to its own children.
            _VehicleSummary.AddChild(moGiven._VehicleSummary)
            _PedestrianSummary.AddChild(moGiven._PedestrianSummary)
            _FlowsAndSignals.AddChild(moGiven._FlowsAndSignals)
            _StopsAndDelays.AddChild(moGiven._StopsAndDelays)
            _QueuesAndBlocking.AddChild(moGiven._QueuesAndBlocking)
            _FuelConsumption.AddChild(moGiven._FuelConsumption)
            _JourneyTimes.AddChild(moGiven._JourneyTimes)
            _Flare.AddChild(moGiven._Flare)
            _Advanced.AddChild(moGiven._Advanced)

        End Sub

#End Region
    End Class
End Namespace
