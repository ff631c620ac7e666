' Works out a stopline's cycle results from one simulated cycle of per-timestep values. The
' constructor stores the link, the warm-up status and the timesteps. Calculate then fills the
' protected fields in one wrapping pass over the cycle and afterwards calls
' CalculateRandomPlusOversaturated and CalculateTimeToClear, which read the totals and queue it
' has just set. The properties mostly return those fields, adding the uniform and random queue
' parts when they are read, so Calculate must run before any of them is used. offset rotates the
' timestep and queue arrays together so their indices stay aligned.
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports Capacity.Delay
Imports Cpdm.Units
Imports DelayMetrics
Imports FrameworkModelUnits.Flow
Imports MeasureModel
Imports NetworkModel

Namespace App.Links

    ''' <summary>
    ''' Stopline results worked out from one simulated cycle of timestep results: capacity and
    ''' degree of saturation from the go flows, the uniform queue from the arrival and departure
    ''' profiles, and the random-plus-oversaturated part over the time segment with
    ''' QueueDelayFormulas. FlowCalculator and CtmResult supply the profiles of their own models.
    ''' </summary>
    Friend MustInherit Class StoplineResultsBase
        Implements IStoplineDetailedResults

        ''' <summary>
        ''' Queues below this many pcu count as clear.
        ''' </summary>
        Protected Const ClearQueue As Double = 0.001

        Protected _inputData As CtmLink
        ''' <summary>
        ''' Timesteps in cycle order; index i here matches index i of _uniformQueue and of the
        ''' arrays given to Calculate, and offset rotates both so that stays true.
        ''' </summary>
        Protected _timesteps As StoplineTimestepBase()
        ''' <summary>
        ''' Uniform queue in pcu per timestep, set by Calculate and read again by
        ''' CalculateTimeToClear.
        ''' </summary>
        Protected _uniformQueue As Double()
        Protected _justPi As Boolean

        ''' <summary>
        ''' Warm-up flag and error as passed to the constructor; the WarmedUp and WarmedUpError
        ''' properties return them unchanged.
        ''' </summary>
        Protected _warmedUp As Boolean
        Protected _warmedUpError As Double

        Protected _actualGreen As Duration
        Protected _effectiveGreen As Duration
        Protected _averageGoFlowWithBlocking As UnitFlowPCU
        Protected _averageSaturationFlow As UnitFlowPCU
        Protected _averageCapacity As UnitFlowPCU
        Protected _totalEntryFlow As UnitFlowPCU
        Protected _degreeOfSaturation As Double
        ''' <summary>
        ''' Mean random-plus-oversaturated queue over the time segment; the queue properties add it
        ''' to the cycle maxima of the uniform queue.
        ''' </summary>
        Protected _randomQueue As Double
        ''' <summary>
        ''' Random-plus-oversaturated queue at the end of the segment; it equals _randomQueue when
        ''' the simplified formula is used.
        ''' </summary>
        Protected _endRandomQueue As Double
        ''' <summary>
        ''' Cycle maxima of the uniform queue: over every step, at the last step of each green, and
        ''' at the last step of each red.
        ''' </summary>
        Protected _maxUniformQueue As Double
        Protected _endOfGreenQueue As Double
        Protected _endOfRedQueue As Double
        Protected _maxOccupancy As Occupancy
        Protected _maxQueueStorage As Occupancy
        Protected _uniformStops As Double
        Protected _randomStops As Double
        ''' <summary>
        ''' Green lost to starvation and to blocking, as a sum of fractional steps multiplied by the
        ''' step length.
        ''' </summary>
        Protected _starvationGreen As Duration
        Protected _blockingGreen As Duration
        Protected _flowMeanModulusOfError As Double
        ''' <summary>
        ''' Time to clear in whole seconds, and whether that figure holds for this stopline.
        ''' </summary>
        Protected _txC As Integer
        Protected _txCValid As Boolean

        ''' <summary>
        ''' Copies the ArrayList into a typed array; DirectCast throws InvalidCastException for any
        ''' element that is not a StoplineTimestepBase. An empty list gives a zero-length array.
        ''' </summary>
        Protected Sub New(ByVal inputDataIn As CtmLink, ByVal warmedUpIn As Boolean, ByVal warmedUpErrorIn As Double, ByVal timestepsIn As ArrayList, ByVal justPiIn As Boolean)
            _inputData = inputDataIn
            _warmedUp = warmedUpIn
            _warmedUpError = warmedUpErrorIn
            _justPi = justPiIn
            _timesteps = New StoplineTimestepBase(timestepsIn.Count - 1) {}
            For index As Integer = 0 To timestepsIn.Count - 1
                _timesteps(index) = DirectCast(timestepsIn(index), StoplineTimestepBase)
            Next
        End Sub

        ''' <summary>
        ''' Timestep length, cycle length, time segment length and DOS threshold all come from the
        ''' network reached through the link.
        ''' </summary>
        Protected ReadOnly Property Network As SignalizedNetwork
            Get
                Return _inputData._network
            End Get
        End Property

        ''' <summary>
        ''' Works out every measure. uniformQueue, arrivals (pcu per hour) and heldPcu hold one
        ''' value per timestep. A demand (pcu per hour) given by the model replaces the mean entry
        ''' flow as the flow through the stopline.
        ''' </summary>
        Protected Sub Calculate(ByVal uniformQueue As Double(), ByVal arrivals As Double(), ByVal heldPcu As Double(), Optional ByVal demand As Double = -1.0)
            Dim count As Integer = _timesteps.Length
            Dim stepLength As Duration = Network.TimestepLength
            Dim cycle As Duration = Network.CycleLength
            _uniformQueue = uniformQueue

            Dim actualSteps As Integer = 0
            Dim effectiveSteps As Integer = 0
            Dim capacity As Double = 0.0
            Dim goWithBlocking As Double = 0.0
            Dim saturation As Double = 0.0
            Dim saturationSteps As Integer = 0
            Dim entry As Double = 0.0
            Dim out As Double = 0.0
            Dim stopped As Double = 0.0
            Dim starvation As Double = 0.0
            Dim blocking As Double = 0.0
            _maxUniformQueue = 0.0
            _endOfGreenQueue = 0.0
            _endOfRedQueue = 0.0
            _maxOccupancy = Occupancy.Zero

            ' The cycle wraps: step 0 takes its previous queue from the last step, and the last
            ' step treats step 0 as its next, so greens and reds that span the cycle boundary are
            ' still found.
            For index As Integer = 0 To count - 1
                Dim timestep As StoplineTimestepBase = _timesteps(index)
                Dim nextTimestep As StoplineTimestepBase = _timesteps((index + 1) Mod count)
                Dim previousQueue As Double = uniformQueue((index - 1 + count) Mod count)
                ' Actual green counts SignalActual steps, while everything else below uses
                ' SignalEffective.
                If timestep.SignalActual Then actualSteps += 1
                ' These are sums of hourly rates; dividing by count after the loop turns them into
                ' means over the whole cycle, red included.
                capacity += timestep.GoFlowWithoutBlocking.hour
                goWithBlocking += timestep.GoFlowWithBlocking.hour
                entry += timestep.EntryFlow.hour
                out += timestep.OutFlow.hour
                _maxUniformQueue = Math.Max(_maxUniformQueue, uniformQueue(index))
                _maxOccupancy = Occupancy.Max(_maxOccupancy, New Occupancy(heldPcu(index)))

                ' Arrivals meet a queue, or a red signal, and stop.
                If previousQueue > ClearQueue Or Not timestep.SignalEffective Then
                    ' A rate times the step length in hours gives pcu: 720 pcu/h arriving over a 5
                    ' s step is 720 × 5 / 3600 = 1 pcu stopped. Or evaluates both conditions.
                    stopped += arrivals(index) * stepLength.hour
                End If

                If timestep.SignalEffective Then
                    effectiveSteps += 1
                    ' Saturation flow is averaged only over green steps with positive capacity.
                    ' Blocking loss example: 1800 without blocking and 1200 with it adds 1 −
                    ' 1200/1800 ≈ 0.33 of a step.
                    If timestep.GoFlowWithoutBlocking.hour > 0.0 Then
                        saturation += timestep.GoFlowWithoutBlocking.hour
                        saturationSteps += 1
                        ' Green lost to blocking back: the share of the go flow that blocking
                        ' took away.
                        blocking += Math.Max(0.0, 1.0 - timestep.GoFlowWithBlocking.hour / timestep.GoFlowWithoutBlocking.hour)
                    End If
                    ' Green lost to starvation: no queue, and less leaving than could.
                    If uniformQueue(index) <= ClearQueue And timestep.GoFlowWithBlocking.hour > 0.0 Then
                        ' Example: the queue is clear, go flow with blocking is 1800 and out-flow
                        ' is 900, so half a step of green is lost to starvation.
                        starvation += Math.Max(0.0, 1.0 - timestep.OutFlow.hour / timestep.GoFlowWithBlocking.hour)
                    End If
                    ' The last effective step before a non-effective one is the end of green;
                    ' across several greens in a cycle, the largest queue found there is kept.
                    If Not nextTimestep.SignalEffective Then
                        _endOfGreenQueue = Math.Max(_endOfGreenQueue, uniformQueue(index))
                    End If
                ElseIf nextTimestep.SignalEffective Then
                    ' A red step followed by an effective step is the end of red.
                    _endOfRedQueue = Math.Max(_endOfRedQueue, uniformQueue(index))
                End If
            Next

            _actualGreen = Duration.Multiply(stepLength, actualSteps)
            _effectiveGreen = Duration.Multiply(stepLength, effectiveSteps)
            ' Starvation and blocking are fractional step counts, so these durations need not be
            ' whole multiples of the step length.
            _starvationGreen = Duration.Multiply(stepLength, starvation)
            _blockingGreen = Duration.Multiply(stepLength, blocking)
            ' Capacity is averaged over every step, so an 1800 pcu/h go flow for half of the cycle
            ' gives 900.
            _averageCapacity = New UnitFlowPCU(capacity / count, Kind.Hours)
            _averageGoFlowWithBlocking = New UnitFlowPCU(goWithBlocking / count, Kind.Hours)
            _totalEntryFlow = New UnitFlowPCU(entry / count, Kind.Hours)
            ' The default of −1 means no demand was given; a demand of 0 still replaces the mean
            ' entry flow.
            If demand >= 0.0 Then _totalEntryFlow = New UnitFlowPCU(demand, Kind.Hours)
            If saturationSteps > 0 Then
                _averageSaturationFlow = New UnitFlowPCU(saturation / saturationSteps, Kind.Hours)
            Else
                ' With no green step that had capacity, the link's input saturation flow is
                ' reported instead.
                _averageSaturationFlow = _inputData._saturationFlow
            End If

            ' Order matters. The division runs first; zero capacity then gives 999999, and zero
            ' flow finally gives 0 even when capacity is also zero. Example: 600 / 900 ≈ 0.667.
            _degreeOfSaturation = _totalEntryFlow.hour / _averageCapacity.hour
            If _averageCapacity.hour = 0.0 Then _degreeOfSaturation = 999999.0
            If _totalEntryFlow.hour = 0.0 Then _degreeOfSaturation = 0.0

            ' Percentage difference between the flow entering and the flow leaving over the cycle.
            If entry > 0.0 Then
                ' Sums are used rather than means, and the ratio is the same: in-flows summing to
                ' 1000 and out-flows summing to 950 give 5.
                _flowMeanModulusOfError = Math.Abs(entry - out) / entry * 100.0
            Else
                _flowMeanModulusOfError = 0.0
            End If

            ' Needs _totalEntryFlow and _averageCapacity from above, and sets _randomQueue, which
            ' the random stops below depend on.
            CalculateRandomPlusOversaturated()

            ' Uniform stops per cycle turned into stops per hour.
            _uniformStops = stopped / cycle.hour
            ' Number of cycles in the time segment, for example 3600 s / 90 s = 40. CInt rounds a
            ' fractional result to the nearest integer.
            Dim cycles As Integer = CInt(Duration.Divide(Network.timeSegmentLength, cycle))
            ' The random queue is converted with the link's PCU factor so that the stop calculator
            ' receives vehicles.
            Dim randomQueue As New QueueState(New Occupancy(_randomQueue), _inputData.PcuFactor)
            _randomStops = GapAnalysis.RandomStopCalculator.CalculateRandomStops(Network, cycles, False, New Cpdm.Units.FlowRate(_totalEntryFlow, _inputData.PcuFactor), randomQueue.veh).hour

            ' Storage comes from the link capacity. The storage-based properties treat zero or
            ' less as no storage limit.
            _maxQueueStorage = _inputData._linkCapacity
            ' Runs last because it reads _uniformQueue and the timesteps' signal states.
            CalculateTimeToClear()
        End Sub

        ''' <summary>
        ''' Random-plus-oversaturated queue over the time segment: the classic formula when the
        ''' network uses it, otherwise the time-dependent form from the initial queue with the
        ''' stopline's random parameter.
        ''' </summary>
        Private Sub CalculateRandomPlusOversaturated()
            Dim period As Duration = Network.timeSegmentLength
            ' The pcu-per-hour values are passed on as vehicle flow rates with the same number.
            Dim demand As New Cpdm.Units.VehicleFlowRate(_totalEntryFlow.hour, Kind.Hours)
            Dim supply As New Cpdm.Units.VehicleFlowRate(_averageCapacity.hour, Kind.Hours)
            If Network.UseSimplifiedRandomPlusOversat Then
                _randomQueue = QueueDelayFormulas.ComputeRandomPlusOversatQuantity(QueueDelayFormulas.DelayDistribution.Stochastic, period, demand, supply).value
                ' The simplified formula gives one quantity, used both as the mean and as the
                ' end-of-segment queue.
                _endRandomQueue = _randomQueue
            Else
                ' The initial queue is passed as a Fraction built from its pcu value. The mean and
                ' end values then come from two separate formulas with the same inputs.
                Dim initialQueue As New Fraction(_inputData._initialQueue.value)
                _randomQueue = QueueDelayFormulas.ComputeRandomDelay(_inputData._lr909RandomParameterC, supply, demand, period, initialQueue).hour.hour
                _endRandomQueue = QueueDelayFormulas.ComputeRandomQueue(_inputData._lr909RandomParameterC, supply, demand, period, initialQueue).value
            End If
        End Sub

        ''' <summary>
        ''' Seconds from the start of effective green until the uniform queue clears, the longest
        ''' over the cycle. Valid only for signal-controlled stoplines whose queue clears in every
        ''' green.
        ''' </summary>
        Private Sub CalculateTimeToClear()
            Dim count As Integer = _timesteps.Length
            _txC = 0
            ' Starts from whether the stopline is signal-controlled. Any green that does not
            ' clear, or a cycle with no green start, turns it false.
            _txCValid = _inputData._isSignalControlled
            Dim greenStarts As Integer = 0
            For index As Integer = 0 To count - 1
                ' A green start is an effective step whose previous step, wrapping from 0 to the
                ' last step, is not effective.
                If _timesteps(index).SignalEffective And Not _timesteps((index - 1 + count) Mod count).SignalEffective Then
                    greenStarts += 1
                    Dim elapsed As Integer = 0
                    Dim cleared As Boolean = False
                    ' Walks forward until the queue is clear or green ends. elapsed < count keeps
                    ' the walk within one cycle.
                    Do While elapsed < count AndAlso _timesteps((index + elapsed) Mod count).SignalEffective
                        If _uniformQueue((index + elapsed) Mod count) <= ClearQueue Then
                            cleared = True
                            Exit Do
                        End If
                        elapsed += 1
                    Loop
                    If Not cleared Then _txCValid = False
                    ' Clearing at the fifth step of green (elapsed 4) with a 5 s step gives 20 s.
                    ' A green that never clears still adds its full length to the maximum.
                    _txC = Math.Max(_txC, CInt(elapsed * Network.TimestepLength.second))
                End If
            Next
            If greenStarts = 0 Then _txCValid = False
        End Sub

        ''' <summary>
        ''' Builds the uniform queue at the stopline from arrival and departure profiles (pcu per
        ''' hour). Two cycles are run from empty, so the second starts from what the first left.
        ''' </summary>
        Friend Shared Function ComputeUniformQueue(ByVal arrivals As Double(), ByVal departures As Double(), ByVal stepLength As Duration) As Double()
            ' departures is indexed by the same positions, so it must be at least as long as
            ' arrivals.
            Dim count As Integer = arrivals.Length
            Dim queue(count - 1) As Double
            Dim current As Double = 0.0
            ' The first pass ends with whatever queue the cycle leaves behind, and the second pass
            ' starts from it; only the second pass's values are kept. Example: 900 pcu/h arriving
            ' and 0 leaving over a 10 s step adds 2.5 pcu.
            For pass As Integer = 0 To 1
                For index As Integer = 0 To count - 1
                    ' Clamping at zero keeps departures from building up a negative queue.
                    current = Math.Max(0.0, current + (arrivals(index) - departures(index)) * stepLength.hour)
                    queue(index) = current
                Next
            Next
            Return queue
        End Function

        ''' <summary>
        ''' Queue windows for animation and plots: on red the whole queue stands; on green the
        ''' front that has moved off grows by the departures until it reaches the back, when the
        ''' queue has cleared.
        ''' </summary>
        Friend Shared Function BuildQueueWindows(ByVal uniformQueue As Double(), ByVal departures As Double(), ByVal green As Boolean(), ByVal stepLength As Duration) As QueueWindow()
            Dim count As Integer = uniformQueue.Length
            Dim windows(count - 1) As QueueWindow
            ' Pcu that have moved off the front since green began. It resets on red and whenever
            ' the queue clears.
            Dim moving As Double = 0.0
            ' Two passes for the same reason as in ComputeUniformQueue: a green that runs across
            ' the cycle boundary keeps the count it had built up.
            For pass As Integer = 0 To 1
                For index As Integer = 0 To count - 1
                    If Not green(index) Then
                        moving = 0.0
                        windows(index) = New QueueWindow(Occupancy.Zero, New Occupancy(uniformQueue(index)), False)
                    ElseIf uniformQueue(index) <= ClearQueue Then
                        moving = 0.0
                        windows(index) = New QueueWindow(Occupancy.Zero, Occupancy.Zero, True)
                    Else
                        ' Example: 1800 pcu/h over a 2 s step moves 1 pcu, so a queue of 4 gives a
                        ' window from 1 to 5.
                        moving += departures(index) * stepLength.hour
                        windows(index) = New QueueWindow(New Occupancy(moving), New Occupancy(moving + uniformQueue(index)), False)
                    End If
                Next
            Next
            Return windows
        End Function

        ''' <summary>
        ''' Rotates left by amount, as CtmLink.RotateTimesteps does.
        ''' </summary>
        Friend Shared Function Rotate(Of T)(ByVal values As T(), ByVal amount As Integer) As T()
            If values Is Nothing OrElse values.Length = 0 Then Return values
            Dim count As Integer = values.Length
            ' Normalises negative or large amounts: −1 with 10 values gives 9, which moves element
            ' 9 to the front, the same as rotating right by 1.
            Dim shift As Integer = ((amount Mod count) + count) Mod count
            ' Builds a new array and leaves the input unchanged.
            Return values.Skip(shift).Concat(values.Take(shift)).ToArray()
        End Function

        Public ReadOnly Property InputData As CtmLink Implements IStoplineDetailedResults.InputData
            Get
                Return _inputData
            End Get
        End Property

        Public ReadOnly Property AmountOfActualGreen As Duration Implements IStoplineDetailedResults.AmountOfActualGreen
            Get
                Return _actualGreen
            End Get
        End Property

        Public ReadOnly Property AmountOfEffectiveGreen As Duration Implements IStoplineDetailedResults.AmountOfEffectiveGreen
            Get
                Return _effectiveGreen
            End Get
        End Property

        Public ReadOnly Property AverageGoFlowWithBlocking As UnitFlowPCU Implements IStoplineDetailedResults.AverageGoFlowWithBlocking
            Get
                Return _averageGoFlowWithBlocking
            End Get
        End Property

        ''' <summary>
        ''' Largest uniform back of queue in the cycle plus the mean random-plus-oversaturated
        ''' queue.
        ''' </summary>
        Public ReadOnly Property AverageMeanMaxQueue As Occupancy Implements IStoplineDetailedResults.AverageMeanMaxQueue
            Get
                ' Adds the cycle's largest uniform queue to the mean random queue; the
                ' end-of-segment form below uses the end random queue instead.
                Return New Occupancy(_maxUniformQueue + _randomQueue)
            End Get
        End Property

        Public ReadOnly Property AverageUtilisedStorage As Double Implements IStoplineDetailedResults.AverageUtilisedStorage
            Get
                ' Storage of zero or less gives 0 rather than a division.
                If _maxQueueStorage.value <= 0.0 Then Return 0.0
                Return AverageMeanMaxQueue.value / _maxQueueStorage.value
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedDelay As PcuDelayRate Implements IStoplineDetailedResults.AverageRandomPlusOversaturatedDelay
            Get
                ' Wraps _randomQueue as a total delay in hours taken over an hour.
                Return New PcuDelayRate(New PcuTotalDelay(_randomQueue, Kind.Hours), Kind.Hours)
            End Get
        End Property

        Public ReadOnly Property AverageRandomPlusOversaturatedQueue As Occupancy Implements IStoplineDetailedResults.AverageRandomPlusOversaturatedQueue
            Get
                Return New Occupancy(_randomQueue)
            End Get
        End Property

        Public ReadOnly Property AverageSaturationFlow As UnitFlowPCU Implements IStoplineDetailedResults.AverageSaturationFlow
            Get
                Return _averageSaturationFlow
            End Get
        End Property

        Public ReadOnly Property AverageCapacity As UnitFlowPCU Implements IStoplineDetailedResults.AverageCapacity
            Get
                Return _averageCapacity
            End Get
        End Property

        Public ReadOnly Property DegreeOfSaturation As Double Implements IStoplineDetailedResults.DegreeOfSaturation
            Get
                Return _degreeOfSaturation
            End Get
        End Property

        ''' <summary>
        ''' Percentage points over the stopline's degree of saturation limit, when it has one.
        ''' </summary>
        Public ReadOnly Property DosLimitExcess As Double Implements IStoplineDetailedResults.DosLimitExcess
            Get
                If Not _inputData._dosLimitPresent Then Return 0.0
                ' The degree of saturation is a ratio and the limit is a percentage: 0.95 against
                ' a limit of 90 gives 5.
                Return Math.Max(0.0, _degreeOfSaturation * 100.0 - _inputData._dosLimit)
            End Get
        End Property

        Public ReadOnly Property EndOfTimesegmentMeanMaxQueue As Occupancy Implements IStoplineDetailedResults.EndOfTimesegmentMeanMaxQueue
            Get
                Return New Occupancy(_maxUniformQueue + _endRandomQueue)
            End Get
        End Property

        Public ReadOnly Property EndOfTimesegmentRandomPlusOversaturatedQueue As QueueState Implements IStoplineDetailedResults.EndOfTimesegmentRandomPlusOversaturatedQueue
            Get
                Return New QueueState(New Occupancy(_endRandomQueue), _inputData.PcuFactor)
            End Get
        End Property

        Public ReadOnly Property InitialQueue As Occupancy Implements IStoplineDetailedResults.InitialQueue
            Get
                Return _inputData._initialQueue
            End Get
        End Property

        Public ReadOnly Property MaxQueueStorageExcess As Occupancy Implements IStoplineDetailedResults.MaxQueueStorageExcess
            Get
                ' No storage (zero or less) reports no excess; otherwise the excess is the mean
                ' max queue minus storage, floored at zero.
                If _maxQueueStorage.value <= 0.0 Then Return Occupancy.Zero
                Return Occupancy.Max(Occupancy.Zero, Occupancy.Subtract(AverageMeanMaxQueue, _maxQueueStorage))
            End Get
        End Property

        Public ReadOnly Property MaxEndOfGreenQueue As Occupancy Implements IStoplineDetailedResults.MaxEndOfGreenQueue
            Get
                ' The end-of-green and end-of-red pairs add the mean random queue here and the
                ' end-of-segment random queue further down.
                Return New Occupancy(_endOfGreenQueue + _randomQueue)
            End Get
        End Property

        Public ReadOnly Property MaxEndOfRedQueue As Occupancy Implements IStoplineDetailedResults.MaxEndOfRedQueue
            Get
                Return New Occupancy(_endOfRedQueue + _randomQueue)
            End Get
        End Property

        Public ReadOnly Property EndOfTimesegmentMaxEndOfGreenQueue As Occupancy Implements IStoplineDetailedResults.EndOfTimesegmentMaxEndOfGreenQueue
            Get
                Return New Occupancy(_endOfGreenQueue + _endRandomQueue)
            End Get
        End Property

        Public ReadOnly Property EndOfTimesegmentMaxEndOfRedQueue As Occupancy Implements IStoplineDetailedResults.EndOfTimesegmentMaxEndOfRedQueue
            Get
                Return New Occupancy(_endOfRedQueue + _endRandomQueue)
            End Get
        End Property

        Public ReadOnly Property MaxUtilisedOccupancy As Occupancy Implements IStoplineDetailedResults.MaxUtilisedOccupancy
            Get
                Return _maxOccupancy
            End Get
        End Property

        ''' <summary>
        ''' Mean max queue over the stopline's queue limit, when it has one.
        ''' </summary>
        Public ReadOnly Property QueueLimitExcess As Occupancy Implements IStoplineDetailedResults.QueueLimitExcess
            Get
                If Not _inputData._queueLimitPresent Then Return Occupancy.Zero
                ' Same floored subtraction as MaxQueueStorageExcess, but against the link's queue
                ' limit.
                Return Occupancy.Max(Occupancy.Zero, Occupancy.Subtract(AverageMeanMaxQueue, _inputData._queueLimit))
            End Get
        End Property

        Public ReadOnly Property TotalEntryFlow As UnitFlowPCU Implements IStoplineDetailedResults.TotalEntryFlow
            Get
                Return _totalEntryFlow
            End Get
        End Property

        Public ReadOnly Property RandomStops As DelayResult Implements IStoplineDetailedResults.RandomStops
            Get
                ' Both stop counts are per hour, as Calculate worked them out.
                Return New DelayResult(_randomStops, Kind.Hours)
            End Get
        End Property

        Public ReadOnly Property UniformStops As DelayResult Implements IStoplineDetailedResults.UniformStops
            Get
                Return New DelayResult(_uniformStops, Kind.Hours)
            End Get
        End Property

        Public ReadOnly Property StarvationGreen As Duration Implements IStoplineDetailedResults.StarvationGreen
            Get
                Return _starvationGreen
            End Get
        End Property

        Public ReadOnly Property BlockingGreen As Duration Implements IStoplineDetailedResults.BlockingGreen
            Get
                Return _blockingGreen
            End Get
        End Property

        Public ReadOnly Property DosThreshold As Double Implements IStoplineDetailedResults.DosThreshold
            Get
                Return Network.DosThreshold
            End Get
        End Property

        Public ReadOnly Property MaxQueueStorage As Occupancy Implements IStoplineDetailedResults.MaxQueueStorage
            Get
                Return _maxQueueStorage
            End Get
        End Property

        ''' <summary>
        ''' Percentage by which flow could grow before the degree of saturation reaches the
        ''' network threshold; no flow gives 999999.
        ''' </summary>
        Public ReadOnly Property PracticalReserveCapacity As Double Implements IStoplineDetailedResults.PracticalReserveCapacity
            Get
                ' The degree of saturation is passed as a percentage, to match the network
                ' threshold.
                Return FlareCalculation.FlareCalculator.GetPracticalReserveCapacity(_averageCapacity, _degreeOfSaturation * 100.0, Network.DosThreshold)
            End Get
        End Property

        Public ReadOnly Property Timesteps As StoplineTimestepBase() Implements IStoplineDetailedResults.Timesteps
            Get
                Return _timesteps
            End Get
        End Property

        Public ReadOnly Property WarmedUp As Boolean Implements IStoplineDetailedResults.WarmedUp
            Get
                Return _warmedUp
            End Get
        End Property

        Public ReadOnly Property WarmedUpError As Double Implements IStoplineDetailedResults.WarmedUpError
            Get
                Return _warmedUpError
            End Get
        End Property

        ''' <summary>
        ''' The mean max queue is more than the stopline can store, so the queue blocks back.
        ''' </summary>
        Public ReadOnly Property EstimatedBlocking As Boolean Implements IStoplineDetailedResults.EstimatedBlocking
            Get
                ' True only when storage is positive and the mean max queue goes over it.
                Return MaxQueueStorageExcess.value > 0.0
            End Get
        End Property

        Public ReadOnly Property FlowMeanModulusOfError As Double Implements IStoplineDetailedResults.FlowMeanModulusOfError
            Get
                Return _flowMeanModulusOfError
            End Get
        End Property

        Public ReadOnly Property TxC As Integer Implements IStoplineDetailedResults.TxC
            Get
                Return _txC
            End Get
        End Property

        Public ReadOnly Property TxCValid As Boolean Implements IStoplineDetailedResults.TxCValid
            Get
                Return _txCValid
            End Get
        End Property

        Public Function IsGreenPhase(ByVal timestep As Integer) As Boolean Implements IStoplineDetailedResults.IsGreenPhase
            ' The index refers to the current, possibly rotated, order; an index outside the cycle
            ' throws IndexOutOfRangeException.
            Return _timesteps(timestep).SignalEffective
        End Function

        ''' <summary>
        ''' Every measure is worked out when the results are built, so the links built after them
        ''' can read them. This runs once every link's results are built: the cells along each
        ''' platoon dispersion link come from its upstream links' dispersed out-flows.
        ''' </summary>
        Public Sub SetResults(ByVal simulator As NetworkSimulator, ByVal warmUp As Boolean) Implements IStoplineDetailedResults.SetResults
            ' Only upstream links whose results are LinkQueueResults get cells; each grid row
            ' gives one timestep's cells, and each of those timesteps must be a LinkTimestep.
            For Each approach As Approach In _inputData.Links
                Dim linkResults As IStoplineResults = simulator.Links(approach).Results
                If TypeOf linkResults Is LinkQueueResults Then
                    Dim cells As List(Of List(Of SourceStoplineTimestep)) = GapAnalysis.FlowDistributor.BuildTimestepGrid(simulator, linkResults, warmUp)
                    For timestep As Integer = 0 To cells.Count - 1
                        DirectCast(linkResults.timesteps(timestep), LinkTimestep).SetCells(cells(timestep).ToArray())
                    Next
                End If
            Next
        End Sub

        Public Overridable Sub Dispose() Implements IStoplineDetailedResults.Dispose
            ' Because _timesteps is set to Nothing afterwards, a second call skips the loop. After
            ' Dispose, Network and the link properties fail with NullReferenceException.
            If _timesteps IsNot Nothing Then
                For Each timestep As StoplineTimestepBase In _timesteps
                    timestep.Dispose()
                Next
            End If
            _timesteps = Nothing
            _uniformQueue = Nothing
            _inputData = Nothing
        End Sub

        ''' <summary>
        ''' Results cover one time segment, so there is nothing to select.
        ''' </summary>
        Public Sub SetTimesegment(ByVal index As Integer) Implements IStoplineDetailedResults.SetTimesegment
        End Sub

        ''' <summary>
        ''' Rotation changes only the order of the per-step arrays. Cycle totals, maxima and TxC do
        ''' not depend on where the cycle starts, so they stay as they are; before Calculate,
        ''' _uniformQueue is Nothing and Rotate returns it unchanged.
        ''' </summary>
        Public Overridable Sub offset(ByVal amount As Integer) Implements IStoplineDetailedResults.offset
            _timesteps = Rotate(_timesteps, amount)
            _uniformQueue = Rotate(_uniformQueue, amount)
        End Sub

    End Class

End Namespace
