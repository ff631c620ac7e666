' Computes flare results for a tree of stoplines and writes them onto the matching result object
' in the data model. BuildFlare resolves the root stopline's identifier to either a traffic stream
' or a link. It fetches that item's flare result for the requested time segment and passes it,
' with a pre-order list of every stopline in the tree, to
' CalculateCTMFlareValuesForSingleStoplines. That routine picks a lead among the non-root
' stoplines and gathers the queue built up at the end of each red period. It turns the extra queue
' into extra capacity and fills in the flare's fields.
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports MeasureModel
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Links
Imports App.TransytHelpers
Imports App.Utilities
Imports LaneOccupancy
Imports NetworkModel
Imports GapAnalysis
Imports TRANSYTDataModel.TRANSYTData

Namespace FlareCalculation
Friend Class FlareBuilder

    ''' <summary>
    ''' Collects only the leaf stoplines of the subtree, depth first. A node whose downstreams is
    ''' Nothing is a leaf, while a node with an empty list contributes nothing.
    ''' </summary>
    Private Shared Function GetAllDownstreams(ByVal network As INetwork, ByVal node As StoplineNode) As List(Of IStopline)
        Dim stopLines As New List(Of IStopline)

        If node.downstreams Is Nothing Then
            stopLines.Add(network.Stoplines(node.stopline))
        Else
            For Each child In node.downstreams
                stopLines.AddRange(GetAllDownstreams(network, child))
            Next
        End If

        Return stopLines
    End Function
    ''' <summary>
    ''' Collects every stopline of the subtree in pre-order, so the node passed in comes first,
    ''' followed by each child's subtree in list order.
    ''' </summary>
    Private Shared Function GetAllCommencingStoplines(ByVal network As INetwork, ByVal node As StoplineNode) As List(Of IStopline)
        Dim stopLines As New List(Of IStopline)

        If node.downstreams Is Nothing Then
            stopLines.Add(network.Stoplines(node.stopline))
        Else
            stopLines.Add(network.Stoplines(node.stopline))
            For Each child In node.downstreams
                stopLines.AddRange(GetAllCommencingStoplines(network, child))
            Next
        End If

        Return stopLines
    End Function

    Public Shared Sub BuildFlare( _
                        ByVal network As INetwork, _
                        ByVal downstreamStopLine As StoplineNode, _
                        ByVal datamodel As TRANSYTDATA, _
                        ByVal timeSegmentItemIndex As Integer)

        ' The root node's stopline. Its identifier decides whether the flare belongs to a traffic
        ' stream or to a link.
        Dim governingStopLine As IStopline = network.Stoplines(downstreamStopLine.stopline)

        Dim downstreamStoplines As List(Of IStopline) = GetAllDownstreams(network, downstreamStopLine)
        Dim commencingStoplines As List(Of IStopline) = GetAllCommencingStoplines(network, downstreamStopLine)

        If ArmTrafficStreamId.HasSeparator(governingStopLine.InputData._id) Then 'link connector(s)
            Dim plc As TrafficStream = Nothing
            ' A separated identifier is parsed into arm and stream parts to find the traffic
            ' stream. If none is found, the flare is left untouched.
            plc = ArmTrafficStreamId.GetTrafficStream(datamodel, New ArmTrafficStreamId(governingStopLine.InputData._id))
            If plc IsNot Nothing Then
                ' DirectCast throws InvalidCastException unless the stopline's network is a
                ' NetworkSimulator.
                CalculateCTMFlareValuesForTrafficStream(DirectCast(governingStopLine.Network, NetworkSimulator), plc, commencingStoplines, downstreamStopLine, timeSegmentItemIndex)
            End If
        Else
            Dim lc As Link = Nothing
            ' Otherwise the whole identifier names a link. As above, a missing link means no flare
            ' is written.
            lc = ArmTrafficStreamId.GetLink(datamodel, governingStopLine.InputData._id)
            If lc IsNot Nothing Then
                CalculateCTMFlareValuesForLink(DirectCast(governingStopLine.Network, NetworkSimulator), lc, commencingStoplines, downstreamStopLine, timeSegmentItemIndex)
            End If
        End If

    End Sub

    Private Shared Sub CalculateCTMFlareValuesForTrafficStream( _
                        ByVal network As NetworkSimulator, _
                        ByVal plc As TrafficStream, _
                        ByVal commencingStoplines As List(Of IStopline), _
                        ByVal downstreamStopLine As StoplineNode, _
                        ByVal timeSegmentItemIndex As Integer)

        ' The flare object fetched here is filled in place by the shared routine, so nothing needs
        ' to come back to BuildFlare.
        Dim transytFlare As IResultsFlare = plc.GetResultAt(timeSegmentItemIndex).Flare
        CalculateCTMFlareValuesForSingleStoplines(network, downstreamStopLine, transytFlare, commencingStoplines)

    End Sub

    Private Shared Sub CalculateCTMFlareValuesForLink( _
                        ByVal network As NetworkSimulator, _
                        ByVal lc As Link, _
                        ByVal commencingStoplines As List(Of IStopline), _
                        ByVal downstreamStopLine As StoplineNode, _
                        ByVal timeSegmentItemIndex As Integer)

        Dim transytFlare As IResultsFlare = lc.GetResult(timeSegmentItemIndex).Flare
        CalculateCTMFlareValuesForSingleStoplines(network, downstreamStopLine, transytFlare, commencingStoplines)

    End Sub

    Private Shared Function CalculateCTMFlareValuesForSingleStoplines( _
                        ByVal network As NetworkSimulator, _
                        ByVal downstreamStopLine As StoplineNode, _
                        ByVal transytFlare As IResultsFlare, _
                        ByVal commencingStoplines As List(Of IStopline)) As Integer

        ' Component names are collected before the root is removed below, so the flare text lists
        ' the root as well.
        Dim flareComponents As New CommaSeparatedList(False)

        For Each stopline As IStopline In commencingStoplines
            flareComponents.Add(stopline.InputData._id)
        Next


        ' The mean max queue put on the flare is likewise summed over every stopline of the tree,
        ' root included.
        Dim aggergatedCommencingMmqq As Occupancy = Occupancy.Zero
        For Each stopline As IStopline In commencingStoplines
            aggergatedCommencingMmqq = Occupancy.Add(aggergatedCommencingMmqq, stopline.results.AverageMeanMaxQueue)
        Next

        ' Finds the root by identifier; with duplicate identifiers the last match wins.
        Dim governingStopline As IStopline = Nothing
        For Each stopline As IStopline In commencingStoplines
            If stopline.InputData._id = downstreamStopLine.stopline._id Then
                governingStopline = stopline
            End If
        Next
        ' This removal changes the list built by BuildFlare, so every later loop sees only the
        ' stoplines below the root.
        commencingStoplines.Remove(governingStopline)

        ' The lead is the remaining stopline with the largest outflow summed over all timesteps;
        ' ties keep the earlier one, so if every remaining stopline has zero outflow the first is
        ' the lead.
        Dim downstreamOtherQqEntryFlow As UnitFlowPCU = UnitFlowPCU.Zero
        Dim lead As IStopline = Nothing
        For Each stopline As IStopline In commencingStoplines
            Dim downstream_qq_entry_flow As UnitFlowPCU = UnitFlowPCU.Zero
            For ts As Integer = 0 To network.InputData.TimeSteps - 1
                downstream_qq_entry_flow = UnitFlowPCU.Add(downstream_qq_entry_flow, stopline.results.Timesteps(ts).OutFlow)
            Next
            If lead Is Nothing OrElse UnitFlowPCU.IsGreaterThan(downstream_qq_entry_flow, downstreamOtherQqEntryFlow) Then
                downstreamOtherQqEntryFlow = downstream_qq_entry_flow
                lead = stopline
            End If
        Next

        Dim aggergatedAnyQueue As Occupancy = Occupancy.Zero
        Dim governingTimeSegmentQueue As Occupancy = Occupancy.Zero
        Dim practicalReserveCapacity As Double = 0.0
        Dim flowBalancedPracticalReserveCapacity As Double = 0.0
        For Each Stopline As IStopline In commencingStoplines
            For ts As Integer = 0 To network.InputData.TimeSteps - 1
                Dim thisNormalStoplineTimeSegment As StoplineTimestepBase = Stopline.results.Timesteps(ts)
                ' Mod wraps the last timestep onto the first. With 4 timesteps, step 3 is compared
                ' with step 0, so a red period ending at the cycle boundary is still caught.
                Dim nextNormalStoplineTimeSegment As StoplineTimestepBase = Stopline.results.Timesteps((ts + 1) Mod network.InputData.TimeSteps)

                Dim thisPdmStoplineTimeSegment As FlowCalculator = TryCast(Stopline.results, FlowCalculator)
                Dim thisCtmStoplineTimeSegment As CtmResult = TryCast(Stopline.results, CtmResult)

                ' Acts only on a step whose signal is not effective while the next one is, that
                ' is, the last step of each red period.
                If Not thisNormalStoplineTimeSegment.SignalEffective And nextNormalStoplineTimeSegment.SignalEffective Then

                    ' PDM results: a non-lead stopline adds its queue growth over this step. For
                    ' the lead, the maximum utilised occupancy and effective green seconds are
                    ' overwritten at each red end, so the last one in the cycle is kept.
                    If (Not thisPdmStoplineTimeSegment Is Nothing) Then
                        If Not Stopline Is lead Then
                            aggergatedAnyQueue = Occupancy.Add(aggergatedAnyQueue, Occupancy.Subtract(thisPdmStoplineTimeSegment.queues(ts).QueueEnd, thisPdmStoplineTimeSegment.queues(ts).QueueStart))
                        Else
                            governingTimeSegmentQueue = thisPdmStoplineTimeSegment.MaxUtilisedOccupancy
                            practicalReserveCapacity = thisPdmStoplineTimeSegment.AmountOfEffectiveGreen.second
                        End If
                        If Not thisCtmStoplineTimeSegment Is Nothing Then
                            'error condition
                            Throw New InvalidOperationException("A stopline timesegment result cannot be both a PDM and a CTM result item")
                        End If
                    ElseIf (Not thisCtmStoplineTimeSegment Is Nothing) Then
                        ' CTM results: the lead's effective green is taken the same way. Cell
                        ' occupancies are summed into the governing queue for the lead and into
                        ' the aggregated queue for the others.
                        If Stopline Is lead Then
                            practicalReserveCapacity = thisCtmStoplineTimeSegment.AmountOfEffectiveGreen.second
                        End If

                        'add up all cells
                        For Each link As Approach In Stopline.InputData.Links
                            Dim cells() As CellTimestepBase = network.Links(link).Results.timesteps(ts).Cells

                            For cellindex As Integer = cells.Length - 1 To 0 Step -1
                                Dim linkCell As CellTimestepBase = cells(cellindex)
                                If Not Stopline Is lead Then
                                    ' Each cell's occupancy is scaled by cells per kilometre of
                                    ' link. For a 0.5 km link with 10 cells, the factor is 20.
                                    aggergatedAnyQueue = Occupancy.Add(aggergatedAnyQueue, Occupancy.Multiply(linkCell.Occupancy, cells.Length / link.Length.kilometre))
                                Else
                                    governingTimeSegmentQueue = Occupancy.Add(governingTimeSegmentQueue, Occupancy.Multiply(linkCell.Occupancy, cells.Length / link.Length.kilometre))
                                End If
                            Next
                        Next

                    End If
                End If
            Next
        Next

        Dim governingQueueMaximum As Double = governingTimeSegmentQueue.value
        ' Spare flow of the lead per second, which is saturation flow minus entry flow. With a
        ' governing queue of 10 pcu, saturation of 0.5 pcu/s and entry of 0.3 pcu/s, the queue
        ' clears in 10 / 0.2 = 50 s.
        Dim governingFlowMaximum As Double = lead.InputData._saturationFlow.second - lead.results.TotalEntryFlow.second
        ' The increment is capped by the lead's effective green: with 30 s of green, the 50 s
        ' above becomes 30 s.
        Dim CrIncrement As Double = Math.Min(governingQueueMaximum / (governingFlowMaximum), practicalReserveCapacity)

        'Lead Stopline
        'balanced flow condition
        For Each stopline As IStopline In commencingStoplines
            ' The lead and offside stoplines add nothing in this pass.
            If Not stopline Is lead AndAlso Not stopline.InputData.Arrangement = LinkArrangement.Offside Then
                ' Adds the flow arriving during the increment beyond the stopline's cruise time.
                ' With a 30 s increment, 12 s cruise time and 0.2 pcu/s entry, 3.6 pcu is added.
                aggergatedAnyQueue = Occupancy.Add(aggergatedAnyQueue, New Occupancy((CrIncrement - stopline.InputData.AverageCruiseTime.second) * stopline.results.TotalEntryFlow.second))
                ' The running total, not only this stopline's share, is then capped at this
                ' stopline's saturation flow times the lead's effective green, for example 0.5
                ' pcu/s times 30 s = 15 pcu.
                aggergatedAnyQueue = New Occupancy(Math.Min(stopline.results.AverageSaturationFlow.second * practicalReserveCapacity, aggergatedAnyQueue.value))
            End If
        Next

        Dim aggergatedFlow As UnitFlowPCU
        ' Converts the extra queue into a flow over one time segment: 20 pcu over a 0.25 h segment
        ' gives 80 pcu/h.
        aggergatedFlow = New UnitFlowPCU(aggergatedAnyQueue.value / (network.InputData.timeSegmentLength.hour), Kind.Hours)

        'Calculate the flare values

        'calculated C'd on the basis of green time in flare timesegment
        Dim calculatedCapacity As UnitFlowPCU = UnitFlowPCU.Add(lead.results.AverageCapacity, aggergatedFlow)

        'total entry flow only (not out - then stopping flows not considered)
        Dim stoplineEntryFlow As UnitFlowPCU = network.Stoplines(downstreamStopLine.stopline).results.TotalEntryFlow
        ' Entry degree of saturation as a percentage, using the root's entry flow: 900 against
        ' 1000 pcu/h gives 90. The zero checks come after the division and in this order. Zero
        ' entry flow gives 0 even when capacity is also zero, and zero capacity with some flow
        ' gives 999999.
        Dim fosEntry As Double = stoplineEntryFlow.hour / calculatedCapacity.hour * 100.0
        If calculatedCapacity.hour = 0 Then
            fosEntry = 999999
        End If
        If stoplineEntryFlow.hour = 0 Then
            fosEntry = 0
        End If

        ' The reserve capacity limit comes from FlareCalculator, using the new capacity, the
        ' percentage and the network's threshold.
        Dim limit As Double = FlareCalculator.GetPracticalReserveCapacity(calculatedCapacity, fosEntry, network.InputData.DosThreshold)

        Dim ctmString As String = Localisation.Translator.Translate("CTM")
        ' The label switches from the translated CTM text to the translated CPDM text when
        ' StoplineNode.AllDownstreamsAtState is true for the root.
        If StoplineNode.AllDownstreamsAtState(downstreamStopLine) Then
            ctmString = Localisation.Translator.Translate("CPDM")
        End If

        ' Every field is written in place on the flare result fetched by the caller.
        transytFlare.FlarePresent.Value = True
        transytFlare.FlareComponents.Value = String.Format(Localisation.Translator.Translate("{0} flare: {1}"), ctmString, flareComponents.ToString)

        transytFlare.DegreeOfSaturation.Value = fosEntry
        transytFlare.MeanMaxQueue.Value = aggergatedCommencingMmqq
        transytFlare.CalculatedCapacity.Value = calculatedCapacity
        transytFlare.PracticalReserveCapacity.Value = limit

    End Function

End Class
End Namespace
