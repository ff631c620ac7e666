' Sweeps a range of cycle times on a clone of the file, optimising at each one, and lets the user
' pick one to write back. SweepCycleTimes fills a CycleRunSet with each run's performance index
' and each controller stream's cycling and oversaturation. It also fills a dictionary of
' oversaturated percentages keyed by cycle time. cmdRun_Click keeps both in fields, and DrawGraph
' reads them together. Choosing a cycle time loads that run's cycling into _cycling as the
' recommendation, which can be copied to proposed and then saved with the cycle time by
' cmdApply_Click. ShowCycling rebinds the grid from _cycling after every change.
Imports CyopRecommendations
Imports Framework.DataFileNS
Imports Framework.GenericClasses.Geometry
Imports TRANSYT.DataFileNS

Namespace TRANSYT_GUI.Forms.Graphs
''' <summary>
''' Cycle time optimisation: a copy of the file is optimised at each cycle time of a range and the
''' network performance index at each is drawn as a bar, shaded by the share of oversaturated
''' traffic streams, with the lowest index and the lowest with no stream oversaturated marked. A
''' chosen cycle time is then given to the file, with each controller stream's proposed multiple
''' cycling.
''' </summary>
Friend Class frmCYOP
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private WithEvents cmdRun As Button
    Private WithEvents cmdApply As Button
    Private WithEvents cmdUseRecommended As Button
    Private WithEvents nudChosen As NumericUpDown
    Private nudFirst As NumericUpDown
    Private nudLast As NumericUpDown
    Private nudStep As NumericUpDown
    Private ctlGraph As Graphing.ctrGraphXY
    Private grdCycling As DataGridView

    ''' <summary>
    ''' Nothing until the first sweep, so nudChosen_ValueChanged ignores changes made before then.
    ''' </summary>
    Private _runs As CycleRunSet
    ''' <summary>
    ''' Keyed by cycle time and written only next to runs.SetRunPi, so every run in _runs has an
    ''' entry here.
    ''' </summary>
    Private _percentageOversaturated As New Dictionary(Of Integer, Double)
    ''' <summary>
    ''' Holds the Current, Proposed and Recommended cycling that the grid shows; it is built once
    ''' per form and refreshed in place.
    ''' </summary>
    Private _cycling As MultipleCyclingSet

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(760, 560)
        SetTitle(Localisation.Translator.Translate("Cycle Time Optimisation"))

        Dim networkCycleTime As Integer = TransytFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value
        ' The default range is half to double the file's cycle time, clamped to the spin limits:
        ' with 90 s the sweep runs from 45 to 180, and integer division turns 75 into 37.
        nudFirst = New NumericUpDown With {.Minimum = 10, .Maximum = 999, .Value = Math.Max(10, networkCycleTime \ 2), .Width = 60}
        nudLast = New NumericUpDown With {.Minimum = 10, .Maximum = 999, .Value = Math.Min(999, Math.Max(10, networkCycleTime * 2)), .Width = 60}
        nudStep = New NumericUpDown With {.Minimum = 1, .Maximum = 60, .Value = 4, .Width = 50}
        cmdRun = New Button With {.Text = Localisation.Translator.Translate("Run"), .AutoSize = True}
        Dim range As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        range.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Cycle times from"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        range.Controls.Add(nudFirst)
        range.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("to"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        range.Controls.Add(nudLast)
        range.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("step"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        range.Controls.Add(nudStep)
        range.Controls.Add(cmdRun)

        ' Starts at the file's own cycle time, so applying without a sweep writes back the current
        ' value.
        nudChosen = New NumericUpDown With {.Minimum = 10, .Maximum = 999, .Value = Math.Max(10, networkCycleTime), .Width = 60}
        cmdUseRecommended = New Button With {.Text = Localisation.Translator.Translate("Use recommended cycling"), .AutoSize = True}
        cmdApply = New Button With {.Text = Localisation.Translator.Translate("Apply to file"), .AutoSize = True}
        Dim apply As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        apply.Controls.Add(New Label With {.Text = Localisation.Translator.Translate("Cycle time to apply"), .AutoSize = True, .Padding = New Padding(0, 6, 0, 0)})
        apply.Controls.Add(nudChosen)
        apply.Controls.Add(cmdUseRecommended)
        apply.Controls.Add(cmdApply)

        grdCycling = New DataGridView With {.Dock = DockStyle.Bottom, .Height = 140, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        ctlGraph = New Graphing.ctrGraphXY With {.Dock = DockStyle.Fill}

        ' Docking is laid out from the last control added back to the first, so range takes the
        ' top and apply the bottom, the grid sits above apply, and the graph, added first, fills
        ' what is left.
        Me.Controls.Add(ctlGraph)
        Me.Controls.Add(grdCycling)
        Me.Controls.Add(apply)
        Me.Controls.Add(range)

        ' Loads the file's existing values so the grid has rows before any sweep; Recommended is
        ' filled only once a swept run is chosen.
        _cycling = New MultipleCyclingSet(TransytFile)
        _cycling.RefreshFromSource(Priority.Current)
        _cycling.RefreshFromSource(Priority.Proposed)
        ShowCycling()
    End Sub

    Private ReadOnly Property TransytFile As DataFileTransyt
        Get
            ' DirectCast throws if the form was opened on a file of another type.
            Return DirectCast(dataFile, DataFileTransyt)
        End Get
    End Property

    ''' <summary>
    ''' Optimises a copy of the file at each cycle time from first to last in steps and keeps, for
    ''' each that runs, the network performance index, the percentage of oversaturated traffic
    ''' streams and each controller stream's cycling and whether any of its streams is
    ''' oversaturated.
    ''' </summary>
    Public Shared Function SweepCycleTimes(ByVal file As DataFileTransyt, ByVal first As Integer, ByVal last As Integer, ByVal stepSize As Integer, ByVal percentageOversaturated As Dictionary(Of Integer, Double)) As CycleRunSet
        ' The default run optimises the working copy; the overload below does the sweep, so a
        ' caller may pass its own run instead.
        Return SweepCycleTimes(file, first, last, stepSize, percentageOversaturated, Function(working) working.Runner.Execute(True, Animation.ModelRunner.RunMode.Interactive, False, Nothing, True))
    End Function

    ''' <summary>The sweep with the run made at each cycle time given.</summary>
    Public Shared Function SweepCycleTimes(ByVal file As DataFileTransyt, ByVal first As Integer, ByVal last As Integer, ByVal stepSize As Integer, ByVal percentageOversaturated As Dictionary(Of Integer, Double), ByVal run As Func(Of DataFileTransyt, Boolean)) As CycleRunSet
        ' Read from the original file and registered with the set before any run is recorded.
        Dim controllerIds As List(Of String) = file.TransytData.Network.ControllerStreams.ControllerStreams.Select(Function(stream) stream.UniqueID.Value).ToList()
        Dim runs As New CycleRunSet()
        runs.SetNodeIds(controllerIds)

        ' Every change goes to a clone that is disposed at the end, so the file's own cycle time
        ' and results are left as they were.
        Using working As DataFileTransyt = DirectCast(file.Clone, DataFileTransyt)
            Dim network As TRANSYTDataModel.TRANSYTData.Network = working.TransytData.Network
            ' The last value need not be reached: 45 to 180 in steps of 4 runs 34 cycle times, 45,
            ' 49 and so on up to 177.
            For cycleTime As Integer = first To last Step stepSize
                network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value = cycleTime
                ' The system is refreshed after the new cycle time is set and before the run, so
                ' the run works from that value.
                working.RefreshSystem(False, Nothing, False)
                ' A failed run leaves no entry for that cycle time in either the run set or the
                ' percentage dictionary.
                If Not run(working) Then Continue For

                ' Uses the first network results entry, or the second when the first is Nothing;
                ' if both are Nothing the cycle time is skipped.
                Dim summary As TRANSYTDataModel.TRANSYTData.NetworkResults = If(network.NetworkResultss(0), network.NetworkResultss(1))
                If summary Is Nothing Then Continue For
                runs.SetRunPi(cycleTime, summary.PerformanceIndex.Value)
                percentageOversaturated(cycleTime) = summary.PercentageOfOversaturatedLTS.Value

                For Each controllerStream In network.ControllerStreams.ControllerStreams
                    ' Stored relative to single cycling, so a stream at single cycling records 0.
                    Dim cycling As Integer = CInt(controllerStream.UseSequenceObj.MultipleCycling.Value) - CInt(BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Single)
                    Dim oversaturated As Boolean = False
                    For Each stream In network.GetTrafficStreams(controllerStream.UniqueID.Value)
                        ' Segments are numbered from 1. A controller stream counts as
                        ' oversaturated if any of its traffic streams exceeds a degree of
                        ' saturation of 100 in any segment, so exactly 100 does not count.
                        For segment As Integer = 1 To working.TimeSegmentManager.NumberOfTimeSegments
                            Dim results = stream.GetResultAt(segment)
                            If results IsNot Nothing AndAlso results.FlowsAndSignals.DegreeOfSaturation.Value > 100 Then oversaturated = True
                        Next
                    Next
                    runs.SetNodeState(cycleTime, controllerStream.UniqueID.Value, cycling, oversaturated)
                Next
            Next
        End Using
        Return runs
    End Function

    Private Sub cmdRun_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRun.Click
        ' An inverted range is ignored without a message, and the previous runs and graph stay.
        If nudLast.Value < nudFirst.Value Then Return
        Me.Cursor = Cursors.WaitCursor
        Try
            ' Cleared before the sweep so that cycle times from an earlier range cannot be drawn.
            _percentageOversaturated.Clear()
            _runs = SweepCycleTimes(TransytFile, CInt(nudFirst.Value), CInt(nudLast.Value), CInt(nudStep.Value), _percentageOversaturated)
        Finally
            ' Restored in Finally so that an exception from a run does not leave the wait cursor
            ' showing.
            Me.Cursor = Cursors.Default
        End Try

        Dim lowest As CycleRun = _runs.FindLowestPi()
        ' Every cycle time failed or had no results, so there is nothing to mark or draw.
        If lowest Is Nothing Then
            MsgBox(Localisation.Translator.Translate("None of the cycle times could be run."), MsgBoxStyle.Information)
            Return
        End If
        ' Raises ValueChanged when the value differs, which loads the lowest run's cycling as the
        ' recommendation.
        nudChosen.Value = lowest.cycletime
        DrawGraph()
    End Sub

    Private Sub DrawGraph()
        Dim series As New CyopGraphSeries(Localisation.Translator.Translate("Performance Index"))
        Dim lowest As CycleRun = _runs.FindLowestPi()
        Dim lowestPractical As CycleRun = Nothing
        ' Bars are drawn in cycle time order, whatever order the set holds the runs in.
        For Each run As CycleRun In _runs.runs.OrderBy(Function(candidate) candidate.cycletime)
            Dim percentage As Double = _percentageOversaturated(run.cycletime)
            Dim point As New SaturationPoint(New Vector3D(run.cycletime, run.pi), percentage)
            series.Add(point)
            If run Is lowest Then series.LowestNetworkPIGraphPoint = point
            ' Keeps the lowest index among runs with no oversaturated stream. The strict < keeps
            ' the shorter cycle time on a tie, and if every run has some oversaturation, no
            ' practical point is marked.
            If percentage = 0 AndAlso (lowestPractical Is Nothing OrElse run.pi < lowestPractical.pi) Then
                lowestPractical = run
                series.MinPracticalGraphPoint = point
            End If
        Next
        Dim graphs As New Graphing.XYGraphSeriesList
        graphs.Add(series)
        ctlGraph.RenderGraph(Localisation.Translator.Translate("Performance index against cycle time"), Localisation.Translator.Translate("Cycle time (s)"), Localisation.Translator.Translate("Performance Index"), graphs)
    End Sub

    ''' <summary>
    ''' The recommendation shown is the cycling each controller stream had at the chosen cycle time.
    ''' </summary>
    Private Sub nudChosen_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles nudChosen.ValueChanged
        If _runs Is Nothing Then Return
        ' Only a swept cycle time has a run: after a sweep from 45 to 180 in steps of 4, choosing
        ' 46 leaves the recommendation as it was.
        Dim run As CycleRun = _runs.runs.FirstOrDefault(Function(candidate) candidate.cycletime = CInt(nudChosen.Value))
        If run Is Nothing Then Return
        _cycling.RefreshFromSource(Priority.Recommended, run)
        ShowCycling()
    End Sub

    Private Sub cmdUseRecommended_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUseRecommended.Click
        ' There is nothing to copy until a chosen cycle time has loaded recommendations.
        If Not _cycling.RecommendationsExist Then Return
        _cycling.CopyRecommendedToProposed()
        ShowCycling()
    End Sub

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        ' Commits a cell that is still being edited, so its value reaches the proposed cycling
        ' before it is saved.
        grdCycling.EndEdit()
        AuditTrail.EventLogHelper.LogEvent(dataFile, String.Format(Localisation.Translator.Translate("Apply cycle time {0} from Cycle Time Optimisation"), nudChosen.Value), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' The chosen value need not be one that was swept; it is written as it stands, then the
        ' proposed cycling is saved and views are refreshed.
        TransytFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value = CInt(nudChosen.Value)
        _cycling.SaveProposedToNetwork()
        dataFile.RaiseRefresh(True, Me)
    End Sub

    Private Sub ShowCycling()
        ' Clearing the source first forces the grid to rebind and regenerate its columns, so
        ' updated items show.
        grdCycling.DataSource = Nothing
        grdCycling.DataSource = _cycling.NodeMultipleCyclingItems
        For Each hidden As String In {"Node", "PlotGraph", "CurrentMultipleCycling", "CycleTime"}
            ' Columns are generated from the item properties, so each one is hidden only if it
            ' exists.
            If grdCycling.Columns.Contains(hidden) Then grdCycling.Columns(hidden).Visible = False
        Next
    End Sub

End Class
End Namespace
