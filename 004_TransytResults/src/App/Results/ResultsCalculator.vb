' Builds the aggregated network and collection results, and their summary figures, from the
' results that each element holds for each time segment. Calculate runs the steps in a fixed
' order. First, each link, traffic stream, pedestrian side and controller stream has its segments
' 1..N totalled over time into its own slot 0. Then the network and every collection total their
' members' results over space for each segment, and the collection summaries are filled in as part
' of that pass. Last, the network summaries are filled. Controller stream penalty costs are added
' on top of the space totals, which is why the summaries, which copy the performance index, must
' run after totalling.
Imports System.Collections.Generic

Imports Core
Imports DataTypes
Imports TransytResults
Imports Totalling
Imports DelayMetrics
Imports App.TransytHelpers

Imports TRANSYT
Imports TRANSYTDataModel.TRANSYTData

Namespace App.Results
    ''' <summary>
    ''' Has only shared methods and keeps no state of its own; every step reads and writes the
    ''' result objects held inside the data file passed in.
    ''' </summary>
    Friend Class ResultsCalculator

        ''' <summary>
        ''' The order matters. Time totalling must come first so that slot 0 of every element
        ''' already holds the whole-period totals when the network and collection space totalling
        ''' reads segment 0. The network summaries read the network totals and the penalty-adjusted
        ''' performance index, so they must come last.
        ''' </summary>
        Public Shared Sub Calculate(ByVal dataFile As DataFileNS.DataFileTransyt)
            TotalTimeSegments(dataFile)

            TotalNetworkResults(dataFile)
            TotalCollectionResults(dataFile)

            UpdateNetworkSummaries(dataFile)
        End Sub

        Private Shared Sub TotalNetworkResults(ByVal dataFile As DataFileNS.DataFileTransyt)
            Dim num_segments As Integer = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
            ' With a single segment, slot 0 is never filled by TotalTimeSegments, so only index 1
            ' is totalled. With N greater than 1, the loop covers slot 0 and then 1..N; for
            ' example, N = 4 gives five passes, 0 to 4.
            Dim startIndex As Integer = If(num_segments = 1, 1, 0)
            For z As Integer = startIndex To num_segments
                TotalNetworkSegment(dataFile, z)
            Next
        End Sub

        ''' <summary>
        ''' Gathers the results for this segment from every link, traffic stream and pedestrian side
        ''' that is not excluded. It totals them over space into the network result for the segment,
        ''' then adds the controller stream penalty costs on top.
        ''' </summary>
        Private Shared Sub TotalNetworkSegment(ByVal dataFile As DataFileNS.DataFileTransyt, ByVal segmentIndex As Integer)
            'Network Result
            Dim NetResults As NetworkResults = dataFile.TransytData.Network.NetworkResultss(segmentIndex)

            'Total Penalities
            Dim allElements As New List(Of IModelObject)
            For Each link_loopVariable As Link In dataFile.TransytData.Network.Links.Links
                ' A link with its exclude-from-results flag set is skipped; every other link
                ' contributes its result for this segment.
                Dim exclude As Boolean = link_loopVariable.Modelling.ExcludeFromResultsCalculation.Value

                Dim traffic As Boolean = link_loopVariable.TrafficType.Value
                If exclude = True Then
                Else
                    allElements.Add(link_loopVariable.GetResult(segmentIndex))
                End If
            Next
            For Each arm_loopVariable As Arm In dataFile.TransytData.Network.Arms.Arms
                For Each ts_loopVariable As TrafficStream In arm_loopVariable.TrafficStreams.TrafficStreams
                    If ts_loopVariable.Modelling.ExcludeFromResultsCalculation.Value = False Then
                        allElements.Add(ts_loopVariable.GetResultAt(segmentIndex))
                    End If
                Next
            Next
            For Each pedX_loopVariable As PedestrianCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                For Each side_loopVariable As Side In pedX_loopVariable.Sides
                    ' A side is left out when its own exclude flag is set or when the network-wide
                    ' option to exclude pedestrian links is on.
                    If side_loopVariable.Modelling.ExcludeFromResultsCalculation.Value Or dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianLinks.Value = True Then
                    Else
                        allElements.Add(side_loopVariable.Resultss(segmentIndex))
                    End If
                Next
            Next

            ' Space mode combines different elements within one segment, unlike the Time mode that
            ' TotalTimeSegments uses to combine segments of one element.
            TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allElements, NetResults, Totaliser.TotallingMode.Space)

            ' Sums the penalty costs of every controller stream for this segment and adds them to
            ' the advanced performance index after totalling, so they sit on top of whatever the
            ' totaliser stored there. UpdateNetworkSummaries later copies this index into the
            ' headline value.
            Dim ContPenalities As Double = 0
            For Each contStream_loopVariable As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                ContPenalities += contStream_loopVariable.getResultObj(segmentIndex).CostOfPenalties.Value
            Next
            NetResults.Advanced.PerformanceIndex.Value += ContPenalities
        End Sub

        Private Shared Sub TotalCollectionResults(ByVal dataFile As DataFileNS.DataFileTransyt)
            Dim num_segments As Integer = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
            Dim startIndex As Integer = If(num_segments = 1, 1, 0)

            ' Uses the same segment range rule as TotalNetworkResults, and handles each collection
            ' once per segment.
            For x As Integer = startIndex To num_segments
                For Each collection_loopVariable As Collection In dataFile.TransytData.Network.Collections.Collections
                    TotalCollectionSegment(dataFile, collection_loopVariable, x)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Totals one collection for one segment. Its members come from comma-separated id lists.
        ''' Two lists are built: the level list holds the segment results of members that are not
        ''' excluded, and it feeds the totaliser. The penalty list holds the model objects of every
        ''' member, excluded or not, and is passed to UpdateCollectionSummary.
        ''' </summary>
        Private Shared Sub TotalCollectionSegment(ByVal dataFile As DataFileNS.DataFileTransyt, ByVal collection As Collection, ByVal segmentIndex As Integer)
            'Collection Result
            Dim ColResults As CollectionResults = collection.Resultss(segmentIndex)

            'Total Penalites 
            Dim allElementsForLevels As New List(Of IModelObject)
            Dim allElementsForPenalities As New List(Of IModelObject)

            'Links
            For Each link_loopVariable As String In collection.CollectionItems.ValueCsv
                'Is Traffic Stream
                If ArmTrafficStreamId.HasSeparator(link_loopVariable) = True Then
                    ' An id containing the arm/stream separator is read as a traffic stream id; an
                    ' id without it goes to the Else branch and is looked up as a link.
                    Dim tsKey As New ArmTrafficStreamId(link_loopVariable)
                    Dim tsObj As TrafficStream = dataFile.TransytData.Network.FindTrafficStream(tsKey)
                    ' The model object is added before the exclusion check, so the collection
                    ' summary also ranks excluded members.
                    allElementsForPenalities.Add(tsObj)
                    If tsObj.Modelling.ExcludeFromResultsCalculation.Value Then
                    Else
                        allElementsForLevels.Add(tsObj.GetResultAt(segmentIndex))
                    End If
                Else
                    Dim LinkObj As Link = dataFile.TransytData.Network.FindLink(link_loopVariable)
                    allElementsForPenalities.Add(LinkObj)
                    If LinkObj.Modelling.ExcludeFromResultsCalculation.Value Then
                    Else
                        allElementsForLevels.Add(LinkObj.GetResult(segmentIndex))
                    End If
                End If
            Next
            'Side
            For Each side_loopVariable As String In collection.ResultantPedCrossings.ValueCsv
                ' Each entry names a pedestrian side, but the whole crossing is looked up and all
                ' of its sides are added, not only the named one.
                Dim pedCodeKey As New PedestrianSideId(side_loopVariable)
                Dim pedX As PedestrianCrossing = dataFile.TransytData.Network.FindPedestrianCrossing(pedCodeKey)
                For Each siden_loopvariable As Side In pedX.Sides
                    allElementsForPenalities.Add(siden_loopvariable)
                    ' Uses the same exclusion rule as the network total: the side's own flag or
                    ' the network-wide pedestrian exclusion.
                    If siden_loopvariable.Modelling.ExcludeFromResultsCalculation.Value Or dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianLinks.Value = True Then
                    Else
                        allElementsForLevels.Add(siden_loopvariable.Resultss(segmentIndex))
                    End If
                Next
            Next

            TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allElementsForLevels, ColResults, Totaliser.TotallingMode.Space)

            'Contrller Penalties For Collection
            Dim colContPen As Double = 0
            ' For each listed id, every controller stream whose UniqueID matches contributes its
            ' penalty cost for this segment. An id listed twice is counted twice, and an id with
            ' no match adds 0.
            For Each contArmID As String In collection.ResultantControllerStreams.ValueCsv
                Dim contPen As Double = 0
                For Each contStream_loopVariable As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                    If contStream_loopVariable.UniqueID.Value = contArmID Then
                        contPen += contStream_loopVariable.getResultObj(segmentIndex).CostOfPenalties.Value
                    End If
                Next

                ' The cost is added to the collection's advanced performance index before
                ' UpdateCollectionSummary copies that index into the headline value.
                ColResults.Advanced.PerformanceIndex.Value += contPen
                colContPen += contPen
            Next
            ' This runs after the totalling and penalty steps, because the summary reads the
            ' totalled DOS, delays and adjusted index.
            UpdateCollectionSummary(dataFile, ColResults, allElementsForPenalities)
            ' The penalty field reports only the controller streams listed in the collection.
            ColResults.Advanced.ControllerStreamPenalties.Value = colContPen
        End Sub

        ''' <summary>
        ''' For each kind of element, totals the results of segments 1..N into slot 0 in Time mode;
        ''' for example, with N = 3, slot 0 receives the total of slots 1, 2 and 3. With one segment
        ''' it returns at once and writes nothing.
        ''' </summary>
        Private Shared Sub TotalTimeSegments(ByVal dataFile As DataFileNS.DataFileTransyt)
            Dim segmentCount As Integer = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value
            If segmentCount = 1 Then Exit Sub
            For Each link_loopVariable As Link In dataFile.TransytData.Network.Links.Links
                Dim LinkResULT0 As LinkResults = link_loopVariable.GetResult(0)
                Dim allSegments As New List(Of IModelObject)
                For x As Integer = 1 To segmentCount
                    allSegments.Add(link_loopVariable.GetResult(x))
                Next
                TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allSegments, LinkResULT0, Totaliser.TotallingMode.Time)
            Next

            For Each arm_loopVariable As Arm In dataFile.TransytData.Network.Arms.Arms
                For Each tS_loopVariable As TrafficStream In arm_loopVariable.TrafficStreams.TrafficStreams
                    ' Traffic streams carry four separate result sets (overall, normal, bus and
                    ' tram), and each one is totalled independently into its own slot 0.
                    Dim TrafficStreamResult0 As TrafficStreamResults = tS_loopVariable.GetResultAt(0)
                    Dim allSegments1 As New List(Of IModelObject)
                    For x As Integer = 1 To segmentCount
                        allSegments1.Add(tS_loopVariable.GetResultAt(x))
                    Next
                    TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allSegments1, TrafficStreamResult0, Totaliser.TotallingMode.Time)

                    Dim segreg0 As NormalResults = tS_loopVariable.GetNormalResultAt(0)
                    Dim allsegReg0 As New List(Of IModelObject)
                    For x As Integer = 1 To segmentCount
                        allsegReg0.Add(tS_loopVariable.GetNormalResultAt(x))
                    Next
                    TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allsegReg0, segreg0, Totaliser.TotallingMode.Time)

                    Dim segCoord0 As BusResults = tS_loopVariable.GetBusResultAt(0)
                    Dim allsegcoor0 As New List(Of IModelObject)
                    For x As Integer = 1 To segmentCount
                        allsegcoor0.Add(tS_loopVariable.GetBusResultAt(x))
                    Next
                    TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allsegcoor0, segCoord0, Totaliser.TotallingMode.Time)

                    Dim segIas0 As TramResults = tS_loopVariable.GetTramResultAt(0)
                    Dim allsegIas0 As New List(Of IModelObject)
                    For x As Integer = 1 To segmentCount
                        allsegIas0.Add(tS_loopVariable.GetTramResultAt(x))
                    Next
                    TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allsegIas0, segIas0, Totaliser.TotallingMode.Time)
                Next
            Next
            'Side Result
            For Each pedcross_loopvariable As PedestrianCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                For Each sidee_loopVariable As Side In pedcross_loopvariable.Sides
                    Dim Side0 As SideResults = sidee_loopVariable.Resultss(0)
                    Dim allside0 As New List(Of IModelObject)
                    For x As Integer = 1 To segmentCount
                        allside0.Add(sidee_loopVariable.Resultss(x))
                    Next
                    TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allside0, Side0, Totaliser.TotallingMode.Time)
                Next
            Next
            'Controller Stream Result
            For Each contstream_loopvariable As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                ' Controller stream results are totalled as well, so that when TotalNetworkSegment
                ' runs for slot 0, the penalty costs it sums cover the whole period.
                Dim contstreamRES As ControllerStreamResults = contstream_loopvariable.getResultObj(0)

                Dim allsegcont0 As New List(Of IModelObject)
                For x As Integer = 1 To segmentCount
                    allsegcont0.Add(contstream_loopvariable.getResultObj(x))
                Next
                TotaliserHolder.DataTotaliser.TotalChildren(dataFile, allsegcont0, contstreamRES, Totaliser.TotallingMode.Time)
            Next
        End Sub

