' Shows the lane-simulation results of a TRANSYT data file (convergence summary, run duration and
' trial count) and lets the user start or cancel the simulation. Display options for the animation
' live in the data file's report configuration: LoadSettingsIntoControls copies them into the
' controls, and SaveSettingsFromControls writes them back whenever one of those controls changes.
' The boolFormIsLoading flag is raised around every programmatic refresh so that change events
' fired by the code itself are not saved back. OnRefresh closes the form once the data file stops
' using entry lane simulation, and closing is refused while the runner is still running.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS
Imports LaneSimulationUi
Imports FrameworkGui
Imports Localisation
Imports TRANSYT_GUI
Imports App.Managers
Imports FrameworkGui.Forms
Imports App.Base
Imports App.Traffic.Analysis

Namespace TRANSYT_GUI.Forms
Friend Class frmSimulation
    Inherits frmTemplateMDIChild

    ''' <summary>
    ''' While True, SaveSettingsFromControls does nothing, so controls can be filled from stored
    ''' settings without their change events writing those values straight back.
    ''' </summary>
    Private boolFormIsLoading As Boolean = False

    Public Sub New(ByVal datafileIn As Framework.DataFileNS.DataFile)
        MyBase.New(datafileIn)
        ' Raised before InitializeComponent so that any change events fired while the controls are
        ' created and set up do not reach SaveSettingsFromControls.
        boolFormIsLoading = True
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, components)

        animationControl.Initialize(datafileIn, Me.Animator)


        linklabelConvergenceTotal.Text = ""

        LinkLabelConvergenceXofY.Text = ""
        lblTimeElapsed.Text = ""
        lblTotalTrials.Text = ""

        ' Hidden until UpdateResultsDisplay finds results from more than one trial, which is when
        ' it makes the overlay option visible.
        Me.chkDrawConvergenceOverlay.Visible = False
        Me.chkDrawConvergenceOverlay.Checked = False  '== By default, don't show

        ' The flag is cleared before OnRefresh because OnRefresh raises and clears it itself;
        ' OnRefresh may also close the form straight away if simulation mode is off.
        boolFormIsLoading = False
        OnRefresh(True, Me)

    End Sub

    Private Sub frmSimulation_Activated()
        OnRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' Order matters: results and buttons are refreshed first, then the stored settings are loaded
    ''' while the flag is raised, so the CheckedChanged events this fires leave the settings
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub OnRefresh(ByVal refreshAll As Boolean, ByVal source As Object)
        If Not DirectCast(dataFile, DataFileTransyt).UseEntryLaneSimulation() Then
            Me.Close()
            Exit Sub
        End If

        boolFormIsLoading = True
        UpdateResultsDisplay()
        Me.RefreshLaneAnalysisBtns()
        Me.LoadSettingsIntoControls()
        Me.UpdatePercentileText()
        boolFormIsLoading = False
    End Sub

    Protected Overrides Sub OnRelease()
        MyBase.OnRelease()
    End Sub

    ''' <summary>
    ''' Counts traffic streams and how many converged, adds up MaxConvergence over every time
    ''' segment of every stream, and fills the labels from that. Example: 3 streams where one has a
    ''' segment not converged gives "2 of 3 items converged".
    ''' </summary>
    Public Sub UpdateResultsDisplay()
        Dim dfd As DataFileTransyt = DirectCast(dataFile, DataFileTransyt)
        Dim laneAnalysisResults As SimulationResults = dfd.LastRunLaneAnalysisResults
        Dim running As Boolean = dfd.LaneAnalysisRunner.Running
        ' With no results yet, the method returns at once and the labels keep whatever text they
        ' already had.
        If laneAnalysisResults Is Nothing Then
            Exit Sub
        End If

        Dim convergence_sum As Double = 0
        Dim num_items_total As Integer = 0
        Dim num_items_not_converged As Integer = 0
        For Each res As TrafficStreamResult In laneAnalysisResults.TrafficStreamResults
            num_items_total += 1
            ' A stream counts as converged only if all its segments converged; a stream with no
            ' segments counts as converged.
            Dim conv As Boolean = True
            For Each s As TimesegmentResult In res.Timesegments
                convergence_sum += s.MaxConvergence
                If Not s.Converged Then
                    conv = False
                End If
            Next
            If Not conv Then
                num_items_not_converged += 1
            End If
        Next
        Dim num_items_converged As Integer = num_items_total - num_items_not_converged

        Me.UpdateDurationLabel(laneAnalysisResults.Options.ModelRunTime, laneAnalysisResults.Options.maxConvergeTime)

        ' The total label is hidden in every case here; its text is still set below, so it only
        ' shows if other code makes it visible.
        Me.linklabelConvergenceTotal.Visible = False

        ' Convergence figures only mean something across several trials; with one trial both
        ' convergence labels are cleared.
        If laneAnalysisResults.Options.TrialCount > 1 Then

            Me.LinkLabelConvergenceXofY.Text = String.Format(Translator.Translate("{0} of {1} items converged"), num_items_converged, num_items_total)

            Me.chkDrawConvergenceOverlay.Visible = True
            ' A non-negative sum is shown rounded to 3 places after StopCriteriaValue is added,
            ' e.g. sum 0.1234 plus 0.5 gives "Convergence: 0.623%". A negative sum shows
            ' "(calculating)" while the runner is running, otherwise "?".
            If (convergence_sum >= 0) Then
                Me.linklabelConvergenceTotal.Text = String.Format(Translator.Translate("Convergence: {0}%"), System.Math.Round(convergence_sum + laneAnalysisResults.Options.StopCriteriaValue, 3)) & vbCrLf
            Else
                If (running) Then
                    Me.linklabelConvergenceTotal.Text = String.Format(Translator.Translate("Convergence: (calculating)"))
                Else
                    Me.linklabelConvergenceTotal.Text = String.Format(Translator.Translate("Convergence: ?"))
                End If

            End If

        Else

            Me.linklabelConvergenceTotal.Text = ""
            Me.LinkLabelConvergenceXofY.Text = ""

            Me.chkDrawConvergenceOverlay.Visible = False
            ' Unticking raises CheckedChanged; when called from OnRefresh the loading flag blocks
            ' the save, but a direct call to this public method would store ShowDebug as False.
            Me.chkDrawConvergenceOverlay.Checked = False  '== Make sure that the line is no longer drawn on the diagram.

        End If

        ' The trial count is always shown when results exist, whichever branch above ran.
        Me.lblTotalTrials.Text = String.Format(Translator.Translate("Number of trials: {0}"), laneAnalysisResults.Options.TrialCount)

    End Sub


    ''' <summary>
    ''' When the limit is an hour or more, only the elapsed seconds are shown; otherwise elapsed and
    ''' limit are shown together. Example: runTime 42.4 s with a 300 s limit gives "Duration: 42s /
    ''' 300s", since the "0" format rounds to whole seconds.
    ''' </summary>
    Private Sub UpdateDurationLabel(ByVal runTime As TimeSpan, ByVal maxRunTime As Cpdm.Units.Duration)
        Dim timeSpan_elapsed As TimeSpan = TimeSpan.FromSeconds(maxRunTime.second)
        If maxRunTime.hour >= 1.0 Then
            Me.lblTimeElapsed.Text = String.Format(Translator.Translate("Duration: {0:0}s"), runTime.TotalSeconds)
        Else
            Me.lblTimeElapsed.Text = String.Format(Translator.Translate("Duration: {0:0}s / {1:0}s"), runTime.TotalSeconds, timeSpan_elapsed.TotalSeconds)
        End If


    End Sub


    ''' <summary>
    ''' Refuses to run unless the data file is in simulation mode, and stops with the demo-limit
    ''' message when IsSaveSupported returns True. Otherwise it shows the convergence explanation
    ''' and starts the run through the main form.
    ''' </summary>
    Private Sub btnRunLaneAnalysis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRunLaneAnalysis.Click
        Dim dfd As DataFileTransyt = DirectCast(dataFile, DataFileTransyt)
        If Not dfd.UseEntryLaneSimulation() Then
            MsgBox(Translator.Translate("The current Analysis Set does not use Simulation mode."), MsgBoxStyle.Critical)
            Exit Sub
        End If
        If dfd.IsSaveSupported() Then
            MsgBox(dfd.GetDemoLimitMessage(), MsgBoxStyle.Information)
            Exit Sub
        End If
        ' The dialogue is keyed "lane_simulation", so ShowOrRecallResult can skip showing it again
        ' once the user has suppressed it; it is disposed right after.
        Dim suppressableDialogue As New frmSuppressableDialogueBox("lane_simulation", MeaningOfConvergence, "", True, DialogResult.None, False, False)
        suppressableDialogue.ShowOrRecallResult()
        suppressableDialogue.Dispose()
        ' Buttons are refreshed before and after RunCurrentFile, so they match the runner's state
        ' both at launch and when the call returns.
        Me.RefreshLaneAnalysisBtns()
        AppManagers.MainForm.RunCurrentFile()
        Me.RefreshLaneAnalysisBtns()

    End Sub

    ''' <summary>
    ''' Shared text, shown before each run and again when the convergence total link is clicked.
    ''' </summary>
    Private ReadOnly Property MeaningOfConvergence() As String
        Get
            Return Translator.Translate("As the simulation runs, a 'convergence' indicator will be displayed.  " & _
                                        "As this number gets smaller, the accuracy of the result will tend to improve.  " & _
                                        "However, you do NOT have to wait for the simulation to finish.  " & _
                                        "Usually the overall junction performance is revealed very quickly and you can stop the simulation.  " & _
                                        "Please see the User Guide for more details.")
        End Get
    End Property

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStop.Click
        Me.RefreshLaneAnalysisBtns()  '== Disable the stop button (and enable run) immediately.  It also gives time for the stop instruction to register before re-enabling stop button
        DirectCast(Me.dataFile, DataFileTransyt).LaneAnalysisRunner.CancelRun()  '== Important this comes after we re-enable the run button, because it gives fast analysis time to stop
        Me.RefreshLaneAnalysisBtns()
    End Sub

    ''' <summary>
    ''' Run and Stop are always enabled opposite to each other, both decided from the runner's
    ''' Running flag at the moment of the call.
    ''' </summary>
    Private Sub RefreshLaneAnalysisBtns()

        Dim laneAnalysisRunning_bool As Boolean = DirectCast(Me.dataFile, DataFileTransyt).LaneAnalysisRunner.Running

        Me.btnRunLaneAnalysis.Enabled = Not laneAnalysisRunning_bool
        Me.btnStop.Enabled = laneAnalysisRunning_bool

    End Sub

    ''' <summary>
    ''' Every display-option control routes here, so any change is written to the report
    ''' configuration at once, unless the form is loading.
    ''' </summary>
    Private Sub rbChecked_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbNone.CheckedChanged, sldQueuePercentile.ValueChanged, rbSinglePercentileQueues.CheckedChanged, rbShadedVariationQueues.CheckedChanged, rbAverageQueues.CheckedChanged, optColourByLocationDest.CheckedChanged, optColourByLocationOrigin.CheckedChanged, optFilterToLocation.CheckedChanged, optFilterFromLocation.CheckedChanged, optFilterPath.CheckedChanged, chkIndicateOverflow.CheckedChanged, chkShowMovingVehs.CheckedChanged, chkOutlines.CheckedChanged, optColourNone.CheckedChanged, chkDrawOthers.CheckedChanged, optFilterNone.CheckedChanged, chkFilterEvery10th.CheckedChanged, chkDrawOthersWhite.CheckedChanged, chkShowPathIDs.CheckedChanged, optColorDelay.CheckedChanged, chkShowBackOfQueue.CheckedChanged, chkBackOfQueueHolesSolid.CheckedChanged, chkDrawConvergenceOverlay.CheckedChanged   '== Don't reset simulation data in response to these.  User can click the LaneAnalysis run box.

        Me.SaveSettingsFromControls()

    End Sub

    ''' <summary>
    ''' Each radio button is set from whether the stored enum equals its value, so at most one in
    ''' each group ends up checked; a stored value with no matching button leaves the whole group
    ''' unchecked.
    ''' </summary>
    Public Sub LoadSettingsIntoControls()

        Dim data As AppGlobals.ReportSettings = DirectCast(Me.dataFile, DataFileTransyt)._reportConfiguration

        Dim mode As AppGlobals.ReportSettings.DisplayMode = data.Mode
        Me.rbNone.Checked = (mode = AppGlobals.ReportSettings.DisplayMode.Hidden)
        Me.rbIndividualVehicles.Checked = (mode = AppGlobals.ReportSettings.DisplayMode.Summary)
        Me.rbAverageQueues.Checked = (mode = AppGlobals.ReportSettings.DisplayMode.Detailed)
        Me.rbShadedVariationQueues.Checked = (mode = AppGlobals.ReportSettings.DisplayMode.Full)
        Me.rbSinglePercentileQueues.Checked = (mode = AppGlobals.ReportSettings.DisplayMode.Flow)
        ' Clamped to 99 at the top only, e.g. a stored Tolerance of 150 shows as 99; CInt rounds a
        ' fractional value to the nearest whole number first.
        Me.sldQueuePercentile.Value = Math.Min(CInt(data.Tolerance), 99)

        Me.chkIndicateOverflow.Checked = data.ShowTitles
        Me.chkShowMovingVehs.Checked = data.ShowLegend
        Me.chkOutlines.Checked = data.ShowGrid
        Me.chkShowBackOfQueue.Checked = data.ShowLabels
        Me.chkBackOfQueueHolesSolid.Checked = data.ShowHidden
        Me.chkDrawConvergenceOverlay.Checked = data.ShowDebug

        Me.optColourNone.Checked = data.Animation = AppGlobals.ReportSettings.AnimationStyle.None
        Me.optColourByLocationOrigin.Checked = data.Animation = AppGlobals.ReportSettings.AnimationStyle.Arrows
        Me.optColourByLocationDest.Checked = data.Animation = AppGlobals.ReportSettings.AnimationStyle.Pulse
        Me.optColorDelay.Checked = data.Animation = AppGlobals.ReportSettings.AnimationStyle.Fade

        Me.optFilterNone.Checked = data.Sort = AppGlobals.ReportSettings.SortingOrder.Ascending
        Me.optFilterPath.Checked = data.Sort = AppGlobals.ReportSettings.SortingOrder.Descending
        Me.optFilterFromLocation.Checked = data.Sort = AppGlobals.ReportSettings.SortingOrder.ByName
        Me.optFilterToLocation.Checked = data.Sort = AppGlobals.ReportSettings.SortingOrder.ByValue
        Me.chkFilterEvery10th.Checked = data.ShowArrows

        Me.chkDrawOthers.Checked = data.ShowFlows
        Me.chkDrawOthersWhite.Checked = data.ShowPedestrians
        Me.chkShowPathIDs.Checked = data.ShowSignals

    End Sub

    ''' <summary>
    ''' Enables the individual-vehicle groups only when that mode is chosen, then copies every
    ''' control back into the report configuration.
    ''' </summary>
    Public Sub SaveSettingsFromControls()

        If Not boolFormIsLoading Then

            Me.UpdatePercentileText()

            Me.grpIndividualVeh.Enabled = Me.rbIndividualVehicles.Checked
            Me.grpFiltering.Enabled = Me.rbIndividualVehicles.Checked
            Me.grpColourCoding.Enabled = Me.rbIndividualVehicles.Checked
            Me.tabIndVehOptions.Enabled = Me.rbIndividualVehicles.Checked

            Dim data As AppGlobals.ReportSettings = DirectCast(Me.dataFile, DataFileTransyt)._reportConfiguration

            ' Starting from the stored mode keeps it unchanged if no mode button is checked; if
            ' several were checked, the last matching If wins.
            Dim mode As AppGlobals.ReportSettings.DisplayMode = data.Mode
            If Me.rbNone.Checked Then mode = AppGlobals.ReportSettings.DisplayMode.Hidden
            If Me.rbIndividualVehicles.Checked Then mode = AppGlobals.ReportSettings.DisplayMode.Summary
            If Me.rbAverageQueues.Checked Then mode = AppGlobals.ReportSettings.DisplayMode.Detailed
            If Me.rbShadedVariationQueues.Checked Then mode = AppGlobals.ReportSettings.DisplayMode.Full
            If Me.rbSinglePercentileQueues.Checked Then mode = AppGlobals.ReportSettings.DisplayMode.Flow
            data.Mode = mode
            data.Tolerance = Me.sldQueuePercentile.Value

            data.ShowTitles = Me.chkIndicateOverflow.Checked
            data.ShowLegend = Me.chkShowMovingVehs.Checked
            data.ShowGrid = Me.chkOutlines.Checked
            data.ShowLabels = Me.chkShowBackOfQueue.Checked
            data.ShowHidden = Me.chkBackOfQueueHolesSolid.Checked
            data.ShowDebug = Me.chkDrawConvergenceOverlay.Checked


            If Me.optColourNone.Checked Then data.Animation = AppGlobals.ReportSettings.AnimationStyle.None
            If Me.optColourByLocationOrigin.Checked Then data.Animation = AppGlobals.ReportSettings.AnimationStyle.Arrows
            If Me.optColourByLocationDest.Checked Then data.Animation = AppGlobals.ReportSettings.AnimationStyle.Pulse
            If Me.optColorDelay.Checked Then data.Animation = AppGlobals.ReportSettings.AnimationStyle.Fade

            If Me.optFilterNone.Checked Then data.Sort = AppGlobals.ReportSettings.SortingOrder.Ascending
            If Me.optFilterPath.Checked Then data.Sort = AppGlobals.ReportSettings.SortingOrder.Descending
            If Me.optFilterFromLocation.Checked Then data.Sort = AppGlobals.ReportSettings.SortingOrder.ByName
            If Me.optFilterToLocation.Checked Then data.Sort = AppGlobals.ReportSettings.SortingOrder.ByValue
            data.ShowArrows = Me.chkFilterEvery10th.Checked

            data.ShowFlows = Me.chkDrawOthers.Checked
            data.ShowPedestrians = Me.chkDrawOthersWhite.Checked
            data.ShowSignals = Me.chkShowPathIDs.Checked

        End If

    End Sub

    ''' <summary>
    ''' Kept in step with the slider, so the label shows the percentile that will actually be used.
    ''' </summary>
    Public Sub UpdatePercentileText()

        Me.rbSinglePercentileQueues.Text = String.Format(Translator.Translate("Single percentile queues at {0}%"), Me.sldQueuePercentile.Value)

    End Sub

    ''' <summary>
    ''' Saves like the other option handlers, then shows a one-trial warning that the user can
    ''' suppress; the Visible check keeps it from showing while the form is still loading.
    ''' </summary>
    Private Sub rbIndividualVehicles_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbIndividualVehicles.CheckedChanged

        Me.SaveSettingsFromControls()

        If Me.Visible AndAlso Me.rbIndividualVehicles.Checked Then '== Invisible means form is loading
            Dim message As String = Translator.Translate("Individual vehicle animation should not be taken literally, " & _
                "because it shows the results from only one trial.  The other visualisation modes give more representative averages which are calculated over many trials.")
            Dim suppressableDialogue As New frmSuppressableDialogueBox("lane_simulation_individual_veh", message, "", True, DialogResult.None, False, False)
            suppressableDialogue.ShowOrRecallResult()
            suppressableDialogue.Dispose()
        End If


    End Sub

    ''' <summary>
    ''' Closing is cancelled while a run is active. Otherwise the TRANSYT animator is switched off,
    ''' but only when no animation control form is open for the same data file, since that form
    ''' still needs it.
    ''' </summary>
    Private Sub frmSimulation_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If DirectCast(Me.dataFile, DataFileTransyt).LaneAnalysisRunner.Running Then
            MsgBox(Translator.Translate("The simulation must be stopped before closing the Lane Analysis Window"), MsgBoxStyle.OkOnly, Translator.Translate("Lane Analysis Running"))
            e.Cancel = True
            Exit Sub
        End If

        If frmTemplateMDIChild.FindOpenForm(Me.dataFile, GetType(frmAnimationControl)) Is Nothing Then
            DirectCast(Me.dataFile, DataFileTransyt).AnimatorTRANSYT.Active = False
        End If


    End Sub

    ''' <summary>
    ''' Forwards a change in the displayed parameter so the embedded animation control redraws.
    ''' </summary>
    Public Overrides Sub OnDisplayedParameterChanged()

        Me.animationControl.RefreshDisplay()

    End Sub

    Private Sub linklabelConvergence_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linklabelConvergenceTotal.LinkClicked
        MsgBox(Me.MeaningOfConvergence, MsgBoxStyle.Information)
    End Sub


    ''' <summary>
    ''' Opens the signals check form for this data file and records a usage event.
    ''' </summary>
    Private Sub LinkLabelSignals_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelSignals.LinkClicked
        frmTemplateMDIChild.LoadForm(dataFile, GetType(TRANSYT_GUI.Forms.frmSignalsCheck), True, True, True)
        UtilityRegistry.UtilUsageTracking.TrackEvent("Signals Log form opened", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Brings up the data grid and makes the advanced results of the first traffic stream of the
    ''' first arm, taken at index 1, the active node so the grid shows the per-stream convergence
    ''' details.
    ''' </summary>
    Private Sub LinkLabelConvergenceXofY_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabelConvergenceXofY.LinkClicked
        AppManagers.WindowManagerManager.GetWindowManager(dataFile).FocusOrCreateDataGrid()

        Dim advanced As TransytResults.TrafficStreamAdvancedResults = DirectCast(dataFile, DataFileTransyt).TransytData.Network.Arms.Arms.First().TrafficStreams.TrafficStreams.First().GetResultAt(1).Advanced
        dataFile.SelectedItems.SetActiveDataNode(Me, advanced)
    End Sub
End Class
End Namespace
