' Answers every stopline detailed-results query with zero, False or Nothing, and keeps no state
' that a run could change. Most measures come from zero fields built once per instance, so
' repeated reads of a property on one object return the same field value. The end-of-segment queue
' state is the exception: it is made fresh on each read. SetResults, SetTimesegment, offset and
' Dispose accept their arguments and do nothing, so they can be called in any order, any number of
' times or not at all, and the reported values stay the same.
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports DelayMetrics
Imports MeasureModel
Imports App.NetworkSimulation
Imports NetworkModel

Namespace App.Stopline.Timesteps
    ''' <summary>
    ''' Results for a stopline where every measure is zero, every flag False and every reference
    ''' Nothing. Nothing changes after SetResults.
    ''' </summary>
    Friend Class EmptyStoplineResults
        Implements IStoplineDetailedResults

        ''' <summary>
        ''' These zero values are built once per instance and returned by the matching properties
        ''' below.
        ''' </summary>
        Private _zeroFlow As UnitFlowPCU = UnitFlowPCU.Zero
        ''' <summary>
        ''' Zero hours, shared by actual green, effective green, starvation green and blocking
        ''' green, so all four return this one field value.
        ''' </summary>
        Private _zeroDuration As Duration = New Duration(0, Kind.Hours)
        Private _zeroTotalDelay As PcuTotalDelay = New PcuTotalDelay(0, Kind.Hours)
        ''' <summary>
        ''' Returned by every Occupancy-typed queue property below, from the initial queue through
        ''' the storage and limit excesses, so any two of them compare equal.
        ''' </summary>
        Private _zeroQueue As Occupancy = Occupancy.Zero
        ''' <summary>
        ''' Wraps its own zero total delay, separate from the _zeroTotalDelay field, taken per hour,
        ''' so the rate is 0 PCU-hours per hour.
        ''' </summary>
        Private _zeroDelayRate As PcuDelayRate = New PcuDelayRate(New PcuTotalDelay(0, Kind.Hours), Kind.Hours)
        ''' <summary>
        ''' Serves both RandomStops and UniformStops, so adding them gives zero stops too.
        ''' </summary>
        Private _zeroStops As DelayResult = New DelayResult(0, Kind.Hours)
        Private _zeroSpeed As Speed = New Speed(0, SpeedUnit.KilometresPerHour)

        ''' <summary>
        ''' Returns Nothing, so callers must check before reading link data.
        ''' </summary>
        Public ReadOnly Property InputData As CtmLink Implements IStoplineDetailedResults.InputData
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Actual and effective green return the same zero duration, so subtracting one from the
        ''' other also gives 0.
        ''' </summary>
        Public ReadOnly Property AmountOfActualGreen As Duration Implements IStoplineDetailedResults.AmountOfActualGreen
            Get
                Return _zeroDuration
            End Get
        End Property

        Public ReadOnly Property AmountOfEffectiveGreen As Duration Implements IStoplineDetailedResults.AmountOfEffectiveGreen
            Get
                Return _zeroDuration
            End Get
        End Property

        ''' <summary>
        ''' Go flow, saturation flow, capacity and total entry flow all read _zeroFlow, so a
        ''' flow-over-capacity ratio taken from them would be 0 over 0. DegreeOfSaturation therefore
        ''' returns 0 directly rather than computing it.
        ''' </summary>
        Public ReadOnly Property AverageGoFlowWithBlocking As UnitFlowPCU Implements IStoplineDetailedResults.AverageGoFlowWithBlocking
            Get
                Return _zeroFlow
            End Get
        End Property

        Public ReadOnly Property AverageMeanMaxQueue As Occupancy Implements IStoplineDetailedResults.AverageMeanMaxQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        ''' <summary>
        ''' This delay is the zero rate from _zeroDelayRate, not a total, so multiplying it by any
        ''' segment length still gives 0.
        ''' </summary>
        Public ReadOnly Property AverageRandomPlusOversaturatedDelay As PcuDelayRate Implements IStoplineDetailedResults.AverageRandomPlusOversaturatedDelay
            Get
                Return _zeroDelayRate
            End Get
        End Property

        ''' <summary>
        ''' A plain Double 0 rather than an Occupancy. With MaxQueueStorage also zero, there is no
        ''' storage to take a share of.
        ''' </summary>
        Public ReadOnly Property AverageUtilisedStorage As Double Implements IStoplineDetailedResults.AverageUtilisedStorage
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedQueue As Occupancy Implements IStoplineDetailedResults.AverageRandomPlusOversaturatedQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property AverageSaturationFlow As UnitFlowPCU Implements IStoplineDetailedResults.AverageSaturationFlow
            Get
                Return _zeroFlow
            End Get
        End Property

        Public ReadOnly Property AverageCapacity As UnitFlowPCU Implements IStoplineDetailedResults.AverageCapacity
            Get
                Return _zeroFlow
            End Get
        End Property

        ''' <summary>
        ''' DosThreshold is also 0, so comparing 0 against 0 finds the stopline at its threshold and
        ''' not above it, which agrees with DosLimitExcess returning 0.
        ''' </summary>
        Public ReadOnly Property DegreeOfSaturation As Double Implements IStoplineDetailedResults.DegreeOfSaturation
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property DosLimitExcess As Double Implements IStoplineDetailedResults.DosLimitExcess
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property EndOfTimesegmentMeanMaxQueue As Occupancy Implements IStoplineDetailedResults.EndOfTimesegmentMeanMaxQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        ''' <summary>
        ''' Unlike the Occupancy-typed queue properties, this one does not use _zeroQueue. Its
        ''' QueueState pairs Occupancy.Zero with Fraction.Zero.
        ''' </summary>
        Public ReadOnly Property EndOfTimesegmentRandomPlusOversaturatedQueue As QueueState Implements IStoplineDetailedResults.EndOfTimesegmentRandomPlusOversaturatedQueue
            Get
                ' Builds a new zero queue state on each read.
                Return New QueueState(Occupancy.Zero, Fraction.Zero)
            End Get
        End Property

        Public ReadOnly Property InitialQueue As Occupancy Implements IStoplineDetailedResults.InitialQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        ''' <summary>
        ''' Both this excess and MaxQueueStorage are zero. For example, a zero queue set against
        ''' zero storage leaves an excess of 0, not a negative value.
        ''' </summary>
        Public ReadOnly Property MaxQueueStorageExcess As Occupancy Implements IStoplineDetailedResults.MaxQueueStorageExcess
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property MaxEndOfGreenQueue As Occupancy Implements IStoplineDetailedResults.MaxEndOfGreenQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property MaxEndOfRedQueue As Occupancy Implements IStoplineDetailedResults.MaxEndOfRedQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        ''' <summary>
        ''' The end-of-segment green and red queues match the whole-run MaxEndOfGreenQueue and
        ''' MaxEndOfRedQueue, since all of them return _zeroQueue.
        ''' </summary>
        Public ReadOnly Property EndOfTimesegmentMaxEndOfGreenQueue As Occupancy Implements IStoplineDetailedResults.EndOfTimesegmentMaxEndOfGreenQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property EndOfTimesegmentMaxEndOfRedQueue As Occupancy Implements IStoplineDetailedResults.EndOfTimesegmentMaxEndOfRedQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        ''' <summary>
        ''' Zero utilised occupancy agrees with AverageUtilisedStorage returning 0.
        ''' </summary>
        Public ReadOnly Property MaxUtilisedOccupancy As Occupancy Implements IStoplineDetailedResults.MaxUtilisedOccupancy
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property QueueLimitExcess As Occupancy Implements IStoplineDetailedResults.QueueLimitExcess
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property TotalEntryFlow As UnitFlowPCU Implements IStoplineDetailedResults.TotalEntryFlow
            Get
                Return _zeroFlow
            End Get
        End Property

        ''' <summary>
        ''' Zero starvation green and zero blocking green are in line with EstimatedBlocking
        ''' returning False.
        ''' </summary>
        Public ReadOnly Property StarvationGreen As Duration Implements IStoplineDetailedResults.StarvationGreen
            Get
                Return _zeroDuration
            End Get
        End Property

        Public ReadOnly Property BlockingGreen As Duration Implements IStoplineDetailedResults.BlockingGreen
            Get
                Return _zeroDuration
            End Get
        End Property

        ''' <summary>
        ''' Random and uniform stops come from the same field, so their total is zero.
        ''' </summary>
        Public ReadOnly Property RandomStops As DelayResult Implements IStoplineDetailedResults.RandomStops
            Get
                Return _zeroStops
            End Get
        End Property

        Public ReadOnly Property UniformStops As DelayResult Implements IStoplineDetailedResults.UniformStops
            Get
                Return _zeroStops
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing rather than an empty array, so callers that index timesteps must check
        ''' first.
        ''' </summary>
        Public ReadOnly Property Timesteps As StoplineTimestepBase() Implements IStoplineDetailedResults.Timesteps
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DosThreshold As Double Implements IStoplineDetailedResults.DosThreshold
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property MaxQueueStorage As Occupancy Implements IStoplineDetailedResults.MaxQueueStorage
            Get
                Return _zeroQueue
            End Get
        End Property

        ''' <summary>
        ''' The reserve is reported as 0, not as a positive margin, even though DegreeOfSaturation
        ''' is also 0.
        ''' </summary>
        Public ReadOnly Property PracticalReserveCapacity As Double Implements IStoplineDetailedResults.PracticalReserveCapacity
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Reports not warmed up, with a warm-up error of 0.
        ''' </summary>
        Public ReadOnly Property WarmedUp As Boolean Implements IStoplineDetailedResults.WarmedUp
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Pairs with WarmedUp returning False. This 0 is a fixed value, not the result of any
        ''' warm-up check.
        ''' </summary>
        Public ReadOnly Property WarmedUpError As Double Implements IStoplineDetailedResults.WarmedUpError
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property EstimatedBlocking As Boolean Implements IStoplineDetailedResults.EstimatedBlocking
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Fixed at 0, since no flow data is held from which an error could be measured.
        ''' </summary>
        Public ReadOnly Property FlowMeanModulusOfError As Double Implements IStoplineDetailedResults.FlowMeanModulusOfError
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Does nothing, so all values stay zero after a run.
        ''' </summary>
        Public Sub SetResults(ByVal network As NetworkSimulator, ByVal finalRun As Boolean) Implements IStoplineDetailedResults.SetResults
        End Sub

        ''' <summary>
        ''' No field holds a resource, so there is nothing to release, and calling it more than once
        ''' has no effect.
        ''' </summary>
        Public Sub Dispose() Implements IStoplineDetailedResults.Dispose
        End Sub

        ''' <summary>
        ''' Returns False for every timestep, so the stopline never shows a green phase.
        ''' </summary>
        Public Function IsGreenPhase(ByVal timestep As Integer) As Boolean Implements IStoplineDetailedResults.IsGreenPhase
            ' No range check is made because no timesteps are held, so a negative or out-of-range
            ' index also returns False.
            Return False
        End Function

        ''' <summary>
        ''' Stays 0 whatever time segment is passed to SetTimesegment.
        ''' </summary>
        Public ReadOnly Property TxC As Integer Implements IStoplineDetailedResults.TxC
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' A TxC of 0 always comes with TxCValid False.
        ''' </summary>
        Public ReadOnly Property TxCValid As Boolean Implements IStoplineDetailedResults.TxCValid
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Results do not depend on the time segment, so nothing is stored.
        ''' </summary>
        Public Sub SetTimesegment(ByVal timeSegment As Integer) Implements IStoplineDetailedResults.SetTimesegment
        End Sub

        ''' <summary>
        ''' Holds no timesteps, so there is nothing to rotate.
        ''' </summary>
        Public Sub offset(ByVal amount As Integer) Implements IStoplineDetailedResults.offset
        End Sub

    End Class
End Namespace
