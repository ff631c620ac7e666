' Exposes a stopline's results over a simulation: flows, delays, queues, stops, fuel, journey
' times and speed, costs, performance indices and penalties, alongside a per-timestep array.
' SetTimestep selects a timestep by index and offset rotates the per-timestep results, while
' GetFlowsByTimestep returns an array of PCU flows for a simulator and a scale. Dispose is
' declared directly rather than through IDisposable, so a variable of this type cannot go in a
' Using block and must be disposed by name.
Namespace App.Stopline.Timesteps
    Public Interface IStoplineResults
        ReadOnly Property InputData As NetworkModel.Approach
        ReadOnly Property AverageCruiseTimePerPcu As Cpdm.Units.Duration
        ReadOnly Property AverageDelayPerVeh As DelayMetrics.AverageDelayPerVeh
        ReadOnly Property AverageEntryFlow As FrameworkModelUnits.Flow.UnitFlowPCU
        ReadOnly Property AverageOutFlow As FrameworkModelUnits.Flow.UnitFlowPCU
        ''' <summary>
        ''' Delay is split into a uniform part and a random-plus-oversaturated part, each given as a
        ''' PCU delay rate.
        ''' </summary>
        ReadOnly Property AverageUniformDelay As DelayMetrics.PcuDelayRate
        ReadOnly Property AverageRandomPlusOversaturatedDelay As DelayMetrics.PcuDelayRate
        ReadOnly Property AverageFlowOnRed As MeasureModel.Occupancy
        ReadOnly Property AverageRandomPlusOversaturatedQueue As MeasureModel.Occupancy
        ReadOnly Property AverageStops As Cpdm.Units.DelayResult
        ReadOnly Property DistanceTravelled As Double
        ReadOnly Property EndOfTimeSegmentRandomPlusOversaturatedQueue As MeasureModel.Occupancy
        ReadOnly Property FinalPerformanceIndex As Double
        ReadOnly Property Fuel As FuelResults
        ReadOnly Property JourneyTimePerPcu As Cpdm.Units.Duration
        ReadOnly Property MeanJourneySpeed As Cpdm.Units.Speed
        ReadOnly Property MeanStopsPerVeh As Double
        ''' <summary>
        ''' Stops are split the same way, into random and uniform parts.
        ''' </summary>
        ReadOnly Property RandomStops As Cpdm.Units.DelayResult
        ReadOnly Property UniformStops As Cpdm.Units.DelayResult
        ReadOnly Property TimeSpent As Double
        ''' <summary>
        ''' Costs come unweighted and weighted, each for delay and for stops, with a performance
        ''' index in each form.
        ''' </summary>
        ReadOnly Property UnweightedCostOfDelay As Double
        ReadOnly Property UnweightedCostOfStops As Double
        ReadOnly Property UnweightedPerformanceIndex As Double
        ReadOnly Property WeightedCostOfDelay As Double
        ReadOnly Property WeightedCostOfStops As Double
        ReadOnly Property WeightedPerformanceIndex As Double
        ''' <summary>
        ''' Queue, degree-of-saturation and pedestrian gap-accepting penalties are each given
        ''' separately, with AllPenalties alongside them.
        ''' </summary>
        ReadOnly Property ExcessQueuePenalty As Double
        ReadOnly Property ExcessDosPenalty As Double
        ReadOnly Property PedGapAcceptingPenalty As Double
        ReadOnly Property AllPenalties As Double
        ReadOnly Property Flow As Cpdm.Units.FlowRate
        ''' <summary>
        ''' The per-timestep entries that SetTimestep indexes and offset rotates.
        ''' </summary>
        ReadOnly Property timesteps As LinkTimestepBase()
        ReadOnly Property FlowMeanModulusOfError As Double
        ''' <summary>
        ''' Pedestrian walk-on-red flow is reported separately for the green, after-green,
        ''' before-green and gap-accepting periods.
        ''' </summary>
        ReadOnly Property PedWalkOnRedFlowDuringGreen As FrameworkModelUnits.Flow.UnitFlowPCU
        ReadOnly Property PedWalkOnRedFlowDuringAfterGreen As FrameworkModelUnits.Flow.UnitFlowPCU
        ReadOnly Property PedWalkOnRedFlowDuringBeforeGreen As FrameworkModelUnits.Flow.UnitFlowPCU
        ReadOnly Property PedWalkOnRedFlowDuringGapAccepting As FrameworkModelUnits.Flow.UnitFlowPCU
        ''' <summary>
        ''' Needs the running simulator as well as a scale factor; the result is an array of PCU
        ''' flows.
        ''' </summary>
        Function GetFlowsByTimestep(ByVal simulator As App.NetworkSimulation.NetworkSimulator, ByVal scale As Double) As FrameworkModelUnits.Flow.UnitFlowPCU()
        Sub Dispose()
        ''' <summary>
        ''' An index into the timestep sequence; the timesteps array counts from 0.
        ''' </summary>
        Sub SetTimestep(ByVal index As Integer)
        ''' <summary>
        ''' Rotates the per-timestep results left by amount steps, as CtmLink.RotateTimesteps does.
        ''' </summary>
        Sub offset(ByVal amount As Integer)
    End Interface
End Namespace