#Region "UPDATING RESULT OVERVIEW"

        ''' <summary>
        ''' Records the end time, then the duration in seconds worked out from the stored start
        ''' text; for example, a start of 10:00:00 and an end of 10:00:02.5 give 2500 ms / 1000 =
        ''' 2.5. The finish time is written before parsing, so it is kept even when parsing fails.
        ''' Any exception, such as a start time that cannot be parsed, sets the duration to 0.
        ''' </summary>
        Private Shared Sub UpdateRunTimes(ByVal runSummary As IRunSummary, ByVal datetime_end As DateTime)
            Try
                runSummary.RunFinishTime.Value = datetime_end.ToString()
                Dim DurationTime As TimeSpan = (datetime_end - Convert.ToDateTime(runSummary.RunStartTime.Value))
                runSummary.RunDuration.Value = DurationTime.TotalMilliseconds / 1000
            Catch ex As Exception
                runSummary.RunDuration.Value = 0
            End Try
        End Sub
        ''' <summary>
        ''' this method calculate the network DOS and PRC
        ''' </summary>
        ''' <param name="dataFile"></param>
        Private Shared Sub UpdateNetworkSummaries(ByVal dataFile As DataFileNS.DataFileTransyt)

            ' A single finish time is shared by the results of every segment.
            Dim RunFinishtime As DateTime = Now
            Dim startTsStartTime As DateTime = dataFile.DemandSetManager.CurrentDataSet.StartTime.Value
            ' The up-to-date flag is set before the summaries are filled, whatever happens in the
            ' loop.
            dataFile.TransytData.FileDescription.ResultsUptoDate.Value = True

            For Each networkResults_loopVariable As NetworkResults In dataFile.TransytData.Network.NetworkResultss

                ' The segment index comes from the result's own attribute, not from its position
                ' in the list.
                Dim segmentIndex As Integer = networkResults_loopVariable.AttTimesegment.Value
                UpdateRunTimes(networkResults_loopVariable, RunFinishtime)
                If segmentIndex = 0 Then
                    networkResults_loopVariable.ModellingStartTime.Value = startTsStartTime
                Else
                    ' TimeSpan takes hours, minutes and seconds, so segment k begins (k − 1)
                    ' segment lengths, in minutes, after the demand set start. For example, with
                    ' 15-minute segments, segment 3 starts 30 minutes in, and segment 1 starts at
                    ' the demand start just as slot 0 does.
                    networkResults_loopVariable.ModellingStartTime.Value = startTsStartTime + (New TimeSpan(0, dataFile.TransytData.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value * (segmentIndex - 1), 0))
                End If

                networkResults_loopVariable.CycleTimeUsed.Value = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value
                ' The total delay is uniform delay plus random-plus-oversaturation delay, both
                ' read from the totalled results. HighestDOS is the totalled network DOS, not the
                ' per-element maximum found below.
                networkResults_loopVariable.TotalNetworkDelay.Value = networkResults_loopVariable.StopsAndDelays.UniformDelay.Value + networkResults_loopVariable.StopsAndDelays.RandomPlusOversatDelay.Value
                networkResults_loopVariable.HighestDOS.Value = networkResults_loopVariable.FlowsAndSignals.DegreeOfSaturation.Value

                ' Tracks the highest DOS and the id of its element. It starts at 0 and uses a
                ' strict greater-than, so ties keep the first element met, and the id stays empty
                ' if no element has a positive DOS.
                Dim SpareVarDOS As Double = 0
                Dim SpareVarLTS As String = ""

                ' An element whose DOS is at or above this threshold counts as oversaturated.
                Dim spareVarDosthreshold As Double = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.DOSThreshold.Value
                Dim spareVarNumberLTs As Integer = 0
                Dim SpareVarLTSNetwork As Integer = 0

                ' The lowest PRC is tracked separately for signalised and unsignalised elements.
                ' Each starts at Double.MaxValue so the first element of that kind replaces it,
                ' and an empty id means no element of that kind was seen.
                Dim LowestSigPRC As Double = Double.MaxValue
                Dim LowestUNSigPRC As Double = Double.MaxValue
                Dim LowestSigLTS As String = ""
                Dim LowestUNSigLTS As String = ""

                ' Every link, traffic stream and pedestrian side is counted here, including
                ' elements excluded from the totals and sides dropped by the pedestrian-link
                ' option.
                For Each link_loopvariable As Link In dataFile.TransytData.Network.Links.Links

                    Dim LinkResults0 As LinkResults = link_loopvariable.GetResult(segmentIndex)
                    Dim uniqueid As String = link_loopvariable.UniqueID.Value
                    Dim IsSSiganl As Boolean = link_loopvariable.IsSignalControlled.Value

                    Dim DOS As Double = LinkResults0.FlowsAndSignals.DegreeOfSaturation.Value
                    If DOS > SpareVarDOS Then
                        SpareVarDOS = DOS
                        SpareVarLTS = uniqueid
                    End If
                    If DOS >= spareVarDosthreshold Then
                        spareVarNumberLTs += 1
                    End If
                    SpareVarLTSNetwork += 1

                    Dim LinkPrc As Double = LinkResults0.FlowsAndSignals.PracticalReserveCapacity.Value
                    If (IsSSiganl = True) Then
                        If (LinkPrc < LowestSigPRC) Then
                            LowestSigPRC = LinkPrc
                            LowestSigLTS = uniqueid
                        End If
                    Else
                        If (LinkPrc < LowestUNSigPRC) Then
                            LowestUNSigPRC = LinkPrc
                            LowestUNSigLTS = uniqueid
                        End If

                    End If
                Next
                For Each arm_loopVariable As Arm In dataFile.TransytData.Network.Arms.Arms
                    For Each ts_loopVariable As TrafficStream In arm_loopVariable.TrafficStreams.TrafficStreams
                        Dim LinkResults0 As TrafficStreamResults = ts_loopVariable.GetResultAt(segmentIndex)
                        ' Traffic stream ids are built from the stream and its arm instead of
                        ' being read from a stored UniqueID.
                        Dim uniqueid As String = ArmTrafficStreamId.BuildTrafficStreamId(ts_loopVariable, False)
                        Dim IsSSiganl As Boolean = ts_loopVariable.IsSignalControlled.Value
                        Dim DOS As Double = LinkResults0.FlowsAndSignals.DegreeOfSaturation.Value
                        If DOS > SpareVarDOS Then
                            SpareVarDOS = DOS
                            SpareVarLTS = uniqueid
                        End If
                        If DOS >= spareVarDosthreshold Then
                            spareVarNumberLTs += 1
                        End If
                        SpareVarLTSNetwork += 1

                        Dim LinkPrc As Double = LinkResults0.FlowsAndSignals.PracticalReserveCapacity.Value
                        If (IsSSiganl = True) Then
                            If (LinkPrc < LowestSigPRC) Then
                                LowestSigPRC = LinkPrc
                                LowestSigLTS = uniqueid
                            End If
                        Else
                            If (LinkPrc < LowestUNSigPRC) Then
                                LowestUNSigPRC = LinkPrc
                                LowestUNSigLTS = uniqueid
                            End If

                        End If
                    Next
                Next

                For Each ped_loopVariable As PedestrianCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings
                    For Each side_loopVariable As Side In ped_loopVariable.Sides
                        Dim SideResults0 As SideResults = side_loopVariable.Resultss(segmentIndex)
                        Dim uniqueid As String = side_loopVariable.DisplayID.ToString()
                        ' A side counts as signalised when its entry link is signal controlled.
                        Dim IsSSiganl As Boolean = side_loopVariable.EntryLink.IsSignalControlled.Value
                        Dim DOS As Double = SideResults0.FlowsAndSignals.DegreeOfSaturation.Value
                        If DOS > SpareVarDOS Then
                            SpareVarDOS = DOS
                            SpareVarLTS = uniqueid
                        End If
                        If DOS >= spareVarDosthreshold Then
                            spareVarNumberLTs += 1
                        End If
                        SpareVarLTSNetwork += 1

                        Dim LinkPrc As Double = SideResults0.FlowsAndSignals.PracticalReserveCapacity.Value
                        If (IsSSiganl = True) Then
                            If (LinkPrc < LowestSigPRC) Then
                                LowestSigPRC = LinkPrc
                                LowestSigLTS = uniqueid
                            End If
                        Else
                            If (LinkPrc < LowestUNSigPRC) Then
                                LowestUNSigPRC = LinkPrc
                                LowestUNSigLTS = uniqueid
                            End If

                        End If
                    Next
                Next

                networkResults_loopVariable.LTSWithHighestDOS.Value = SpareVarLTS
                ' CInt rounds halves to the even integer, so 1 of 3 gives 33 and 1 of 8 gives
                ' 12.5, which becomes 12. When there are no elements, the percentage keeps its
                ' previous value.
                If SpareVarLTSNetwork > 0 Then
                    networkResults_loopVariable.PercentageOfOversaturatedLTS.Value = CInt(CDbl(100 * spareVarNumberLTs) / SpareVarLTSNetwork)
                End If
                networkResults_loopVariable.NetworkWithinCapacity.Value = (spareVarNumberLTs = 0)
                networkResults_loopVariable.NumberOfOversaturatedLTS.Value = spareVarNumberLTs
                networkResults_loopVariable.LTSWithWorstSignalisedPRC.Value = LowestSigLTS
                networkResults_loopVariable.LTSWithWorstUnsignalisedPRC.Value = LowestUNSigLTS

                ' If one kind has no elements, the other kind's id is used. Otherwise the lower
                ' PRC wins, and a tie goes to the unsignalised element; for example, signalised −4
                ' against unsignalised −4 picks the unsignalised one.
                If (LowestSigLTS = "") Then
                    networkResults_loopVariable.LTSWithWorstOverallPRC.Value = LowestUNSigLTS
                ElseIf (LowestUNSigLTS = "") Then
                    networkResults_loopVariable.LTSWithWorstOverallPRC.Value = LowestSigLTS
                Else
                    If LowestSigPRC < LowestUNSigPRC Then
                        networkResults_loopVariable.LTSWithWorstOverallPRC.Value = LowestSigLTS
                    Else
                        networkResults_loopVariable.LTSWithWorstOverallPRC.Value = LowestUNSigLTS
                    End If
                End If

                ' The advanced index copied here already includes the controller penalties added
                ' in TotalNetworkSegment.
                networkResults_loopVariable.PerformanceIndex.Value = networkResults_loopVariable.Advanced.PerformanceIndex.Value
                Dim contrStreamCost As Double = 0
                ' The controller penalty total is summed again here over every controller stream
                ' for the segment index this result reports.
                For Each contstream_loopvariable As ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                    contrStreamCost += contstream_loopvariable.getResultObj(segmentIndex).CostOfPenalties.Value
                Next
                networkResults_loopVariable.Advanced.ControllerStreamPenalties.Value = contrStreamCost
            Next

        End Sub

        ''' <summary>
        ''' Computes the same summary figures as the network summary, but only over the collection's
        ''' member objects. It is called once per segment from TotalCollectionSegment, after that
        ''' collection's totals and penalties are in place.
        ''' </summary>
        Private Shared Sub UpdateCollectionSummary(dataFile As DataFileNS.DataFileTransyt, ByVal results As CollectionResults, elements As IList(Of IModelObject))
            Dim RunFinishtime As DateTime = Now

            'START TIME
            Dim DemandSetTStartTime As String = CType(dataFile.AnalysisSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).DemandSet.Value
            ' The demand set is taken from the current analysis set. Its reference text has every
            ' "D" removed and is trimmed, then CInt turns it into an index into the demand set
            ' manager; for example, "D2" becomes 2. CInt throws if the remaining text is not a
            ' number.
            DemandSetTStartTime = Trim(DemandSetTStartTime.Replace("D", ""))
            Dim StartDateTime As DateTime = CType(dataFile.DemandSetManager.GetDataSetByIndex(CInt(DemandSetTStartTime)), TRANSYTDataModel.TRANSYTData.DemandSet).StartTime.Value

            Dim segIndex As Integer = results.AttTimesegment.Value
            UpdateRunTimes(results, RunFinishtime)
            ' Segment k starts (k - 1) segment lengths after the demand set start, as in the
            ' network summary.
            If segIndex = 0 Then
                results.ModellingStartTime.Value = StartDateTime
            Else
                results.ModellingStartTime.Value = StartDateTime + (New TimeSpan(0, dataFile.TransytData.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value * (segIndex - 1), 0))
            End If
            results.CycleTimeUsed.Value = dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value
            results.TotalNetworkDelay.Value = results.StopsAndDelays.UniformDelay.Value + results.StopsAndDelays.RandomPlusOversatDelay.Value
            results.HighestDOS.Value = results.FlowsAndSignals.DegreeOfSaturation.Value

            Dim SpareVarDOS As Double = 0
            Dim SpareVarLTS As String = ""

            Dim spareVarDosthreshold As Double = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.DOSThreshold.Value
            Dim spareVarNumberLTs As Integer = 0
            Dim SpareVarLTSNetwork As Integer = 0

            Dim LowestSigPRC As Double = Double.MaxValue
            Dim LowestUNSigPRC As Double = Double.MaxValue
            Dim LowestSigLTS As String = ""
            Dim LowestUNSigLTS As String = ""

            'CALCULATE The network DOS
            For Each item_loopVariable As IModelObject In elements
                ' The −1 placeholders are overwritten in every supported branch, and any other
                ' type throws before they are used.
                Dim DOS As Double = -1
                Dim LinkPrc As Double = -1
                Dim uniqueid As String
                Dim IsSSiganl As Boolean = False
                If TypeOf (item_loopVariable) Is Link Then
                    Dim Link As Link = CType(item_loopVariable, Link)
                    Dim LinkResults0 As LinkResults = Link.GetResult(segIndex)

                    uniqueid = Link.UniqueID.Value
                    IsSSiganl = Link.IsSignalControlled.Value

                    DOS = LinkResults0.FlowsAndSignals.DegreeOfSaturation.Value
                    LinkPrc = LinkResults0.FlowsAndSignals.PracticalReserveCapacity.Value

                ElseIf TypeOf (item_loopVariable) Is TrafficStream Then
                    Dim TrafficStream As TrafficStream = CType(item_loopVariable, TrafficStream)
                    Dim LinkResults0 As TrafficStreamResults = TrafficStream.GetResultAt(segIndex)

                    uniqueid = ArmTrafficStreamId.BuildTrafficStreamId(TrafficStream, False)
                    IsSSiganl = TrafficStream.IsSignalControlled.Value

                    DOS = LinkResults0.FlowsAndSignals.DegreeOfSaturation.Value
                    LinkPrc = LinkResults0.FlowsAndSignals.PracticalReserveCapacity.Value
                ElseIf TypeOf (item_loopVariable) Is PathSegmentsPathSegment Then
                    Dim Segment As PathSegmentsPathSegment = CType(item_loopVariable, PathSegmentsPathSegment)
                    Dim LinkResults0 As PathSegmentResults = Segment.GetResult(segIndex)

                    uniqueid = Segment.UniqueID.Value
                    IsSSiganl = Segment.IsSignalControlled.Value

                    DOS = LinkResults0.FlowsAndSignals.DegreeOfSaturation.Value
                    LinkPrc = LinkResults0.FlowsAndSignals.PracticalReserveCapacity.Value
                ElseIf TypeOf (item_loopVariable) Is Side Then
                    Dim SideObj As Side = CType(item_loopVariable, Side)
                    Dim LinkResults0 As SideResults = SideObj.Resultss(segIndex)

                    uniqueid = SideObj.DisplayID.ToString()
                    ' A side counts as signalised when its parent crossing has a controller
                    ' stream, unlike the network summary, which checks the entry link.
                    IsSSiganl = SideObj.Parent.ControllerStreamObj IsNot Nothing

                    DOS = LinkResults0.FlowsAndSignals.DegreeOfSaturation.Value
                    LinkPrc = LinkResults0.FlowsAndSignals.PracticalReserveCapacity.Value
                Else
                    Throw New NotImplementedException("Unsupported Type")
                End If

                If DOS > SpareVarDOS Then
                    SpareVarDOS = DOS
                    SpareVarLTS = uniqueid
                End If
                If DOS >= spareVarDosthreshold Then
                    spareVarNumberLTs += 1
                End If
                SpareVarLTSNetwork += 1

                If (IsSSiganl = True) Then
                    If (LinkPrc < LowestSigPRC) Then
                        LowestSigPRC = LinkPrc
                        LowestSigLTS = uniqueid
                    End If
                Else
                    If (LinkPrc < LowestUNSigPRC) Then
                        LowestUNSigPRC = LinkPrc
                        LowestUNSigLTS = uniqueid
                    End If

                End If

            Next

            results.LTSWithHighestDOS.Value = SpareVarLTS
            ' Unlike the network summary, an empty member list sets the percentage to 0. The same
            ' half-to-even rounding applies otherwise.
            If SpareVarLTSNetwork > 0 Then
                results.PercentageOfOversaturatedLTS.Value = CInt(CDbl(100 * spareVarNumberLTs) / SpareVarLTSNetwork)
            Else
                results.PercentageOfOversaturatedLTS.Value = 0
            End If
            results.NetworkWithinCapacity.Value = (spareVarNumberLTs = 0)
            results.NumberOfOversaturatedLTS.Value = spareVarNumberLTs
            results.LTSWithWorstSignalisedPRC.Value = LowestSigLTS
            results.LTSWithWorstUnsignalisedPRC.Value = LowestUNSigLTS

            ' Uses the same worst-overall rule as the network summary: fall back to whichever kind
            ' was seen, otherwise the lower PRC wins, and a tie goes to unsignalised.
            If (LowestSigLTS = "") Then
                results.LTSWithWorstOverallPRC.Value = LowestUNSigLTS
            ElseIf (LowestUNSigLTS = "") Then
                results.LTSWithWorstOverallPRC.Value = LowestSigLTS
            Else
                If LowestSigPRC < LowestUNSigPRC Then
                    results.LTSWithWorstOverallPRC.Value = LowestSigLTS
                Else
                    results.LTSWithWorstOverallPRC.Value = LowestUNSigLTS
                End If
            End If

            ' The advanced index already includes the controller penalties that
            ' TotalCollectionSegment added before calling this method.
            results.PerformanceIndex.Value = results.Advanced.PerformanceIndex.Value
        End Sub

#End Region

    End Class
End Namespace
