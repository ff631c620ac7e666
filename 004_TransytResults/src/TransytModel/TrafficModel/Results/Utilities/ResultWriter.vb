' Copies computed traffic-model results into the result field groups of the TRANSYT data model.
' Each writer takes per-stopline flow results (IStoplineResults) and capacity results
' (IStoplineDetailedResults) and fills the flows-and-signals, stops-and-delays,
' queues-and-blocking, fuel, journey-time, advanced and flare groups of an ILTSResults. It does
' this for one approach, for an approach plus its flare, for a whole traffic stream summed over
' its lane usages, or for one traffic kind with capacity figures zeroed. Each of these writers
' ends by calling WriteSummaries, which reads the groups just filled, so the groups must be
' written before it runs. WriteTimeSegments hands each time segment's runner to a setter chosen by
' runtime type, and WriteControllerPenalties fills a controller's penalty totals.
Imports TRANSYTDataModel.TRANSYTData
Imports FrameworkModelUnits.Flow
Imports Localisation
Imports ModelNetworks
Imports App.NetworkSimulation
Imports Aimsun.Session
Imports Vissim.Results
Imports App.Stopline.Timesteps
Imports NetworkModel
Imports FlareCalculation
Imports LevelOfService
Imports DelayMetrics
Imports Cpdm.Units
Imports MeasureModel
Imports DataTypes

Namespace TransytModel.TrafficModel.Results.Utilities

