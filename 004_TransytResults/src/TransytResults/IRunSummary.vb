' Friend contract for one run summary tagged with an AttTimesegment field. It holds the analysis
' set used, start and finish times, duration, modelling start, cycle time, performance index,
' total network delay, highest-DOS and oversaturation figures, worst-PRC stream names and a
' within-capacity flag. Nine child objects hold detailed results, and the file also declares
' IPosition, a public single-vector wrapper.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    Friend Interface IRunSummary
        Inherits IModelObject

        ReadOnly Property AttTimesegment As ReportedIntField
        ReadOnly Property AnalysisSetUsed As MetaString
        ''' <summary>
        ''' Run start and finish are plain strings, while ModellingStartTime is a date-time node, so
        ''' only the latter is typed as a date.
        ''' </summary>
        ReadOnly Property RunStartTime As MetaString
        ReadOnly Property RunFinishTime As MetaString
        ReadOnly Property RunDuration As DoubleField
        ReadOnly Property ModellingStartTime As DateTimeNode
        ReadOnly Property CycleTimeUsed As IntNode
        ReadOnly Property PerformanceIndex As DoubleField
        ReadOnly Property TotalNetworkDelay As NestedMeasureNode
        ReadOnly Property HighestDOS As DoubleField
        ReadOnly Property LTSWithHighestDOS As MetaString
        ''' <summary>
        ''' Oversaturated streams are given as both a count and an integer percentage, and this
        ''' contract does not derive one from the other.
        ''' </summary>
        ReadOnly Property NumberOfOversaturatedLTS As IntNode
        ReadOnly Property PercentageOfOversaturatedLTS As IntNode
        ReadOnly Property LTSWithWorstSignalisedPRC As MetaString
        ReadOnly Property LTSWithWorstUnsignalisedPRC As MetaString
        ReadOnly Property LTSWithWorstOverallPRC As MetaString
        ReadOnly Property NetworkWithinCapacity As BoolDataItem

        ''' <summary>
        ''' Detailed results are split across nine sub-objects, from vehicle summary through
        ''' advanced.
        ''' </summary>
        ReadOnly Property VehicleSummary As IResultsVehicleSummary
        ReadOnly Property PedestrianSummary As IResultsPedestrianSummary
        ReadOnly Property FlowsAndSignals As IResultsFlowsAndSignals
        ReadOnly Property StopsAndDelays As IResultsStopsAndDelays
        ReadOnly Property QueuesAndBlocking As IResultsQueuesAndBlocking
        ReadOnly Property FuelConsumption As IResultsFuelConsumption
        ReadOnly Property JourneyTimes As IResultsJourneyTimes
        ReadOnly Property Flare As IResultsFlare
        ReadOnly Property Advanced As IResultsAdvanced

    End Interface

    ''' <summary>
    ''' Public wrapper that exposes a single MetaVector position.
    ''' </summary>
    Public Interface IPosition
        Inherits IModelObject

        ReadOnly Property Position As Framework.DataModel.Types.MetaVector

    End Interface

End Namespace
