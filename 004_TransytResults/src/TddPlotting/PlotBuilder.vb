' Turns simulation results and signal timings into lists of coloured quads for a time-distance
' diagram, with time on the x axis and link groups stacked on the y axis. BuildPlot picks a
' builder from the Weight value. BuildDispersionPlot carries time windows from each group to the
' next and draws them as slanted bands. BuildCellPlot paints one column per timestep and cell,
' coloured by flow and occupancy, with optional queue extents. Both builders read the data file,
' green period provider and control given to the constructor, and take each group's height from
' the Double its item returns for the data file; BuildDispersionPlot also writes
' MethodOfEffectiveness back onto each item it draws.
Imports App.Utilities
Imports Core
Imports MeasureModel
Imports Graphing
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports NetworkModel
Imports App.Links
Imports App.FileLoading
Imports Framework.Results
Imports FrameworkModelUnits.Flow
Imports FrameworkModelUnits.Duration
Namespace TddPlotting
Friend Class PlotBuilder
    ''' <summary>
    ''' Supplies the cycle time, step count, display toggles, flow threshold and time segment lock
    ''' that the builders read.
    ''' </summary>
    Private _tddControl As TddControl = Nothing
    Private _tddController As TddController = Nothing
    ''' <summary>
    ''' Source of each item's phase intervals and of the phase windows inside a given time range.
    ''' </summary>
    Private _greenPeriods As GreenPeriodProvider = Nothing
    ''' <summary>
    ''' Indexed by time segment number to get that segment's result network; also supplies the
    ''' distance unit used by ToDistance.
    ''' </summary>
    Private _dataFile As TRANSYT.DataFileNS.DataFileTransyt = Nothing
    ''' <summary>
    ''' Works in two passes. The first pass finds the largest cell flow over every group, timestep
    ''' and cell so that colours can be scaled to 0-255. The second pass draws each group after the
    ''' first as a band of height item.tddItem(_dataFile), stacked upwards from 0. Returns Nothing
    ''' when the data file has no network for the chosen time segment, and applyThreshold zeroes the
    ''' flow colour of cells below the control's threshold.
    ''' </summary>
    Private Function BuildCellPlot(linkGroups As List(Of LinkGroup), applyThreshold As Boolean) As XYGraphSeriesList
        Dim plotList As XYGraphSeriesList
        ' When the control locks the time segment, its locked number replaces the current one.
        Dim num_link_utilisation_per_timeseg As Integer = _dataFile.TimeSegmentManager.CurrentTimeSegment
        If _tddControl.LockTimeSegment = True Then
            num_link_utilisation_per_timeseg = _tddControl.LockedTimeSegmentNumber
        End If
        ' tot_timestep_start is the running y offset of the next group. tot_timestep is added to
        ' every timestep index but stays 0 in this method, so each column sits at its own
        ' timestep.
        Dim tot_timestep_start As Double = 0
        Dim tot_timestep As Integer = 0
        Dim res_util_sim As INetwork = _dataFile(num_link_utilisation_per_timeseg)
        If res_util_sim Is Nothing Then
            Return Nothing
        End If
        ' cycle flow unit
        Dim cycle_flow_unit As UnitFlowPCU
        plotList = New XYGraphSeriesList
        ' Starting the maximum at 0.00001 rather than zero keeps the divisor cycle_flow_unit.hour
        ' above zero even when every cell flow is zero.
        cycle_flow_unit = New UnitFlowPCU(0.00001, Cpdm.Units.Kind.Hours)
        For Each item In linkGroups
            If item.links.Count = 0 Then Continue For
            ' The cell count is taken from the group's first link, but the sums below index every
            ' link in the group by the same cell and timestep, so each link needs at least that
            ' many cells and TimeSteps timesteps.
            Dim num_cells = GetCellCount(res_util_sim, item.links.Item(0))
            For signal_group As Integer = 0 To item.network.TimeSteps - 1
                For index As Integer = 0 To num_cells - 1
                    Dim single_flow = SumCellFlow(res_util_sim, item.links, num_link_utilisation_per_timeseg, signal_group, index)
                    cycle_flow_unit = UnitFlowPCU.Max(single_flow, cycle_flow_unit)
                Next
            Next

        Next
        ' The first group only feeds the flow maximum above. The first group drawn sits at y 0,
        ' because tot_timestep_start grows only after a group is drawn.
        Dim firstItem As Boolean = True
        For Each item In linkGroups
            If firstItem Then
                firstItem = False
                Continue For
            End If
            ' Empty groups are skipped before tot_timestep_start grows, so they take no vertical
            ' space.
            If item.links.Count = 0 Then Continue For
            Dim num_cells = GetCellCount(res_util_sim, item.links.Item(0))
            Dim tdd_visualisation As New PlotSeries
            tdd_visualisation.IncludeInvalidPointsInCalculation = True
            ' bar_end is the group's height, and vehicle_width is its negative share per cell, so
            ' the cells fill the band from grp_start - bar_end up to grp_start.
            Dim bar_end As Double = item.tddItem(_dataFile)
            For signal_group As Integer = 0 To item.network.TimeSteps - 1
                Dim grp As Integer = signal_group + tot_timestep
                Dim grp_start As Double = tot_timestep_start + item.tddItem(_dataFile)
                ' num_steps is reset for each timestep and counts down once per cell.
                Dim num_steps As Integer = num_cells
                Dim vehicle_width As Double = -bar_end / Math.Max(1, num_cells)
                For index As Integer = 0 To num_cells - 1
                    Dim q = SumCellFlow(res_util_sim, item.links, num_link_utilisation_per_timeseg, signal_group, index)
                    Dim q0 = SumCellOccupancy(res_util_sim, item.links, num_link_utilisation_per_timeseg, signal_group, index)
                    Dim q1 = SumCellCapacity(res_util_sim, item.links, num_link_utilisation_per_timeseg, signal_group, index)
                    ' Flow is scaled against the largest cell flow, so the busiest cell gets 255.
                    Dim flo As Double = q.hour * 255 / cycle_flow_unit.hour
                    If applyThreshold Then
                        ' With the threshold applied, a NaN flow, or a flow below FlowThreshold
                        ' while ShowFlowThreshold is on, gives 0; otherwise the same scaled value
                        ' is kept.
                        If Double.IsNaN(flo) = False AndAlso Not (_tddControl.ShowFlowThreshold And q.hour < _tddControl.FlowThreshold) Then
                            flo = q.hour * 255 / cycle_flow_unit.hour
                        Else
                            flo = 0
                        End If

                    End If

                    ' Occupancy is the summed Queue over the summed MaxOccupancy, scaled to 255;
                    ' 0/0 yields NaN, which is turned into 0.
                    Dim occ As Double = q0.value * 255 / q1.value
                    If Double.IsNaN(occ) Then occ = 0
                    ' The fourth colour argument is the sum of both scaled values, capped at 200.
                    ' Example: flo 150 and occ 100 give 200.
                    Dim occupancyInd As Double = Math.Min(flo + occ, 200)
                    Dim colour_hsl As New Colour(occ, flo, 0, occupancyInd)
                    num_steps = num_steps - 1
                    ' Each timestep is a column 1/StepsPerSecond wide, centred on grp times that width.
                    ' Example: StepsPerSecond = 0.5 gives width 2, so step 3 spans 5 to 7.
                    Dim tdditemcposvig = 1 / item.network.StepsPerSecond
                    Dim curtimestep = grp * tdditemcposvig
                    Dim p0 As Double = curtimestep - 0.5 * tdditemcposvig
                    Dim p1 As Double = curtimestep + 0.5 * tdditemcposvig
                    ' num_steps was decremented just above, so cell index i uses num_cells - 1 -
                    ' i. Example: bar_end 100 with 4 cells gives vehicle_width -25, so cell 0
                    ' spans grp_start - 100 to grp_start - 75 and cell 3 spans grp_start - 25 to
                    ' grp_start.
                    Dim s0 As Double = num_steps * vehicle_width + grp_start
                    Dim s1 As Double = (num_steps + 1) * vehicle_width + grp_start
                    Dim c0 As New Framework.GenericClasses.Geometry.Vector3D(p0, s0)
                    Dim c1 As New Framework.GenericClasses.Geometry.Vector3D(p0, s1)
                    Dim c2 As New Framework.GenericClasses.Geometry.Vector3D(p1, s0)
                    Dim c3 As New Framework.GenericClasses.Geometry.Vector3D(p1, s1)
                    ' Corners go round the rectangle, (p0,s0), (p0,s1), (p1,s1), (p1,s0), instead
                    ' of crossing it; the queue quads below keep the same order.
                    Dim cycle_entry As New ColouredQuad(c0, c1, c3, c2, True, True)
                    cycle_entry.Colour = colour_hsl
                    tdd_visualisation.Add(cycle_entry)
                Next
            Next
            tdd_visualisation.PointColour = Color.FromArgb(58, 133, 200)
            plotList.Add(tdd_visualisation)
            Dim showQueue As Boolean = False
            ' Queue extents are drawn only when the first link is an Approach whose stopline
            ' is not a cell transmission (Mixed) one.
            If TypeOf (item.links(0)) Is Approach Then
                Dim link As Approach = item.links(0)
                If link.Stopline._modelType <> SideKind.Mixed Then
                    showQueue = True
                Else
                    showQueue = False
                End If
            End If
            If showQueue Then
                ' Duplicate links are dropped before counting, so a link repeated in the group
                ' counts once when matched against its stopline.
                Dim links As New List(Of Approach)
                For Each linkItem As Approach In item.links
                    If links.Contains(linkItem) = False Then
                        links.Add(linkItem)
                    End If
                Next
                ' A single distinct link is measured on its own. When the distinct links number as
                ' many as the stopline's links, the stopline is measured instead. Any other count
                ' leaves iqLink Nothing, and no queue series is added.
                Dim iqLink As Object = Nothing
                If links.Count = 0 Then
                    iqLink = Nothing
                ElseIf links.Count = 1 Then
                    iqLink = links(0)
                ElseIf links.Count = links(0).Stopline.Links.Count() Then
                    iqLink = links(0).Stopline
                End If
                If iqLink Is Nothing = False Then
                    Dim iqVig As New PlotSeries()
                    iqVig.IncludeInvalidPointsInCalculation = True
                    ' The spans are read by timestep index below, so the list needs an entry for
                    ' each of the group's timesteps.
                    Dim _iqPoints As IList(Of PlotBuilder.QueueSpan) = PlotBuilder.GetQueueSpans(_dataFile(num_link_utilisation_per_timeseg), iqLink, num_link_utilisation_per_timeseg)
                    For signal_group As Integer = 0 To item.network.TimeSteps - 1
                        Dim grp As Integer = signal_group + tot_timestep
                        ' Mod keeps the index within 0 to TimeSteps - 1.
                        Dim cyclegroup As Integer = grp Mod item.network.TimeSteps
                        If _iqPoints IsNot Nothing Then
                            Dim iqPoint As QueueSpan = _iqPoints(cyclegroup)
                            Dim distanceStart As Double = Me.ToDistance(iqPoint.QueueStart, iqLink)
                            Dim distanceEnd As Double = Me.ToDistance(iqPoint.QueueEnd, iqLink)
                            ' The queue is measured down from the top of the group's band, the
                            ' same grp_start used for the cells: green runs from the top to the
                            ' queue start and red from the queue start to the queue end. Example:
                            ' top 300, start distance 20 and end distance 80 give green 280 to 300
                            ' and red 220 to 280.
                            Dim start As Double = tot_timestep_start + item.tddItem(_dataFile)
                            Dim tddItemPosition As Double = 1 / item.network.StepsPerSecond

                            Dim curtimestep = grp * tddItemPosition
                            Dim p0 As Double = curtimestep - 0.5 * tddItemPosition
                            Dim p1 As Double = curtimestep + 0.5 * tddItemPosition

                            Dim s0Start As Double = start - distanceStart
                            Dim s0End As Double = start - distanceEnd
                            Dim s1Start As Double = start - 0
                            Dim s1End As Double = start - distanceStart
                            Dim c0 As New Framework.GenericClasses.Geometry.Vector3D(p0, s0Start)
                            Dim c1 As New Framework.GenericClasses.Geometry.Vector3D(p0, s0End)
                            Dim c2 As New Framework.GenericClasses.Geometry.Vector3D(p1, s0Start)
                            Dim c3 As New Framework.GenericClasses.Geometry.Vector3D(p1, s0End)
                            Dim c4 As New Framework.GenericClasses.Geometry.Vector3D(p0, s1Start)
                            Dim c5 As New Framework.GenericClasses.Geometry.Vector3D(p0, s1End)
                            Dim c6 As New Framework.GenericClasses.Geometry.Vector3D(p1, s1Start)
                            Dim c7 As New Framework.GenericClasses.Geometry.Vector3D(p1, s1End)
                            Dim cycle_entry_queue As New ColouredQuad(c0, c1, c3, c2, True, True)
                            Dim cycle_entry_free As New ColouredQuad(c4, c5, c7, c6, True, True)
                            cycle_entry_queue.Colour = New Colour(255, 0, 0)
                            cycle_entry_free.Colour = New Colour(0, 255, 0)
                            iqVig.Add(cycle_entry_queue)
                            iqVig.Add(cycle_entry_free)
                        End If
                    Next
                    plotList.Add(iqVig)
                End If
            End If

            ' Only drawn groups reach this line, so each adds its height to the next group's
            ' offset.
            tot_timestep_start = tot_timestep_start + item.tddItem(_dataFile)
        Next
        Return plotList
    End Function
    ''' <summary>
    ''' Collects the start and end of each queue window. For an Approach they come from its
    ''' LinkQueueResults, and for a CtmLink from its stopline's FlowCalculator results. Any other
    ''' target or result type yields an empty list rather than Nothing.
    ''' </summary>
    Private Shared Function GetQueueSpans(network As INetwork, target As Object, timeSegment As Integer) As IList(Of QueueSpan)
        Dim list As New List(Of QueueSpan)
        If TypeOf target Is Approach Then
            Dim link As Approach = target
            Dim res As IStoplineResults = network(link).Results
            If TypeOf res Is LinkQueueResults Then
                Dim ltRes As LinkQueueResults = res
                For i As Integer = 0 To ltRes.queues.Length - 1
                    Dim lta_queue As QueueWindow = ltRes.queues(i)
                    list.Add(New QueueSpan(lta_queue.QueueStart, lta_queue.QueueEnd))
                Next i
            End If
        End If
        If TypeOf target Is CtmLink Then
            Dim stopline As CtmLink = target
            Dim res As IStoplineDetailedResults = network.Stoplines(stopline).results
            If TypeOf res Is FlowCalculator Then
                Dim stlRes As FlowCalculator = res
                For i As Integer = 0 To stlRes.queues.Length - 1
                    Dim stl_queue As QueueWindow = stlRes.queues(i)
                    list.Add(New QueueSpan(stl_queue.QueueStart, stl_queue.QueueEnd))
                Next i
            End If
        End If

        Return list
    End Function
    ''' <summary>
    ''' Converts a queue value to a distance along the link or stopline
    ''' </summary>
    ''' <param name="value">Queue value</param>
    ''' <param name="target">Link or stopline</param>
    ''' <returns>Distance in the file's distance unit</returns>
    Public Function ToDistance(value As Occupancy, target As Object) As Double
        ' The -1 starting values are always replaced, because unknown target types throw before
        ' the return.
        Dim lengthMetres As Double = -1
        Dim mstotalm As Double = -1
        If TypeOf target Is Approach Then
            Dim approachItem As Approach = target
            lengthMetres = approachItem.Length.metre
            mstotalm = approachItem.Stopline._linkCapacity.value
        ElseIf TypeOf target Is CtmLink Then
            Dim stopline As CtmLink = target
            lengthMetres = stopline._length.metre
            mstotalm = stopline._linkCapacity.value
        Else
            Throw New NotImplementedException("Error, Unknown Type!")
        End If
        ' The queue value is taken as a share of the stopline's _linkCapacity value, scaled to the
        ' link length in metres and converted to the file's unit. Example: 10 of 40 on a 200 m
        ' link gives 50 m.
        Return _dataFile.UnitManager.Distance.ToBaseUnit(value.value / mstotalm * lengthMetres)
    End Function
    ''' <summary>
    ''' Only timestep 0 is inspected, so every timestep of the link is taken to have the same number
    ''' of cells.
    ''' </summary>
    Private Function GetCellCount(network As INetwork, link As Approach) As Integer
        Return network(link).Results.timesteps(0).Cells.Length
    End Function
    ''' <summary>
    ''' For a group of links, add up the cell flow
    ''' </summary>
    Private Function SumCellFlow(network As INetwork, links As List(Of Approach), timeSegment As Integer, timestep As Integer, cell As Integer) As UnitFlowPCU
        ' Adds each link's value in list order, starting from zero. An empty list returns zero,
        ' and a link listed twice is added twice. The network is already the one for the wanted
        ' time segment.
        Dim result As UnitFlowPCU = UnitFlowPCU.Zero
        For Each link As Approach In links
            Dim curinflow As UnitFlowPCU = network(link).Results.timesteps(timestep).Cells(cell).Flow
            result = UnitFlowPCU.Add(result, curinflow)
        Next

        Return result
    End Function
    ''' <summary>
    ''' Same sum for the cell's Queue value, starting from Occupancy.Zero.
    ''' </summary>
    Private Function SumCellOccupancy(network As INetwork, links As List(Of Approach), timeSegment As Integer, timestep As Integer, cell As Integer) As Occupancy
        ' An empty link list gives Occupancy.Zero; with a zero capacity sum, the occupancy ratio
        ' in BuildCellPlot becomes NaN and then 0.
        Dim result As Occupancy = Occupancy.Zero
        For Each link In links
            Dim curinflowSt = network(link).Results.timesteps(timestep).Cells(cell).Queue
            result = Occupancy.Add(result, curinflowSt)
        Next

        Return result
    End Function
    ''' <summary>
    ''' Same sum for the cell's MaxOccupancy value, used as the divisor for occupancy.
    ''' </summary>
    Private Function SumCellCapacity(network As INetwork, links As List(Of Approach), timeSegment As Integer, timestep As Integer, cell As Integer) As Occupancy
        ' Summed over the same links as the queue sum, so numerator and divisor describe the same
        ' cells.
        Dim result As Occupancy = Occupancy.Zero

        For Each link As Approach In links
            Dim curinflow As Occupancy = network(link).Results.timesteps(timestep).Cells(cell).MaxOccupancy
            result = Occupancy.Add(result, curinflow)
        Next

        Return result
    End Function


    ''' <summary>
    ''' Groups are walked in order, with firstItem as the current group's upstream item and
    ''' secondItem the item above that. The first group only seeds firstItem, and time starts at 0
    ''' for the first group drawn. For each drawn group, the windows from the previous group are
    ''' carried forward and drawn as a band that rises by the group's height and slants right by the
    ''' travel offset. They are then stored for the next group, and usePhaseIntervals and
    ''' projectPhaseWindows choose how they are carried.
    ''' </summary>
    Public Function BuildDispersionPlot(linkGroups As List(Of LinkGroup), usePhaseIntervals As Boolean, projectPhaseWindows As Boolean, includeInterGreen As Boolean) As XYGraphSeriesList
        Dim time As Double = 0
        Dim timeDetails As New XYGraphSeriesList
        Dim firstItem As ControlItem = Nothing
        Dim secondItem As ControlItem = Nothing
        Dim _dispersionTimesList As New List(Of TimeWindow)
        For Each piece In linkGroups
            Dim item As ControlItem = piece.tddItem
            Dim tddMainRect As New PlotSeries()
            Dim tddMinorDispersionRects As New PlotSeries()
            tddMainRect.IncludeInvalidPointsInCalculation = True


            If firstItem Is Nothing = False Then
                Dim link As IModelObject = NodeLookup.FindSource(_dataFile, item.ID, firstItem.ID)
                ' With no source link, the group is skipped before firstItem and secondItem
                ' advance, so the next group is paired with the same upstream item.
                If link Is Nothing Then Continue For
                Dim displist__ As List(Of TimeWindow) = _greenPeriods.GetPhaseIntervals(firstItem, GreenPeriodProvider.PeriodTimeBasis.Effective, includeInterGreen)
                Dim tmpList As New List(Of TimeWindow)
                ' While secondItem is Nothing, which is the first group drawn, there is no earlier
                ' band, so the upstream item's effective phase intervals start the chain.
                If secondItem Is Nothing Then
                    _dispersionTimesList = displist__
                    tmpList = displist__
                Else

                    Dim upstreamLink As IModelObject = NodeLookup.FindSource(_dataFile, firstItem.ID, secondItem.ID)
                    ' upstreamOffset is an x shift derived from firstItem's link length and the
                    ' link from secondItem; it moves the earlier windows along to firstItem.
                    Dim upstreamOffset As Double = DelayCalculator.GetSourceCruiseTimeFactor(_dataFile, firstItem.LinkLength, upstreamLink)
                    If projectPhaseWindows = True Then
                        ' Light mode: each shifted earlier window is replaced by the upstream
                        ' item's phase windows inside that shifted range.
                        For Each x In _dispersionTimesList
                            tmpList.AddRange(_greenPeriods.GetPhaseWindows(firstItem, x.StartTime + upstreamOffset, x.EndTime + upstreamOffset, _tddControl.NetworkCycleTime, includeInterGreen))
                        Next
                    Else
                        If usePhaseIntervals = True Then

                            ' Normal mode: the upstream item's own phase intervals replace the
                            ' carried windows at every step.
                            tmpList.AddRange(displist__)
                        Else
                            ' Lightest mode: the earlier windows are shifted intact and keep their
                            ' dispersion times for BuildDispersionQuads.
                            For Each x In _dispersionTimesList
                                tmpList.Add(New TimeWindow(x.StartTime + upstreamOffset, x.EndTime + upstreamOffset, x.StartDispersionTime, x.EndDispersionTime))
                            Next
                        End If
                    End If
                End If
                ' travelOffset is the x shift across the current group, so each window's top edge
                ' is its base edge moved right by travelOffset and up by the group height.
                Dim travelOffset As Double = DelayCalculator.GetSourceCruiseTimeFactor(_dataFile, item.LinkLength, link)
                Dim weightedTotal As Double = 0
                Dim totalLength As Double = 0


                ' Utilisation is averaged over the windows, weighted by each window's length
                ' wrapped to the cycle and measured at the shifted times startPoint.x and
                ' endPoint.x. Example: 20 s at 50 and 10 s at 80 give (1000 + 800) / 30 = 60. This
                ' loop runs before the end times are unwrapped below.
                For Each period In tmpList
                    Dim startPoint As Framework.GenericClasses.Geometry.Vector3D = New Framework.GenericClasses.Geometry.Vector3D(New Framework.GenericClasses.Geometry.Vector3D(period.StartTime, time)) + New Framework.GenericClasses.Geometry.Vector3D(travelOffset, item(_dataFile))
                    Dim endPoint As Framework.GenericClasses.Geometry.Vector3D = New Framework.GenericClasses.Geometry.Vector3D(New Framework.GenericClasses.Geometry.Vector3D(period.EndTime, time)) + New Framework.GenericClasses.Geometry.Vector3D(travelOffset, item(_dataFile))
                    Dim windowLength As Double = CircularRangeMath.GetWrappedLength(CInt(period.StartTime), CInt(period.EndTime), _tddControl.NetworkCycleTime)
                    weightedTotal += CalculateUtilisation(item, startPoint.x, endPoint.x, _tddControl.NetworkCycleTime, includeInterGreen) * windowLength
                    totalLength += windowLength
                Next

                ' An empty window list leaves totalLength at 0, and 0 / 0 in Double gives NaN.
                item.MethodOfEffectiveness = weightedTotal / totalLength


                For Each period In tmpList
                    ' A window that wraps past the cycle end gets the cycle time added to its end,
                    ' so it draws as one unbroken quad. Example: with cycle 90, a window from 80
                    ' to 10 becomes 80 to 100.
                    If period.EndTime < period.StartTime Then
                        period.EndTime += _tddControl.NetworkCycleTime
                    End If
                    Dim c4 As New Framework.GenericClasses.Geometry.Vector3D(period.StartTime, time)
                    Dim c5 As New Framework.GenericClasses.Geometry.Vector3D(c4 + New Framework.GenericClasses.Geometry.Vector3D(travelOffset, item(_dataFile)))
                    Dim c6 As New Framework.GenericClasses.Geometry.Vector3D(period.EndTime, time)
                    Dim c7 As New Framework.GenericClasses.Geometry.Vector3D(c6 + New Framework.GenericClasses.Geometry.Vector3D(travelOffset, item(_dataFile)))

                    tddMainRect.Add(New ColouredQuad(c4, c5, c7, c6, True, True))
                    tddMainRect.PointColour = Color.FromArgb(125, 165, 200)

                    ' Dispersion fans are drawn only in Lightest and Normal modes, and only when
                    ' the control shows dispersion.
                    If _tddControl.ShowDispersion And projectPhaseWindows = False Then

                        Dim extraStartEndDispersion As Boolean
                        ' For the first group drawn, and in Normal mode, the windows carry no
                        ' earlier dispersion times, so the fans start at the window's own edges.
                        If secondItem Is Nothing = False Then
                            extraStartEndDispersion = False
                        Else
                            extraStartEndDispersion = True
                        End If
                        If usePhaseIntervals = True Then
                            extraStartEndDispersion = True
                        End If
                        tddMinorDispersionRects.AddQuads(BuildDispersionQuads(item, extraStartEndDispersion, firstItem, time, period, c4, c5, c6, c7))



                    End If
                Next

                ' The fan series, when not empty, is added ahead of the main band series; time
                ' then moves up by the group height for the next group.
                If tddMinorDispersionRects Is Nothing = False AndAlso tddMinorDispersionRects.Items.Count > 0 Then timeDetails.Add(tddMinorDispersionRects)
                timeDetails.Add(tddMainRect)
                time = time + item(_dataFile)
                _dispersionTimesList = tmpList
            End If
            secondItem = firstItem
            firstItem = item

        Next


        Return timeDetails
    End Function

    ''' <summary>
    ''' Builds two fan quads that join the spread edges of a window to the main band's start and end
    ''' edges. The lower points sit at the window's dispersion times at the base. The upper points
    ''' come from DelayCalculator at the group top: the start from the travel time offset, and the
    ''' end from the dispersion delay, which takes the window duration in steps. Example: cycle 90
    ''' with 45 steps gives 2 s steps, so a 20 s window is 10 steps.
    ''' </summary>
    Private Function BuildDispersionQuads(item As ControlItem, extraStartEndDispersion As Boolean, upstreamItem As ControlItem, time As Double, period As TimeWindow, startBase As Framework.GenericClasses.Geometry.Vector3D, startTop As Framework.GenericClasses.Geometry.Vector3D, endBase As Framework.GenericClasses.Geometry.Vector3D, endTop As Framework.GenericClasses.Geometry.Vector3D) As ColouredQuad()
        Dim stepLength As Double = _tddControl.NetworkCycleTime / _tddControl.NumberOfSteps
        Dim durationSteps As Double = period.GetDuration() / stepLength
        ' In a single-line If, both statements after Then are conditional, so the two dispersion
        ' times are reset together.
        If extraStartEndDispersion Then period.StartDispersionTime = period.StartTime : period.EndDispersionTime = period.EndTime
        ' The base points are taken before the dispersion times are overwritten below, so they
        ' keep the unshifted values.
        Dim startPoint As New Framework.GenericClasses.Geometry.Vector3D(period.StartDispersionTime, time)
        Dim endPoint As New Framework.GenericClasses.Geometry.Vector3D(period.EndDispersionTime, time)
        Dim node As IModelObject = item.DataNode
        Dim link As IModelObject = NodeLookup.FindSource(_dataFile, item.ID, upstreamItem.ID)
        period.StartDispersionTime = DelayCalculator.GetTravelTimeOffset(_dataFile, node, link, period.StartDispersionTime)
        period.EndDispersionTime = DelayCalculator.CalculateDispersionDelay(_dataFile, node, link, period.EndDispersionTime, durationSteps)
        Dim c5 As New Framework.GenericClasses.Geometry.Vector3D(period.StartDispersionTime, time + item(_dataFile))
        Dim c7 As New Framework.GenericClasses.Geometry.Vector3D(period.EndDispersionTime, time + item(_dataFile))
        Dim dispStartLow As New Framework.GenericClasses.Geometry.Vector3D(startPoint)
        Dim dispStartHigh As New Framework.GenericClasses.Geometry.Vector3D(c5)
        Dim dispEndLow As New Framework.GenericClasses.Geometry.Vector3D(endPoint)
        Dim dispEndHigh As New Framework.GenericClasses.Geometry.Vector3D(c7)
        Dim mainStartLow As New Framework.GenericClasses.Geometry.Vector3D(startBase)
        Dim mainEndLow As New Framework.GenericClasses.Geometry.Vector3D(endBase)
        Dim mainStartHigh As New Framework.GenericClasses.Geometry.Vector3D(startTop)
        Dim mainEndHigh As New Framework.GenericClasses.Geometry.Vector3D(endTop)
        Dim startQuad As New ColouredQuad(dispStartLow, dispStartHigh, mainStartHigh, mainStartLow, True, True)
        startQuad.Colour = New Colour(175, 200, 218)
        Dim endQuad As New ColouredQuad(dispEndLow, dispEndHigh, mainEndHigh, mainEndLow, True, True)
        endQuad.Colour = New Colour(175, 200, 218)
        Dim result As ColouredQuad() = {startQuad, endQuad}
        Return result
    End Function
    ''' <summary>
    ''' Generates a utilisation value for a variable flow profile 
    ''' </summary>
    ''' <param name="item">Item whose green periods are used</param>
    ''' <param name="cycleStart">cycle start</param>
    ''' <param name="cycleEnd">cycle end</param>
    ''' <param name="cycleLength">cycle length</param>
    ''' <param name="includeInterGreen">Include inter green</param>
    ''' <returns></returns>
    Private Function CalculateUtilisation(item As ControlItem, cycleStart As Double, cycleEnd As Double, cycleLength As Double, includeInterGreen As Boolean) As Double
        ' The caller passes the network cycle time as cycleLength, so the range maths and
        ' windowLength below use the same cycle.
        Dim greenPeriods As List(Of TimeWindow) = _greenPeriods.GetPhaseWindows(item, cycleStart, cycleEnd, CInt(cycleLength), includeInterGreen)
        ' The window length wraps round the cycle. Example: with cycle 90, start 80 and end 10
        ' give (10 - 80 + 90) Mod 90 = 20. A zero-length range, or one of exactly one cycle, gives
        ' 0, and the result is then 0.
        Dim windowLength As Double = (cycleEnd - cycleStart + _tddControl.NetworkCycleTime) Mod _tddControl.NetworkCycleTime
        Dim greenTotal As Double = 0
        For Each period In greenPeriods
            ' CInt rounds each time to the nearest whole number, halves to even, before the range
            ' maths; the wrapped lengths of the returned pieces are summed as this period's
            ' overlap.
            Dim ranges As List(Of TextRange) = CircularRangeMath.SplitWrappedRange(CInt(period.StartTime), CInt(period.EndTime), CInt(cycleStart), CInt(cycleEnd), CInt(cycleLength))
            Dim overlap As Integer = 0
            For Each range In ranges
                overlap += CircularRangeMath.GetWrappedLength(range.Start, range.[End], CInt(cycleLength))
            Next
            greenTotal += overlap
        Next
        If windowLength = 0 Then Return 0
        ' Gives green as a percentage of the window. Example: 12 s of green in a 20 s window gives
        ' 60.
        Return greenTotal / windowLength * 100
    End Function
    ''' <summary>
    ''' The build methods read _dataFile, _greenPeriods and _tddControl as set here.
    ''' </summary>
    Sub New(dataFileIn As TRANSYT.DataFileNS.DataFileTransyt, signalsIn As GreenPeriodProvider, tddControlIn As TddControl, tddControllerIn As TddController)
        _dataFile = dataFileIn
        _greenPeriods = signalsIn
        _tddControl = tddControlIn
        _tddController = tddControllerIn
    End Sub

    ''<Summary>
    'Creates Visualisation Links for Start of Red and Start of Green
    'Creates Visualisation Links for start and end of red if ShowDispersion is true
    ''</Summary>
    Public Function BuildPlot(linkGroups As List(Of LinkGroup), plotWeight As Weight, includeInterGreen As Boolean) As XYGraphSeriesList
        ' Lightest carries bands with their shift, Light projects the upstream phase windows, and
        ' Normal uses each upstream item's phase intervals. Heavy and Heaviest draw the cell
        ' plot without and with the flow threshold. Any other value returns Nothing.
        Dim plotType As Weight = plotWeight
        Select Case plotType
            Case Weight.Lightest
                Dim timeDetails As XYGraphSeriesList = BuildDispersionPlot(linkGroups, False, False, includeInterGreen)
                Return timeDetails
            Case Weight.Light
                Dim timeDetails As XYGraphSeriesList = BuildDispersionPlot(linkGroups, False, True, includeInterGreen)
                Return timeDetails
            Case Weight.Normal
                Dim timeDetails As XYGraphSeriesList = BuildDispersionPlot(linkGroups, True, False, includeInterGreen)
                Return timeDetails
            Case Weight.Heavy
                Dim timeDetails As XYGraphSeriesList = BuildCellPlot(linkGroups, False)
                Return timeDetails
            Case Weight.Heaviest
                Dim timeDetails As XYGraphSeriesList = BuildCellPlot(linkGroups, True)
                Return timeDetails
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Holds one timestep's queue as a start and an end occupancy, which ToDistance turns into
    ''' distances when the queue is drawn.
    ''' </summary>
    Private Class QueueSpan
        Public ReadOnly QueueStart As Occupancy
        Public ReadOnly QueueEnd As Occupancy
        Sub New(queueStrIn As Occupancy, queueEndIn As Occupancy)
            QueueStart = queueStrIn
            QueueEnd = queueEndIn
        End Sub

    End Class
End Class
End Namespace
