' Event handlers and overrides for the main TRANSYT window's results, report, graph and Tools menu
' commands, all acting on the file held by CurrentFileManager.CurrentFile. Most handlers either
' open an MDI child form bound to that file through frmTemplateMDIChild, or select a data node and
' open it in the data editor through UtilFormDisplayer. The results-summary commands share one
' routine that picks a results node from the outline selection and then navigates the outline to
' it. Commands that change the model log an audit event first, then write values, then call
' RaiseRefresh so other views redraw. The LinSig 3 import builds a new file, registers it as the
' current file, and autolinks its diagram through a temporary Netcon form.
Imports FrameworkGui
Imports Framework

Namespace TRANSYT_GUI.Forms
Partial Public Class frmTRANSYT
    Inherits FrameworkGui.Forms.frmMain

    ''' <summary>
    ''' Does nothing until a calculation has run for the current file. An already open report viewer
    ''' for the file is reused, so one file never gets a second viewer from this button; otherwise a
    ''' new one is loaded. Either way the configure dialog is then shown on it.
    ''' </summary>
    Private Sub ShowReportViewer(sender As System.Object, e As System.EventArgs) Handles cmdConfigureReport.Click
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile
        If Global.App.Base.UtilityRegistry.UtilReport.HasCalculationOccurred(file) Then
            Dim reportViewer As FrameworkGui.Forms.frmTemplateMDIChild = FrameworkGui.Forms.frmTemplateMDIChild.FindOpenForm(file, GetType(FrameworkGui.Forms.frmReportViewer))
            If reportViewer Is Nothing Then
                reportViewer = FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(file, GetType(FrameworkGui.Forms.frmReportViewer), False, True, True)
            End If
            DirectCast(reportViewer, FrameworkGui.Forms.frmReportViewer).ShowConfigureReportDialog(True)
        End If
    End Sub

    ''' <summary>
    ''' A report can be shown once its configuration has been set up, even if no calculation has run
    ''' yet; otherwise it depends on whether a calculation has occurred.
    ''' </summary>
    Protected Overrides Function CanShowReport() As Boolean
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile
        If file.ReportConfigurationInitialised = True Then
            Return True
        End If

        Return Global.App.Base.UtilityRegistry.UtilReport.HasCalculationOccurred(file)

    End Function


    ''' <summary>
    ''' Runs before an export. When the audit trail option asks for the comment screen on save, the
    ''' comments form is shown modally, so the export waits until the user closes it. It reads the
    ''' current file, not the savedFile argument.
    ''' </summary>
    Protected Overrides Sub PrepareFileForExport(savedFile As Framework.DataFileNS.DataFile)
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile
        If file.TransytData.Network.AuditTrail.ShowCommentScreenOnSave.Value Then
            Dim frmAuditTrail As New FrameworkGui.Forms.AuditTrail.frmComments_AuditTrail(file, file.TransytData.Network.AuditTrail)
            frmAuditTrail.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Demo builds only show the demo message. Otherwise the work is done on a clone, so event logs
    ''' are removed from the copy while the open file keeps them.
    ''' </summary>
    Private Sub CreateCustomerCopy(sender As Object, e As System.EventArgs) Handles mnuCreateCustomerCopy.Click
        If Global.App.Common.AppHost.ElvitroApplication.Demo Then
            Global.App.Base.DemoMode.ShowDemoMessage()
        Else
            Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile.Clone()

            If file IsNot Nothing Then
                ' Any answer other than Cancel continues, so closing the box by other means still
                ' proceeds.
                If MsgBox(Localisation.Translator.Translate("Creating a customer copy will save a copy of the file with all event log and audit trail data removed.  Would you like to continue?"),
                          MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, Localisation.Translator.Translate("Audit Trail")) <> MsgBoxResult.Cancel Then

                    ' Deletes every EventLogs item from the cloned file before the save location
                    ' is chosen.
                    Global.Utilities.DataModelUtilities.UtilDataModelModification.DeleteAllOfType(file, "EventLogs", file.TransytData.Network.AuditTrail.EventLogss, file.TransytData.Network.AuditTrail.EventLogss.EventLogss.Schema, True, False)

                    ' The name is read from the open file rather than the clone. A file that has
                    ' never been saved has no name, and the user is asked to save it first.
                    Dim fileName As String = CurrentFileManager.CurrentFile.FileName.FileName

                    If fileName IsNot Nothing Then
                        Dim dialog = New SaveFileDialog()
                        dialog.Filter = Global.App.Common.AppHost.ElvitroApplication.FileNameExtensionSave
                        dialog.AddExtension = True
                        ' Suggests the original name with a translated "_Customer_Copy" suffix, in
                        ' the original file's folder.
                        dialog.FileName = CurrentFileManager.CurrentFile.FileName.FileNameNoExtensionOrPath + Localisation.Translator.Translate("_Customer_Copy")
                        dialog.InitialDirectory = CurrentFileManager.CurrentFile.FileName.Path

                        If dialog.ShowDialog() <> DialogResult.Cancel Then
                            ' Only the clone is written. The open file keeps its own name and
                            ' contents.
                            file.SaveAs(dialog.FileName, False)
                            MsgBox(String.Format(Localisation.Translator.Translate("A customer copy has been saved:{0}{0}{1}"), System.Environment.NewLine, dialog.FileName), MsgBoxStyle.Information)
                        End If
                    Else

                        MsgBox(Localisation.Translator.Translate("Please save your file first before creating a customer copy."), MsgBoxStyle.Information, Localisation.Translator.Translate("Audit Trail"))

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delegates to the override below, which opens the audit trail event log form for the current
    ''' file or brings an open one to the front.
    ''' </summary>
    Private Sub OnEventLogClick(sender As System.Object, e As System.EventArgs) Handles mnuAudittrail.Click
        OnMenuStateUpdated()
    End Sub

    Protected Overrides Sub OnMenuStateUpdated()
        FrameworkGui.Forms.frmTemplateMDIChild.OpenOrActivate(CurrentFileManager.CurrentFile, GetType(FrameworkGui.Forms.AuditTrail.frmEventLogAuditTrail))
    End Sub

    ''' <summary>
    ''' Shared helper that lets the user pick a file and loads it through the given importer. It
    ''' returns Nothing when no more files may be opened, when the dialog is not confirmed with OK,
    ''' or when loading throws.
    ''' </summary>
    Public Shared Function OpenDataFile(filter As String, iImporter As TransytImport.IDataFileLoader, errText As String) As Framework.DataFileNS.DataFile


        If Global.App.FileLoading.DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) Then

            Dim dr As DialogResult
            Dim sFileName As String

            Using ofd As New OpenFileDialog()
                ofd.Filter = filter

                ' The dialog is owned by the application's main form and is disposed before
                ' loading starts; only the chosen result and file name are kept.
                dr = ofd.ShowDialog(Global.App.Managers.AppManagers.MainForm)
                sFileName = ofd.FileName

            End Using

            If dr = DialogResult.OK Then

                Try
                    Return iImporter.LoadDataFile(sFileName, False)
                Catch ex As Exception
                    ' errText gets the newline as {0} and the exception message as {1}. For
                    ' example, "Cannot open file:{0}{1}" shows the error on a second line. The
                    ' status bar is then reset, since loading may have left it showing progress.
                    MsgBox(String.Format(errText, System.Environment.NewLine, ex.Message), MsgBoxStyle.Exclamation)

                    Global.App.Common.AppState.StatusManager.ResetStatus()
                End Try

            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Each graph command loads a new child form for the current file; the typed local is not used
    ''' after the load.
    ''' </summary>
    Private Sub OpenFlowGraph(sender As System.Object, e As System.EventArgs) Handles cmdFlowGraph.Click

        Dim graph As TRANSYT_GUI.Forms.Graphs.frmGraphFlow = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphFlow), True, True, True), TRANSYT_GUI.Forms.Graphs.frmGraphFlow)

    End Sub

    Private Sub OpenSpatialGraph(sender As System.Object, e As System.EventArgs) Handles cmdSpatialGraph.Click


        Dim graph As TRANSYT_GUI.Forms.Graphs.frmGraphSpatial = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphSpatial), True, True, True), TRANSYT_GUI.Forms.Graphs.frmGraphSpatial)

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if attached to an event with AddHandler.
    ''' </summary>
    Private Sub OpenFlowGraphFromToolbar(sender As Object, e As System.EventArgs)

        Dim graph As TRANSYT_GUI.Forms.Graphs.frmGraphFlow = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphFlow), True, True, True), TRANSYT_GUI.Forms.Graphs.frmGraphFlow)

    End Sub

    Private Sub OpenSpatialGraphFromToolbar(sender As Object, e As System.EventArgs)

        Dim graph As TRANSYT_GUI.Forms.Graphs.frmGraphSpatial = DirectCast(FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphSpatial), True, True, True), TRANSYT_GUI.Forms.Graphs.frmGraphSpatial)

    End Sub
    Private Sub OpenPIOffsetGraph(sender As System.Object, e As System.EventArgs) Handles mnuPIOffsetGraph.Click
        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.Graphs.frmGraphPIOffset), True, True, True)
    End Sub


    ''' <summary>
    ''' The main part of the split button uses level Four, which lets the selection decide what is
    ''' shown. The drop-down items below ask for a specific level.
    ''' </summary>
    Private Sub ShowAutoResultsSummary(sender As System.Object, e As System.EventArgs) Handles cmdResults.ButtonClick
        ShowSummaryResults(False, SummaryLevel.Four)
    End Sub


    Private Sub ShowArmResultsSummary(sender As System.Object, e As System.EventArgs) Handles cmdResultsTrafficStream.Click
        ShowSummaryResults(False, SummaryLevel.Zero)
    End Sub

    Private Sub ShowLinkResultsSummary(sender As System.Object, e As System.EventArgs) Handles cmdResultsLink.Click
        ShowSummaryResults(False, SummaryLevel.One)
    End Sub


    Private Sub ShowPedestrianResultsSummary(sender As System.Object, e As System.EventArgs) Handles cmdResultsPed.Click
        ShowSummaryResults(False, SummaryLevel.Two)
    End Sub

    Private Sub ShowNetworkResultsSummary(sender As System.Object, e As System.EventArgs) Handles cmdResultsNetwork.Click
        ShowSummaryResults(False, SummaryLevel.Three)
    End Sub
    ''' <summary>
    ''' Resolves a results node for the requested level from the first selected outline item,
    ''' falling back to the network's first element of the relevant kind, and then shows that node
    ''' in the outline. Level Zero means traffic streams, One links, Two pedestrian crossings and
    ''' Three the network.
    ''' </summary>
    Private Sub ShowSummaryResults(showNetworkResults As Boolean, resultsToShow As SummaryLevel)

        Dim ds As Global.Core.IModelObject = CurrentFileManager.CurrentFile.SelectedItems.FirstElementOrDefaultElement

        Dim inputDataField As Global.Core.IModelObject = Nothing

        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile

        'Depending on what's selected in the Outline Tree we wish to show a results summary for a specific object/network overall.
        If resultsToShow = SummaryLevel.Four Then
            ' Automatic level: the checks run in order Arm, Link, PedestrianCrossing, so the first
            ' match wins and anything else gives network results. For example, with a traffic
            ' stream under arm 2 selected, the Arm lookup succeeds and level Zero is used.
            If Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Arm)(ds) IsNot Nothing Then
                resultsToShow = SummaryLevel.Zero
            ElseIf Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Link)(ds) IsNot Nothing Then
                resultsToShow = SummaryLevel.One
            ElseIf Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(ds) IsNot Nothing Then
                resultsToShow = SummaryLevel.Two
            Else
                resultsToShow = SummaryLevel.Three
            End If
        End If

        Select Case resultsToShow

            Case SummaryLevel.Zero

                ' Fallback chain: the selected stream, then the first stream of the selected arm,
                ' then the first stream of the network's first arm. An arm without streams shows
                ' nothing.
                Dim ts As TRANSYTDataModel.TRANSYTData.TrafficStream = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.TrafficStream)(ds)

                If ts Is Nothing Then
                    Dim arm As TRANSYTDataModel.TRANSYTData.Arm = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Arm)(ds)
                    If arm Is Nothing Then
                        arm = file.TransytData.Network.Arms.Arms.FirstOrDefault()
                    End If
                    If arm IsNot Nothing Then
                        ts = arm.TrafficStreams.TrafficStreams.FirstOrDefault()
                    End If
                End If

                If ts IsNot Nothing Then
                    inputDataField = ts.Resultss.First.VehicleSummary
                End If

            ' The selected link, otherwise the network's first link; a network with no links
            ' leaves nothing to show.
            Case SummaryLevel.One

                Dim Link As TRANSYTDataModel.TRANSYTData.Link = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Link)(ds)

                If Link Is Nothing Then
                    Link = file.TransytData.Network.Links.Links.FirstOrDefault()
                End If

                If Link IsNot Nothing Then
                    inputDataField = Link.Resultss.First.VehicleSummary
                End If

            ' Pedestrian results belong to a crossing side. If no side is selected, the first side
            ' of the selected crossing is used, or of the network's first crossing.
            Case SummaryLevel.Two

                Dim Side As TRANSYTDataModel.TRANSYTData.Side = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.Side)(ds)

                If Side Is Nothing Then

                    Dim ped As TRANSYTDataModel.TRANSYTData.PedestrianCrossing = Global.Utilities.DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)(ds)

                    If ped Is Nothing Then
                        ped = file.TransytData.Network.PedestrianCrossings.PedestrianCrossings.FirstOrDefault()
                    End If

                    If ped IsNot Nothing Then
                        Side = ped.Sides.First
                    End If
                End If

                If Side IsNot Nothing Then
                    inputDataField = Side.Resultss.First.PedestrianSummary
                End If

            ' Network level needs no selection and always takes the first network results entry.
            Case SummaryLevel.Three

                inputDataField = file.TransytData.Network.NetworkResultss.First


        End Select

        ' Navigation happens only when a node was found, so an empty network quietly does nothing.
        If inputDataField IsNot Nothing Then ShowDataNodeInOutline(inputDataField, FrameworkGui.Forms.frmMain.DisplayChoice.SecondChoice)

    End Sub


    ''' <summary>
    ''' Only Netcon children get callbacks wired. Each activation assigns the delegates again,
    ''' replacing the previous ones rather than adding to them.
    ''' </summary>
    Public Overrides Sub OnChildActivated(frm As FrameworkGui.Forms.frmTemplateMDIChild)

        If TypeOf frm Is TRANSYTNetcon.Netcon.frmNetcon Then
            ConfigureNetconActions(frm)
        End If

    End Sub
    Private Sub ConfigureNetconActions(netcon As TRANSYTNetcon.Netcon.frmNetcon)

        netcon.NetconDataTransyt.OnObjectMoved = New Action(Of Framework.DataFileNS.DataFile, Framework.GenericClasses.Geometry.Vector3D, Framework.GenericClasses.Geometry.Vector3D)(AddressOf MergeFileWithVectors)
        netcon.NetconDataTransyt.OnSelectionChanged = New Action(AddressOf OpenIntergreenMatrix)
        netcon.NetconDataTransyt.OnRedrawRequested = New Action(AddressOf OpenPhaseTimingsDiagram)
        netcon.NetconDataTransyt.OnModeChanged = New Action(AddressOf OpenStageSequenceDiagram)
        netcon.NetconDataTransyt.OnViewLoaded = New Action(AddressOf OpenFlowGraph)
        netcon.NetconDataTransyt.OnViewClosed = New Action(AddressOf OpenFlowGraphFromMenu)

    End Sub


