' Builds a lane-by-lane simulation from a TRANSYT data file, runs it through a shared
' SimulationRunner and writes its per-stream results back into the file's result objects. Run
' creates the simulation and starts it either in the background or blocking on a worker. Results
' come back through the ResultsRecieved event, where ProcessSimulationResults runs before
' ResultsCalculator.Calculate. CreateSignalsController depends on _laneMap and _crossingMap
' already holding every signalled lane and crossing, because each lookup uses the dictionary
' indexer and throws on a missing key. FillTimesegmentResults turns one stream's rolling figures
' into cost-of-stops and cost-of-delay totals and a performance index.
Imports App.Managers
Imports App.Results
Imports App.Traffic.Analysis
Imports App.Utilities
Imports Control
Imports Cpdm.Units
Imports DelayMetrics
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Vehicles
Imports MeasureModel
Imports ProgressReporting
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace TRANSYT.ModelController.LaneSimulation
Partial Public Class ModelRunnerQSIM

    ''' <summary>
    ''' Every later step reads network, options and time-segment settings from the data file stored
    ''' here.
    ''' </summary>
    Public Sub New(datafileIn As DataFileTransyt)

        _dataFileTransyt = datafileIn

    End Sub

    ''' <summary>
    ''' Shares the stream's maximum queue storage evenly across its lanes; CInt rounds half to even,
    ''' so 25 over 2 lanes gives 12.5 and then 12.
    ''' </summary>
    Private Function GetQueueStoragePerLane(trafficStreamQuestions As TRANSYTDataModel.TRANSYTData.TrafficStream) As Integer

        Dim intSemiFlowsCalcd As Integer = CInt(trafficStreamQuestions.Modelling.MaxQueueStorage.Value.value / trafficStreamQuestions.Lanes.Lanes.Count)

        ' A result of zero falls back to stream length over PCU length, e.g. 60 m / 5.75 m =
        ' 10.43, which becomes 10; this fallback is not divided by the lane count.
        If intSemiFlowsCalcd = 0 Then
            intSemiFlowsCalcd = CInt(trafficStreamQuestions.Length.Value.metre / _dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.PCULength.Value.metre)
        End If

        GetQueueStoragePerLane = intSemiFlowsCalcd
    End Function

    ''' <summary>
    ''' Turns one controller stream into a ring of SignalStages whose items are the lanes and
    ''' crossings whose phase runs in that stage. It also builds the phase lag table and points
    ''' every stage and signal approach back at the new controller. It returns Nothing when no stage
    ''' contains any lane or crossing.
    ''' </summary>
    Private Function CreateSignalsController(dataFile As DataFileTransyt, controllerStream As ControllerStream) As SignalsController

        Dim intDefaultCycleTime As Integer

        intDefaultCycleTime = controllerStream.CycleTime.Value

        Dim events As New List(Of SignalStage)

        ' Sorting by Index fixes both the stage ring order and which stage supplies the
        ' controller's start time further down.
        Dim listResultantStages As List(Of ResultantStage) = (From mn In controllerStream.Stages.Stages Select mn).OrderBy(Function(x) x.Index.Value).ToList()

        Dim lanesWithSignals As New List(Of TrafficStreamLanesLane)

        Dim pedestrianCrossingsWithSignals As New List(Of PedestrianCrossing)

        ' Only lanes of signal-controlled streams assigned to this controller stream are
        ' collected, and every lane of such a stream is included.
        For Each arm In dataFile.TransytData.Network.Arms.Arms

            For Each trafficStream In arm.TrafficStreams.TrafficStreams
                If trafficStream.IsSignalControlled.IsTrue Then

                    If trafficStream.Signals.ControllerStream.Value = controllerStream.UniqueID.Value Then
                        For Each lane In trafficStream.Lanes.Lanes

                            lanesWithSignals.Add(lane)

                        Next
                    End If
                End If
            Next
        Next

        ' Crossings are matched on controller stream ID alone; no signal-controlled flag is
        ' checked for them.
        For Each pedCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings

            If pedCrossing.Signals.ControllerStream.Value = controllerStream.UniqueID.Value Then

                pedestrianCrossingsWithSignals.Add(pedCrossing)
            End If
        Next

        Dim aTRLibraryStage As LibraryStage

        Dim aStage As SignalStage

        ' Set once any stage ends up with at least one lane or crossing; if it stays False, no
        ' controller is built.
        Dim blnAStageRuns As Boolean = False

        For Each resultantStage In listResultantStages

            aTRLibraryStage = (From mn In controllerStream.StageLibrary.LibraryStages Where mn.UniqueID.Value = resultantStage.LibraryStageID.Value).FirstOrDefault()

            If aTRLibraryStage IsNot Nothing Then

                aStage = New SignalStage()

                aStage.Name = resultantStage.LibraryStageID.Value
                aStage.Index = resultantStage.Index.Value.ToString

                ' The probability is given as a percentage and stored as a fraction, so 75 becomes
                ' 0.75.
                aStage.Period = aTRLibraryStage.RunEveryNCycles.Value

                aStage.Probability = aTRLibraryStage.ProbabilityOfRunning.Value / 100.0

                ' The preceding interstage is folded into the stage, so a 20 s stage after a 5 s
                ' interstage lasts 25 s.
                aStage.Duration = resultantStage.StageDuration.Value + resultantStage.TRANSYTPrecedingInterstage.Value

                Dim phaseList As New List(Of ItemWithSignals)

                ' This loop runs again for each stage, so every lane's SignalApproach is rebuilt
                ' with the same values on each pass and the last one is kept.
                For Each lanewsig In lanesWithSignals

                    Dim aLane As Lane = _laneMap(lanewsig)

                    ' The phase comes from the Signals of the object two Parent levels above the
                    ' lane, so all lanes of one stream share a phase.
                    Dim phaseID As String = lanewsig.Parent.Parent.Signals.Phase.Value

                    Dim phase = (From mn In controllerStream.Phases.Phases Where mn.UniqueID.Value = phaseID).FirstOrDefault
                    If phase IsNot Nothing Then

                        ' Displacements are the network-wide value plus the phase's relative
                        ' offset, e.g. 2 + 1 = 3 for the start and 3 + (-1) = 2 for the end.
                        Dim intControllerStartDisplacement As Integer = dataFile.TransytData.Network.NetworkOptions.SignalsOptions.StartDisplacement.Value + phase.RelativeStartDisplacement.Value
                        Dim intControllerEndDisplacement As Integer = dataFile.TransytData.Network.NetworkOptions.SignalsOptions.EndDisplacement.Value + phase.RelativeEndDisplacement.Value
                        aLane.Signals = New SignalApproach(intControllerStartDisplacement, intControllerEndDisplacement, aLane, phaseID)
                        aLane.ParentStream.IsMonitored = True

                        ' A lane joins this stage only when its phase ID appears in the stage's
                        ' comma-separated phase list.
                        If New CommaSeparatedList(resultantStage.PhasesInThisStage.Value, False).Items.Contains(phaseID) Then
                            phaseList.Add(aLane)
                        End If

                    Else
                        Throw New Exception("Can't find phase " & phaseID)
                    End If

                Next

                For Each pedCross In pedestrianCrossingsWithSignals

                    Dim aCrossing As Crossing = _crossingMap(pedCross)

                    Dim phaseID As String = pedCross.Signals.Phase.Value

                    Dim aPhase = (From mn In controllerStream.Phases.Phases Where mn.UniqueID.Value = phaseID).FirstOrDefault()

                    If aPhase IsNot Nothing Then
                        ' Crossings get zero start and end displacement, unlike lanes.
                        aCrossing.Signals = New SignalApproach(0.0, 0.0, aCrossing, phaseID)

                        If New CommaSeparatedList(resultantStage.PhasesInThisStage.Value, False).Items.Contains(phaseID) Then
                            phaseList.Add(aCrossing)
                        End If
                    Else
                        Throw New Exception("Can't find phase " & phaseID)
                    End If

                Next

                aStage.Items = phaseList

                If phaseList.Count > 0 Then
                    blnAStageRuns = True
                End If

                events.Add(aStage)

            Else
                Throw New ModelException("Can't find signals library stage " & resultantStage.LibraryStageID.Value)

            End If

        Next

        ' Returning here skips building the controller, so lanes and crossings may keep approaches
        ' that have no Controller.
        If blnAStageRuns = False Then
            Return Nothing
        End If


        ' Links each stage to the next and wraps the last back to the first; with 3 stages, 1
        ' points to events(1), 2 to events(2) and 3 to events(0).
        For arSignalLoopVar = 1 To events.Count
            events(arSignalLoopVar - 1).NextStage = events(If(arSignalLoopVar = events.Count, 0, arSignalLoopVar))
        Next


        ' Adds one PhaseLag for every green period of every phase. The stage numbers are stored as
        ' strings, the start lag goes to DelayAfter and the end lag to DelayBefore.
        Dim signalGreenTimingData As New List(Of PhaseLag)
        For Each phase In controllerStream.Phases.Phases
            For Each greenPeriod In phase.GreenPeriods.GreenPeriods
                Dim greenTimingDatum As New PhaseLag
                greenTimingDatum.PhaseName = phase.UniqueID.Value
                greenTimingDatum.FromStage = CStr(greenPeriod.TRANSYTStartingStage.Value)
                greenTimingDatum.ToStage = CStr(greenPeriod.TRANSYTEndingStage.Value)
                greenTimingDatum.DelayAfter = greenPeriod.TRANSYTStartLag.Value
                greenTimingDatum.DelayBefore = greenPeriod.TRANSYTEndLag.Value
                signalGreenTimingData.Add(greenTimingDatum)
            Next
        Next
        ' First cannot fail here, because an empty stage list leaves blnAStageRuns False and
        ' returns earlier.
        Dim aSignalsController As New SignalsController(controllerStream.UniqueID.Value, events, intDefaultCycleTime, listResultantStages.First.TRANSYTStageStart.Value, signalGreenTimingData)

        ' Stages, lane approaches and crossing approaches all need this back-reference once the
        ' controller exists.
        For Each stage In events
            stage.Controller = aSignalsController
        Next

        For Each laneSig In lanesWithSignals
            Dim lane As Lane = _laneMap(laneSig)
            If lane.Signals IsNot Nothing Then
                lane.Signals.Controller = aSignalsController
            End If
        Next
        For Each pedSig In pedestrianCrossingsWithSignals
            Dim ped As Crossing = _crossingMap(pedSig)
            If ped.Signals IsNot Nothing Then
                ped.Signals.Controller = aSignalsController
            End If
        Next

        Return aSignalsController


    End Function


    ''' <summary>
    ''' Adds the divisor until the value is non-negative, then applies Mod, so -7 with 5 goes to -2,
    ''' then 3, and returns 3.
    ''' </summary>
    Private Function PositiveModulo(intNumber As Integer, intDivideBy As Integer) As Integer

        Dim intNumberOut As Integer = intNumber
        While intNumberOut < 0
            intNumberOut = intNumberOut + intDivideBy
        End While

        PositiveModulo = intNumberOut Mod intDivideBy


    End Function

    Private _dataFileTransyt As DataFileTransyt
    ''' <summary>
    ''' WithEvents is what connects bwRunner_ResultsRecieved to this runner's ResultsRecieved event.
    ''' </summary>
    Private WithEvents _bwRunner As New Global.Transyt.Simulation.SimulationRunner

    Dim _counter As Integer

    ''' <summary>
    ''' These map data-model lanes and crossings to their simulation objects, and
    ''' CreateSignalsController reads them.
    ''' </summary>
    Dim _laneMap As New Dictionary(Of TrafficStreamLanesLane, Lane)
    Dim _crossingMap As New Dictionary(Of PedestrianCrossing, Crossing)

    ''' <summary>
    ''' After this, Run, Running and CancelRun cannot be used, because the runner is set to Nothing.
    ''' </summary>
    Public Sub Dispose()
        _dataFileTransyt = Nothing
        _bwRunner.Dispose()
        _bwRunner = Nothing

    End Sub

    ''' <summary>
    ''' Builds a ConflictDetail from one conflict and records its controlling stream in both
    ''' caller-owned collections. A traffic-stream kind becomes Closed with only FromStream, and any
    ''' other kind becomes Open with a from and a to stream.
    ''' </summary>
    Private Function CreateConflictDetail(aHighItemID As IConflict, setOfTrafficstreamsFromFacing As HashSet(Of String), dictionaryTrafficStream1ToTrafficStream2 As Dictionary(Of String, HashSet(Of String)), facingLinkID As String) As ConflictDetail

        Dim aControllingLink As New ConflictDetail

        If aHighItemID.ControllingType.Value = ControllingTypeNode.ControllingKind.TrafficStream Then

            aControllingLink.ControllingType = PathState.Closed

            aControllingLink.FromStream = aHighItemID.ControllingTrafficStream.Value

        Else
            aControllingLink.ControllingType = PathState.Open
            aControllingLink.FromStream = aHighItemID.ControllingFromTrafficStream.Value
            aControllingLink.ToStream = aHighItemID.ControllingToTrafficStream.Value

        End If

        If Not setOfTrafficstreamsFromFacing.Contains(aControllingLink.FromStream) Then
            setOfTrafficstreamsFromFacing.Add(aControllingLink.FromStream)
        End If


        ' The inner set is created the first time a controlling stream is seen, so the facing link
        ' can then be added to it.
        If Not dictionaryTrafficStream1ToTrafficStream2.ContainsKey(aControllingLink.FromStream) Then
            dictionaryTrafficStream1ToTrafficStream2.Add(aControllingLink.FromStream, New HashSet(Of String))
        End If


        If Not dictionaryTrafficStream1ToTrafficStream2(aControllingLink.FromStream).Contains(facingLinkID) Then
            dictionaryTrafficStream1ToTrafficStream2(aControllingLink.FromStream).Add(facingLinkID)
        End If

        aControllingLink.PercentOpposing = aHighItemID.PercentageOpposing.Value
        aControllingLink.SlopeCoefficient = aHighItemID.SlopeCoefficient.Value


        Return aControllingLink

    End Function

    ''' <summary>
    ''' Copies one stream's rolling time-segment figures into its results, then derives stop and
    ''' delay costs and the performance index from them. Degree of saturation, penalties and random
    ''' delay are written as zero.
    ''' </summary>
    Private Sub FillTimesegmentResults(timesegmentResult As TimesegmentResult, trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream, iltsResults As ILTSResults)

        Dim numberOfTimeSegments As Integer = _dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
        Dim timeSegmentLength As Duration = _dataFileTransyt.TimeSegmentManager.TimeSegmentLength
        Dim modelledDuration As New Duration(timeSegmentLength.minute * numberOfTimeSegments, Kind.Minutes)

        iltsResults.Advanced.MeanMaxQueueEoTS.Value = timesegmentResult.rollingQueueMeanMaxEoTS.pcu
        iltsResults.Advanced.MaxEndOfRedQueueEoTS.Value = timesegmentResult.rollingQueueEndOfRed.pcu
        iltsResults.Advanced.MaxEndOfGreenQueueEoTS.Value = timesegmentResult.rollingQueueEndOfGreen.pcu
        iltsResults.Advanced.Converged.Value = timesegmentResult.Converged
        ' The reported measure is the maximum convergence plus the stop criteria option.
        iltsResults.Advanced.ConvergenceMeasure.Value = timesegmentResult.MaxConvergence + _dataFileTransyt.TransytData.Options.LaneSimulationOptions.StopCriteria.Value
        iltsResults.StopsAndDelays.MeanDelayPerPCU.Value = timesegmentResult.rollingMeanDelayPerArrival
        iltsResults.FlowsAndSignals.CalculatedFlowOutOfLTS.Value = timesegmentResult.rollingThroughput.pcu
        iltsResults.FlowsAndSignals.CalculatedFlowEnteringLTS.Value = timesegmentResult.rollingDemandFlow.pcu
        iltsResults.FlowsAndSignals.DegreeOfSaturation.Value = 0.0
        iltsResults.StopsAndDelays.TotalStops.Value = timesegmentResult.RollingStops
        iltsResults.QueuesAndBlocking.MaxQueueStorage.Value = timesegmentResult.maxStorage
        iltsResults.QueuesAndBlocking.MeanMaxQueue.Value = timesegmentResult.rollingQueueMeanMax.pcu
        iltsResults.VehicleSummary.MeanMaxQueue.Value = timesegmentResult.rollingQueueMeanMax.pcu
        iltsResults.VehicleSummary.MeanDelayPerPCU.Value = iltsResults.StopsAndDelays.MeanDelayPerPCU.Value
        iltsResults.VehicleSummary.CalculatedFlowEnteringLTS.Value = iltsResults.FlowsAndSignals.CalculatedFlowEnteringLTS.Value

        ' Stops are scaled to an hourly rate, so 150 stops in a 0.25 h segment gives 600 per hour.
        Dim stopsPerHour As Double = timesegmentResult.RollingStops / timeSegmentLength.hour
        Dim referenceSpeed As New Speed(43.2, SpeedUnit.KilometresPerHour)
        Dim meanCruiseSpeedKph As Double = 0.0

        ' Uses the mean cruise speed over all sources, or the entry's speed when the stream has no
        ' sources.
        If trafficStream.Sources.Sources.Count > 0 Then
            For Each source In trafficStream.Sources.Sources
                meanCruiseSpeedKph += source.NormalCruiseSpeed.Value.kph
            Next
            meanCruiseSpeedKph /= trafficStream.Sources.Sources.Count
        Else
            meanCruiseSpeedKph = trafficStream.Sources.Entry.NormalCruiseSpeed.Value.kph
        End If

        Dim valueOfStops As Double = _dataFileTransyt.TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfStops.Value
        Dim stopWeighting As Double = 1.0
        If _dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkStopWeightings.IsTrue Then
            ' Weightings are percentages, so 80 scales the cost by 0.8.
            stopWeighting = trafficStream.Modelling.StopWeighting.Value / 100.0
        End If

        ' Cost grows with the square of cruise speed relative to 43.2 kph; at 43.2 kph with 600
        ' stops per hour and a value of 50, the cost is 600 × 0.5 = 300.
        Dim unweightedCostOfStops As Double = stopsPerHour / referenceSpeed.kph ^ 2.0 * (valueOfStops / 100.0) * meanCruiseSpeedKph ^ 2.0
        Dim weightedCostOfStops As Double = unweightedCostOfStops * stopWeighting
        iltsResults.VehicleSummary.WeightedCostOfStops.Value = weightedCostOfStops
        iltsResults.StopsAndDelays.WeightedCostOfStops.Value = weightedCostOfStops
        iltsResults.StopsAndDelays.UnweightedCostOfStops.Value = unweightedCostOfStops

        ' This is stops per PCU as a percentage, e.g. 600 / 800 × 100 = 75; zero throughput yields
        ' 0 rather than a division.
        If timesegmentResult.rollingThroughput.pcu.hour > 0.0 Then
            Dim meanStopsPerPcu As Double = stopsPerHour / timesegmentResult.rollingThroughput.pcu.hour * 100.0
            iltsResults.StopsAndDelays.MeanStopsPerPCU.Value = meanStopsPerPcu
        Else
            iltsResults.StopsAndDelays.MeanStopsPerPCU.Value = 0.0
        End If

        ' Divide runs first, and its result is then overridden: zero storage counts as full (100%)
        ' and storage above 999 counts as 0%.
        Dim utilisedStorage As Double = Occupancy.Divide(timesegmentResult.rollingQueueMeanMax.pcu, timesegmentResult.maxStorage)
        If timesegmentResult.maxStorage.value = 0.0 Then
            utilisedStorage = 1.0
        End If
        If timesegmentResult.maxStorage.value > 999.0 Then
            utilisedStorage = 0.0
        End If
        iltsResults.QueuesAndBlocking.UtilisedStorage.Value = utilisedStorage * 100.0

        ' Total delay comes from the mean integrated queue over the segment length, and all of it
        ' is reported as uniform delay.
        Dim totalDelay As New PcuDelayRate(timesegmentResult.RollingMeanIntegratedQueuePcu, timeSegmentLength)
        iltsResults.StopsAndDelays.TotalDelay.Value = totalDelay
        iltsResults.StopsAndDelays.UniformDelay.Value = totalDelay
        iltsResults.StopsAndDelays.RandomPlusOversatDelay.Value = New PcuDelayRate(New PcuTotalDelay(0.0, Kind.Hours), Kind.Hours)

        Dim valueOfDelay As Double = _dataFileTransyt.TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfDelay.Value
        Dim delayWeighting As Double = 1.0
        If _dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkDelayWeightings.IsTrue Then
            delayWeighting = trafficStream.Modelling.DelayWeighting.Value / 100.0
        End If

        ' Delay cost is hours of delay per hour multiplied by the monetary value of delay, and is
        ' weighted the same way as stops.
        Dim unweightedCostOfDelay As Double = totalDelay.hour.hour * valueOfDelay
        Dim weightedCostOfDelay As Double = unweightedCostOfDelay * delayWeighting
        ' Both performance indices are simply stop cost plus delay cost, one with weightings and
        ' one without.
        Dim unweightedPerformanceIndex As Double = unweightedCostOfStops + unweightedCostOfDelay
        Dim performanceIndex As Double = weightedCostOfStops + weightedCostOfDelay

        iltsResults.VehicleSummary.WeightedCostOfDelay.Value = weightedCostOfDelay
        iltsResults.VehicleSummary.PerformanceIndex.Value = performanceIndex
        iltsResults.StopsAndDelays.WeightedCostOfDelay.Value = weightedCostOfDelay
        iltsResults.StopsAndDelays.UnweightedCostOfDelay.Value = unweightedCostOfDelay
        iltsResults.Advanced.PerformanceIndex.Value = performanceIndex
        iltsResults.Advanced.UnweightedPerformanceIndex.Value = unweightedPerformanceIndex
        iltsResults.Advanced.DegreeOfSaturationPenalty.Value = 0.0
        iltsResults.Advanced.PedGapAcceptingPenalty.Value = 0.0
        iltsResults.Advanced.CostOfPenalties.Value = 0.0
        iltsResults.Advanced.PCUFactor.Value = 1.0

    End Sub

    ''' <summary>
    ''' Cancels any run of the current file's lane analysis runner before starting. A Nothing worker
    ''' runs the simulation in the background, while a given worker makes the call block and report
    ''' through it.
    ''' </summary>
    Public Sub Run(worker As IWorkerBase)
        If AppManagers.MainForm IsNot Nothing AndAlso AppManagers.MainForm.CurrentFile IsNot Nothing Then
            DirectCast(AppManagers.MainForm.CurrentFile, DataFileTransyt).LaneAnalysisRunner.CancelRun()
        End If

        Dim simulation As Global.LaneSimulation.Context.SimulationRunner = CreateSimulation()

        If worker Is Nothing Then
            _bwRunner.RunAsync(simulation)
        Else
            _bwRunner.RunBlocking(simulation, worker)
        End If
    End Sub

    Public ReadOnly Property Running As Boolean
        Get
            Return _bwRunner.Running
        End Get
    End Property

    ''' <summary>
    ''' Blocks until the runner has stopped.
    ''' </summary>
    Public Sub CancelRun()
        _bwRunner.CancelAndWait()
    End Sub

    ''' <summary>
    ''' Results are ignored after Dispose. Otherwise they are applied when everything is set or this
    ''' data file is the one open in the main form. ProcessSimulationResults must run before
    ''' ResultsCalculator.Calculate, and the refresh depends only on computeMonetaryCosts, even when
    ''' result is Nothing.
    ''' </summary>
    Private Sub bwRunner_ResultsRecieved(result As SimulationResults, everything As Boolean, computeMonetaryCosts As Boolean) Handles _bwRunner.ResultsRecieved

        If _dataFileTransyt Is Nothing Then Exit Sub

        If everything OrElse _dataFileTransyt.Equals(AppManagers.MainForm.CurrentFile) Then

            If result IsNot Nothing Then

                ProcessSimulationResults(result)
                ResultsCalculator.Calculate(_dataFileTransyt)

            End If


            If computeMonetaryCosts Then

                _dataFileTransyt.RaiseRefresh(True, _dataFileTransyt.Runner)

            End If

        End If
    End Sub


End Class
End Namespace
