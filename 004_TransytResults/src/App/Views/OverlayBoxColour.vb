' Samples per-cell flow, occupancy and queue values from stopline timestep results for a link or
' traffic stream at the animator's current position, and supplies the colour bands used to shade
' overlay boxes. Each public Sample method reads the current time segment and the animator's
' current and next timestep for the object's cycle time. It then returns Nothing if any lookup or
' consistency check fails, and otherwise passes (current, next) timestep pairs to
' CombineTimesteps, which sums them cell by cell and optionally interpolates. FlowSample and
' FlowSeries carry the result. OverlayColourScheme builds its band lists once from the network DOS
' threshold and the overlay alpha, and FindBand returns the first band in list order that contains
' a value.
Imports System.Drawing
Imports TRANSYTAPI
Imports TRANSYTNetcon
Imports TRANSYTNetcon.Netcon
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports App.Common
Imports App.Links
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Utilities
Imports LaneOccupancy
Imports LevelOfService
Imports NetworkModel
Imports TransytResults

Namespace App.Views
    ''' <summary>
    ''' Holds no state; every call reads the animator position and results afresh from the view, so
    ''' samples follow the animation as it advances.
    ''' </summary>
    Friend Class LinkFlowSampler

        ''' <summary>
        ''' Samples one link, narrowed to the upstream source whose link Id equals sourceId. With a
        ''' single upstream source it takes the whole-link path through CombineTimesteps. Otherwise
        ''' it builds flow and occupancy from per-source cell breakdowns, leaving the queue series
        ''' empty and the source value at zero.
        ''' </summary>
        Public Shared Function SampleLinkFlowByName(view As TransytNetconView, viewLink As ViewObjectLink, sourceId As String) As FlowSample

            ' Animator timestep indices depend on the cycle time, so the current and next steps
            ' are computed from this link's own cycle time rather than a network-wide value.
            Dim cycleTime As Integer = viewLink.link.xDataNodeItemLink.Modelling.Advanced.CycleTime.Value
            Dim segment As Integer = view.DataFile.TimeSegmentManager.CurrentTimeSegment
            Dim currentStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(cycleTime)
            Dim nextStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.NextTimestep(cycleTime)
            ' Used directly as the interpolation weight between the current and next timesteps.
            Dim fraction As Double = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimeStepPercentage(cycleTime)

            ' A current segment of 0 is treated as having no results to sample.
            If (segment = 0) Then
                Return Nothing
            End If

            ' There is no results object for this segment, so there is nothing to read.
            If (view.DataFileTransyt(segment) Is Nothing) Then
                Return Nothing
            End If

            Dim approach As NetworkModel.Approach = view.DataFileTransyt(segment).InputData.FindLink(viewLink.link.xDataNodeItemLink)

            If (approach Is Nothing) Then
                Return Nothing
            End If

            ' Rejects results whose time-segment count differs from the count the file now
            ' defines, rather than reading results built for a different segment layout.
            If (view.DataFileTransyt(segment).InputData.NumberOfTimesegments <> view.DataFile.TimeSegmentManager.NumberOfTimeSegments) Then
                Return Nothing
            End If

            ' currentStep and nextStep index the results' timestep list below. If the result count
            ' differed from the animator's count, those indices would point at the wrong time or
            ' fall out of range.
            If (approach.Stopline.Timesteps.Count() <> view.DataFileTransyt.AnimatorTRANSYT.NumberOfTimesteps(cycleTime)) Then
                Return Nothing
            End If

            ' Indexing the segment results by approach gives that stopline's result set. The two
            ' timesteps taken from it bracket the animation time.
            Dim stoplineSet As IStoplineSet = view.DataFileTransyt(segment)(approach)
            Dim currentLink As App.Stopline.Timesteps.LinkTimestepBase = stoplineSet.Results.timesteps(currentStep)
            Dim nextLink As App.Stopline.Timesteps.LinkTimestepBase = stoplineSet.Results.timesteps(nextStep)

            ' With exactly one upstream source, sourceId is not consulted. The link's total cell
            ' values are sampled instead, which also gives queue and source-queue data that the
            ' per-source branch below does not produce.
            If (stoplineSet.InputData.UpstreamSources.Count() = 1) Then

                Dim timestepPairs As New List(Of Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean))

                ' CombineTimesteps never reads the third tuple item, so the False here has no
                ' effect on the result.
                timestepPairs.Add(New Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean)(currentLink, nextLink, False))

                Dim sample As FlowSample = CombineTimesteps(view, timestepPairs, fraction)

                Return sample

            End If

            ' Linear search by exact Id match. The first matching source wins.
            Dim source As LinkSource = Nothing

            For Each current As LinkSource In stoplineSet.InputData.UpstreamSources

                If (current._upstreamLink.Id = sourceId) Then

                    source = current

                    Exit For

                End If

            Next

            ' An Id that matches no upstream source yields no sample rather than a zero series.
            If (source Is Nothing) Then
                Return Nothing
            End If

            ' The cell count comes from the current timestep. The next timestep is indexed with
            ' the same i, so it must have at least as many cells.
            Dim lastCell As Integer = (currentLink.Cells.Length - 1)

            Dim flowData As New List(Of Double)()
            Dim occupancyData As New List(Of Double)()

            For i As Integer = 0 To lastCell

                Dim flow As Double = 0.0R
                Dim nextFlow As Double = 0.0R
                Dim occupancy As Double = 0.0R
                Dim nextOccupancy As Double = 0.0R
                Dim cell As CellTimestepBase = currentLink.Cells(i)
                Dim nextCell As CellTimestepBase = nextLink.Cells(i)

                ' Only cells of this type carry a per-source breakdown. Any other cell adds 0, so
                ' the series still keeps exactly one entry per cell. The next cell is cast the
                ' same way, which assumes the same cell type at the same index in both timesteps.
                If (TypeOf cell Is SourceStoplineTimestep) Then

                    Dim sourceCell As SourceStoplineTimestep = DirectCast(cell, SourceStoplineTimestep)
                    Dim nextSourceCell As SourceStoplineTimestep = DirectCast(nextCell, SourceStoplineTimestep)

                    flow += sourceCell.FlowBySource(source).hour
                    nextFlow += nextSourceCell.FlowBySource(source).hour

                    occupancy += sourceCell.OccupancyBySource(source).value
                    nextOccupancy += nextSourceCell.OccupancyBySource(source).value
                End If

                ' This is the same linear formula as Interpolate. For example, fraction 0.5 with
                ' flow 300 and nextFlow 500 gives 400. When the option is off, the current
                ' timestep's value is kept.
                If (view.GraphicsOptionsFileTransyt.InterpolateValues.Value) Then

                    flow += fraction * (nextFlow - flow)
                    occupancy += fraction * (nextOccupancy - occupancy)
                End If

                flowData.Add(flow)
                occupancyData.Add(occupancy)
            Next

            ' The queue series here is an empty list and the source value is 0. Callers cannot
            ' assume QueueData has as many entries as FlowData.
            Dim sourceSample As FlowSample = New FlowSample(New FlowSeries(flowData), New FlowSeries(occupancyData), New FlowSeries(New List(Of Double)()), 0.0)

            Return sourceSample

        End Function

        ''' <summary>
        ''' Samples a traffic stream, keeping only approaches with an upstream source whose Id
        ''' begins with sourceId followed by "/". For example, sourceId "R1" matches "R1/3" but not
        ''' "R10/3". Matching approaches contribute their whole-approach totals, not per-source
        ''' values.
        ''' </summary>
        Public Shared Function SampleTrafficStreamFlowByName(view As TransytNetconView, viewStream As ViewObjectTrafficStream, sourceId As String) As FlowSample

            Dim cycleTime As Integer = viewStream.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value
            Dim segment As Integer = view.DataFile.TimeSegmentManager.CurrentTimeSegment
            Dim currentStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(cycleTime)
            Dim nextStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.NextTimestep(cycleTime)
            Dim fraction As Double = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimeStepPercentage(cycleTime)

            If (segment = 0) Then
                Return Nothing
            End If

            If (view.DataFileTransyt(segment) Is Nothing) Then
                Return Nothing
            End If

            ' The stream resolves to a single object whose Links are the approaches summed below.
            Dim stream As CtmLink = view.DataFileTransyt(segment).InputData.FindStoplineByStream(viewStream.Trafficstream.xDataNodeItemTrafficstream)

            If (stream Is Nothing) Then
                Return Nothing
            End If

            If (view.DataFileTransyt(segment).InputData.NumberOfTimesegments <> view.DataFile.TimeSegmentManager.NumberOfTimeSegments) Then
                Return Nothing
            End If

            ' Only the stream's timestep count is checked. Each approach's result list is then
            ' indexed with the same currentStep and nextStep.
            If (stream.Timesteps.Count() <> view.DataFileTransyt.AnimatorTRANSYT.NumberOfTimesteps(cycleTime)) Then
                Return Nothing
            End If

            Dim timestepPairs As New List(Of Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean))

            For Each approach As NetworkModel.Approach In stream.Links

                Dim upstreamSourceOnRouteOfInterest As Boolean = False

                ' The loop does not exit on a match. The flag simply ends up True if any source
                ' matches.
                For Each source As LinkSource In approach.UpstreamSources

                    If (source._upstreamLink.Id.StartsWith(sourceId & "/")) Then

                        upstreamSourceOnRouteOfInterest = True
                    End If
                Next

                If (upstreamSourceOnRouteOfInterest) Then

                    Dim stoplineSet As IStoplineSet = view.DataFileTransyt(segment)(approach)
                    Dim currentLink As App.Stopline.Timesteps.LinkTimestepBase = stoplineSet.Results.timesteps(currentStep)
                    Dim nextLink As App.Stopline.Timesteps.LinkTimestepBase = stoplineSet.Results.timesteps(nextStep)
                    timestepPairs.Add(New Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean)(currentLink, nextLink, False))
                End If
            Next

            ' If no approach matched, the list is empty. CombineTimesteps then returns one-entry
            ' series of zeros and a source value of 0, not Nothing.
            Return CombineTimesteps(view, timestepPairs, fraction)

        End Function

        ''' <summary>
        ''' Sums flow, occupancy and queue across all pairs for each cell index, optionally
        ''' interpolating each sum toward the next timestep. It also takes a source-queue value from
        ''' any SourceLink pair. The cell count comes from the first pair, so every other pair must
        ''' have at least that many cells.
        ''' </summary>
        Private Shared Function CombineTimesteps(view As TransytNetconView, timestepPairs As List(Of Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean)), fraction As Double) As FlowSample

            ' When the list is empty, lastCell stays 0, so the loop below still runs once and
            ' emits a single zero per series.
            Dim lastCell As Integer = 0

            If (timestepPairs.Count > 0) Then

                lastCell = timestepPairs(0).Item1.Cells.Length - 1
            End If

            Dim flowData As New List(Of Double)()
            Dim occupancyData As New List(Of Double)()
            Dim queueData As New List(Of Double)()

            For i As Integer = 0 To lastCell

                Dim flow As Double = 0.0R
                Dim nextFlow As Double = 0.0R
                Dim occupancy As Double = 0.0R
                Dim nextOccupancy As Double = 0.0R
                Dim queue As Double = 0.0R
                Dim nextQueue As Double = 0.0R

                ' Values are summed across pairs before interpolation. Because interpolation is
                ' linear, this gives the same result as interpolating each pair and then summing.
                For Each current As Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean) In timestepPairs

                    Dim cell As CellTimestepBase = current.Item1.Cells(i)
                    Dim nextCell As CellTimestepBase = current.Item2.Cells(i)

                    flow += cell.Flow.hour
                    nextFlow += nextCell.Flow.hour
                    occupancy += cell.Occupancy.value
                    nextOccupancy += nextCell.Occupancy.value
                    queue += cell.Queue.value
                    nextQueue += nextCell.Queue.value
                Next

                ' This option controls only the three per-cell series. The source queue below is
                ' interpolated without checking it.
                If (view.GraphicsOptionsFileTransyt.InterpolateValues.Value) Then

                    flow = Interpolate(fraction, flow, nextFlow)
                    occupancy = Interpolate(fraction, occupancy, nextOccupancy)
                    queue = Interpolate(fraction, queue, nextQueue)
                End If

                flowData.Add(flow)
                occupancyData.Add(occupancy)
                queueData.Add(queue)
            Next

            ' Only pairs whose current timestep is a SourceLink contribute. Each such pair
            ' overwrites sourceQueue, so the last one in list order sets the value instead of the
            ' values being summed.
            Dim sourceQueue As Double = 0.0R

            For Each current As Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean) In timestepPairs

                If (TypeOf current.Item1 Is SourceLink) Then

                    ' Item2 is cast without a type check, which assumes the next timestep for the
                    ' same approach is also a SourceLink.
                    Dim currentQueue As Double = DirectCast(current.Item1, SourceLink).SourceQueue.value
                    Dim nextSourceQueue As Double = DirectCast(current.Item2, SourceLink).SourceQueue.value

                    sourceQueue = Interpolate(fraction, currentQueue, nextSourceQueue)

                End If

            Next

            Dim sourceData As Double = sourceQueue

            Return New FlowSample(New FlowSeries(flowData), New FlowSeries(occupancyData), New FlowSeries(queueData), sourceData)

        End Function

        ''' <summary>
        ''' Linear interpolation. Fraction 0 returns startValue and 1 returns endValue. For example,
        ''' fraction 0.25 with 100 and 200 gives 100 + 0.25 × 100 = 125. Fractions outside 0 to 1
        ''' extrapolate.
        ''' </summary>
        Private Shared Function Interpolate(fraction As Double, startValue As Double, endValue As Double) As Double

            Return startValue + fraction * (endValue - startValue)

        End Function

        ''' <summary>
        ''' Unwraps the view object to its data link, so view-driven and data-driven callers share
        ''' one sampling path.
        ''' </summary>
        Public Shared Function SampleViewLink(view As TransytNetconView, viewLink As ViewObjectLink) As FlowSample

            Return SampleLinkFromDataLink(view, viewLink.link.xDataNodeItemLink)

        End Function

        ''' <summary>
        ''' Samples a single link's whole-stopline totals. It runs the same guards as the other
        ''' samplers, except that the stopline set is fetched before the segment-count check. Its
        ''' single pair yields full flow, occupancy, queue and source-queue data.
        ''' </summary>
        Public Shared Function SampleLinkFromDataLink(view As TransytNetconView, dataLink As TRANSYTDataModel.TRANSYTData.ILink) As FlowSample

            Dim cycleTime As Integer = dataLink.Modelling.Advanced.CycleTime.Value
            Dim segment As Integer = view.DataFile.TimeSegmentManager.CurrentTimeSegment
            Dim currentStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(cycleTime)
            Dim nextStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.NextTimestep(cycleTime)
            Dim fraction As Double = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimeStepPercentage(cycleTime)

            If (segment = 0) Then

                Return Nothing
            End If

            If (view.DataFileTransyt(segment) Is Nothing) Then

                Return Nothing
            End If

            Dim link As NetworkModel.Approach = view.DataFileTransyt(segment).InputData.FindLink(dataLink)

            If (link Is Nothing) Then

                Return Nothing
            End If

            Dim iresults As IStoplineSet = view.DataFileTransyt(segment)(link)

            If (view.DataFileTransyt(segment).InputData.NumberOfTimesegments <> view.DataFile.TimeSegmentManager.NumberOfTimeSegments) Then
                Return Nothing
            End If

            If (link.Stopline.Timesteps.Count() <> view.DataFileTransyt.AnimatorTRANSYT.NumberOfTimesteps(cycleTime)) Then
                Return Nothing
            End If

            Dim intervalResults As IStoplineResults = iresults.Results
            Dim lastTimestepStart As App.Stopline.Timesteps.LinkTimestepBase = intervalResults.timesteps(currentStep)
            Dim nextTimestepStart As App.Stopline.Timesteps.LinkTimestepBase = intervalResults.timesteps(nextStep)

            Dim timestepsResults As New List(Of Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean))
            ' The True flag is not read by CombineTimesteps.
            timestepsResults.Add(New Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean)(lastTimestepStart, nextTimestepStart, True))

            Dim sample As FlowSample = CombineTimesteps(view, timestepsResults, fraction)

            Return sample
        End Function

        ''' <summary>
        ''' Samples every approach of a traffic stream with no source filter, summing their cell
        ''' values through CombineTimesteps.
        ''' </summary>
        Public Shared Function SampleTrafficStream(view As TransytNetconView, viewStream As ViewObjectTrafficStream) As FlowSample

            Dim cycleTime As Integer = viewStream.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value
            Dim segment As Integer = view.DataFile.TimeSegmentManager.CurrentTimeSegment
            Dim currentStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(cycleTime)
            Dim nextStep As Integer = view.DataFileTransyt.AnimatorTRANSYT.NextTimestep(cycleTime)
            Dim fraction As Double = view.DataFileTransyt.AnimatorTRANSYT.CurrentTimeStepPercentage(cycleTime)

            If (segment = 0) Then
                Return Nothing
            End If

            If (view.DataFileTransyt(segment) Is Nothing) Then
                Return Nothing
            End If

            Dim stream As CtmLink = view.DataFileTransyt(segment).InputData.FindStoplineByStream(viewStream.Trafficstream.xDataNodeItemTrafficstream)

            If (stream Is Nothing) Then
                Return Nothing
            End If

            If (view.DataFileTransyt(segment).InputData.NumberOfTimesegments <> view.DataFile.TimeSegmentManager.NumberOfTimeSegments) Then
                Return Nothing
            End If

            If (stream.Timesteps.Count() <> view.DataFileTransyt.AnimatorTRANSYT.NumberOfTimesteps(cycleTime)) Then
                Return Nothing
            End If

            Dim timestepPairs As New List(Of Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean))

            For Each current As NetworkModel.Approach In stream.Links

                ' Each approach's results are indexed with steps derived from the stream's cycle
                ' time. The timestep-count check above covers the stream, not each approach.
                Dim stoplineSet As IStoplineSet = view.DataFileTransyt(segment)(current)
                Dim currentTimestep As App.Stopline.Timesteps.LinkTimestepBase = stoplineSet.Results.timesteps(currentStep)
                Dim nextTimestep As App.Stopline.Timesteps.LinkTimestepBase = stoplineSet.Results.timesteps(nextStep)
                timestepPairs.Add(New Tuple(Of App.Stopline.Timesteps.LinkTimestepBase, App.Stopline.Timesteps.LinkTimestepBase, Boolean)(currentTimestep, nextTimestep, False))
            Next

            Return CombineTimesteps(view, timestepPairs, fraction)
        End Function

    End Class

    ''' <summary>
    ''' Immutable holder for one sample. It contains three per-cell series plus a single
    ''' source-queue value, which is 0 wherever no SourceLink pair was combined.
    ''' </summary>
    Public Class FlowSample

        Public ReadOnly FlowData As FlowSeries
        Public ReadOnly OccupancyData As FlowSeries
        Public ReadOnly QueueData As FlowSeries
        Public ReadOnly SourceData As Double

        Public Sub New(flowDataIn As FlowSeries, occupancyDataIn As FlowSeries, queueDataIn As FlowSeries, sourceDataIn As Double)

            Me.FlowData = flowDataIn
            Me.OccupancyData = occupancyDataIn
            Me.QueueData = queueDataIn
            Me.SourceData = sourceDataIn
        End Sub
    End Class

    ''' <summary>
    ''' Wraps the list passed in by reference. Values shares that list instead of copying it.
    ''' </summary>
    Public Class FlowSeries

        Public ReadOnly Values As List(Of Double)

        Public Sub New(timestepsDataIn As List(Of Double))

            Me.Values = timestepsDataIn
        End Sub
    End Class

    ''' <summary>
    ''' Colour bands for each overlay-box measure, fixed when the scheme is constructed from the
    ''' view's current DOS threshold and overlay alpha. A later change to either setting needs a new
    ''' instance. Band order matters because FindBand returns the first band that contains a value.
    ''' </summary>
    Public Class OverlayColourScheme

        Private _dosColours As IList(Of RangeBand)

        Private _utilisedStorageColours As IList(Of RangeBand)

        Private _practicalReservedCapacityColours As IList(Of RangeBand)

        Private _meanDelayPerVehicleColours As IList(Of RangeBand)

        Private _meanStopsPerVehicleColours As IList(Of RangeBand)

        Private _meanJourneySpeedColours As IList(Of RangeBand)

        Private _optimisationLevelColours As IList(Of RangeBand)

        Private _levelOfServiceColours As IList(Of RangeBand)

        Public ReadOnly Property DoSColours As IList(Of RangeBand)
            Get
                Return Me._dosColours
            End Get
        End Property

        Public ReadOnly Property UtilisedStorageColours As IList(Of RangeBand)
            Get
                Return Me._utilisedStorageColours
            End Get
        End Property

        Public ReadOnly Property PracticalReservedCapacityColours As IList(Of RangeBand)
            Get
                Return Me._practicalReservedCapacityColours
            End Get
        End Property

        Public ReadOnly Property MeanDayPerVehicleColours As IList(Of RangeBand)
            Get
                Return Me._meanDelayPerVehicleColours
            End Get
        End Property

        Public ReadOnly Property MeanStopsPerVehicleColours As IList(Of RangeBand)
            Get
                Return Me._meanStopsPerVehicleColours
            End Get
        End Property

        Public ReadOnly Property MeanJourneySpeedColours As IList(Of RangeBand)
            Get
                Return Me._meanJourneySpeedColours
            End Get
        End Property

        Public ReadOnly Property OptimisationLevelColours As IList(Of RangeBand)
            Get
                Return Me._optimisationLevelColours
            End Get
        End Property

        Public ReadOnly Property LevelOfServiceColours As IList(Of RangeBand)
            Get
                Return Me._levelOfServiceColours
            End Get
        End Property

        Public Sub New(transytData As TransytNetconView)

            ' The DOS bands are placed relative to this threshold. With a threshold of 90, the
            ' bands run from 100 upward, 90 to 100, 80 to 90, and below 80.
            Dim dosThreshold As Double = transytData.DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.DOSThreshold.Value
            ' Most bands use this alpha as is. The most severe DOS, delay and speed bands use
            ' alpha × 1.75, capped at 1. For example, 0.4 becomes 0.7, and 0.8 becomes 1.
            Dim alpha As Double = transytData.GraphicsOptionsFileTransyt.OverlayBoxAlpha.Value

            Me._dosColours = New List(Of RangeBand)()
            ' The top DOS band has no upper bound and a fixed colour, so any value from 100 upward
            ' falls into it.
            Me._dosColours.Add(New RangeBand(100.0R, Nothing, New Colour(100.0R, 0.0R, 0.0R), Math.Min(1.0R, alpha * 1.75), String.Format(Localisation.Translator.Translate(">=100%")), False, True))
            Me._dosColours.Add(New RangeBand(dosThreshold, 100.0R, AppState.TitleTextColor, alpha, String.Format(Localisation.Translator.Translate(">={0}% and <100%"), dosThreshold), False, True))
            Me._dosColours.Add(New RangeBand(dosThreshold - 10.0R, dosThreshold, AppState.LabelTextColor, alpha, String.Format(Localisation.Translator.Translate(">={0}% and <{1}%"), dosThreshold - 10.0R, dosThreshold), False, True))
            ' The lowest DOS band has no lower bound, so every value below the threshold minus 10
            ' lands here.
            Me._dosColours.Add(New RangeBand(Nothing, dosThreshold - 10.0R, AppState.DefaultTextColor, alpha, String.Format(Localisation.Translator.Translate("<{0}%"), New Object() {dosThreshold - 10.0R}), False, False))
            Me._utilisedStorageColours = New List(Of RangeBand)()
            ' Utilised storage uses fixed cut-offs at 75 and 100, independent of the DOS
            ' threshold.
            Me._utilisedStorageColours.Add(New RangeBand(100.0R, Nothing, AppState.TitleTextColor, alpha, String.Format(Localisation.Translator.Translate(">=100%")), False, True))
            Me._utilisedStorageColours.Add(New RangeBand(75.0R, 100.0R, AppState.LabelTextColor, alpha, String.Format(Localisation.Translator.Translate(">75% and <100%")), False, False))
            Me._utilisedStorageColours.Add(New RangeBand(Nothing, 75.0R, AppState.DefaultTextColor, alpha, String.Format(Localisation.Translator.Translate("<=75%")), True, False))
            Me._practicalReservedCapacityColours = New List(Of RangeBand)()
            ' For practical reserved capacity, low values are the severe end, so the band order
            ' runs from the bottom of the scale upward.
            Me._practicalReservedCapacityColours.Add(New RangeBand(Nothing, 0.0R, AppState.TitleTextColor, alpha, String.Format(Localisation.Translator.Translate("<=0")), True, False))
            Me._practicalReservedCapacityColours.Add(New RangeBand(0.0R, 10.0R, AppState.LabelTextColor, alpha, String.Format(Localisation.Translator.Translate(">0 and <10")), False, False))
            Me._practicalReservedCapacityColours.Add(New RangeBand(10.0R, Nothing, AppState.DefaultTextColor, alpha, String.Format(Localisation.Translator.Translate(">=10")), False, True))
            Me._meanDelayPerVehicleColours = New List(Of RangeBand)()
            ' Mean delay bands run from the open-ended top band downward, with cut-offs at 20, 55
            ' and 80 seconds.
            Me._meanDelayPerVehicleColours.Add(New RangeBand(80.0R, Nothing, New Colour(100.0R, 0.0R, 0.0R), Math.Min(1.0R, alpha * 1.75), Localisation.Translator.Translate(">80s"), False, False))
            Me._meanDelayPerVehicleColours.Add(New RangeBand(55.0R, 80.0R, AppState.TitleTextColor, alpha, Localisation.Translator.Translate(">55s and <=80s"), True, False))
            Me._meanDelayPerVehicleColours.Add(New RangeBand(20.0R, 55.0R, AppState.LabelTextColor, alpha, Localisation.Translator.Translate(">20s and <=55s"), True, False))
            Me._meanDelayPerVehicleColours.Add(New RangeBand(Nothing, 20.0R, AppState.DefaultTextColor, alpha, Localisation.Translator.Translate("<=20s"), True, False))
            Me._meanStopsPerVehicleColours = New List(Of RangeBand)()
            ' Mean stops labels are passed through untranslated, unlike most other measures.
            Me._meanStopsPerVehicleColours.Add(New RangeBand(200.0R, Nothing, AppState.TitleTextColor, alpha, ">200", False, False))
            Me._meanStopsPerVehicleColours.Add(New RangeBand(100.0R, 200.0R, AppState.LabelTextColor, alpha, ">100 and <=200", True, False))
            Me._meanStopsPerVehicleColours.Add(New RangeBand(Nothing, 100.0R, AppState.DefaultTextColor, alpha, "<=100", True, False))
            Me._meanJourneySpeedColours = New List(Of RangeBand)()
            ' For journey speed, the slowest band is the severe one and gets the fixed colour and
            ' boosted alpha.
            Me._meanJourneySpeedColours.Add(New RangeBand(Nothing, 5.0R, New Colour(100.0R, 0.0R, 0.0R), Math.Min(1.0R, alpha * 1.75), "<5kph", False, False))
            Me._meanJourneySpeedColours.Add(New RangeBand(5.0R, 15.0R, AppState.TitleTextColor, alpha, ">=5kph and <15kph", False, True))
            Me._meanJourneySpeedColours.Add(New RangeBand(15.0R, 30.0R, AppState.LabelTextColor, alpha, ">=15kph and <30kph", False, True))
            Me._meanJourneySpeedColours.Add(New RangeBand(30.0R, Nothing, AppState.DefaultTextColor, alpha, ">=30kph", False, True))
            Me._optimisationLevelColours = New List(Of RangeBand)()
            ' Each optimisation-level band has equal lower and upper bounds, so it is intended to
            ' match one exact numeric code. The labels come from the translator.
            Me._optimisationLevelColours.Add(New RangeBand(22.0R, 22.0R, AppState.AlertColor, alpha, Localisation.Translator.Translate("None"), True, True))
            Me._optimisationLevelColours.Add(New RangeBand(23.0R, 23.0R, AppState.HighlightColor, alpha, Localisation.Translator.Translate("Offsets Only"), True, True))
            Me._optimisationLevelColours.Add(New RangeBand(24.0R, 24.0R, AppState.PassColor, alpha, Localisation.Translator.Translate("Offsets and Green Splits"), True, True))
            Me._levelOfServiceColours = New List(Of RangeBand)()
            ' Grades are grouped in pairs. Each band spans two adjacent values and takes the
            ' colour of the first grade in its pair.
            Me._levelOfServiceColours.Add(New RangeBand(65.0R, 66.0R, New Colour(LevelOfServiceGrader.GradeToColor("A")), alpha, Localisation.Translator.Translate("A, B"), True, True))
            Me._levelOfServiceColours.Add(New RangeBand(67.0R, 68.0R, New Colour(LevelOfServiceGrader.GradeToColor("C")), alpha, Localisation.Translator.Translate("C, D"), True, True))
            Me._levelOfServiceColours.Add(New RangeBand(69.0R, 70.0R, New Colour(LevelOfServiceGrader.GradeToColor("E")), alpha, Localisation.Translator.Translate("E, F"), True, True))
            ' A separate white band labels values that fall under N/A.
            Me._levelOfServiceColours.Add(New RangeBand(78.0R, 78.0R, New Colour(Color.White), alpha, Localisation.Translator.Translate("N/A"), True, True))
        End Sub

        ''' <summary>
        ''' Chooses the band list for the overlay type and returns the first band whose Contains
        ''' accepts the value. It returns Nothing if no band matches, and throws for any type
        ''' without a list, so callers must handle both outcomes.
        ''' </summary>
        Public Function FindBand(boxType As OverlayBoxOption.OverlayBoxType, value As Double) As IStyledLabel

            Select Case boxType

                Case (OverlayBoxOption.OverlayBoxType.Dos)

                    For Each band As RangeBand In Me._dosColours

                        If (band.Contains(value)) Then

                            Return band
                        End If

                    Next

                Case (OverlayBoxOption.OverlayBoxType.Prc)

                    For Each band As RangeBand In Me._practicalReservedCapacityColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next

                Case (OverlayBoxOption.OverlayBoxType.MeanDelay)

                    For Each band As RangeBand In Me._meanDelayPerVehicleColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next

                Case (OverlayBoxOption.OverlayBoxType.MeanStops)

                    For Each band As RangeBand In Me._meanStopsPerVehicleColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next

                Case (OverlayBoxOption.OverlayBoxType.JourneySpeed)

                    For Each band As RangeBand In Me._meanJourneySpeedColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next

                Case (OverlayBoxOption.OverlayBoxType.UtilisedStorage)

                    For Each band As RangeBand In Me._utilisedStorageColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next

                Case (OverlayBoxOption.OverlayBoxType.OptimisationLevel)

                    For Each band As RangeBand In Me._optimisationLevelColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next

                Case (OverlayBoxOption.OverlayBoxType.LevelOfService)

                    For Each band As RangeBand In Me._levelOfServiceColours

                        If (band.Contains(value)) Then

                            Return band
                        End If
                    Next


                Case Else

                    ' An overlay type added to the enumeration without a matching band list ends
                    ' up here, rather than quietly returning no band.
                    Throw New NotImplementedException("The selected overlay type is not implemented with a list of overlay colours")

            End Select

            ' Reached when the chosen list has no band containing the value, such as an
            ' optimisation-level value other than the three listed codes.
            Return Nothing

        End Function

    End Class

End Namespace