#Region "Tools Menu"

    Private Sub ShowWelcomeWizard(sender As System.Object, e As System.EventArgs) Handles mnuWizardScreen.Click
        Using welcomeWizard As New TRANSYT_GUI.Forms.frmWelcomeWizard
            welcomeWizard.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' When the main window is hidden, every Netcon form for the current file is closed; there is
    ''' nothing to close when no file is open.
    ''' </summary>
    Protected Overrides Sub OnHidden()
        If CurrentFileManager.CurrentFile IsNot Nothing Then
            FrameworkGui.Forms.frmTemplateMDIChild.CloseAllForms(CurrentFileManager.CurrentFile, GetType(TRANSYTNetcon.Netcon.frmNetcon))
        End If
    End Sub

    ''' <summary>
    ''' Fast Mode is the file's ValidationSuppressed flag, flipped on each click. Both directions
    ''' end with a file refresh and a full state refresh, so menus and task list follow the new
    ''' setting.
    ''' </summary>
    Private Sub ToggleFastMode(sender As System.Object, e As System.EventArgs) Handles mnuFastMode.Click

        CurrentFileManager.CurrentFile.ValidationSuppressed = Not CurrentFileManager.CurrentFile.ValidationSuppressed

        If CurrentFileManager.CurrentFile.ValidationSuppressed Then


            Dim message As String = Localisation.Translator.Translate("In Fast Mode, undo points are not stored (unless you press the 'Store' button) and the file will not be checked for Task List errors/warnings.")

            ' The "turn_on_fast_mode" key lets the user suppress this notice. ShowOrRecallResult
            ' either shows it or reuses the remembered answer.
            Dim frmDialogueBox = New FrameworkGui.Forms.frmSuppressableDialogueBox("turn_on_fast_mode", message, "", True, System.Windows.Forms.DialogResult.None, False, False)

            frmDialogueBox.ShowOrRecallResult()

            frmDialogueBox.Dispose()

            ' While Fast Mode is on, undo points are only stored on request, so one is stored at
            ' the moment it is switched on.
            StoreUndoPoint()
        End If

        CurrentFileManager.CurrentFile.RaiseRefresh(True, Me)

        RefreshAllState()

    End Sub

    ''' <summary>
    ''' Each options command makes its option group the active data node, then opens the data editor
    ''' on the first selected element. The order matters: OpenItem reads the selection that
    ''' SetActiveDataNode has just changed.
    ''' </summary>
    Private Sub EditUnitsOptions(sender As System.Object, e As System.EventArgs) Handles mnuUnits.Click

        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile


        file.SelectedItems.SetActiveDataNode(Me, file.TransytData.Options.Units)

        Global.App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(file, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditor, file.SelectedItems.FirstElement.DataNode, Nothing)

    End Sub

    Private Sub EditSortingOptions(sender As System.Object, e As System.EventArgs) Handles mnuSorting.Click
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile


        file.SelectedItems.SetActiveDataNode(Me, file.TransytData.Options.Sorting)

        Global.App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(file, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditor, file.SelectedItems.FirstElement.DataNode, Nothing)

    End Sub

    Private Sub EditModelAndResultsOptions(sender As System.Object, e As System.EventArgs) Handles mnuModelAndResultOptions.Click
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile


        file.SelectedItems.SetActiveDataNode(Me, file.TransytData.Options.ModelAndResults)

        Global.App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(file, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditor, file.SelectedItems.FirstElement.DataNode, Nothing)

    End Sub

    Private Sub EditEconomicsOptions(sender As System.Object, e As System.EventArgs) Handles mnuMonetaryValues.Click
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile


        file.SelectedItems.SetActiveDataNode(Me, file.TransytData.Network.NetworkOptions.Economics)

        Global.App.Base.UtilityRegistry.UtilFormDisplayer.OpenItem(file, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataEditor, file.SelectedItems.FirstElement.DataNode, Nothing)

    End Sub

    Private Sub OpenFuelParameters(sender As System.Object, e As System.EventArgs) Handles mnuFuelConsumption.Click

        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(DirectCast(CurrentFileManager.CurrentFile, TRANSYT.DataFileNS.DataFileTransyt), GetType(TRANSYT_GUI.Forms.DataEntry.frmFuelParameters), True, True, True)

    End Sub

    ''' <summary>
    ''' Logs the action, copies the calculated minimum possible cycle time into the network cycle
    ''' time, re-optimises every controller stream for that cycle, then refreshes.
    ''' </summary>
    Private Sub ReduceCycleTimeToMinimum(sender As System.Object, e As System.EventArgs) Handles mnuReduceCycleTimeToMinumum.Click
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile

        Global.AuditTrail.EventLogHelper.LogEvent(file, Localisation.Translator.Translate("Reduce network cycle time to minimum"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

        Dim nc As Integer = file.TransytData.Network.NetworkOptions.NetworkTimings.MinimumPossibleCycleTime.Value

        file.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value = nc

        ' The same value nc is passed to the optimiser, so streams are timed for the cycle just
        ' set. For example, a minimum of 60 sets the network cycle to 60 and optimises for 60.
        Global.App.SignalDefaults.ControllerStreamTools.OptimiseAllStreams(file, True, nc, True)

        file.RaiseRefresh(True, Nothing)

    End Sub

    ''' <summary>
    ''' Unlike the command above, this first switches every controller stream to the sequence with
    ''' the shortest minimum cycle. Only then is the absolute minimum read, applied and used for
    ''' optimisation, so the streams are optimised on the switched sequences.
    ''' </summary>
    Private Sub ReduceCycleTimeToAbsoluteMinimum(sender As System.Object, e As System.EventArgs) Handles mnuReduceCycleTimeToMinumumAbsolute.Click
        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile

        Global.AuditTrail.EventLogHelper.LogEvent(file, Localisation.Translator.Translate("Reduce network cycle time to absolute minimum"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

        For Each cs As TRANSYTDataModel.TRANSYTData.ControllerStream In file.TransytData.Network.ControllerStreams.ControllerStreams
            cs.UseSequence.Value = cs.SequenceWithShortestMinimumPossibleCycleTime.Value
        Next

        Dim nc As Integer = file.TransytData.Network.NetworkOptions.NetworkTimings.AbsoluteMinimumPossibleCycleTime.Value

        file.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value = nc

        Global.App.SignalDefaults.ControllerStreamTools.OptimiseAllStreams(file, True, nc, True)

        file.RaiseRefresh(True, Nothing)

    End Sub

    ''' <summary>
    ''' The whole toolbar's ItemClicked event is handled here, so everything but the sync button is
    ''' ignored.
    ''' </summary>
    Private Sub OnSyncClicked(sender As System.Object, e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles toolsTRANSYT.ItemClicked

        If e.ClickedItem Is cmdSync Then

            Dim file As Framework.DataFileNS.DataFile = CurrentFile

            If file IsNot Nothing Then

                Dim df As Global.Core.IXmlTextSerializable = file.SelectedItems.ActiveDataField

                If df IsNot Nothing Then

                    ' Moves the outline to the node that owns the active field. This happens only
                    ' when that node is not already the first active item and its schema appears
                    ' in the outline, so hidden nodes are never selected.
                    If file.SelectedItems.ActiveDataItems.First.DataNode IsNot df.Parent AndAlso df.Parent.Schema.VisibleInDataOutline Then
                        file.SelectedItems.SetActiveDataNode(Me, df.Parent)
                    End If

                End If

            End If

        End If


    End Sub

    Private Sub OpenAutomaticNamingTool(sender As System.Object, e As System.EventArgs) Handles mnuAutomaticNamingTool.Click
        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(DirectCast(CurrentFileManager.CurrentFile, TRANSYT.DataFileNS.DataFileTransyt), GetType(frmAutomaticNamingTool), False, True, True)
    End Sub

    Private Sub ShowUsageTrackingPrompt(sender As System.Object, e As System.EventArgs) Handles mnuFeatureUsageTracking.Click
        Using ut As New TRANSYT_GUI.Forms.frmUsageTrackingPrompt
            ut.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Simulation needs the current analysis set in entry-lane simulation mode. The question
    ''' defaults to No, and answering No aborts without opening the form.
    ''' </summary>
    Private Sub OpenSimulation(sender As System.Object, e As System.EventArgs) Handles btnQSIM.Click

        Dim file As TRANSYT.DataFileNS.DataFileTransyt = CurrentFileManager.CurrentFile

        If file.UseEntryLaneSimulation() = False Then

            Dim result As MsgBoxResult = MsgBox(Localisation.Translator.Translate("Simulation can only be used if the model for the current Analysis Set is set to 'Simulation'.  Would you like to change mode now?"), _
                                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2)

            If result = MsgBoxResult.No Then Return

            If result = MsgBoxResult.Yes Then

                Global.AuditTrail.EventLogHelper.LogEvent(CurrentFileManager.CurrentFile, Localisation.Translator.Translate("Turn on Simulation mode"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

                ' Answering Yes logs the change, switches the current analysis set to simulation
                ' and refreshes, so the form below opens in a valid mode.
                DirectCast(file.AnalysisSetManager.CurrentDataSet, TRANSYTDataModel.TRANSYTData.AnalysisSet).UseEntryLaneSimulation.Value = True

                file.RaiseRefresh(True, Me)

            End If

        End If

        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.frmSimulation), False, True, True)

    End Sub

    ''' <summary>
    ''' Demo builds only show the demo message; otherwise the batch runner is shown modally.
    ''' </summary>
    Private Sub OpenBatchRunner(sender As System.Object, e As System.EventArgs) Handles mnuBatchRun.Click
        If Global.App.Common.AppHost.ElvitroApplication.Demo Then
            Global.App.Base.DemoMode.ShowDemoMessage()
        Else
            Dim batchRunner As New TRANSYT_GUI.Forms.frmBatchRunner

            batchRunner.ShowDialog()

        End If
    End Sub

    Private Sub OpenExcelRefs(sender As System.Object, e As System.EventArgs) Handles mnuReadFromExcel.Click
        FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(TRANSYT_GUI.Forms.frmExcelRefs), False, True, True)
        ' The usage event is recorded after the form has been loaded.
        Global.App.Base.UtilityRegistry.UtilUsageTracking.TrackEvent("Excel form opened", Nothing, Nothing)
    End Sub

    Private Sub ImportLinSig3Report(sender As System.Object, e As System.EventArgs) Handles mnuImportLinSig3.Click

        Dim txtInstructionBox As String = ""
        txtInstructionBox += "To import a LinSig 3 file, you firstly need to save it as a report (*.rtf file) using the Report Builder in LinSig 3, and then import the *.rtf file into TRANSYT." & vbNewLine & vbNewLine
        txtInstructionBox += "There is a special LinSig 3 report template which you should use for this." & vbNewLine & vbNewLine
        txtInstructionBox += "Click OK to save the template to your computer, which you can then open in LinSig 3." + vbNewLine + vbNewLine

        Dim frmInstructionBox As New FrameworkGui.Forms.frmSuppressableDialogueBox("how_to_use_LinSig_import", txtInstructionBox, "", True, System.Windows.Forms.DialogResult.None, False, False)

        ' Until the user suppresses the "how_to_use_LinSig_import" notice, it is shown and the
        ' template must be saved first; cancelling that save ends the import. Once suppressed, the
        ' command goes straight to choosing the report.
        If Not frmInstructionBox.IsSuppressed() Then

            frmInstructionBox.ShowOrRecallResult()

            Dim sfd As New SaveFileDialog

            sfd.Title = "Choose location to save LinSig 3 report template"

            sfd.FileName = "TRANSYT 16 Import.rpx"

            sfd.OverwritePrompt = True
            sfd.AddExtension = True
            sfd.DefaultExt = ".rpx"
            sfd.Filter = "LinSig 3 report template (*.rpx)|*.rpx"

            If sfd.ShowDialog(Me) = DialogResult.OK Then

                Dim fn As String = sfd.FileName

                ' Writes the embedded template bytes as they are. The save dialog has already
                ' confirmed any overwrite.
                System.IO.File.WriteAllBytes(fn, GuiResources.UiResources.LinSig_3_report_template)

                MsgBox(String.Format("Template saved to {0}.{1}{1}Now open the report template in LinSig 3 and use it to generate a report for your file.", fn, vbNewLine), MsgBoxStyle.Information)

            Else

                Return

            End If

        End If

        Using f As New OpenFileDialog

            f.Filter = "LinSig 3 reports (*.rtf)|*.rtf"
            f.Title = "Select LinSig 3 report to import"
            f.CheckFileExists = True

            If f.ShowDialog(Me) = DialogResult.OK Then

                Dim dataFile As TRANSYT.DataFileNS.DataFileTransyt = Nothing

                Dim lsi As New TRANSYT.ImportExport.LinSig3Importer

                ' Every failure shows a message and ends the command, so nothing is registered
                ' from a failed import. IO errors suggest the file is locked, parser errors show
                ' their own message, and anything else gets a generic "unsupported" message.
                Try

                    lsi.ImportFile(f.FileName)

                    dataFile = lsi.FileFromImport

                Catch ex1 As System.IO.IOException
                    MsgBox("Couldn't load the file. It may be open in another program.", MsgBoxStyle.Exclamation)

                    Return
                Catch ex3 As TRANSYT.ImportExport.LinSigParserException
                    MsgBox(String.Format(ex3.Message), MsgBoxStyle.Critical)

                    Return

                Catch ex2 As Exception
                    MsgBox(String.Format("This RTF file contains information not supported by the current version of LinSig parser and therefore cannot be imported."), MsgBoxStyle.Critical)

                    Return
                End Try


                ' The importer may produce no file without throwing, in which case nothing further
                ' happens.
                If dataFile IsNot Nothing Then

                    ' The file is registered with the file manager before being made current, so
                    ' the Netcon form created next works on a managed current file.
                    Global.App.Common.AppState.FileManager.ProcessNewFile(dataFile, False)

                    Global.App.Common.AppState.FileManager.SetCurrentFile(dataFile, False, False)

                    'Create a new Netcon screen and autolink everything, so as to avoid complaining later about missing elements
                    Dim netconForm = New TRANSYTNetcon.Netcon.frmNetcon(dataFile)
                    TransytDiagram.DiagramStateHelper.AutolinkAllElements(netconForm.NetconDataTransyt.DiagramDataTransyt)

                    ' Rendering is turned off before fitting the camera because the form is only
                    ' used to set up the diagram and is closed at once.
                    netconForm.NetconData.OpenGLView.SetRenderingEnabled(False)
                    netconForm.NetconData.Camera.FitToViewBounds()

                    netconForm.Close()


                    ' Checked after setup so the warning appears once the new file is open.
                    If lsi.FileContainsFlares Then
                        MsgBox("The imported LinSig file contained flares. This feature is currently not supported by the importer, so you may notice some streams are missing connections. Please use the 'Errors and Warnings' screen to locate and manually setup the flared network elements.",
                               MsgBoxStyle.Exclamation)
                    End If

                End If

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Cancelling the InputBox returns an empty string, which does nothing. Any other text is
    ''' parsed as "Arm/TrafficStream", so "2/1" means stream 1 on arm 2.
    ''' </summary>
    Private Sub GoToTrafficStream(sender As System.Object, e As System.EventArgs) Handles mnuGotoTrafficstream.Click

        Dim ts As String = InputBox(String.Format(Localisation.Translator.Translate("Enter Traffic Stream ID:{0}(In the form Arm/TrafficStream, e.g ""2/1"")"), vbNewLine), Localisation.Translator.Translate("Go to Traffic Stream"))

        If ts <> "" Then

            Dim stid As New Global.App.TransytHelpers.ArmTrafficStreamId(ts)

            Dim stream = DirectCast(CurrentFileManager.CurrentFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.FindTrafficStream(stid)

            If stream Is Nothing Then

                MsgBox(Localisation.Translator.Translate("Traffic Stream does not exist."), MsgBoxStyle.Exclamation)

            Else

                ShowDataNodeInOutline(stream, FrameworkGui.Forms.frmMain.DisplayChoice.ThirdChoice)

            End If


        End If


    End Sub

    ''' <summary>
    ''' The typed text is passed to FindLink as it stands, with no parsing; no match shows a
    ''' message.
    ''' </summary>
    Private Sub GoToLink(sender As System.Object, e As System.EventArgs) Handles mnuGotoLink.Click

        Dim ln As String = InputBox(Localisation.Translator.Translate("Enter link ID:"), Localisation.Translator.Translate("Go to link"))

        If ln <> "" Then

            Dim link = DirectCast(CurrentFileManager.CurrentFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.FindLink(ln)

            If link Is Nothing Then

                MsgBox(Localisation.Translator.Translate("Link does not exist."), MsgBoxStyle.Exclamation)

            Else

                ShowDataNodeInOutline(link, FrameworkGui.Forms.frmMain.DisplayChoice.ThirdChoice)

            End If

        End If

    End Sub

    ''' <summary>
    ''' The typed text is passed to GetControllerStream as it stands; an empty entry or Cancel does
    ''' nothing.
    ''' </summary>
    Private Sub GoToControllerStream(sender As System.Object, e As System.EventArgs) Handles mnuGotoNode.Click

        Dim cs As String = InputBox(Localisation.Translator.Translate("Enter Controller Stream ID:"), Localisation.Translator.Translate("Go to Controller Stream"))

        If cs <> "" Then

            Dim cstream = DirectCast(CurrentFileManager.CurrentFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.GetControllerStream(cs)

            If cstream Is Nothing Then

                MsgBox(Localisation.Translator.Translate("Controller Stream does not exist."), MsgBoxStyle.Exclamation)

            Else

                ShowDataNodeInOutline(cstream, FrameworkGui.Forms.frmMain.DisplayChoice.ThirdChoice)

            End If


        End If

    End Sub

#End Region

End Class
End Namespace
