' Maintains a folder of regression batch files: it discovers new and dud result files, adds or
' removes them, finds named files and rewrites their stored results, and runs tests on them with a
' pass or fail colour per file in a tree. Each maintenance action wraps batchDirectory in a
' FileUpdateJob and runs it in a modal frmCalcProgress. That form's RunCalculate handler forwards
' by name, through reflection, to a static method of FrameworkRegressionTesting.dll, and the
' returned BatchFileLists is kept in a field. Tests run on a BackgroundWorker, and results reach
' the UI thread through ProgressChanged. UpdateControlState gates the buttons on those fields, so
' discovery must come before add or remove, and find-for-update before update or run tests.
Imports ProgressReporting, FileUpdateBatch
Namespace FrameworkGui.Forms
Friend Class frmRegressionControl

    Dim batchDirectory As System.IO.DirectoryInfo = Nothing
    ''' <summary>
    ''' Set by discovery and cleared after add or remove; while it is non-Nothing, Add New and
    ''' Remove Dud are enabled.
    ''' </summary>
    Dim discoveredFiles As BatchFileLists = Nothing
    ''' <summary>
    ''' Set by find-for-update and cleared after a bulk update; while it is non-Nothing, Update and
    ''' Run Tests are enabled.
    ''' </summary>
    Dim updateFiles As BatchFileLists = Nothing
    ''' <summary>
    ''' Filled only on the UI thread in ProgressChanged. It is keyed by the same FileInfo instances
    ''' that PopulateTree stores in node tags, so a lookup by tag finds its entry.
    ''' </summary>
    Dim testResults As Dictionary(Of System.IO.FileInfo, List(Of FileCheckResult))
    Dim WithEvents _runTestsBackgroundWorker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Only ever holds a file that already has an entry in testResults; otherwise it is Nothing.
    ''' </summary>
    Dim selectedFile As System.IO.FileInfo = Nothing

    ''' <summary>
    ''' InputBox returns an empty string when cancelled as well as when left blank, and both cases
    ''' close the form. batchDirectory must be set before UpdateControlState runs, because that
    ''' method reads its FullName.
    ''' </summary>
    Private Sub frmRegressionControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim folderPath As String = InputBox("Batch Run files path. This should be the root 'BatchRunFiles' folder or a folder below that.", "Choose folder containing batch run files")
        If (folderPath = "") Then
            Me.Close()
            Return
        End If

        batchDirectory = New System.IO.DirectoryInfo(folderPath)

        UpdateControlState()

    End Sub

    ''' <summary>
    ''' Rebuilds the tree as one "Root" node with a branch for every directory level of each file's
    ''' full path. Directory nodes are keyed by name, so files in the same folder share nodes, and
    ''' each file becomes a leaf tagged with its FileInfo. For example, C:\Batch\A\x.dat gives Root
    ''' &gt; C:\ &gt; Batch &gt; A &gt; x.dat.
    ''' </summary>
    Private Shared Sub PopulateTree(ByVal treeView As TreeView, ByVal files As List(Of System.IO.FileInfo))
        treeView.Nodes.Clear()
        treeView.Nodes.Add("Root")
        For Each fileInfo As System.IO.FileInfo In files
            Dim pathList As New List(Of String)
            Dim directoryInfo As System.IO.DirectoryInfo = fileInfo.Directory
            ' Walking up Parent and inserting at the front leaves pathList ordered from the drive
            ' root down to the file's own folder.
            While directoryInfo IsNot Nothing
                pathList.Insert(0, directoryInfo.Name)
                directoryInfo = directoryInfo.Parent
            End While
            Dim node As TreeNode = treeView.Nodes(0)
            For Each pathComponent As String In pathList
                ' Add this bit of path if not already existing in tree
                If Not node.Nodes.ContainsKey(pathComponent) Then
                    node.Nodes.Add(pathComponent, pathComponent)
                End If
                node = node.Nodes(pathComponent)
            Next

            node.Nodes.Add(fileInfo.Name, fileInfo.Name)
            node.Nodes(fileInfo.Name).Tag = fileInfo
        Next
    End Sub

    ''' <summary>
    ''' Retraces the same path walk as PopulateTree inside treeTestResults to reach a file's leaf
    ''' and colour it. Missing folder nodes are created on the way, but the leaf itself must already
    ''' exist, so the file must have been placed in this tree by PopulateTree first.
    ''' </summary>
    Private Sub SetFileNodeColour(ByVal fileInfo As System.IO.FileInfo, ByVal colour As Color)
        Dim list As New List(Of String)
        Dim directoryInfo As System.IO.DirectoryInfo = fileInfo.Directory
        While directoryInfo IsNot Nothing
            list.Insert(0, directoryInfo.Name)
            directoryInfo = directoryInfo.Parent
        End While
        Dim node As TreeNode = treeTestResults.Nodes(0)
        For Each pathComponent As String In list
            ' Add this bit of path if not already existing in tree
            If Not node.Nodes.ContainsKey(pathComponent) Then
                node.Nodes.Add(pathComponent, pathComponent)
            End If
            node = node.Nodes(pathComponent)
        Next

        ' Nodes(name) yields Nothing for an unknown key, so a file absent from the tree raises a
        ' NullReferenceException here.
        node.Nodes(fileInfo.Name).BackColor = colour

    End Sub

    ''' <summary>
    ''' Shows only the Failure entries of a file's results. The lookup reads selectedFile, which is
    ''' what the only caller passes as fileInfo, so that file must be a key of testResults.
    ''' </summary>
    Private Sub ShowFileResults(ByVal fileInfo As System.IO.FileInfo)
        If (fileInfo Is Nothing) Then
            lblFile.Text = String.Format("File: None")
            listResults.Items.Clear()
        Else
            listResults.Items.Clear()
            For Each fileTestResult As FileCheckResult In testResults(selectedFile)
                If (fileTestResult.Status = Severity.Failure) Then
                    listResults.Items.Add(fileTestResult.Value)
                End If
            Next
            lblFile.Text = String.Format("File: {0}", selectedFile.Name)
        End If
    End Sub

    ''' <summary>
    ''' While tests run, only Stop is enabled. When idle, each button follows the field its action
    ''' depends on, and the location label is refreshed only in that idle branch.
    ''' </summary>
    Private Sub UpdateControlState()
        If _runTestsBackgroundWorker.IsBusy Then
            btnDiscover.Enabled = False
            btnFindForUpdate.Enabled = False
            btnAddNew.Enabled = False
            btnRemoveDud.Enabled = False
            btnUpdate.Enabled = False
            btnRunTests.Enabled = False
            btnUpdateFile.Enabled = False
            btnStop.Enabled = True
        Else
            btnStop.Enabled = False
            btnDiscover.Enabled = True
            btnFindForUpdate.Enabled = True
            If selectedFile Is Nothing Then
                btnUpdateFile.Enabled = False
            Else
                btnUpdateFile.Enabled = True
            End If
            If discoveredFiles Is Nothing Then
                btnAddNew.Enabled = False
                btnRemoveDud.Enabled = False
            Else
                btnAddNew.Enabled = True
                btnRemoveDud.Enabled = True
            End If
            If updateFiles Is Nothing Then
                btnUpdate.Enabled = False
                btnRunTests.Enabled = False
            Else
                btnUpdate.Enabled = True
                btnRunTests.Enabled = True
            End If
            lblDirectory.Text = String.Format("Location: {0}", batchDirectory.FullName)
        End If
    End Sub

    ''' <summary>
    ''' These five handlers match the RunCalculate signature of frmCalcProgress and pass the worker
    ''' and payload unchanged to the regression method named in the string.
    ''' </summary>
    Private Sub FindNewFiles(ByVal worker As IWorker(Of FileUpdateJob, BatchFileLists, BatchFileLists), ByVal payload As WorkPayload(Of FileUpdateJob, BatchFileLists))
        Me.InvokeRegressionMethod("FindNewFiles", New Object() {worker, payload})
    End Sub

    Private Sub FindFilesToUpdate(ByVal worker As IWorker(Of FileUpdateJob, BatchFileLists, BatchFileLists), ByVal payload As WorkPayload(Of FileUpdateJob, BatchFileLists))
        Me.InvokeRegressionMethod("FindFilesToUpdate", New Object() {worker, payload})
    End Sub

    Private Sub UpdateFilesResults(ByVal worker As IWorker(Of FileUpdateJob, BatchFileLists, BatchFileLists), ByVal payload As WorkPayload(Of FileUpdateJob, BatchFileLists))
        ' The handler name differs from the target method, which is "UpdateFiles".
        Me.InvokeRegressionMethod("UpdateFiles", New Object() {worker, payload})
    End Sub

    Private Sub AddNewFiles(ByVal worker As IWorker(Of FileUpdateJob, BatchFileLists, BatchFileLists), ByVal payload As WorkPayload(Of FileUpdateJob, BatchFileLists))
        Me.InvokeRegressionMethod("AddNewFiles", New Object() {worker, payload})
    End Sub

    Private Sub RemoveDudFiles(ByVal worker As IWorker(Of FileUpdateJob, BatchFileLists, BatchFileLists), ByVal payload As WorkPayload(Of FileUpdateJob, BatchFileLists))
        Me.InvokeRegressionMethod("RemoveDudFiles", New Object() {worker, payload})
    End Sub

    ''' <summary>
    ''' Called from the BackgroundWorker thread, so the reflected test method runs off the UI
    ''' thread.
    ''' </summary>
    Private Function TestFile(ByVal fileInfo As System.IO.FileInfo) As List(Of FileCheckResult)
        Return Me.ExecuteTestFile(New Object() {fileInfo})
    End Function

    ''' <summary>
    ''' Loads FrameworkRegressionTesting.dll from the executing assembly's folder on every call,
    ''' then finds a public method by name and invokes it. Reflection ignores the target for a
    ''' static method, so the named method must be static. Any exception it throws arrives wrapped
    ''' in a TargetInvocationException.
    ''' </summary>
    Public Sub InvokeRegressionMethod(ByVal methodName As String, ByVal ParamArray args As Object())
        Dim regressionType As Type = Reflection.Assembly.LoadFile(System.IO.Path.Combine(New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)).FullName, "FrameworkRegressionTesting.dll")).GetType("FrameworkRegressionTesting.RegressionTesting")
        Dim method As Reflection.MethodInfo = regressionType.GetMethod(methodName)
        method.Invoke(regressionType, args)
    End Sub

    ''' <summary>
    ''' Uses the same lookup for TestFileInternal. DirectCast throws if the method returns any other
    ''' type, while a Nothing result passes through.
    ''' </summary>
    Public Function ExecuteTestFile(ByVal ParamArray args As Object()) As List(Of FileCheckResult)
        Dim regressionType As Type = Reflection.Assembly.LoadFile(System.IO.Path.Combine(New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)).FullName, "FrameworkRegressionTesting.dll")).GetType("FrameworkRegressionTesting.RegressionTesting")
        Dim method As Reflection.MethodInfo = regressionType.GetMethod("TestFileInternal")
        Return DirectCast(method.Invoke(regressionType, args), List(Of FileCheckResult))
    End Function

    ''' <summary>
    ''' The job carries no file names, so the regression side works from batchDirectory alone. A
    ''' Nothing Result is treated as failure.
    ''' </summary>
    Private Sub btnDiscover_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDiscover.Click

        Dim job As FileUpdateJob = New FileUpdateJob(Nothing, batchDirectory)
        Dim progressForm As New frmCalcProgress(Of FileUpdateJob, BatchFileLists, BatchFileLists)(job)
        progressForm.StopEnabled = False
        AddHandler progressForm.RunCalculate, AddressOf FindNewFiles
        progressForm.StartPosition = FormStartPosition.CenterParent
        progressForm.ShowDialog()
        RemoveHandler progressForm.RunCalculate, AddressOf FindNewFiles
        discoveredFiles = progressForm.Result
        progressForm.Dispose()
        progressForm = Nothing

        ' On failure, the trees and labels keep whatever an earlier discovery put in them.
        If Not discoveredFiles Is Nothing Then
            PopulateTree(treeNew, discoveredFiles.PendingFiles)
            PopulateTree(treeDud, discoveredFiles.SkippedFiles)
            lblNewFiles.Text = String.Format("New Files: {0}", discoveredFiles.PendingFiles.Count)
            lblDudFiles.Text = String.Format("Dud Files: {0}", discoveredFiles.SkippedFiles.Count)
        Else
            MsgBox("An error occured attempting to discover files.")
        End If

        UpdateControlState()
    End Sub

    ''' <summary>
    ''' Only PendingFiles is handed to the job. discoveredFiles is cleared whatever the outcome, so
    ''' a new discovery is needed before another add or remove, although the trees still show the
    ''' old lists.
    ''' </summary>
    Private Sub btnAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNew.Click
        If (MsgBox(String.Format("Are you sure you want to add the results for the {0} files listed.", discoveredFiles.PendingFiles.Count), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then

            Dim job As FileUpdateJob = New FileUpdateJob(Nothing, batchDirectory)
            job.PendingFiles = discoveredFiles.PendingFiles

            Dim progressForm As New frmCalcProgress(Of FileUpdateJob, BatchFileLists, BatchFileLists)(job)
            progressForm.StopEnabled = False
            AddHandler progressForm.RunCalculate, AddressOf AddNewFiles
            progressForm.StartPosition = FormStartPosition.CenterParent
            progressForm.ShowDialog()
            RemoveHandler progressForm.RunCalculate, AddressOf AddNewFiles
            progressForm.Dispose()
            discoveredFiles = Nothing

            UpdateControlState()

            MsgBox("File Add Finished")

        End If
    End Sub

    ''' <summary>
    ''' Mirrors Add New but passes only SkippedFiles, and it also clears discoveredFiles afterwards.
    ''' </summary>
    Private Sub btnRemoveDud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveDud.Click
        If (MsgBox(String.Format("Are you sure you want to remove the dud results for the {0} files listed.", discoveredFiles.SkippedFiles.Count), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then

            Dim job As FileUpdateJob = New FileUpdateJob(Nothing, batchDirectory)
            job.SkippedFiles = discoveredFiles.SkippedFiles

            Dim progressForm As New frmCalcProgress(Of FileUpdateJob, BatchFileLists, BatchFileLists)(job)
            progressForm.StopEnabled = False
            AddHandler progressForm.RunCalculate, AddressOf RemoveDudFiles
            progressForm.StartPosition = FormStartPosition.CenterParent
            progressForm.ShowDialog()
            RemoveHandler progressForm.RunCalculate, AddressOf RemoveDudFiles
            progressForm.Dispose()
            discoveredFiles = Nothing
            UpdateControlState()

            MsgBox("File Cleanup Finished")

        End If
    End Sub

    Private Sub btnFindForUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindForUpdate.Click
        ' Takes one file name per line and drops blank lines, so "a.dat", blank, "b.dat" gives two
        ' names.
        Dim fileNames As List(Of String) = New List(Of String)(txtUpdateFiles.Text.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))

        Dim job As FileUpdateJob = New FileUpdateJob(fileNames, batchDirectory)
        Dim progressForm As New frmCalcProgress(Of FileUpdateJob, BatchFileLists, BatchFileLists)(job)
        progressForm.StopEnabled = False
        AddHandler progressForm.RunCalculate, AddressOf FindFilesToUpdate
        progressForm.StartPosition = FormStartPosition.CenterParent
        progressForm.ShowDialog()
        RemoveHandler progressForm.RunCalculate, AddressOf FindFilesToUpdate
        ' A Nothing result leaves updateFiles Nothing, which keeps Update and Run Tests disabled.
        updateFiles = progressForm.Result
        progressForm.Dispose()
        progressForm = Nothing

        If Not updateFiles Is Nothing Then
            PopulateTree(treeUpdate, updateFiles.ProcessedFiles)
            lblSelectedFiles.Text = String.Format("Selected Files: {0}", updateFiles.ProcessedFiles.Count)
        Else
            MsgBox("An error occured attempting to update files.")
        End If

        UpdateControlState()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' The confirmation count comes from the list that find-for-update produced.
        If (MsgBox(String.Format("Are you sure you want to update the selected {0} files, it is recommended to use the test files tab where possible to confirm the new results are acceptable for each file and update one by one.", updateFiles.ProcessedFiles.Count), MsgBoxStyle.OkCancel) = MsgBoxResult.Ok) Then

            Dim job As FileUpdateJob = New FileUpdateJob(Nothing, batchDirectory)
            job.ProcessedFiles = updateFiles.ProcessedFiles

            Dim progressForm As New frmCalcProgress(Of FileUpdateJob, BatchFileLists, BatchFileLists)(job)
            ' Unlike the other actions, StopEnabled is left at the progress form's default here.
            AddHandler progressForm.RunCalculate, AddressOf UpdateFilesResults
            progressForm.StartPosition = FormStartPosition.CenterParent
            progressForm.ShowDialog()
            RemoveHandler progressForm.RunCalculate, AddressOf UpdateFilesResults
            progressForm.Dispose()
            updateFiles = Nothing
            UpdateControlState()

            MsgBox("File Update Finished")

        End If
    End Sub

    ''' <summary>
    ''' Clears earlier results and the selection before rebuilding the results tree. The worker gets
    ''' its own copy of the list. UpdateControlState runs after RunWorkerAsync, so it sees IsBusy as
    ''' true and disables everything except Stop.
    ''' </summary>
    Private Sub btnRunTests_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunTests.Click
        testResults = New Dictionary(Of System.IO.FileInfo, List(Of FileCheckResult))
        selectedFile = Nothing
        PopulateTree(treeTestResults, updateFiles.ProcessedFiles)
        _runTestsBackgroundWorker.WorkerSupportsCancellation = True
        _runTestsBackgroundWorker.WorkerReportsProgress = True
        _runTestsBackgroundWorker.RunWorkerAsync(New List(Of System.IO.FileInfo)(updateFiles.ProcessedFiles))

        UpdateControlState()
    End Sub

    ''' <summary>
    ''' Runs on a worker thread and hands each file's results to the UI through ReportProgress.
    ''' Files that no longer exist are skipped without a report and without advancing index, so with
    ''' four files and one missing, the last report shows 75%. An exception from TestFile ends the
    ''' run and appears as e.Error in RunWorkerCompleted.
    ''' </summary>
    Private Sub RunTestsWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _runTestsBackgroundWorker.DoWork
        Dim fileList As List(Of System.IO.FileInfo) = DirectCast(e.Argument, List(Of System.IO.FileInfo))
        Dim index As Integer = 0
        For Each fileInfo As System.IO.FileInfo In fileList
            If fileInfo.Exists Then
                Dim fileTestResults As List(Of FileCheckResult) = TestFile(fileInfo)
                index = index + 1
                ' The slash is floating-point division and CInt rounds to nearest, so with three
                ' files the reports are 33, 67 and 100.
                _runTestsBackgroundWorker.ReportProgress(CInt(100 * index / fileList.Count), New Tuple(Of System.IO.FileInfo, List(Of FileCheckResult))(fileInfo, fileTestResults))
                ' Cancellation is only checked after a file finishes, so Stop takes effect once
                ' the current test ends.
                If _runTestsBackgroundWorker.CancellationPending Then
                    Exit Sub
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Raised on the UI thread, which makes it the only place that touches testResults and the tree
    ''' during a run. The same FileInfo instance appearing twice in the list would make Add throw.
    ''' </summary>
    Private Sub RunTestsWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles _runTestsBackgroundWorker.ProgressChanged
        Dim testItem As Tuple(Of System.IO.FileInfo, List(Of FileCheckResult)) = DirectCast(e.UserState, Tuple(Of System.IO.FileInfo, List(Of FileCheckResult)))
        testResults.Add(testItem.Item1, testItem.Item2)
        ' Failure outranks Warning, and Warning outranks Information. For example, [Warning,
        ' Failure] ends as Failure and turns red, while [Information, Warning] ends as Warning and
        ' still turns green.
        Dim worstSeverity As Severity = Severity.Information
        For Each fileTestResult As FileCheckResult In testItem.Item2
            If (fileTestResult.Status = Severity.Failure) Then
                worstSeverity = Severity.Failure
            End If
            If (fileTestResult.Status = Severity.Warning) And (worstSeverity <> Severity.Failure) Then
                worstSeverity = Severity.Warning
            End If
        Next
        Select Case worstSeverity
            Case Severity.Information, Severity.Warning
                SetFileNodeColour(testItem.Item1, Color.Green)
            Case Severity.Failure
                SetFileNodeColour(testItem.Item1, Color.Red)
        End Select
        btnRunTests.Text = String.Format("Run Tests {0}%", e.ProgressPercentage)
    End Sub

    ''' <summary>
    ''' Raised on the UI thread after DoWork ends, whether it finished, was cancelled or threw.
    ''' IsBusy is already false here, so UpdateControlState re-enables the buttons. GetBaseException
    ''' unwraps the reflection wrapper so the inner message is shown.
    ''' </summary>
    Private Sub RunTestsWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _runTestsBackgroundWorker.RunWorkerCompleted
        btnRunTests.Text = String.Format("Run Tests")
        UpdateControlState()
        If e.Error IsNot Nothing Then
            MsgBox(String.Format("An error occured running the tests: {0}", e.Error.GetBaseException().Message))
        End If
    End Sub

    ''' <summary>
    ''' This only requests cancellation; DoWork notices it after the file it is testing.
    ''' </summary>
    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStop.Click
        _runTestsBackgroundWorker.CancelAsync()
    End Sub

    ''' <summary>
    ''' Enabled only while selectedFile is set, and runs the same UpdateFiles path for that one
    ''' file. The leaf is then turned blue to mark its results as rewritten, while its entry in
    ''' testResults is left unchanged.
    ''' </summary>
    Private Sub btnUpdateFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateFile.Click
        Dim job As FileUpdateJob = New FileUpdateJob(Nothing, batchDirectory)
        job.ProcessedFiles = New List(Of System.IO.FileInfo)
        job.ProcessedFiles.Add(selectedFile)

        Dim progressForm As New frmCalcProgress(Of FileUpdateJob, BatchFileLists, BatchFileLists)(job)
        progressForm.StopEnabled = False
        AddHandler progressForm.RunCalculate, AddressOf UpdateFilesResults
        progressForm.StartPosition = FormStartPosition.CenterParent
        progressForm.ShowDialog()
        RemoveHandler progressForm.RunCalculate, AddressOf UpdateFilesResults
        progressForm.Dispose()
        SetFileNodeColour(selectedFile, Color.Blue)
        UpdateControlState()
        MsgBox("File Update Finished")

    End Sub

    ''' <summary>
    ''' Does nothing until a test run has created testResults. Folder nodes have no tag, and files
    ''' whose results have not arrived yet are not keys, so either case leaves selectedFile Nothing
    ''' and keeps Update File disabled.
    ''' </summary>
    Private Sub treeTestResults_AfterSelect(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeTestResults.AfterSelect
        If (Not testResults Is Nothing) Then
            Dim node As TreeNode = treeTestResults.SelectedNode
            If (node Is Nothing) Then
                selectedFile = Nothing
            Else
                If node.Tag Is Nothing Then
                    selectedFile = Nothing
                Else
                    selectedFile = DirectCast(node.Tag, System.IO.FileInfo)
                    If Not testResults.ContainsKey(selectedFile) Then
                        selectedFile = Nothing
                    End If
                End If
            End If
            ShowFileResults(selectedFile)
            UpdateControlState()
        End If

    End Sub

End Class
End Namespace
