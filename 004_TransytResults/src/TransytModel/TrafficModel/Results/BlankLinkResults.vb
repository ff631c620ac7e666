' Reports a link's results as zero or Nothing, apart from a performance index fixed at
' construction. The constructor stores the given value, and FinalPerformanceIndex adds it to
' AllPenalties, which is 0. Most zero measures come from fields built once per instance. A few
' properties return a library Zero value directly, and fuel results are built new on each read.
' GetFlowsByTimestep sizes its array from the network's timestep count. SetTimestep, offset and
' Dispose do nothing, so no call order is needed.
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports DelayMetrics
Imports MeasureModel
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports NetworkModel

Namespace TransytModel.TrafficModel.Results
    ''' <summary>
    ''' Results that report zero or Nothing for every measure, except FinalPerformanceIndex, which
    ''' returns the value given to the constructor.
    ''' </summary>
    Public Class BlankLinkResults
        Implements IStoplineResults

        ''' <summary>
        ''' These zero values are built once per instance and returned by the matching properties
        ''' below.
        ''' </summary>
        Private _zeroFlow As UnitFlowPCU = UnitFlowPCU.Zero
        ''' <summary>
        ''' Zero hours, returned for both cruise time and journey time per PCU.
        ''' </summary>
        Private _zeroDuration As Duration = New Duration(0, Kind.Hours)
        Private _zeroTotalDelay As PcuTotalDelay = New PcuTotalDelay(0, Kind.Hours)
        ''' <summary>
        ''' Backs AverageDelayPerVeh. It is the one zero field here with no counterpart in the other
        ''' results class.
        ''' </summary>
        Private _zeroDelayPerVeh As DelayMetrics.AverageDelayPerVeh = New DelayMetrics.AverageDelayPerVeh(0, Kind.Hours)
        ''' <summary>
        ''' Backs the random-plus-oversaturated queue measures. AverageFlowOnRed returns
        ''' Occupancy.Zero directly instead.
        ''' </summary>
        Private _zeroQueue As Occupancy = Occupancy.Zero
        ''' <summary>
        ''' Returned for both uniform and random-plus-oversaturated delay, so their total is also
        ''' zero.
        ''' </summary>
        Private _zeroDelayRate As PcuDelayRate = New PcuDelayRate(New PcuTotalDelay(0, Kind.Hours), Kind.Hours)
        ''' <summary>
        ''' Shared by AverageStops, RandomStops and UniformStops, so all three agree with
        ''' MeanStopsPerVeh being 0.
        ''' </summary>
        Private _zeroStops As DelayResult = New DelayResult(0, Kind.Hours)
        ''' <summary>
        ''' Zero kilometres per hour, returned by MeanJourneySpeed.
        ''' </summary>
        Private _zeroSpeed As Speed = New Speed(0, SpeedUnit.KilometresPerHour)
        ''' <summary>
        ''' The only constructor overwrites this, so -1 is never returned.
        ''' </summary>
        Private _performanceIndex As Double = -1

        ''' <summary>
        ''' Any Double is kept as given, including negative values. With no parameterless
        ''' constructor, every instance carries an index chosen by the caller.
        ''' </summary>
        Public Sub New(ByVal performanceIndexIn As Double)
            _performanceIndex = performanceIndexIn
        End Sub

        ''' <summary>
        ''' Returns Nothing, so callers must check before reading link data.
        ''' </summary>
        Public ReadOnly Property InputData As Approach Implements IStoplineResults.InputData
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the library's Occupancy.Zero rather than _zeroQueue, though both stand for an
        ''' empty queue.
        ''' </summary>
        Public ReadOnly Property AverageFlowOnRed As Occupancy Implements IStoplineResults.AverageFlowOnRed
            Get
                Return Occupancy.Zero
            End Get
        End Property

        Public ReadOnly Property AverageCruiseTimePerPcu As Duration Implements IStoplineResults.AverageCruiseTimePerPcu
            Get
                Return _zeroDuration
            End Get
        End Property

        Public ReadOnly Property AverageDelayPerVeh As DelayMetrics.AverageDelayPerVeh Implements IStoplineResults.AverageDelayPerVeh
            Get
                Return _zeroDelayPerVeh
            End Get
        End Property

        Public ReadOnly Property AverageEntryFlow As UnitFlowPCU Implements IStoplineResults.AverageEntryFlow
            Get
                Return _zeroFlow
            End Get
        End Property

        Public ReadOnly Property AverageOutFlow As UnitFlowPCU Implements IStoplineResults.AverageOutFlow
            Get
                Return _zeroFlow
            End Get
        End Property

        Public ReadOnly Property AverageUniformDelay As PcuDelayRate Implements IStoplineResults.AverageUniformDelay
            Get
                Return _zeroDelayRate
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedDelay As PcuDelayRate Implements IStoplineResults.AverageRandomPlusOversaturatedDelay
            Get
                Return _zeroDelayRate
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedQueue As Occupancy Implements IStoplineResults.AverageRandomPlusOversaturatedQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property AverageStops As DelayResult Implements IStoplineResults.AverageStops
            Get
                Return _zeroStops
            End Get
        End Property

        ''' <summary>
        ''' Distance and time spent are both 0, so a speed derived from them would be 0 over 0.
        ''' MeanJourneySpeed therefore returns a zero speed directly.
        ''' </summary>
        Public ReadOnly Property DistanceTravelled As Double Implements IStoplineResults.DistanceTravelled
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property EndOfTimeSegmentRandomPlusOversaturatedQueue As Occupancy Implements IStoplineResults.EndOfTimeSegmentRandomPlusOversaturatedQueue
            Get
                Return _zeroQueue
            End Get
        End Property

        Public ReadOnly Property FinalPerformanceIndex As Double Implements IStoplineResults.FinalPerformanceIndex
            Get
                ' AllPenalties is always 0, so this equals the constructor value; for example,
                ' 12.5 in gives 12.5 out.
                Return AllPenalties + _performanceIndex
            End Get
        End Property

        ''' <summary>
        ''' All eight components passed to FuelResults are 0.
        ''' </summary>
        Public ReadOnly Property Fuel As FuelResults Implements IStoplineResults.Fuel
            Get
                ' A new all-zero FuelResults is built on every read.
                Return New FuelResults(0, 0, 0, 0, 0, 0, 0, 0)
            End Get
        End Property

        Public ReadOnly Property JourneyTimePerPcu As Duration Implements IStoplineResults.JourneyTimePerPcu
            Get
                Return _zeroDuration
            End Get
        End Property

        Public ReadOnly Property MeanJourneySpeed As Speed Implements IStoplineResults.MeanJourneySpeed
            Get
                Return _zeroSpeed
            End Get
        End Property

        Public ReadOnly Property MeanStopsPerVeh As Double Implements IStoplineResults.MeanStopsPerVeh
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property RandomStops As DelayResult Implements IStoplineResults.RandomStops
            Get
                Return _zeroStops
            End Get
        End Property

        Public ReadOnly Property TimeSpent As Double Implements IStoplineResults.TimeSpent
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' All cost measures, weighted or unweighted, are 0, and none of them is added into
        ''' FinalPerformanceIndex.
        ''' </summary>
        Public ReadOnly Property UnweightedCostOfDelay As Double Implements IStoplineResults.UnweightedCostOfDelay
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property UnweightedCostOfStops As Double Implements IStoplineResults.UnweightedCostOfStops
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' For example, with a constructor value of 7, UnweightedPerformanceIndex and
        ''' WeightedPerformanceIndex still return 0 while FinalPerformanceIndex returns 7.
        ''' </summary>
        Public ReadOnly Property UnweightedPerformanceIndex As Double Implements IStoplineResults.UnweightedPerformanceIndex
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property UniformStops As DelayResult Implements IStoplineResults.UniformStops
            Get
                Return _zeroStops
            End Get
        End Property

        Public ReadOnly Property WeightedCostOfDelay As Double Implements IStoplineResults.WeightedCostOfDelay
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property WeightedCostOfStops As Double Implements IStoplineResults.WeightedCostOfStops
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property WeightedPerformanceIndex As Double Implements IStoplineResults.WeightedPerformanceIndex
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing rather than an empty array, so callers that loop over timesteps must
        ''' check first.
        ''' </summary>
        Public ReadOnly Property timesteps As LinkTimestepBase() Implements IStoplineResults.timesteps
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The queue and degree-of-saturation penalties are both 0, which matches AllPenalties.
        ''' </summary>
        Public ReadOnly Property ExcessQueuePenalty As Double Implements IStoplineResults.ExcessQueuePenalty
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property ExcessDosPenalty As Double Implements IStoplineResults.ExcessDosPenalty
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' FinalPerformanceIndex adds this value to the constructor value, so any non-zero return
        ''' here would shift that result by the same amount. It is a fixed 0, not a sum of the
        ''' separate penalty properties.
        ''' </summary>
        Public ReadOnly Property AllPenalties As Double Implements IStoplineResults.AllPenalties
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' A FlowRate zero, a different type from the UnitFlowPCU zeros used by the other flow
        ''' properties.
        ''' </summary>
        Public ReadOnly Property Flow As FlowRate Implements IStoplineResults.Flow
            Get
                Return FlowRate.Zero
            End Get
        End Property

        ''' <summary>
        ''' Fixed at 0, since no flows are held to compare.
        ''' </summary>
        Public ReadOnly Property FlowMeanModulusOfError As Double Implements IStoplineResults.FlowMeanModulusOfError
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Holds nothing to release, so this does nothing.
        ''' </summary>
        Public Sub Dispose() Implements IStoplineResults.Dispose
        End Sub

        ''' <summary>
        ''' Returns one zero flow per timestep in a new array on each call; for example, 60
        ''' timesteps give 60 zeros. Zero timesteps give an empty array, and a negative count makes
        ''' Enumerable.Range throw.
        ''' </summary>
        Public Function GetFlowsByTimestep(ByVal network As NetworkSimulator, ByVal value As Double) As UnitFlowPCU() Implements IStoplineResults.GetFlowsByTimestep
            ' Reads network.InputData.TimeSteps, so a network or InputData of Nothing throws
            ' before any array is built.
            Return Enumerable.Range(0, network.InputData.TimeSteps).Select(Function(timestep) UnitFlowPCU.Zero).ToArray()
        End Function

        ''' <summary>
        ''' A fixed 0. AllPenalties does not include it, so it never reaches FinalPerformanceIndex.
        ''' </summary>
        Public ReadOnly Property PedGapAcceptingPenalty As Double Implements IStoplineResults.PedGapAcceptingPenalty
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Each pedestrian walk-on-red flow returns UnitFlowPCU.Zero directly rather than the
        ''' _zeroFlow field, so these four do not share the instance's zero flow.
        ''' </summary>
        Public ReadOnly Property PedWalkOnRedFlowDuringAfterGreen As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringAfterGreen
            Get
                Return UnitFlowPCU.Zero
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringBeforeGreen As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringBeforeGreen
            Get
                Return UnitFlowPCU.Zero
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringGapAccepting As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringGapAccepting
            Get
                Return UnitFlowPCU.Zero
            End Get
        End Property

        Public ReadOnly Property PedWalkOnRedFlowDuringGreen As UnitFlowPCU Implements IStoplineResults.PedWalkOnRedFlowDuringGreen
            Get
                Return UnitFlowPCU.Zero
            End Get
        End Property

        ''' <summary>
        ''' Values do not vary by timestep, so there is nothing to select.
        ''' </summary>
        Public Sub SetTimestep(ByVal timestep As Integer) Implements IStoplineResults.SetTimestep
        End Sub

        ''' <summary>
        ''' Holds no timesteps, so there is nothing to rotate.
        ''' </summary>
        Public Sub offset(ByVal amount As Integer) Implements IStoplineResults.offset
        End Sub

    End Class
End Namespace