Partial Public Class ResultWriter

    ''' <summary>
    ''' Walks time segments 1 through NumberOfTimeSegments, so networkSet is indexed from 1 and must
    ''' hold an entry for every segment. Each runner is tested against all three kinds with separate
    ''' If blocks rather than ElseIf. A runner matching more than one kind is therefore passed to
    ''' more than one setter, and a runner matching none is skipped without error. The duration is
    ''' passed on only for the two session kinds.
    ''' </summary>
    Public Shared Sub WriteTimeSegments(networkSet As ModelNetworkSet, transytData As TRANSYTDATA, durationInSeconds As Double)
        For index As Integer = 1 To transytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
            Dim results As ISimulationRunner = networkSet(index)
            ' Each TypeOf test guards the DirectCast that follows it, so the cast inside each
            ' block always matches the runtime type.
            If TypeOf (results) Is INetwork Then
                SetTrafficStreamResults(DirectCast(results, INetwork), transytData, index)
            End If
            If TypeOf (results) Is TransytAimsunSession Then
                SetVehicleActuatedResults(DirectCast(results, TransytAimsunSession), transytData, index, durationInSeconds)
            End If
            If TypeOf (results) Is VissimSession Then
                SetFullyActuatedResults(DirectCast(results, VissimSession), transytData, index, durationInSeconds)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps the four penalty parts of a ControllerDelay onto the controller summary. The first
    ''' count cost becomes the intergreen penalty and the second becomes the stage constraint
    ''' penalty. Under-green and over-green penalties are added into one phase min/max figure. For
    ''' example, 10, 5, 2 and 3 give a phase figure of 5.
    ''' </summary>
    Public Shared Sub WriteControllerPenalties(summary As ControllerStreamResults, penalties As ControllerDelay)
        summary.IntergreenBrokenPenalty.Value = penalties.FirstCountCost
        summary.StageConstraintBrokenPenalty.Value = penalties.SecondCountCost
        summary.PhaseMinMaxPenalty.Value = penalties.UnderGreenPenalty + penalties.OverGreenPenalty
        ' The cost of penalties adds all four parts, so it always equals the three fields written
        ' above added together; with 10, 5, 2 and 3 it is 20.
        Dim sum As Double = penalties.FirstCountCost + penalties.SecondCountCost + penalties.UnderGreenPenalty + penalties.OverGreenPenalty
        summary.CostOfPenalties.Value = sum
    End Sub

    ''' <summary>
    ''' Fills every result group of one approach from its stopline's flow-side and capacity-side
    ''' results, then builds the summaries. Flow, delay, stop, fuel, journey and penalty figures
    ''' come from flowResults. Saturation, capacity, green time and queue figures come from
    ''' capacityResults. Some fields are copied from others written earlier in this call, so block
    ''' order matters: route journey time and the flare group read values set above them, and
    ''' WriteSummaries reads every group at the end.
    ''' </summary>
    Public Shared Sub WriteIltsResults(approach As Approach, iltsResults As ILTSResults, flowResults As IStoplineResults, capacityResults As IStoplineDetailedResults)

        ' The groups are fetched once and written through these locals; the flare block further
        ' down reads values back through the same locals.
        Dim flowAndSignalsResults = iltsResults.FlowsAndSignals
        Dim queueAndBlockingResults = iltsResults.QueuesAndBlocking
        Dim stopsAndDelaysResults = iltsResults.StopsAndDelays
        Dim journeyTimeResults = iltsResults.JourneyTimes
        Dim fuelConsumptionResults = iltsResults.FuelConsumption
        Dim advancedResults = iltsResults.Advanced
        Dim flareResults = iltsResults.Flare

        flowAndSignalsResults.FlowOnRed.Value = flowResults.AverageFlowOnRed
        flowAndSignalsResults.CalculatedFlowEnteringLTS.Value = flowResults.AverageEntryFlow
        flowAndSignalsResults.CalculatedFlowOutOfLTS.Value = flowResults.AverageOutFlow
        ' Discrepancy is Flow.pcu minus the average entry flow, so a positive value means the
        ' average entry flow fell short of Flow.pcu.
        flowAndSignalsResults.FlowDiscrepancy.Value = UnitFlowPCU.Subtract(flowResults.Flow.pcu, flowResults.AverageEntryFlow)
        ' Both hourly flows are rounded to whole numbers by CInt before comparing, so fractional
        ' differences are ignored. For example, entry 499.6 and flow 500.2 both round to 500 and
        ' raise no warning. Entry 498.4 rounds to 498 against 500 and raises it. CInt rounds
        ' halves to the even integer.
        flowAndSignalsResults.AdjustedFlowWarning.Value = CInt(flowResults.AverageEntryFlow.hour) <> CInt(flowResults.Flow.pcu.hour)
        flowAndSignalsResults.CalculatedSatFlow.Value = capacityResults.AverageSaturationFlow
        flowAndSignalsResults.CalculatedCapacity.Value = capacityResults.AverageCapacity
        ' Degree of saturation is stored as a percentage, so a ratio of 0.92 is written as 92.
        flowAndSignalsResults.DegreeOfSaturation.Value = capacityResults.DegreeOfSaturation * 100.0
        ' The threshold is compared against the same percentage. With a threshold of 90, a ratio
        ' of 0.92 gives 92 and is flagged. A ratio of exactly 0.90 gives 90 and is not flagged,
        ' because the test is strictly greater than.
        flowAndSignalsResults.DOSThresholdExceeded.Value = capacityResults.DegreeOfSaturation * 100.0 > capacityResults.DosThreshold
        flowAndSignalsResults.EffectiveGreen.Value = capacityResults.AmountOfEffectiveGreen.second
        flowAndSignalsResults.ActualGreen.Value = capacityResults.AmountOfActualGreen.second
        flowAndSignalsResults.PracticalReserveCapacity.Value = capacityResults.PracticalReserveCapacity
        flowAndSignalsResults.MeanModulusOfError.Value = flowResults.FlowMeanModulusOfError
        flowAndSignalsResults.FlowDuringAfterGreen.Value = flowResults.PedWalkOnRedFlowDuringAfterGreen
        flowAndSignalsResults.FlowDuringBeforeGreen.Value = flowResults.PedWalkOnRedFlowDuringBeforeGreen
        flowAndSignalsResults.FlowDuringGapAccepting.Value = flowResults.PedWalkOnRedFlowDuringGapAccepting
        flowAndSignalsResults.FlowDuringGreen.Value = flowResults.PedWalkOnRedFlowDuringGreen

        ' Both performance index fields are explicitly set to zero for approaches excluded from
        ' the index, so they never keep a value from an earlier write.
        If approach.IncludeInPi Then
            advancedResults.UnweightedPerformanceIndex.Value = flowResults.UnweightedPerformanceIndex
            advancedResults.PerformanceIndex.Value = flowResults.FinalPerformanceIndex
        Else
            advancedResults.UnweightedPerformanceIndex.Value = 0.0
            advancedResults.PerformanceIndex.Value = 0.0
        End If

        stopsAndDelaysResults.MeanCruiseTimePerPCU.Value = flowResults.AverageCruiseTimePerPcu.second
        ' A level of service grade is given only for signal-controlled stoplines. It is graded
        ' from the average delay per vehicle in minutes, always using the freeway road class;
        ' other stoplines get the translated "N/A" text.
        If approach.Stopline._isSignalControlled Then
            stopsAndDelaysResults.SignalledLoS.Value = LevelOfServiceGrader.GradeFromMinutes(LevelOfServiceGrader.RoadClass.Freeway, flowResults.AverageDelayPerVeh.minute)
        Else
            stopsAndDelaysResults.SignalledLoS.Value = Translator.Translate("N/A")
        End If

        ' The mean delay per PCU is taken directly from AverageDelayPerVeh and is not derived from
        ' the uniform and random parts below.
        stopsAndDelaysResults.MeanDelayPerPCU.Value = flowResults.AverageDelayPerVeh
        stopsAndDelaysResults.UniformDelay.Value = flowResults.AverageUniformDelay
        stopsAndDelaysResults.RandomPlusOversatDelay.Value = flowResults.AverageRandomPlusOversaturatedDelay
        ' Total delay is the plain sum of the uniform delay and the random-plus-oversaturated
        ' delay from the same flow results.
        stopsAndDelaysResults.TotalDelay.Value = flowResults.AverageUniformDelay + flowResults.AverageRandomPlusOversaturatedDelay
        stopsAndDelaysResults.UnweightedCostOfDelay.Value = flowResults.UnweightedCostOfDelay
        stopsAndDelaysResults.WeightedCostOfDelay.Value = flowResults.WeightedCostOfDelay
        stopsAndDelaysResults.MeanStopsPerPCU.Value = flowResults.MeanStopsPerVeh
        stopsAndDelaysResults.UniformStops.Value = flowResults.UniformStops.hour
        stopsAndDelaysResults.RandomStops.Value = flowResults.RandomStops.hour
        ' The two stop results are added as DelayResult values and the hourly figure is read from
        ' the sum, matching the hourly figures stored for each part just above.
        stopsAndDelaysResults.TotalStops.Value = DelayResult.Add(flowResults.UniformStops, flowResults.RandomStops).hour
        stopsAndDelaysResults.UnweightedCostOfStops.Value = flowResults.UnweightedCostOfStops
        stopsAndDelaysResults.WeightedCostOfStops.Value = flowResults.WeightedCostOfStops

        queueAndBlockingResults.InitialQueue.Value = capacityResults.InitialQueue
        queueAndBlockingResults.MeanMaxQueue.Value = capacityResults.AverageMeanMaxQueue
        queueAndBlockingResults.MaxQueueStorage.Value = capacityResults.MaxQueueStorage
        queueAndBlockingResults.AverageLinkExcessQueue.Value = capacityResults.MaxQueueStorageExcess
        queueAndBlockingResults.AverageLimitExcessQueue.Value = capacityResults.QueueLimitExcess
        queueAndBlockingResults.ExcessQueuePenalty.Value = flowResults.ExcessQueuePenalty
        queueAndBlockingResults.MaxEndOfGreenQueue.Value = capacityResults.MaxEndOfGreenQueue
        queueAndBlockingResults.MaxEndOfRedQueue.Value = capacityResults.MaxEndOfRedQueue
        queueAndBlockingResults.WastedTimeStarvation.Value = capacityResults.StarvationGreen.second
        queueAndBlockingResults.WastedTimeBlockingBack.Value = capacityResults.BlockingGreen.second
        ' Total wasted green is blocking plus starvation in seconds; for example, 4 s of blocking
        ' and 6 s of starvation give 10 s.
        queueAndBlockingResults.WastedTimeTotal.Value = Duration.Add(capacityResults.BlockingGreen, capacityResults.StarvationGreen).second
        queueAndBlockingResults.EstimatedBlocking.Value = capacityResults.EstimatedBlocking
        ' Utilised storage is stored as a percentage, so a ratio of 0.35 is written as 35.
        queueAndBlockingResults.UtilisedStorage.Value = capacityResults.AverageUtilisedStorage * 100.0

        fuelConsumptionResults.FuelConsumptionCruise.Value = flowResults.Fuel.FuelCruise
        fuelConsumptionResults.FuelConsumptionDelay.Value = flowResults.Fuel.FuelDelay
        fuelConsumptionResults.FuelConsumptionStops.Value = flowResults.Fuel.FuelStops
        fuelConsumptionResults.FuelConsumptionTotal.Value = flowResults.Fuel.FuelTotal
        fuelConsumptionResults.FuelEconomyCruise.Value = flowResults.Fuel.FuelEconomyCruise
        fuelConsumptionResults.FuelEconomyDelay.Value = flowResults.Fuel.FuelEconomyDelay
        fuelConsumptionResults.FuelEconomyStops.Value = flowResults.Fuel.FuelEconomyStops
        fuelConsumptionResults.FuelEconomyTotal.Value = flowResults.Fuel.FuelEconomyTotal

        journeyTimeResults.DistanceTravelled.Value = flowResults.DistanceTravelled
        journeyTimeResults.TimeSpent.Value = flowResults.TimeSpent
        journeyTimeResults.MeanJourneySpeed.Value = flowResults.MeanJourneySpeed
        journeyTimeResults.JourneyTimePerPCU.Value = flowResults.JourneyTimePerPcu.second
        ' Route journey time copies the journey time per PCU just written, so this line must stay
        ' after the line that sets it.
        journeyTimeResults.RouteJourneyTime.Value = journeyTimeResults.JourneyTimePerPCU.Value

        advancedResults.DegreeOfSaturationPenalty.Value = flowResults.ExcessDosPenalty
        advancedResults.PedGapAcceptingPenalty.Value = flowResults.PedGapAcceptingPenalty
        advancedResults.CostOfPenalties.Value = flowResults.AllPenalties
        advancedResults.WarmedUp.Value = capacityResults.WarmedUp
        advancedResults.WarmedUpError.Value = capacityResults.WarmedUpError
        advancedResults.MeanMaxQueueEoTS.Value = capacityResults.EndOfTimesegmentMeanMaxQueue
        advancedResults.MaxEndOfGreenQueueEoTS.Value = capacityResults.EndOfTimesegmentMaxEndOfGreenQueue
        advancedResults.MaxEndOfRedQueueEoTS.Value = capacityResults.EndOfTimesegmentMaxEndOfRedQueue
        ' The PCU factor is read from the end-of-time-segment random-plus-oversaturated queue in
        ' the capacity results.
        advancedResults.PCUFactor.Value = capacityResults.EndOfTimesegmentRandomPlusOversaturatedQueue.PcuFactor
        advancedResults.TxC.Value = capacityResults.TxC
        advancedResults.TxCValid.Value = capacityResults.TxCValid


        ' With no flares on the stopline, the flare group is reset to absent with zero values.
        ' Otherwise it is marked present with the translated "Quick Flare" label. Its degree of
        ' saturation, mean max queue, capacity and reserve capacity are then copied from the
        ' groups already filled above, so this block must follow them.
        If approach.Stopline._flares.Count = 0 Then

            flareResults.FlarePresent.Value = False
            flareResults.FlareComponents.Value = ""
            flareResults.DegreeOfSaturation.Value = 0.0
            flareResults.MeanMaxQueue.Value = Occupancy.Zero
            flareResults.CalculatedCapacity.Value = UnitFlowPCU.Zero
            flareResults.PracticalReserveCapacity.Value = 0.0
        Else
            flareResults.FlarePresent.Value = True
            flareResults.FlareComponents.Value = Translator.Translate("Quick Flare")
            flareResults.DegreeOfSaturation.Value = flowAndSignalsResults.DegreeOfSaturation.Value
            flareResults.MeanMaxQueue.Value = queueAndBlockingResults.MeanMaxQueue.Value
            flareResults.CalculatedCapacity.Value = flowAndSignalsResults.CalculatedCapacity.Value
            flareResults.PracticalReserveCapacity.Value = flowAndSignalsResults.PracticalReserveCapacity.Value
        End If

        ' Runs last because it copies values out of the groups filled above; the stopline's
        ' pedestrian flag picks which summary receives them.
        WriteSummaries(iltsResults, approach.Stopline._isPedestrian)

    End Sub

    ''' <summary>
    ''' Fills one approach's result groups like WriteIltsResults, but combines the main stopline's
    ''' results with those of its flare for the journey figures. Distance, time spent, journey
    ''' speed, journey time per PCU and cruise time come from both flow results. Every other group
    ''' is read from the main flowResults and capacityResults only. The PCU factor is fixed at 1.0.
    ''' </summary>
    Public Shared Sub WriteIltsComparison(approach As Approach, otherApproach As Approach, iltsResults As ILTSResults, flowResults As IStoplineResults, flowResultsForFlare As IStoplineResults, capacityResults As IStoplineDetailedResults, capacityResultsForFlare As IStoplineDetailedResults)

        ' Distance and time are summed over the main and flare results before dividing. For
        ' example, distances 2.0 and 1.0 with times 0.05 and 0.025 give 3.0 / 0.075 = 40, built as
        ' a speed in miles per hour.
        Dim totalDistanceTravelled As Double = flowResults.DistanceTravelled + flowResultsForFlare.DistanceTravelled
        Dim totalTimeSpent As Double = flowResults.TimeSpent + flowResultsForFlare.TimeSpent
        Dim meanJourneySpeed As Speed = New Speed(totalDistanceTravelled / totalTimeSpent, SpeedUnit.MilesPerHour)

        ' The division above is still carried out when the total time is zero, producing Infinity
        ' or NaN in Double arithmetic. That speed is then replaced here by Speed.Zero, so the
        ' stored mean journey speed is zero rather than a non-finite value.
        If totalTimeSpent = 0.0 Then
            meanJourneySpeed = Speed.Zero
        End If

        ' Journey time and cruise time per PCU are summed across the main and flare results, not
        ' averaged; for example, 30 s and 12 s give 42 s.
        Dim totalAverageJourneyTime As Duration = Duration.Add(flowResults.JourneyTimePerPcu, flowResultsForFlare.JourneyTimePerPcu)
        Dim totalAverageCruiseTime As Duration = Duration.Add(flowResults.AverageCruiseTimePerPcu, flowResultsForFlare.AverageCruiseTimePerPcu)

        Dim flowAndSignalsResults = iltsResults.FlowsAndSignals
        Dim queueAndBlockingResults = iltsResults.QueuesAndBlocking
        Dim stopsAndDelaysResults = iltsResults.StopsAndDelays
        Dim journeyTimeResults = iltsResults.JourneyTimes
        Dim fuelConsumptionResults = iltsResults.FuelConsumption
        Dim advancedResults = iltsResults.Advanced
        Dim flareResults = iltsResults.Flare

        ' These flow, signal, delay, stop, queue, fuel and penalty fields read only the main
        ' flowResults and capacityResults, never the flare-side results.
        flowAndSignalsResults.CalculatedFlowEnteringLTS.Value = flowResults.AverageEntryFlow
        flowAndSignalsResults.CalculatedFlowOutOfLTS.Value = flowResults.AverageOutFlow
        flowAndSignalsResults.FlowDiscrepancy.Value = UnitFlowPCU.Subtract(flowResults.Flow.pcu, flowResults.AverageEntryFlow)
        flowAndSignalsResults.AdjustedFlowWarning.Value = CInt(flowResults.AverageEntryFlow.hour) <> CInt(flowResults.Flow.pcu.hour)
        flowAndSignalsResults.CalculatedSatFlow.Value = capacityResults.AverageSaturationFlow
        flowAndSignalsResults.CalculatedCapacity.Value = capacityResults.AverageCapacity
        flowAndSignalsResults.DegreeOfSaturation.Value = capacityResults.DegreeOfSaturation * 100.0
        flowAndSignalsResults.DOSThresholdExceeded.Value = capacityResults.DegreeOfSaturation * 100.0 > capacityResults.DosThreshold
        flowAndSignalsResults.EffectiveGreen.Value = capacityResults.AmountOfEffectiveGreen.second
        flowAndSignalsResults.ActualGreen.Value = capacityResults.AmountOfActualGreen.second
        flowAndSignalsResults.PracticalReserveCapacity.Value = capacityResults.PracticalReserveCapacity
        flowAndSignalsResults.MeanModulusOfError.Value = flowResults.FlowMeanModulusOfError
        flowAndSignalsResults.FlowDuringAfterGreen.Value = flowResults.PedWalkOnRedFlowDuringAfterGreen
        flowAndSignalsResults.FlowDuringBeforeGreen.Value = flowResults.PedWalkOnRedFlowDuringBeforeGreen
        flowAndSignalsResults.FlowDuringGapAccepting.Value = flowResults.PedWalkOnRedFlowDuringGapAccepting
        flowAndSignalsResults.FlowDuringGreen.Value = flowResults.PedWalkOnRedFlowDuringGreen

        If approach.IncludeInPi Then
            advancedResults.UnweightedPerformanceIndex.Value = flowResults.UnweightedPerformanceIndex
            advancedResults.PerformanceIndex.Value = flowResults.FinalPerformanceIndex
        Else
            advancedResults.UnweightedPerformanceIndex.Value = 0.0
            advancedResults.PerformanceIndex.Value = 0.0
        End If

        ' Cruise time per PCU uses the combined main-plus-flare total computed at the top of the
        ' method.
        stopsAndDelaysResults.MeanCruiseTimePerPCU.Value = totalAverageCruiseTime.second
        If approach.Stopline._isSignalControlled Then
            stopsAndDelaysResults.SignalledLoS.Value = LevelOfServiceGrader.GradeFromMinutes(LevelOfServiceGrader.RoadClass.Freeway, flowResults.AverageDelayPerVeh.minute)
        Else
            stopsAndDelaysResults.SignalledLoS.Value = Translator.Translate("N/A")
        End If

        stopsAndDelaysResults.MeanDelayPerPCU.Value = flowResults.AverageDelayPerVeh
        stopsAndDelaysResults.UniformDelay.Value = flowResults.AverageUniformDelay
        stopsAndDelaysResults.RandomPlusOversatDelay.Value = flowResults.AverageRandomPlusOversaturatedDelay
        stopsAndDelaysResults.TotalDelay.Value = flowResults.AverageUniformDelay + flowResults.AverageRandomPlusOversaturatedDelay
        stopsAndDelaysResults.UnweightedCostOfDelay.Value = flowResults.UnweightedCostOfDelay
        stopsAndDelaysResults.WeightedCostOfDelay.Value = flowResults.WeightedCostOfDelay
        stopsAndDelaysResults.MeanStopsPerPCU.Value = flowResults.MeanStopsPerVeh
        stopsAndDelaysResults.UniformStops.Value = flowResults.UniformStops.hour
        stopsAndDelaysResults.RandomStops.Value = flowResults.RandomStops.hour
        stopsAndDelaysResults.TotalStops.Value = DelayResult.Add(flowResults.UniformStops, flowResults.RandomStops).hour
        stopsAndDelaysResults.UnweightedCostOfStops.Value = flowResults.UnweightedCostOfStops
        stopsAndDelaysResults.WeightedCostOfStops.Value = flowResults.WeightedCostOfStops

        queueAndBlockingResults.InitialQueue.Value = capacityResults.InitialQueue
        queueAndBlockingResults.MeanMaxQueue.Value = capacityResults.AverageMeanMaxQueue
        queueAndBlockingResults.MaxQueueStorage.Value = capacityResults.MaxQueueStorage
        queueAndBlockingResults.AverageLinkExcessQueue.Value = capacityResults.MaxQueueStorageExcess
        queueAndBlockingResults.AverageLimitExcessQueue.Value = capacityResults.QueueLimitExcess
        queueAndBlockingResults.ExcessQueuePenalty.Value = flowResults.ExcessQueuePenalty
        queueAndBlockingResults.MaxEndOfGreenQueue.Value = capacityResults.MaxEndOfGreenQueue
        queueAndBlockingResults.MaxEndOfRedQueue.Value = capacityResults.MaxEndOfRedQueue
        queueAndBlockingResults.WastedTimeStarvation.Value = capacityResults.StarvationGreen.second
        queueAndBlockingResults.WastedTimeBlockingBack.Value = capacityResults.BlockingGreen.second
        queueAndBlockingResults.WastedTimeTotal.Value = Duration.Add(capacityResults.BlockingGreen, capacityResults.StarvationGreen).second
        queueAndBlockingResults.EstimatedBlocking.Value = capacityResults.EstimatedBlocking
        queueAndBlockingResults.UtilisedStorage.Value = capacityResults.AverageUtilisedStorage * 100.0

        fuelConsumptionResults.FuelConsumptionCruise.Value = flowResults.Fuel.FuelCruise
        fuelConsumptionResults.FuelConsumptionDelay.Value = flowResults.Fuel.FuelDelay
        fuelConsumptionResults.FuelConsumptionStops.Value = flowResults.Fuel.FuelStops
        fuelConsumptionResults.FuelConsumptionTotal.Value = flowResults.Fuel.FuelTotal
        fuelConsumptionResults.FuelEconomyCruise.Value = flowResults.Fuel.FuelEconomyCruise
        fuelConsumptionResults.FuelEconomyDelay.Value = flowResults.Fuel.FuelEconomyDelay
        fuelConsumptionResults.FuelEconomyStops.Value = flowResults.Fuel.FuelEconomyStops
        fuelConsumptionResults.FuelEconomyTotal.Value = flowResults.Fuel.FuelEconomyTotal

        ' The journey group takes the combined totals computed at the top; route journey time is
        ' not set in this method.
        journeyTimeResults.DistanceTravelled.Value = totalDistanceTravelled
        journeyTimeResults.TimeSpent.Value = totalTimeSpent
        journeyTimeResults.MeanJourneySpeed.Value = meanJourneySpeed
        journeyTimeResults.JourneyTimePerPCU.Value = totalAverageJourneyTime.second

        advancedResults.DegreeOfSaturationPenalty.Value = flowResults.ExcessDosPenalty
        advancedResults.PedGapAcceptingPenalty.Value = flowResults.PedGapAcceptingPenalty
        advancedResults.CostOfPenalties.Value = flowResults.AllPenalties
        advancedResults.WarmedUp.Value = capacityResults.WarmedUp
        advancedResults.WarmedUpError.Value = capacityResults.WarmedUpError
        advancedResults.MeanMaxQueueEoTS.Value = capacityResults.EndOfTimesegmentMeanMaxQueue
        advancedResults.MaxEndOfGreenQueueEoTS.Value = capacityResults.EndOfTimesegmentMaxEndOfGreenQueue
        advancedResults.MaxEndOfRedQueueEoTS.Value = capacityResults.EndOfTimesegmentMaxEndOfRedQueue
        ' The PCU factor is written as a fixed 1.0 here instead of being read from the capacity
        ' results as in WriteIltsResults.
        advancedResults.PCUFactor.Value = 1.0

        ' Same flare handling as in WriteIltsResults: the flare group either resets to zero or
        ' copies the main stopline's degree of saturation, queue and capacity figures written
        ' above.
        If approach.Stopline._flares.Count = 0 Then

            flareResults.FlarePresent.Value = False
            flareResults.FlareComponents.Value = ""
            flareResults.DegreeOfSaturation.Value = 0.0
            flareResults.MeanMaxQueue.Value = Occupancy.Zero
            flareResults.CalculatedCapacity.Value = UnitFlowPCU.Zero
            flareResults.PracticalReserveCapacity.Value = 0.0
        Else
            flareResults.FlarePresent.Value = True
            flareResults.FlareComponents.Value = Translator.Translate("Quick Flare")
            flareResults.DegreeOfSaturation.Value = flowAndSignalsResults.DegreeOfSaturation.Value
            flareResults.MeanMaxQueue.Value = queueAndBlockingResults.MeanMaxQueue.Value
            flareResults.CalculatedCapacity.Value = flowAndSignalsResults.CalculatedCapacity.Value
            flareResults.PracticalReserveCapacity.Value = flowAndSignalsResults.PracticalReserveCapacity.Value
        End If

        WriteSummaries(iltsResults, approach.Stopline._isPedestrian)

    End Sub

    ''' <summary>
    ''' Fills the overall results of a traffic stream for one time segment. Flow-side figures are
    ''' aggregated across the stream's lane usages, and capacity-side figures are taken from the
    ''' single capacityResults. The target is the stream's result at timeSegmentIndex, and the link
    ''' supplies the signal-controlled, flare and pedestrian flags. Totals and derived fields read
    ''' values written earlier in the method, so the order of lines matters.
    ''' </summary>
    Public Shared Sub WriteTrafficStreamResults(timeSegmentIndex As Integer, trafficStream As TrafficStream, link As CtmLink, capacityResults As IStoplineDetailedResults, laneUsageResults As List(Of IStoplineResults))
        Dim results As TrafficStreamResults = trafficStream.GetResultAt(timeSegmentIndex)
        Dim flowAndSignalsResults = results.FlowsAndSignals
        Dim stopsAndDelaysResults = results.StopsAndDelays
        Dim queuesAndBlockingResults = results.QueuesAndBlocking
        Dim fuelConsumptionResults = results.FuelConsumption
        Dim journeyTimeResults = results.JourneyTimes
        Dim advancedResults = results.Advanced
        Dim flareResults = results.Flare

        ' Each flow-side figure is combined over all lane usages with Shape.Sum through an
        ' accessor. The Double results are then wrapped in the unit type the field expects, here
        ' hourly PCU flows.
        flowAndSignalsResults.CalculatedFlowEnteringLTS.Value = New UnitFlowPCU(ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow, Shape.Sum), Kind.Hours)
        flowAndSignalsResults.CalculatedFlowOutOfLTS.Value = New UnitFlowPCU(ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageOutFlow, Shape.Sum), Kind.Hours)
        Dim totalFlow As Double = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFlowPcu, Shape.Sum)
        ' Discrepancy is the summed Flow.pcu minus the summed average entry flow, so it follows
        ' the same sign convention as the single-approach writer.
        flowAndSignalsResults.FlowDiscrepancy.Value = New UnitFlowPCU(totalFlow - ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow, Shape.Sum), Kind.Hours)
        flowAndSignalsResults.FlowOnRed.Value = New Occupancy(ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageFlowOnRed, Shape.Sum))
        ' The warning is raised if any single lane usage's rounded flows differ, not by comparing
        ' rounded totals. For example, lane A with entry 99.6 and flow 100.4 matches at 100. Lane
        ' B with entry 49.4 and flow 50.6 gives 49 against 51, so the warning is set.
        flowAndSignalsResults.AdjustedFlowWarning.Value = laneUsageResults.Exists(AddressOf HasFlowDiscrepancy)
        flowAndSignalsResults.CalculatedSatFlow.Value = capacityResults.AverageSaturationFlow
        flowAndSignalsResults.CalculatedCapacity.Value = capacityResults.AverageCapacity
        flowAndSignalsResults.DegreeOfSaturation.Value = capacityResults.DegreeOfSaturation * 100.0
        flowAndSignalsResults.DOSThresholdExceeded.Value = capacityResults.DegreeOfSaturation * 100.0 > capacityResults.DosThreshold
        flowAndSignalsResults.ActualGreen.Value = capacityResults.AmountOfActualGreen.second
        flowAndSignalsResults.EffectiveGreen.Value = capacityResults.AmountOfEffectiveGreen.second
        ' Here the mean modulus of error is read from capacityResults, whereas the approach
        ' writers read it from the flow results.
        flowAndSignalsResults.MeanModulusOfError.Value = capacityResults.FlowMeanModulusOfError
        flowAndSignalsResults.PracticalReserveCapacity.Value = capacityResults.PracticalReserveCapacity
        ' Penalties and both performance index figures are summed over all lane usages; there is
        ' no per-approach IncludeInPi check in this method.
        advancedResults.CostOfPenalties.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAllPenalties, Shape.Sum)
        advancedResults.UnweightedPerformanceIndex.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetUnweightedPerformanceIndex, Shape.Sum)
        advancedResults.PerformanceIndex.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFinalPerformanceIndex, Shape.Sum)
        ' Per-PCU figures such as cruise time, delay, stops per PCU, fuel economy and journey time
        ' pass GetAverageEntryFlow as an extra argument. Plain totals such as costs, stops, fuel
        ' consumed and distance do not. Keep that pairing when adding a metric.
        stopsAndDelaysResults.MeanCruiseTimePerPCU.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageCruiseTimePerPcu, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        If link._isSignalControlled Then
            ' The aggregated delay is in seconds and is divided by 60 for grading in minutes; for
            ' example, 45 s becomes 0.75 minutes.
            stopsAndDelaysResults.SignalledLoS.Value = LevelOfServiceGrader.GradeFromMinutes(LevelOfServiceGrader.RoadClass.Freeway, ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageDelayPerVeh, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow) / 60.0)
        Else
            stopsAndDelaysResults.SignalledLoS.Value = Translator.Translate("N/A")
        End If
        ' The same aggregated delay is stored in seconds here, so this value and the grade above
        ' both rest on one figure.
        stopsAndDelaysResults.MeanDelayPerPCU.Value = New AverageDelayPerVeh(ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageDelayPerVeh, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow), Kind.Seconds)
        ' The summed Double is assigned through a DoubleField cast. DirectCast throws
        ' InvalidCastException if the field is not a DoubleField.
        DirectCast(stopsAndDelaysResults.UniformDelay, DoubleField).Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageUniformDelay, Shape.Sum)
        DirectCast(stopsAndDelaysResults.RandomPlusOversatDelay, DoubleField).Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetAverageRandomPlusOversaturatedDelay, Shape.Sum)
        ' Total delay reads back the two delay fields just written, so it must stay after them;
        ' total stops below follow the same rule.
        stopsAndDelaysResults.TotalDelay.Value = stopsAndDelaysResults.UniformDelay.Value + stopsAndDelaysResults.RandomPlusOversatDelay.Value
        stopsAndDelaysResults.UnweightedCostOfDelay.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetUnweightedCostOfDelay, Shape.Sum)
        stopsAndDelaysResults.WeightedCostOfDelay.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetWeightedCostOfDelay, Shape.Sum)
        stopsAndDelaysResults.MeanStopsPerPCU.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetMeanStopsPerVeh, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        stopsAndDelaysResults.UniformStops.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetUniformStops, Shape.Sum)
        stopsAndDelaysResults.RandomStops.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetRandomStops, Shape.Sum)
        stopsAndDelaysResults.TotalStops.Value = stopsAndDelaysResults.UniformStops.Value + stopsAndDelaysResults.RandomStops.Value
        stopsAndDelaysResults.UnweightedCostOfStops.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetUnweightedCostOfStops, Shape.Sum)
        stopsAndDelaysResults.WeightedCostOfStops.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetWeightedCostOfStops, Shape.Sum)
        queuesAndBlockingResults.InitialQueue.Value = capacityResults.InitialQueue
        queuesAndBlockingResults.MeanMaxQueue.Value = capacityResults.AverageMeanMaxQueue
        queuesAndBlockingResults.MaxQueueStorage.Value = capacityResults.MaxQueueStorage
        queuesAndBlockingResults.AverageLinkExcessQueue.Value = capacityResults.MaxQueueStorageExcess
        queuesAndBlockingResults.AverageLimitExcessQueue.Value = capacityResults.QueueLimitExcess
        queuesAndBlockingResults.ExcessQueuePenalty.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetExcessQueuePenalty, Shape.Sum)
        queuesAndBlockingResults.MaxEndOfGreenQueue.Value = capacityResults.MaxEndOfGreenQueue
        queuesAndBlockingResults.MaxEndOfRedQueue.Value = capacityResults.MaxEndOfRedQueue
        queuesAndBlockingResults.WastedTimeStarvation.Value = capacityResults.StarvationGreen.second
        queuesAndBlockingResults.WastedTimeBlockingBack.Value = capacityResults.BlockingGreen.second
        queuesAndBlockingResults.WastedTimeTotal.Value = Duration.Add(capacityResults.BlockingGreen, capacityResults.StarvationGreen).second
        queuesAndBlockingResults.UtilisedStorage.Value = capacityResults.AverageUtilisedStorage * 100.0
        ' Fuel components 0 to 3 are summed as consumption for cruise, delay, stops and total.
        ' Components 4 to 7 are the matching economy figures and take the entry-flow argument.
        fuelConsumptionResults.FuelConsumptionCruise.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent0, Shape.Sum)
        fuelConsumptionResults.FuelConsumptionDelay.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent1, Shape.Sum)
        fuelConsumptionResults.FuelConsumptionStops.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent2, Shape.Sum)
        fuelConsumptionResults.FuelConsumptionTotal.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent3, Shape.Sum)
        fuelConsumptionResults.FuelEconomyCruise.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent4, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        fuelConsumptionResults.FuelEconomyDelay.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent5, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        fuelConsumptionResults.FuelEconomyStops.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent6, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        fuelConsumptionResults.FuelEconomyTotal.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetFuelComponent7, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        journeyTimeResults.DistanceTravelled.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetDistanceTravelled, Shape.Sum)
        journeyTimeResults.TimeSpent.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetTimeSpent, Shape.Sum)
        ' Mean journey speed comes from ComputeMeanJourneySpeed over the lane usages rather than
        ' from a Shape.Sum aggregate, and is wrapped as miles per hour.
        journeyTimeResults.MeanJourneySpeed.Value = New Speed(ResultsAggregator.ComputeMeanJourneySpeed(laneUsageResults), SpeedUnit.MilesPerHour)
        journeyTimeResults.JourneyTimePerPCU.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetJourneyTimePerPcu, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        ' Route journey time copies the journey time per PCU set on the line above.
        journeyTimeResults.RouteJourneyTime.Value = journeyTimeResults.JourneyTimePerPCU.Value
        advancedResults.DegreeOfSaturationPenalty.Value = ResultsAggregator.AggregateResults(laneUsageResults, AddressOf PerformanceMetricAccessors.GetExcessDosPenalty, Shape.Sum)
        advancedResults.WarmedUp.Value = capacityResults.WarmedUp
        advancedResults.WarmedUpError.Value = capacityResults.WarmedUpError
        advancedResults.MeanMaxQueueEoTS.Value = capacityResults.EndOfTimesegmentMeanMaxQueue
        advancedResults.MaxEndOfGreenQueueEoTS.Value = capacityResults.EndOfTimesegmentMaxEndOfGreenQueue
        advancedResults.MaxEndOfRedQueueEoTS.Value = capacityResults.EndOfTimesegmentMaxEndOfRedQueue
        advancedResults.PCUFactor.Value = capacityResults.EndOfTimesegmentRandomPlusOversaturatedQueue.PcuFactor
        advancedResults.TxC.Value = capacityResults.TxC
        advancedResults.TxCValid.Value = capacityResults.TxCValid


        ' Flare presence is taken from the link's flares. When present, the flare group copies the
        ' stream-level figures written above.
        If link._flares.Count = 0 Then
            flareResults.FlarePresent.Value = False
            flareResults.FlareComponents.Value = ""
            flareResults.DegreeOfSaturation.Value = 0.0
            flareResults.MeanMaxQueue.Value = Occupancy.Zero
            flareResults.CalculatedCapacity.Value = UnitFlowPCU.Zero
            flareResults.PracticalReserveCapacity.Value = 0.0
        Else
            flareResults.FlarePresent.Value = True
            flareResults.FlareComponents.Value = Translator.Translate("Quick Flare")
            flareResults.DegreeOfSaturation.Value = flowAndSignalsResults.DegreeOfSaturation.Value
            flareResults.MeanMaxQueue.Value = queuesAndBlockingResults.MeanMaxQueue.Value
            flareResults.CalculatedCapacity.Value = flowAndSignalsResults.CalculatedCapacity.Value
            flareResults.PracticalReserveCapacity.Value = flowAndSignalsResults.PracticalReserveCapacity.Value
        End If

        ' Runs last, as it copies the groups filled above; the link's pedestrian flag picks the
        ' summary that receives values.
        WriteSummaries(results, link._isPedestrian)

    End Sub

    ''' <summary>
    ''' Fills the results of one traffic kind (bus, tram or normal) on a stream for one time
    ''' segment. Only lane usages carrying that kind are included. Flow, delay, stop, fuel, journey
    ''' and penalty figures are summed over those lane usages. Capacity, saturation, green, queue
    ''' and wasted-time figures are all set to zero, and the flare group is always written as
    ''' absent.
    ''' </summary>
    Public Shared Sub WriteEmptyStreamResults(timeSegmentIndex As Integer, trafficStream As TrafficStream, link As CtmLink, capacityResults As IStoplineDetailedResults, laneUsageResults As List(Of IStoplineResults), trafficType As TrafficKind)
        Dim resultsForTrafficType As New List(Of IStoplineResults)
        ' A lane usage's traffic kind is taken from its default source when it has no upstream
        ' sources; otherwise it is taken from its first upstream source.
        For Each lu As IStoplineResults In laneUsageResults
            If lu.InputData.UpstreamSources.Count = 0 Then
                If lu.InputData.DefaultSource._trafficType = trafficType Then
                    resultsForTrafficType.Add(lu)
                End If
            Else
                ' Only the first upstream source is checked, so a lane usage is counted for one
                ' traffic kind at most, the kind of that first source.
                If lu.InputData.UpstreamSources(0)._trafficType = trafficType Then
                    resultsForTrafficType.Add(lu)
                End If
            End If
        Next
        Dim vehicleResults As ILTSResults = Nothing
        ' Picks the result object matching the traffic kind; any other kind throws before anything
        ' is written.
        Select Case trafficType
            Case TrafficKind.Bus
                vehicleResults = trafficStream.GetBusResultAt(timeSegmentIndex)
            Case TrafficKind.Tram
                vehicleResults = trafficStream.GetTramResultAt(timeSegmentIndex)
            Case TrafficKind.Normal
                vehicleResults = trafficStream.GetNormalResultAt(timeSegmentIndex)
            Case Else
                Throw New Exception("Unsupported Traffic Type")
        End Select

        ' Green time, capacity, saturation flow and degree of saturation are written as zero for
        ' this result. Flows and the discrepancy warning are still taken from the filtered lane
        ' usages.
        vehicleResults.FlowsAndSignals.ActualGreen.Value = 0.0
        vehicleResults.FlowsAndSignals.AdjustedFlowWarning.Value = resultsForTrafficType.Exists(AddressOf HasFlowDiscrepancy)
        vehicleResults.FlowsAndSignals.CalculatedCapacity.Value = UnitFlowPCU.Zero
        vehicleResults.FlowsAndSignals.CalculatedFlowEnteringLTS.Value = New UnitFlowPCU(ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow, Shape.Sum), Kind.Hours)
        vehicleResults.FlowsAndSignals.CalculatedFlowOutOfLTS.Value = New UnitFlowPCU(ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageOutFlow, Shape.Sum), Kind.Hours)
        vehicleResults.FlowsAndSignals.CalculatedSatFlow.Value = UnitFlowPCU.Zero
        vehicleResults.FlowsAndSignals.DegreeOfSaturation.Value = 0.0
        Dim totalFlow As Double = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFlowPcu, Shape.Sum)
        vehicleResults.FlowsAndSignals.FlowDiscrepancy.Value = New UnitFlowPCU(totalFlow - ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow, Shape.Sum), Kind.Hours)
        vehicleResults.StopsAndDelays.MeanCruiseTimePerPCU.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageCruiseTimePerPcu, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.StopsAndDelays.MeanDelayPerPCU.Value = New AverageDelayPerVeh(ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageDelayPerVeh, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow), Kind.Seconds)
        DirectCast(vehicleResults.StopsAndDelays.UniformDelay, DoubleField).Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageUniformDelay, Shape.Sum)
        DirectCast(vehicleResults.StopsAndDelays.RandomPlusOversatDelay, DoubleField).Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageRandomPlusOversaturatedDelay, Shape.Sum)
        vehicleResults.StopsAndDelays.TotalDelay.Value = vehicleResults.StopsAndDelays.UniformDelay.Value + vehicleResults.StopsAndDelays.RandomPlusOversatDelay.Value
        vehicleResults.StopsAndDelays.MeanStopsPerPCU.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetMeanStopsPerVeh, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.StopsAndDelays.UniformStops.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetUniformStops, Shape.Sum)
        vehicleResults.StopsAndDelays.RandomStops.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetRandomStops, Shape.Sum)
        vehicleResults.StopsAndDelays.TotalStops.Value = vehicleResults.StopsAndDelays.UniformStops.Value + vehicleResults.StopsAndDelays.RandomStops.Value
        ' Unlike the other writers, the grade here is always computed with no signal-control
        ' check, using the filtered delay in seconds divided by 60.
        vehicleResults.StopsAndDelays.SignalledLoS.Value = LevelOfServiceGrader.GradeFromMinutes(LevelOfServiceGrader.RoadClass.Freeway, ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAverageDelayPerVeh, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow) / 60.0)
        vehicleResults.StopsAndDelays.UnweightedCostOfDelay.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetUnweightedCostOfDelay, Shape.Sum)
        vehicleResults.StopsAndDelays.UnweightedCostOfStops.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetUnweightedCostOfStops, Shape.Sum)
        vehicleResults.StopsAndDelays.WeightedCostOfDelay.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetWeightedCostOfDelay, Shape.Sum)
        vehicleResults.StopsAndDelays.WeightedCostOfStops.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetWeightedCostOfStops, Shape.Sum)
        vehicleResults.FuelConsumption.FuelConsumptionCruise.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent0, Shape.Sum)
        vehicleResults.FuelConsumption.FuelConsumptionDelay.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent1, Shape.Sum)
        vehicleResults.FuelConsumption.FuelConsumptionStops.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent2, Shape.Sum)
        vehicleResults.FuelConsumption.FuelConsumptionTotal.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent3, Shape.Sum)
        vehicleResults.FuelConsumption.FuelEconomyCruise.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent4, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.FuelConsumption.FuelEconomyDelay.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent5, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.FuelConsumption.FuelEconomyStops.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent6, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.FuelConsumption.FuelEconomyTotal.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFuelComponent7, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.JourneyTimes.DistanceTravelled.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetDistanceTravelled, Shape.Sum)
        vehicleResults.JourneyTimes.JourneyTimePerPCU.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetJourneyTimePerPcu, Shape.Sum, AddressOf PerformanceMetricAccessors.GetAverageEntryFlow)
        vehicleResults.JourneyTimes.MeanJourneySpeed.Value = New Speed(ResultsAggregator.ComputeMeanJourneySpeed(resultsForTrafficType), SpeedUnit.MilesPerHour)
        vehicleResults.JourneyTimes.TimeSpent.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetTimeSpent, Shape.Sum)
        ' All queue sizes and wasted green times are zero, while the excess queue penalty is still
        ' summed from the filtered lane usages.
        vehicleResults.QueuesAndBlocking.AverageLimitExcessQueue.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.AverageLinkExcessQueue.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.ExcessQueuePenalty.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetExcessQueuePenalty, Shape.Sum)
        vehicleResults.QueuesAndBlocking.InitialQueue.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.MaxEndOfGreenQueue.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.MaxEndOfRedQueue.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.MaxQueueStorage.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.MeanMaxQueue.Value = Occupancy.Zero
        vehicleResults.QueuesAndBlocking.UtilisedStorage.Value = 0.0
        vehicleResults.QueuesAndBlocking.WastedTimeBlockingBack.Value = 0.0
        vehicleResults.QueuesAndBlocking.WastedTimeStarvation.Value = 0.0
        vehicleResults.QueuesAndBlocking.WastedTimeTotal.Value = 0.0
        vehicleResults.Advanced.CostOfPenalties.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetAllPenalties, Shape.Sum)
        vehicleResults.Advanced.DegreeOfSaturationPenalty.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetExcessDosPenalty, Shape.Sum)
        vehicleResults.Advanced.MaxEndOfGreenQueueEoTS.Value = Occupancy.Zero
        vehicleResults.Advanced.MaxEndOfRedQueueEoTS.Value = Occupancy.Zero
        vehicleResults.Advanced.MeanMaxQueueEoTS.Value = Occupancy.Zero
        vehicleResults.Advanced.PerformanceIndex.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetFinalPerformanceIndex, Shape.Sum)
        vehicleResults.Advanced.UnweightedPerformanceIndex.Value = ResultsAggregator.AggregateResults(resultsForTrafficType, AddressOf PerformanceMetricAccessors.GetUnweightedPerformanceIndex, Shape.Sum)
        ' The PCU factor is built by adding the Flow of each filtered lane usage into one
        ' FlowRate, starting from FlowRate.Zero, and reading PcuFactor from the total.
        Dim flowForPCUFactor As FlowRate = FlowRate.Zero
        For Each flowAndPCU As IStoplineResults In resultsForTrafficType
            flowForPCUFactor = FlowRate.Add(flowForPCUFactor, flowAndPCU.Flow)
        Next
        vehicleResults.Advanced.PCUFactor.Value = flowForPCUFactor.PcuFactor


        ' The warm-up error is set to zero.
        vehicleResults.Advanced.WarmedUpError.Value = 0.0

        ' The flare group is always reset to absent with zero values for a per-kind result.
        vehicleResults.Flare.FlarePresent.Value = False
        vehicleResults.Flare.FlareComponents.Value = ""
        vehicleResults.Flare.DegreeOfSaturation.Value = 0.0
        vehicleResults.Flare.MeanMaxQueue.Value = Occupancy.Zero
        vehicleResults.Flare.CalculatedCapacity.Value = UnitFlowPCU.Zero
        vehicleResults.Flare.PracticalReserveCapacity.Value = 0.0


        ' Summaries are built from the groups written above, with the link's pedestrian flag
        ' choosing the summary.
        WriteSummaries(vehicleResults, link._isPedestrian)

    End Sub

    ''' <summary>
    ''' Copies a subset of already-filled groups into either the pedestrian or the vehicle summary
    ''' and resets the other one. After any call, only one summary carries copied values, apart from
    ''' the reserve capacity noted below. Callers must fill the groups first, because this method
    ''' only reads them.
    ''' </summary>
    Public Shared Sub WriteSummaries(ByVal iltsResults As ILTSResults, ByVal isPedestrian As Boolean)

        Dim pedestrianResults = iltsResults.PedestrianSummary
        Dim vehicleResults = iltsResults.VehicleSummary

        Dim flowAndSignalsResults = iltsResults.FlowsAndSignals
        Dim stopsAndDelaysResults = iltsResults.StopsAndDelays
        Dim queueAndBlockingResults = iltsResults.QueuesAndBlocking
        Dim fuelConsumptionResults = iltsResults.FuelConsumption
        Dim journeyTimeResults = iltsResults.JourneyTimes
        Dim advancedResults = iltsResults.Advanced

        ' Pedestrian stoplines take flow, saturation, green, delay, queue, gap-accepting flow,
        ' delay cost and performance index into the pedestrian summary.
        If isPedestrian Then

            pedestrianResults.CalculatedFlowEnteringLTS.Value = flowAndSignalsResults.CalculatedFlowEnteringLTS.Value
            pedestrianResults.CalculatedSatFlow.Value = flowAndSignalsResults.CalculatedSatFlow.Value
            pedestrianResults.DegreeOfSaturation.Value = flowAndSignalsResults.DegreeOfSaturation.Value
            pedestrianResults.ActualGreen.Value = flowAndSignalsResults.ActualGreen.Value
            pedestrianResults.MeanDelayPerPCU.Value = stopsAndDelaysResults.MeanDelayPerPCU.Value
            pedestrianResults.MeanMaxQueue.Value = queueAndBlockingResults.MeanMaxQueue.Value
            pedestrianResults.FlowDuringGapAccepting.Value = flowAndSignalsResults.FlowDuringGapAccepting.Value
            pedestrianResults.WeightedCostOfDelay.Value = stopsAndDelaysResults.WeightedCostOfDelay.Value
            pedestrianResults.PerformanceIndex.Value = advancedResults.PerformanceIndex.Value

            ' The vehicle level of service is cleared to an empty string rather than "N/A" in the
            ' pedestrian case.
            vehicleResults.SignalledLoS.Value = ""
            vehicleResults.CalculatedFlowEnteringLTS.Value = UnitFlowPCU.Zero
            vehicleResults.CalculatedSatFlow.Value = UnitFlowPCU.Zero
            vehicleResults.DegreeOfSaturation.Value = 0.0
            ' Practical reserve capacity is still copied into the vehicle summary even for a
            ' pedestrian stopline; it is the only vehicle field given a real value in this branch.
            vehicleResults.PracticalReserveCapacity.Value = flowAndSignalsResults.PracticalReserveCapacity.Value
            vehicleResults.ActualGreen.Value = 0.0
            vehicleResults.MeanDelayPerPCU.Value = New AverageDelayPerVeh(0.0, Kind.Seconds)
            vehicleResults.MeanMaxQueue.Value = Occupancy.Zero
            vehicleResults.UtilisedStorage.Value = 0.0
            vehicleResults.WeightedCostOfDelay.Value = 0.0
            vehicleResults.WeightedCostOfStops.Value = 0.0
            vehicleResults.PerformanceIndex.Value = 0.0
            ' Returns early so the vehicle-side copying below is not run for pedestrian stoplines.
            Return

        End If

        ' For non-pedestrian stoplines, the pedestrian summary is zeroed. The vehicle summary then
        ' takes the level of service, flows, saturation, reserve capacity, green, delay, queue,
        ' utilised storage, both weighted costs and the performance index.
        pedestrianResults.CalculatedFlowEnteringLTS.Value = UnitFlowPCU.Zero
        pedestrianResults.CalculatedSatFlow.Value = UnitFlowPCU.Zero
        pedestrianResults.DegreeOfSaturation.Value = 0.0
        pedestrianResults.ActualGreen.Value = 0.0
        pedestrianResults.MeanDelayPerPCU.Value = New AverageDelayPerVeh(0.0, Kind.Seconds)
        pedestrianResults.MeanMaxQueue.Value = Occupancy.Zero
        pedestrianResults.FlowDuringGapAccepting.Value = UnitFlowPCU.Zero
        pedestrianResults.WeightedCostOfDelay.Value = 0.0
        pedestrianResults.PerformanceIndex.Value = 0.0

        vehicleResults.SignalledLoS.Value = stopsAndDelaysResults.SignalledLoS.Value
        vehicleResults.CalculatedFlowEnteringLTS.Value = flowAndSignalsResults.CalculatedFlowEnteringLTS.Value
        vehicleResults.CalculatedSatFlow.Value = flowAndSignalsResults.CalculatedSatFlow.Value
        vehicleResults.DegreeOfSaturation.Value = flowAndSignalsResults.DegreeOfSaturation.Value
        vehicleResults.PracticalReserveCapacity.Value = flowAndSignalsResults.PracticalReserveCapacity.Value
        vehicleResults.ActualGreen.Value = flowAndSignalsResults.ActualGreen.Value
        vehicleResults.MeanDelayPerPCU.Value = stopsAndDelaysResults.MeanDelayPerPCU.Value
        vehicleResults.MeanMaxQueue.Value = queueAndBlockingResults.MeanMaxQueue.Value
        vehicleResults.UtilisedStorage.Value = queueAndBlockingResults.UtilisedStorage.Value
        vehicleResults.WeightedCostOfDelay.Value = stopsAndDelaysResults.WeightedCostOfDelay.Value
        vehicleResults.WeightedCostOfStops.Value = stopsAndDelaysResults.WeightedCostOfStops.Value
        vehicleResults.PerformanceIndex.Value = advancedResults.PerformanceIndex.Value

    End Sub

    ''' <summary>
    ''' Per-lane-usage form of the flow warning used with List.Exists: it compares the average entry
    ''' flow and Flow.pcu after CInt rounds each hourly figure to a whole number.
    ''' </summary>
    Private Shared Function HasFlowDiscrepancy(lu As IStoplineResults) As Boolean
        Return CInt(lu.AverageEntryFlow.hour) <> CInt(lu.Flow.pcu.hour)
    End Function

End Class

End Namespace
