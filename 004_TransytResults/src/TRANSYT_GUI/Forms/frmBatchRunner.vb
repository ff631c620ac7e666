Imports System.ComponentModel
Imports System.IO
Imports TRANSYT
Imports Localisation
Imports App.Common
Imports App.Base
Imports App.FileLoading
Imports App.Utilities
Imports ItemEditors

Namespace TRANSYT_GUI.Forms
Partial Friend Class frmBatchRunner

    Private TRANSYTResultsTable As SortableBindingList(Of RunResultRow)
    Private numFailures As Integer
    Private SelectedFiles As String() = Nothing
    Private SavedPath As String = Nothing

    Public Sub New()
        InitializeComponent()
        UpdateEnabledStates()
        ' Translation runs after InitializeComponent, so every control and menu item already
        ' exists.
        Translator.TranslateFormAndComponents(Me, components)
    End Sub

    ''' <summary>
    ''' Runs all of the selected files
    ''' </summary>
    Public Sub RunSelectedFiles()

        ' The status bar is disabled for the batch and re-enabled at the end, even when no files
        ' are selected.
        AppState.StatusManager.ShowStatus(Translator.Translate("Running selected files..."), True)
        AppState.StatusManager.DisableStatusBar = True

        If SelectedFiles IsNot Nothing Then

            Dim countProcessed As Integer = 0
            For Each File As String In SelectedFiles

                Dim numFilestoProcess As Integer = SelectedFiles.Count

                lblProgress.Text = String.Format("Batch run progress: {0}/{1} files processed.", countProcessed, numFilestoProcess)
                lblProgress.Text += vbNewLine
                lblProgress.Text += String.Format("Running file: {0}", Path.GetFileName(File))
                lblProgress.Refresh()
                If dgvOutput.Columns("ErrorMessage").Visible = True Then lblProgress.Text += String.Format(" Failures: {0}", numFailures)

                'if the file run fails:
                If DoRunSingleFile(File) = False Then
                    ' DoRunSingleFile returns False only when the model run was cancelled, so a
                    ' cancel ends the whole batch. Open, validation, run and save errors return
                    ' True after adding an error row, so the loop goes on to the next file.
                    Exit For

                    ' (otherwise..)
                Else
                    'iterate our counter.
                    countProcessed += 1

                End If


            Next

            lblProgress.Text = String.Format("Batch run complete.")
            ' The processed count is only added when the loop stopped early on a cancel.
            If countProcessed < SelectedFiles.Count Then lblProgress.Text += String.Format(" Files processed: {0}/{1}", countProcessed, SelectedFiles.Count)
            lblProgress.Refresh()
            If dgvOutput.Columns("ErrorMessage").Visible = True Then lblProgress.Text += String.Format(" Failures: {0}", numFailures)

        End If

        'Deactivate usage of Status code:
        AppState.StatusManager.DisableStatusBar = False
        AppState.StatusManager.ResetStatus()

    End Sub

    Private Sub DoBatchRunButtonClick(sender As Object, e As EventArgs) Handles btnDoBatchRun.Click

        If SelectedFiles IsNot Nothing Then

            UtilityRegistry.UtilUsageTracking.TrackEvent("Batch run started", Nothing, Nothing)
            Dim savingfileslocation As String

            ' Establish a "savedRunResults" path before running the file.
            If mnuSaveFiles.Checked Then
                ' The confirmation prompt shows only the folder of the first selected file.
                Dim fi As New System.IO.FileInfo(SelectedFiles.First)
                savingfileslocation = System.IO.Path.Combine(fi.DirectoryName, "SavedRunResults")
                SavedPath = savingfileslocation

                Dim promptUserResponse = MsgBox(String.Format("Files will be saved to ""{0}"". Continue?", savingfileslocation), MsgBoxStyle.YesNo)
                If promptUserResponse <> MsgBoxResult.Yes Then Exit Sub
            End If

            ' The failure count restarts for each batch. Error rows and result rows with an error
            ' message are both counted.
            numFailures = 0

            'Set up the table:
            TRANSYTResultsTable = New SortableBindingList(Of RunResultRow)
            Dim newSource = New BindingSource
            newSource.DataSource = TRANSYTResultsTable

            dgvOutput.DataSource = newSource
            ' Mono names the generated columns by their DisplayName (and heads them by their name
            ' until a header is set); the lookups below key them by property name, as .NET does.
            For Each column As DataGridViewColumn In dgvOutput.Columns
                column.HeaderText = column.HeaderText
                column.Name = column.DataPropertyName
            Next

            ' The error column starts hidden. ReportError, or a result row with an error, makes it
            ' visible.
            dgvOutput.Columns("ErrorMessage").Visible = False

            ' This must follow the DataSource assignment. Grid columns exist only once bound, and
            ' only then can the menu choices set their visibility.
            UpdateEnabledStates()

            'process the files.
            RunSelectedFiles()

        End If

        If mnuSaveFiles.Checked Then MsgBox(String.Format("Files have been saved to ""{0}"".", SavedPath), vbOKOnly + vbInformation, "Run Results")
        UpdateEnabledStates()

    End Sub

    ''' <summary>
    ''' Open and run a single file
    ''' </summary>
    ''' <param name="FullFileName">full path to the file</param>
    Private Function DoRunSingleFile(ByVal FullFileName As String) As Boolean
        Dim file As Framework.DataFileNS.DataFile = Nothing
        Dim oldText As String = lblProgress.Text
        lblProgress.Text = String.Format("Opening file: {0}", Path.GetFileName(FullFileName))
        lblProgress.Refresh()
        Try
            file = DataFileUtilities.UtilDataFile.LoadFile(FullFileName, True)
        Catch ex As Exception
            ReportError(Path.GetFileName(FullFileName), ex.Message)
            ' True means "carry on with the batch". The open failure is already recorded as a row.
            Return True
        End Try
        lblProgress.Text = oldText
        lblProgress.Refresh()

        Dim dataFile = DirectCast(file, DataFileNS.DataFileTransyt)

        If dataFile Is Nothing OrElse Not dataFile.Validator.Valid OrElse dataFile.AllowsHardRefresh(True) Then
            ReportError(Path.GetFileName(FullFileName), "Invalid File")
            Return True
        End If

        'if the optimisation has not been defined then
        Dim network = dataFile.TransytData.Network
        ' These options are changed on the open file before the run. When saving is on, the saved
        ' copy keeps them as False.
        network.NetworkOptions.TrafficOptions.Advanced.CalculatePathSegmentResults.Value = False
        network.NetworkOptions.TrafficOptions.Advanced.GeneratePDMProfileData.Value = False

        ' The file runs the full model (with optimisation) if its own options enable optimisation,
        ' and only evaluates (Background) otherwise.
        Dim runMode = If(network.NetworkOptions.OptimisationOptions.EnableOptimisation.IsTrue, Animation.ModelRunner.RunMode.Interactive, Animation.ModelRunner.RunMode.Background)

        ' Cancellation is checked before success, so a cancelled run is not reported as a failure.
        Dim success As Boolean = ModelRunning.RunAllSetsTransyt.RunAllSets(dataFile, True, runMode)
        If ModelRunning.RunAllSetsTransyt.RunHasBeenCancelled Then
            Return False
        ElseIf success = False Then
            ReportError(Path.GetFileName(FullFileName), "Run failed")
            Return True
        Else
            If mnuSaveFiles.Checked Then
                lblProgress.Text = "Saving file..."
                lblProgress.Refresh()
                Dim fi As New System.IO.FileInfo(FullFileName)
                Try
                    ' The folder is worked out again for each file, so each file is saved beside
                    ' its own source. SavedPath ends up holding whichever folder was set last.
                    SavedPath = System.IO.Path.Combine(fi.DirectoryName, "SavedRunResults")
                    If Not Directory.Exists(SavedPath) Then
                        Directory.CreateDirectory(SavedPath)
                    End If
                    dataFile.SaveAs(System.IO.Path.Combine(SavedPath, fi.Name), False)
                Catch ex As Exception
                    ReportError(Path.GetFileName(FullFileName), ex.Message)
                    lblProgress.Text = oldText
                    lblProgress.Refresh()
                    Return True
                End Try
                lblProgress.Text = oldText
                lblProgress.Refresh()
            End If

            Call SaveResultsFromRun(dataFile)
            Return True
        End If

    End Function

    Private Sub SaveResultsFromRun(ByVal dataFileTransyt As DataFileNS.DataFileTransyt)

        'build a list of all the valid combinations (do do this we need to know all the analysis sets
        ' and the demand sets which are defined in the file
        Dim analysisSets = dataFileTransyt.TransytData.AnalysisSets.AnalysisSets
        Dim demandSets = dataFileTransyt.TransytData.DemandSets.DemandSets

        ' get the current analysis set and demand set since we will need to change back to these when done
        Dim initialAnalysisSet = dataFileTransyt.AnalysisSetManager.CurrentDataSet
        Dim initialDemandSet = dataFileTransyt.DemandSetManager.CurrentDataSet

        ' loop round for all the analysis sets
        For Each analysisSet In analysisSets

            'change to this analysis set
            dataFileTransyt.AnalysisSetManager.SelectAnalysisSet(analysisSet, False, False)

            'loop through for all the demand sets
            For Each demandSet In demandSets

                ' change to this demand set
                dataFileTransyt.DemandSetManager.SelectDemandSet(demandSet, False, False)

                ' for datasets with results generated
                If UtilityRegistry.UtilReport.ShouldIncludeSet(analysisSet, demandSet) Then

                    ' Add details here if valid.
                    Try
                        ' Labels join the prefix, ID and name. For example, analysis set ID 2
                        ' named "AM" gives "A2-AM".
                        Dim AnalysisSetString = "A" & dataFileTransyt.AnalysisSetManager.CurrentDataSet.ID.Value & "-" & dataFileTransyt.AnalysisSetManager.CurrentDataSet.Name.Value
                        Dim DemandSetString = "D" & dataFileTransyt.DemandSetManager.CurrentDataSet.ID.Value & "-" & dataFileTransyt.DemandSetManager.CurrentDataSet.Name.Value

                        ' The constructor catches errors while reading results into ErrorMessage,
                        ' so a row is added even when reading fails. That case is counted just
                        ' below rather than through ReportError.
                        Dim failure As New RunResultRow(dataFileTransyt.FileName.FileNameNoPath, AnalysisSetString, DemandSetString, dataFileTransyt)
                        TRANSYTResultsTable.Add(failure)

                        If Not String.IsNullOrEmpty(failure.ErrorMessage) Then
                            numFailures += 1

                            'Show the error message column to indicate that something failed.
                            dgvOutput.Columns("ErrorMessage").Visible = True
                        End If

                    Catch ex As Exception
                        ' The row added here holds only the file name and the message, and it
                        ' counts as a failure.
                        ReportError(dataFileTransyt.FileName.FileNameNoPath, ex.Message)
                    End Try

                End If

            Next

        Next

        ' refresh the bindingsource to add these new values to the table & the grid.
        CType(dgvOutput.DataSource, BindingSource).ResetBindings(False)

        ' ensure the datagridview scrolls to the bottom of the new items
        dgvOutput.FirstDisplayedScrollingRowIndex = dgvOutput.Rows.Count - 1

        ' return to the initial data sets
        If Not dataFileTransyt.AnalysisSetManager.CurrentDataSet.Index.Value = initialAnalysisSet.Index.Value Then _
            dataFileTransyt.AnalysisSetManager.SelectAnalysisSet(initialAnalysisSet, True, False)
        If Not dataFileTransyt.DemandSetManager.CurrentDataSet.Index.Value = initialDemandSet.Index.Value Then _
            dataFileTransyt.DemandSetManager.SelectDemandSet(initialDemandSet, True, False)

    End Sub

    ''' <summary>
    ''' This needs the table and BindingSource that DoBatchRunButtonClick sets up before a run.
    ''' Every call adds one to the failure count.
    ''' </summary>
    Private Sub ReportError(ByVal Filename As String, ByVal Message As String)
        Dim failure As New RunResultRow(Filename, Message)
        TRANSYTResultsTable.Add(failure)

        'refresh the bindingsource to add these new values to the table & the grid.
        CType(dgvOutput.DataSource, BindingSource).ResetBindings(False)

        ' ensure the datagridview scrolls to the bottom of the new items
        dgvOutput.FirstDisplayedScrollingRowIndex = dgvOutput.Rows.Count - 1

        'iterate our failures counter.
        numFailures += 1

        'Show the error message column to indicate that something failed.
        dgvOutput.Columns("ErrorMessage").Visible = True

    End Sub

    ''' <summary>
    ''' Copy the Results to Clipboard
    ''' </summary>
    Private Sub CopyResultsClash(ByVal sender As Object, ByVal e As EventArgs) Handles btnCopy.Click
        ' Header text is always included, so the pasted table has column names.
        dgvOutput.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
        dgvOutput.SelectAll()
        ' GetClipboardContent returns Nothing when nothing is selected, for example an empty grid.
        ' Passing True keeps the data on the clipboard after the application exits.
        If dgvOutput.GetClipboardContent IsNot Nothing Then Clipboard.SetDataObject(dgvOutput.GetClipboardContent, True)

        ' The select-all is only for copying, so the selection is cleared afterwards.
        dgvOutput.ClearSelection()

        UpdateEnabledStates()
    End Sub

    Private Sub SelectFiles(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelectfiles.Click

        Using fileDialog As New OpenFileDialog
            fileDialog.Filter = AppHost.ElvitroApplication.FileNameExtensionOpen
            fileDialog.Multiselect = True

            If fileDialog.ShowDialog = DialogResult.OK Then

                ' If there are any pre-existing results on the grid, prompt to clear these.
                Dim proceed = True
                ' The prompt appears only when a grid is already bound. Answering No keeps both
                ' the previous file list and the results.
                If dgvOutput.DataSource IsNot Nothing Then proceed = MsgBox("The existing grid will be deleted. Continue?", vbYesNo) = MsgBoxResult.Yes

                If proceed = True Then
                    numFailures = 0

                    'Carry the selected files across from the fileDialog
                    SelectedFiles = fileDialog.FileNames
                    ' The button text shows how many files will run.
                    btnDoBatchRun.Text = String.Format("Run Files ({0})", SelectedFiles.Count.ToString)
                    dgvOutput.DataSource = Nothing
                    lblProgress.Text = ""

                End If

            End If
        End Using

        UpdateEnabledStates()

    End Sub

    Private Sub UpdateEnabledStates()
        ' Run is enabled once files are chosen, and Copy once a grid is bound.
        btnDoBatchRun.Enabled = SelectedFiles IsNot Nothing
        btnCopy.Enabled = dgvOutput.DataSource IsNot Nothing

        ' Update the visibility of the grid columns based on which ones have been chosen in the options menu.
        If Not dgvOutput.DataSource Is Nothing Then
            dgvOutput.Columns("CycleTime").Visible = CycleTimeMenuItem.Checked
            dgvOutput.Columns("PerformanceIndex").Visible = PIToolStripMenuItem.Checked
            dgvOutput.Columns("PerformanceIndexUnweighted").Visible = PIunweightedToolStripMenuItem.Checked
            dgvOutput.Columns("TotalDelay").Visible = TotalNetworkDelayToolStripMenuItem.Checked
            dgvOutput.Columns("MaxDOS").Visible = HighestDOSToolStripMenuItem.Checked
            dgvOutput.Columns("PercentageOversaturated").Visible = PercentageOfItemsOversaturatedToolStripMenuItem.Checked
            dgvOutput.Columns("WithinCapacity").Visible = WithinCapacityToolStripMenuItem.Checked
            ' Both PI columns share this unit column, so it is shown if either one is ticked.
            dgvOutput.Columns("PIUnits").Visible = PIToolStripMenuItem.Checked Or PIunweightedToolStripMenuItem.Checked
            dgvOutput.Columns("TotalDelayUnits").Visible = TotalNetworkDelayToolStripMenuItem.Checked
        End If
    End Sub

    Private Sub Options_Clicked(sender As Object, e As EventArgs) Handles CycleTimeMenuItem.Click, PIToolStripMenuItem.Click, PIunweightedToolStripMenuItem.Click, TotalNetworkDelayToolStripMenuItem.Click, HighestDOSToolStripMenuItem.Click, PercentageOfItemsOversaturatedToolStripMenuItem.Click, WithinCapacityToolStripMenuItem.Click
        ' Update the visibility of the grid columns based on which ones have been chosen in the options menu.
        UpdateEnabledStates()
    End Sub

    ''' <summary>
    ''' The grid columns are generated from these properties. Each DisplayName becomes a header, and
    ''' each property name is the column key used by dgvOutput.Columns(...), so renaming a property
    ''' breaks those lookups.
    ''' </summary>
    Private Class RunResultRow

        <DisplayName("File name")>
        Public Property FileName As String

        <DisplayName("Analysis set")>
        Public Property AnalysisSetName As String = ""

        <DisplayName("Demand set")>
        Public Property DemandSetName As String = ""

        <DisplayName("Cycle time (s)")>
        Public Property CycleTime As Integer

        <DisplayName("PI")>
        Public Property PerformanceIndex As Double

        <DisplayName("PI (unweighted)")>
        Public Property PerformanceIndexUnweighted As Double

        <DisplayName("PI Units")>
        Public Property PIUnits As String = ""

        <DisplayName("Total network delay")>
        Public Property TotalDelay As Double

        <DisplayName("Network delay units")>
        Public Property TotalDelayUnits As String = ""

        <DisplayName("Highest DOS (%)")>
        Public Property MaxDOS As Integer

        <DisplayName("Percentage of items oversaturated")>
        Public Property PercentageOversaturated As Integer

        <DisplayName("Within capacity")>
        Public Property WithinCapacity As String = ""

        <DisplayName("Error message")>
        Public Property ErrorMessage As String = ""

        Public Sub New(ByVal FileNameIn As String, ByVal AnalysisSetNameIn As String, ByVal DemandSetNameIn As String, ByVal TRANSYTFileIn As DataFileNS.DataFileTransyt)

            FileName = FileNameIn
            AnalysisSetName = AnalysisSetNameIn
            DemandSetName = DemandSetNameIn

            'Add the top-level results as filtered.
            Try
                ' Only the first NetworkResults entry is read. It reflects the analysis and demand
                ' sets made current by the caller.
                CycleTime = TRANSYTFileIn.TransytData.Network.NetworkResultss.First.CycleTimeUsed.Value
                PerformanceIndex = TRANSYTFileIn.TransytData.Network.NetworkResultss.First.PerformanceIndex.Value
                ' For example, 123.456 becomes 123.46.
                PerformanceIndex = Math.Round(PerformanceIndex, 2)                  'rounded to 2 d.p.
                PerformanceIndexUnweighted = TRANSYTFileIn.TransytData.Network.NetworkResultss.First.Advanced.UnweightedPerformanceIndex.Value
                PerformanceIndexUnweighted = Math.Round(PerformanceIndexUnweighted, 2)              'rounded to 2 d.p.
                ' CInt rounds halves to even, so 84.5 gives 84 and 85.5 gives 86.
                MaxDOS = CInt(TRANSYTFileIn.TransytData.Network.NetworkResultss.First.HighestDOS.Value)                 'rounded to nearest %
                TotalDelay = TRANSYTFileIn.TransytData.Network.NetworkResultss.First.TotalNetworkDelay.Value.hour.hour 'in veh-hours
                ' Math.Round also rounds halves to even, so 12.5 gives 12.
                TotalDelay = Math.Round(TotalDelay)                 'rounded to nearest veh-hour
                PercentageOversaturated = TRANSYTFileIn.TransytData.Network.NetworkResultss.First.PercentageOfOversaturatedLTS.Value
                WithinCapacity = If(TRANSYTFileIn.TransytData.Network.NetworkResultss.First.NetworkWithinCapacity.Value, "Yes", "No")

            Catch ex As Exception
                ' Fields set before the failing read keep their values. The rest stay at 0 or "".
                ErrorMessage = ex.Message
            End Try

            ' Save PI units.
            Dim piValueObj = DataItemEditorFactory.Create(TRANSYTFileIn, TRANSYTFileIn.TransytData.Network.NetworkResultss.First.Advanced.PerformanceIndex)
            Me.PIUnits = piValueObj.State.Value

            ' Save total network delay units.
            Dim networkDelayValueObj = DataItemEditorFactory.Create(TRANSYTFileIn, TRANSYTFileIn.TransytData.Network.NetworkResultss.First.TotalNetworkDelay)
            Me.TotalDelayUnits = networkDelayValueObj.State.Value

        End Sub

        ''' <summary>
        ''' This is an error-only row. Numeric columns show 0 and the set names stay empty.
        ''' </summary>
        Public Sub New(ByVal fileNameIn As String, ByVal errorMessageIn As String)

            FileName = fileNameIn

            ErrorMessage = errorMessageIn

        End Sub

    End Class

End Class
End Namespace
