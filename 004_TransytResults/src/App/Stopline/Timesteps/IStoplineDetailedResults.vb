' Declares what a caller can read about one stopline after simulation: green time, flows, queues,
' delays, stops and saturation figures, plus an array of per-timestep records. SetResults takes a
' NetworkSimulator and a warm-up flag, SetTimesegment selects an index, and offset rotates the
' timesteps. The interface fixes no order between these calls, so each implementation decides what
' the read-only properties return before SetResults runs.
Namespace App.Stopline.Timesteps
    ''' <summary>
    ''' Per-stopline detail for one CtmLink; IStoplineResults covers the whole approach.
    ''' </summary>
    Public Interface IStoplineDetailedResults
        ''' <summary>
        ''' This is the same CtmLink type that IStopline.InputData returns.
        ''' </summary>
        ReadOnly Property InputData As NetworkModel.CtmLink
        ''' <summary>
        ''' Green amounts use Cpdm.Units.Duration, and StarvationGreen and BlockingGreen further
        ''' down use the same type.
        ''' </summary>
        ReadOnly Property AmountOfActualGreen As Cpdm.Units.Duration
        ReadOnly Property AmountOfEffectiveGreen As Cpdm.Units.Duration
        ReadOnly Property AverageGoFlowWithBlocking As FrameworkModelUnits.Flow.UnitFlowPCU
        ReadOnly Property AverageMeanMaxQueue As MeasureModel.Occupancy
        ''' <summary>
        ''' This is a plain Double, whereas MaxUtilisedOccupancy below is an Occupancy, so the two
        ''' storage figures are not the same type.
        ''' </summary>
        ReadOnly Property AverageUtilisedStorage As Double
        ReadOnly Property AverageRandomPlusOversaturatedDelay As DelayMetrics.PcuDelayRate
        ReadOnly Property AverageRandomPlusOversaturatedQueue As MeasureModel.Occupancy
        ReadOnly Property AverageSaturationFlow As FrameworkModelUnits.Flow.UnitFlowPCU
        ReadOnly Property AverageCapacity As FrameworkModelUnits.Flow.UnitFlowPCU
        ''' <summary>
        ''' DegreeOfSaturation, DosLimitExcess, DosThreshold and PracticalReserveCapacity are all
        ''' untyped Doubles, so no unit is checked at compile time.
        ''' </summary>
        ReadOnly Property DegreeOfSaturation As Double
        ReadOnly Property DosLimitExcess As Double
        ReadOnly Property EndOfTimesegmentMeanMaxQueue As MeasureModel.Occupancy
        ''' <summary>
        ''' Returns a QueueState, unlike every other queue property here, which returns Occupancy.
        ''' </summary>
        ReadOnly Property EndOfTimesegmentRandomPlusOversaturatedQueue As MeasureModel.QueueState
        ReadOnly Property InitialQueue As MeasureModel.Occupancy
        ReadOnly Property MaxQueueStorageExcess As MeasureModel.Occupancy
        ReadOnly Property MaxEndOfGreenQueue As MeasureModel.Occupancy
        ReadOnly Property MaxEndOfRedQueue As MeasureModel.Occupancy
        ReadOnly Property EndOfTimesegmentMaxEndOfGreenQueue As MeasureModel.Occupancy
        ReadOnly Property EndOfTimesegmentMaxEndOfRedQueue As MeasureModel.Occupancy
        ReadOnly Property MaxUtilisedOccupancy As MeasureModel.Occupancy
        ReadOnly Property QueueLimitExcess As MeasureModel.Occupancy
        ReadOnly Property TotalEntryFlow As FrameworkModelUnits.Flow.UnitFlowPCU
        ''' <summary>
        ''' Stops are reported as Cpdm.Units.DelayResult, with the same type for the random and
        ''' uniform parts.
        ''' </summary>
        ReadOnly Property RandomStops As Cpdm.Units.DelayResult
        ReadOnly Property UniformStops As Cpdm.Units.DelayResult
        ReadOnly Property StarvationGreen As Cpdm.Units.Duration
        ReadOnly Property BlockingGreen As Cpdm.Units.Duration
        ReadOnly Property DosThreshold As Double
        ReadOnly Property MaxQueueStorage As MeasureModel.Occupancy
        ReadOnly Property PracticalReserveCapacity As Double
        ''' <summary>
        ''' Because this is an array, a caller can write into its elements even though the property
        ''' itself is read-only.
        ''' </summary>
        ReadOnly Property Timesteps As StoplineTimestepBase()
        ReadOnly Property WarmedUp As Boolean
        ''' <summary>
        ''' This error figure is a separate Double carried beside the WarmedUp flag.
        ''' </summary>
        ReadOnly Property WarmedUpError As Double
        ReadOnly Property EstimatedBlocking As Boolean
        ReadOnly Property FlowMeanModulusOfError As Double
        ReadOnly Property TxC As Integer
        ''' <summary>
        ''' Exposed separately from TxC, so check it before using TxC.
        ''' </summary>
        ReadOnly Property TxCValid As Boolean
        Function IsGreenPhase(ByVal timestep As Integer) As Boolean
        ''' <summary>
        ''' The warmUp flag is passed in beside the simulator rather than read from it.
        ''' </summary>
        Sub SetResults(ByVal simulator As App.NetworkSimulation.NetworkSimulator, ByVal warmUp As Boolean)
        Sub Dispose()
        ''' <summary>
        ''' Named SetTimesegment here but SetTimestep in IStoplineResults.
        ''' </summary>
        Sub SetTimesegment(ByVal index As Integer)
        ''' <summary>
        ''' Rotates the per-timestep results left by amount steps, as CtmLink.RotateTimesteps does.
        ''' </summary>
        Sub offset(ByVal amount As Integer)
    End Interface
End Namespace
