' Provides the main form's debug menu actions and keeps its menus, toolbar, status bar, title and
' undo/redo drop-downs in step with the current data file. The debug actions batch-load a folder
' of files and list the ones that fail. They can also write a file's XML, or a colour-coded HTML
' tree of the schema, to the temp folder and open it through the shell. File menu handlers forward
' to the file commands and data file utilities, and status-manager events drive the status label,
' cursor and progress bar. Undo-manager, selection and file-refresh events rebuild the undo/redo
' lists, sync the current analysis or demand set, call RefreshAllState, and save and restore focus
' around hard refreshes. Overridable empty hooks let a derived form extend export, panels,
' navigation, selection and menu updates.
#Region "Imports"

Imports App.Base
Imports App.Common
Imports App.Data
Imports App.FileLoading
Imports App.Managers
Imports BendContracts
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports LanguageManagement
Imports SchemaModel
Imports System.IO
Imports System.Xml

#End Region

Namespace FrameworkGui.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Debug tools"

#Region "List all files with errors"

    ''' <summary>
    ''' Asks for a folder and an extension, then loads each matching file in turn. A path is
    ''' collected when loading throws, when validation errors remain after a revalidation, or when
    ''' AllowsHardRefresh(True) is true. The collected list is put on the clipboard. A cancelled or
    ''' empty folder answer ends the handler before any file is touched.
    ''' </summary>
    Private Sub ValidateFolderFiles(sender As Object, e As System.EventArgs) Handles mnuDebugListFilesWithErrors.Click

        Dim path As String = InputBox("Choose folder")
        If String.IsNullOrEmpty(path) Then Return
        Dim ext As String = InputBox("File extension (e.g '.t14')")

        ' Seeded with a space so the clipboard text is never empty when no file fails, since
        ' Clipboard.SetText rejects an empty string.
        Dim erroneousFiles As String = " "
        Dim filesInFolder As New List(Of String)

        ' Only the top level of the folder is searched, and the match ignores case, so "A.T14"
        ' matches ".t14". A folder that does not exist makes GetFiles throw.
        For Each s As String In Directory.GetFiles(path)
            If s.ToLower.EndsWith(ext.ToLower) Then filesInFolder.Add(s)
        Next

        Dim count As Integer = 0
        For Each s As String In filesInFolder

            count += 1
            If s.ToLower.EndsWith(ext.ToLower) Then

                ' Shows progress in the window title, e.g. "Loading C:\data\a.t14   3/12".
                Text = "Loading " & s & "   " & CStr(count) & "/" & filesInFolder.Count
                Console.WriteLine("Loading " & s)

                Dim df As Framework.DataFileNS.DataFile = Nothing
                Try
                    ' Any load exception is swallowed after recording the path; df then stays
                    ' Nothing and the file is skipped below.
                    df = DataFileUtilities.UtilDataFile.LoadFile(s, True)
                Catch
                    erroneousFiles &= s & vbNewLine
                    Console.WriteLine("CAN'T IMPORT")
                End Try

                If df Is Nothing Then Continue For

                ' Revalidate runs before Errors is read, so the count reflects the whole file
                ' rather than earlier partial validation.
                df.Validator.Revalidate(True, Nothing)
                If df.Validator.Errors.Count > 0 Then
                    erroneousFiles &= s & vbNewLine
                    Console.WriteLine("ERRORS")
                End If

                If df.AllowsHardRefresh(True) Then
                    erroneousFiles &= s & vbNewLine
                    Console.WriteLine("ERRORS")
                End If

                ' Each loaded file is disposed before the next is loaded; files that failed to
                ' load never reach this point.
                df.Dispose()

            End If
        Next
        Windows.Forms.Clipboard.Clear()
        Windows.Forms.Clipboard.SetText(erroneousFiles)
        MsgBox("List of files with errors placed on clipboard.")
    End Sub

#End Region

#Region "View XML of file (unfiltered)"

    ''' <summary>
    ''' Serialises the current file's in-memory data to temp.xml in the temp folder and hands the
    ''' path to explorer.exe, which opens it with the program associated with .xml. CurrentFile must
    ''' be set.
    ''' </summary>
    Private Sub ShowTempXmlInExplorer(sender As Object, e As EventArgs) Handles mnuViewXML.Click
        Dim tempFile As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "temp.xml")

        Try
            ' An existing temp.xml is removed first, and any failure to delete is ignored.
            My.Computer.FileSystem.DeleteFile(tempFile)
        Catch ex As Exception
            'There wasn't a file with that name already there
        End Try

        CurrentFile.SerialiseToXml().Save(tempFile)

        Process.Start("explorer.exe", tempFile)
    End Sub

#End Region

#Region "View XML of file (filtered)"

    ''' <summary>
    ''' Lets the user pick a file from disk, reads it through DataFile.OpenFileStream, and saves the
    ''' parsed XML to temp.xml for viewing. What is shown therefore comes from the stored file, not
    ''' from an open document's in-memory state.
    ''' </summary>
    Private Sub OpenXmlFileInExplorer(sender As Object, e As System.EventArgs) Handles mnuViewXMLofFile.Click

        Dim fo As New OpenFileDialog
        fo.Filter = AppHost.ElvitroApplication.FileNameExtensionOpen
        Dim result As DialogResult = fo.ShowDialog(AppManagers.MainForm)

        ' FileName is read before the dialog is disposed; if the dialog was cancelled, nothing
        ' further happens.
        Dim path As String = fo.FileName
        fo.Dispose()

        If result = DialogResult.OK Then

            Dim doc As New XmlDocument
            ' With no resolver, external resources such as DTDs referenced by the document are not
            ' fetched while it loads.
            doc.XmlResolver = Nothing
            ' The Using block closes the stream even when Load throws on malformed XML.
            Using fileStream As Stream = DataFile.OpenFileStream(path)
                doc.Load(fileStream)
            End Using


            Dim tempFile As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "temp.xml")

            Try
                My.Computer.FileSystem.DeleteFile(tempFile)
            Catch ex As Exception
                'There wasn't a file with that name already there
            End Try

            doc.Save(tempFile)

            Process.Start("explorer.exe", tempFile)
            doc = Nothing

        End If

    End Sub

#End Region

#Region "Schema views of file"

    ''' <summary>
    ''' Writes the full schema report to temp.html and opens it. Both report handlers use the same
    ''' temp.html, so each run replaces the previous report.
    ''' </summary>
    Private Sub ShowFullHtmlReport(sender As Object, e As EventArgs) Handles mnuCreateDemandAnalysisSetOverview.Click
        Dim tempFile As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "temp.html")

        Try
            My.Computer.FileSystem.DeleteFile(tempFile)
        Catch ex As Exception
            'There wasn't a file with that name already there
        End Try

        WriteFullHtmlReport(tempFile)
        Process.Start("explorer.exe", tempFile)
    End Sub

    ''' <summary>
    ''' Same flow as ShowFullHtmlReport, but writes the report that colours only advanced elements.
    ''' </summary>
    Private Sub ShowSimpleHtmlReport(sender As Object, e As EventArgs) Handles mnuCreateAdvancedModeOverview.Click
        Dim tempFile As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "temp.html")

        Try
            My.Computer.FileSystem.DeleteFile(tempFile)
        Catch ex As Exception
            'There wasn't a file with that name already there
        End Try

        WriteSimpleHtmlReport(tempFile)
        Process.Start("explorer.exe", tempFile)
    End Sub

    ''' <summary>
    ''' Writes a legend with three colour pairs and then the schema tree from the root at depth 1.
    ''' In each pair, plain coloured text marks an element whose parent is in the same category, and
    ''' a coloured background marks the element where that category begins.
    ''' </summary>
    Public Sub WriteFullHtmlReport(ByVal fileName As String)

        Dim writer As New StreamWriter(fileName)


        writer.WriteLine("<font color=""blue"">Advanced Mode</font> &nbsp;&nbsp;")
        writer.WriteLine("<font style=""color: black; background-color: lightblue"">Advanced Mode (parent)</font><br/>")

        writer.WriteLine("<font color=""red"">Per Analysis Set</font> &nbsp;&nbsp;")
        writer.WriteLine("<font style=""color: black; background-color: red"">Per Analysis Set (parent)</font><br/>")

        writer.WriteLine("<font color=""green"">Per Demand Set</font> &nbsp;&nbsp;")
        writer.WriteLine("<font style=""color: black; background-color: green"">Per Demand Set (parent)</font><br/>")

        writer.WriteLine("<br/><br/>")

        WriteFullTreeNode(writer, AppHost.ElvitroApplication.Schema.Root, 1)

        ' Closing flushes the buffered output; the file is incomplete on disk until this runs.
        writer.Close()

    End Sub

    ''' <summary>
    ''' Recursively writes one schema element and its subtree as HTML list items. Elements named
    ''' point, colour, AnalysisSetDataGroup or DemandSetDataGroup are dropped together with all
    ''' their descendants. Only the first matching category colours an element, tested in order:
    ''' results set, analysis set, demand set. For example, a results-set element whose parent is
    ''' outside the results set gets a light-blue background, while its results-set children get
    ''' blue text.
    ''' </summary>
    Private Sub WriteFullTreeNode(ByVal textWriter As TextWriter, ByVal element As SchemaElement, ByVal depth As Integer)
        Dim indent As String
        Dim fontOpened As Boolean
        Dim num As Integer
        Dim i As Integer

        If (((element.Name = "point") OrElse (element.Name = "colour")) OrElse ((element.Name = "AnalysisSetDataGroup") OrElse (element.Name = "DemandSetDataGroup"))) Then
            Return
        End If
        indent = ""
        num = depth
        For i = 0 To num
            indent = (indent & "&nbsp;")
        Next
        textWriter.WriteLine("<li>")
        fontOpened = False
        ' Reads element.Parent, so this branch expects the element to have a parent.
        If element.InResultsSet Then
            If element.Parent.InResultsSet Then
                textWriter.WriteLine("<font color=""blue"">")
            Else
                textWriter.WriteLine("<font style=""color: black; background-color: lightblue"">")
            End If
            fontOpened = True
        ElseIf Me.IsInAnalysisSet(element) Then
            If Me.IsInAnalysisSet(element.Parent) Then
                textWriter.WriteLine("<font color=""red"">")
            Else
                textWriter.WriteLine("<font style=""color: black; background-color: red"">")
            End If
            fontOpened = True
        ElseIf Me.IsInDemandSet(element) Then
            If Me.IsInDemandSet(element.Parent) Then
                If element.InDemandSetLockedOn Then
                    textWriter.WriteLine("<font color=""green"">")
                Else
                    textWriter.WriteLine("<font color=""green"">")
                End If
            Else
                ' A demand-set element that starts the category gets a light-green background when
                ' InDemandSetLockedOn is set, otherwise a green one.
                If element.InDemandSetLockedOn Then
                    textWriter.WriteLine("<font style=""color: black; background-color: lightgreen"">")
                Else
                    textWriter.WriteLine("<font style=""color: black; background-color: green"">")
                End If
            End If
            fontOpened = True
        End If

        textWriter.WriteLine(element.DisplayName)
        If fontOpened Then
            textWriter.WriteLine("</font>")
        End If
        textWriter.WriteLine("</li>")

        ' Every written element is followed by a <ul> of its children, so leaf elements produce an
        ' empty list.
        textWriter.WriteLine("<ul>")
        ' Children are visited in the order their collection enumerates them; the string key is
        ' ignored.
        For Each keyPair As KeyValuePair(Of String, SchemaElement) In element.Children
            Me.WriteFullTreeNode(textWriter, keyPair.Value, (depth + 1))
        Next
        textWriter.WriteLine("</ul>")
    End Sub

    ''' <summary>
    ''' True when the element's own InDemandSet flag is set, or when it or any ancestor is named
    ''' "DemandSet". For example, an unflagged child of a "DemandSet" element is true because the
    ''' ancestor walk reaches that parent.
    ''' </summary>
    Private Function IsInDemandSet(ByVal element As SchemaElement) As Boolean
        Dim result As Boolean
        If element.InDemandSet Then
            result = True
        Else
            result = Me.HasDemandSetAncestor(element)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Tests the element itself first, then walks up through Parent and returns False at the root,
    ''' whose Parent is Nothing. The recursion depth equals the element's depth in the schema.
    ''' </summary>
    Private Function HasDemandSetAncestor(ByVal element As SchemaElement) As Boolean
        Dim result As Boolean
        If (element.Name = "DemandSet") Then
            result = True
        ElseIf (element.Parent Is Nothing) Then
            result = False
        Else
            result = Me.HasDemandSetAncestor(element.Parent)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same rule as IsInDemandSet, using the InAnalysisSet flag and the name "AnalysisSet".
    ''' </summary>
    Private Function IsInAnalysisSet(ByVal element As SchemaElement) As Boolean
        Dim result As Boolean
        If element.InAnalysisSet Then
            result = True
        Else
            result = Me.HasAnalysisSetAncestor(element)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Mirrors HasDemandSetAncestor: checks the element's own name, then each ancestor, and returns
    ''' False at the root.
    ''' </summary>
    Private Function HasAnalysisSetAncestor(ByVal element As SchemaElement) As Boolean
        Dim result As Boolean
        If (element.Name = "AnalysisSet") Then
            result = True
        ElseIf (element.Parent Is Nothing) Then
            result = False
        Else
            result = Me.HasAnalysisSetAncestor(element.Parent)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same layout as WriteFullHtmlReport, but the legend and the colouring cover only elements
    ''' whose Advanced flag is set.
    ''' </summary>
    Public Sub WriteSimpleHtmlReport(ByVal fileName As String)

        Dim writer As New StreamWriter(fileName)


        writer.WriteLine("<font color=""blue"">Advanced Mode</font> &nbsp;&nbsp;")
        writer.WriteLine("<font style=""color: black; background-color: lightblue"">Advanced Mode (parent)</font><br/>")



        writer.WriteLine("<br/><br/>")

        WriteSimpleTreeNode(writer, AppHost.ElvitroApplication.Schema.Root, 1)

        writer.Close()

    End Sub

    ''' <summary>
    ''' Uses the same skip list and nesting as WriteFullTreeNode, but colours by element.Advanced
    ''' alone: light-blue background where advanced elements begin, blue text below that point.
    ''' </summary>
    Private Sub WriteSimpleTreeNode(ByVal textWriter As TextWriter, ByVal element As SchemaElement, ByVal depth As Integer)
        Dim indent As String
        Dim fontOpened As Boolean
        Dim num As Integer
        Dim i As Integer

        If (((element.Name = "point") OrElse (element.Name = "colour")) OrElse ((element.Name = "AnalysisSetDataGroup") OrElse (element.Name = "DemandSetDataGroup"))) Then
            Return
        End If
        indent = ""
        num = depth
        For i = 0 To num
            indent = (indent & "&nbsp;")
        Next
        textWriter.WriteLine("<li>")
        fontOpened = False
        If element.Advanced Then
            If element.Parent.Advanced Then
                textWriter.WriteLine("<font color=""blue"">")
            Else
                textWriter.WriteLine("<font style=""color: black; background-color: lightblue"">")
            End If
            fontOpened = True
        End If

        textWriter.WriteLine(element.DisplayName)
        If fontOpened Then
            textWriter.WriteLine("</font>")
        End If
        textWriter.WriteLine("</li>")

        textWriter.WriteLine("<ul>")
        For Each keyPair As KeyValuePair(Of String, SchemaElement) In element.Children
            Me.WriteSimpleTreeNode(textWriter, keyPair.Value, (depth + 1))
        Next
        textWriter.WriteLine("</ul>")
    End Sub

#End Region

    ''' <summary>
    ''' Shows the current file's version, last-saved-from version and origin attributes in a message
    ''' box; CurrentFile must be set.
    ''' </summary>
    Private Sub ShowFileVersionInfo(sender As Object, e As System.EventArgs) Handles mnuViewFileVersion.Click
        MsgBox("Version = " & CurrentFile.Data.AttVersion.Value & vbCrLf & _
               "VersionLastSavedFrom = " & CurrentFile.Data.AttVersionLastSavedFrom.Value & vbCrLf & _
               "FileOrigin = " & CurrentFile.Data.AttFileOrigin.Value & vbCrLf)
    End Sub

#End Region


    ''' <summary>
    ''' Passes a clone to AddExistingFile, so the given file object is not itself added again.
    ''' openClone is forwarded unchanged, and the status bar is reset afterwards.
    ''' </summary>
    Public Sub SaveFile(ByVal dataFile As DataFile, ByVal openClone As Boolean)

        DataFileUtilities.UtilDataFile.AddExistingFile(dataFile.Clone(), openClone)
        AppState.StatusManager.ResetStatus()

    End Sub

    ''' <summary>
    ''' Default clears the workspace by opening a new file through OpenNewFile; a derived form can
    ''' replace this behaviour.
    ''' </summary>
    Protected Overridable Sub ResetWorkspace()
        DataFileUtilities.UtilDataFile.OpenNewFile(False, True, False)
    End Sub

    ''' <summary>
    ''' Opens the folder holding the current file; UpdateMenuState enables this menu only when the
    ''' file has a name.
    ''' </summary>
    Private Sub ShowCurrentFileOptions(sender As Object, e As System.EventArgs) Handles mnuOpenFolder.Click
        ShellHelper.OpenContainingFolder(_currentFile, True)
    End Sub

    Private Sub CloseAllFilesClick(sender As Object, e As System.EventArgs) Handles mnuNew.Click, cmdNew.Click
        ResetWorkspace()
    End Sub

    Private Sub SaveCurrentFile(sender As Object, e As System.EventArgs) Handles mnuCloneFile.Click
        SaveFile(_currentFile, False)
    End Sub

    Private Sub CreateNewFile(sender As Object, e As System.EventArgs) Handles mnuOpen.Click, cmdOpen.Click
        FileCommands.OpenFile()
    End Sub

    ''' <summary>
    ''' Hands the current file to ConfirmAndCloseFile, which is skipped when no file is open.
    ''' </summary>
    Private Sub ValidateCurrentFile(sender As Object, e As System.EventArgs) Handles mnuClose.Click
        If _currentFile IsNot Nothing Then
            FileCommands.ConfirmAndCloseFile(_currentFile, False, True)
        End If
    End Sub

    Private Sub ShowOptions(sender As Object, e As System.EventArgs) Handles mnuCloseAllFiles.Click
        FileCommands.CloseAllFiles(False)
    End Sub

    ''' <summary>
    ''' Empty hook called by both save handlers just before writing, so a derived form can adjust
    ''' the file first.
    ''' </summary>
    Protected Overridable Sub PrepareFileForExport(ByVal dataFile As DataFile)
    End Sub

    ''' <summary>
    ''' Saves the current file; the only difference from ExportCurrentFileWithPrompt is the True
    ''' second argument that one passes to SaveFile.
    ''' </summary>
    Protected Sub ExportCurrentFile(sender As Object, e As System.EventArgs) Handles mnuSave.Click, cmdSave.Click
        If _currentFile IsNot Nothing Then
            PrepareFileForExport(_currentFile)
            FileCommands.SaveFile(_currentFile, False, False, Nothing, False)
        End If
    End Sub

    Private Sub ExportCurrentFileWithPrompt(sender As Object, e As System.EventArgs) Handles mnuSaveAs.Click
        If _currentFile IsNot Nothing Then
            PrepareFileForExport(_currentFile)
            FileCommands.SaveFile(_currentFile, True, False, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Applies a status update to the cursor, the status label and its image. The image is
    ''' replaced, and the bar repainted, only when it differs from CachedImage, so repeated calls
    ''' with the same image do no extra painting.
    ''' </summary>
    Private Sub SetStatusMessage(ByVal statusCursor As Cursor, ByVal message As String, ByVal firstImage As Image, ByVal secondImage As Image, ByVal useSecondImage As Boolean, ByVal textColor As Color) Handles _statusManager.SetStatus
        Me.Cursor = statusCursor
        ' IIf evaluates both image arguments and returns Object, hence the cast.
        Dim statusImage As Image = CType(IIf(useSecondImage, secondImage, firstImage), Image)
        Try
            statusLabelA.Text = message
            statusLabelA.ForeColor = textColor
            ' If the chosen image is Nothing, this Equals call throws and the empty Catch skips
            ' the image update; the text and colour are already set by then.
            If Not statusImage.Equals(CachedImage) Then
                statusLabelA.Image = statusImage
                CachedImage = statusImage
                statusBar.Refresh()
            End If
        Catch ex As Exception
        End Try
        ' Throttles the extra repaint through the StartTime field. A call 0.3 s after the last
        ' refresh does not repaint; a call 0.6 s after does, and the timer restarts.
        If DateTime.Now.Subtract(StartTime).TotalSeconds > 0.5 Then
            statusBar.Refresh()
            StartTime = DateTime.Now
        End If
        ' When the arrow cursor is requested, it is also reset on whichever form is active, which
        ' may be a different form from this one.
        If statusCursor = Cursors.Arrow AndAlso Form.ActiveForm IsNot Nothing Then
            Try
                Form.ActiveForm.Cursor = Cursors.Arrow
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Minimum, Maximum and Value are set in that order. Value must end up inside the range or the
    ''' ProgressBar setter throws; for example, (0, 100, 150) raises an error.
    ''' </summary>
    Private Sub SetProgress(ByVal minimum As Integer, ByVal maximum As Integer, ByVal value As Integer) Handles _statusManager.SetProgressBar
        statusProgressBar.ProgressBar.Minimum = minimum
        statusProgressBar.ProgressBar.Maximum = maximum
        statusProgressBar.ProgressBar.Value = value
    End Sub

    ''' <summary>
    ''' The clicked drop-down button carries its undo point in Tag, set by UpdateUndoRedoMenus. The
    ''' handler undoes back to that point and then raises a hard refresh.
    ''' </summary>
    Private Sub UndoToSelectedPoint(sender As Object, e As System.EventArgs)
        Dim undoPoint As NamedData(Of INetworkFile) = CType(CType(sender, ToolStripButton).Tag, NamedData(Of INetworkFile))
        CurrentFile.UndoManager.UndoTo(undoPoint)
        CurrentFile.RaiseRefresh(True, Me)
    End Sub

    Private Sub RedoToSelectedPoint(sender As Object, e As System.EventArgs)
        Dim redoPoint As NamedData(Of INetworkFile) = CType(CType(sender, ToolStripButton).Tag, NamedData(Of INetworkFile))
        CurrentFile.UndoManager.RedoTo(redoPoint)
        CurrentFile.RaiseRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Items are copied into a list before Clear, so the disposal loop does not walk the live
    ''' collection. Tag is cleared so disposed buttons drop their undo points. Every drop-down item
    ''' is expected to be a ToolStripButton; any other item type makes the cast throw.
    ''' </summary>
    Private Sub ClearDropDownItems(ByVal splitButton As ToolStripSplitButton)
        Dim buttons As New List(Of ToolStripButton)
        For Each item As ToolStripButton In splitButton.DropDownItems
            buttons.Add(item)
        Next
        splitButton.DropDownItems.Clear()
        For Each button As ToolStripButton In buttons
            button.Tag = Nothing
            button.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the undo and redo menu items and split buttons whenever the undo stack changes.
    ''' With no file open, all four controls are disabled and show the plain translated text.
    ''' </summary>
    Private Sub UpdateUndoRedoMenus() Handles _undoManager.EventUndoStackStore, _undoManager.EventUndoStackUndo, _undoManager.EventUndoStackRedo, _undoManager.EventUndoStackReset
        If CurrentFile Is Nothing Then
            mnuUndo.Enabled = False
            mnuUndo.Text = Localisation.Translator.Translate("Undo")
            cmdUndo.Enabled = False
            cmdUndo.Text = Localisation.Translator.Translate("Undo")
            mnuRedo.Enabled = False
            mnuRedo.Text = Localisation.Translator.Translate("Redo")
            cmdRedo.Enabled = False
            cmdRedo.Text = Localisation.Translator.Translate("Redo")
            Return
        End If

        ClearDropDownItems(cmdUndo)
        If CurrentFile.UndoManager.UndoEnabled Then
            mnuUndo.Enabled = True
            mnuUndo.Text = String.Format(Localisation.Translator.Translate("Undo - {0}"), CurrentFile.UndoManager.UndoName)
            cmdUndo.Enabled = True
            ' A list of points is built only when there is more than one to choose from.
            If CurrentFile.UndoManager.UndoPoints.Count > 1 Then
                For Each undoPoint As NamedData(Of INetworkFile) In CurrentFile.UndoManager.UndoPoints
                    Dim button As New ToolStripButton(undoPoint.name, Nothing, AddressOf UndoToSelectedPoint)
                    button.Tag = undoPoint
                    cmdUndo.DropDownItems.Add(button)
                    ' The limit is checked after each add, so 50 undo points yield 31 entries; 31
                    ' is the first count above 30.
                    If cmdUndo.DropDownItems.Count > 30 Then Exit For
                Next
            End If
        Else
            mnuUndo.Enabled = False
            mnuUndo.Text = Localisation.Translator.Translate("Undo")
            cmdUndo.Enabled = False
            cmdUndo.Text = Localisation.Translator.Translate("Undo")
        End If

        ClearDropDownItems(cmdRedo)
        If CurrentFile.UndoManager.RedoEnabled Then
            mnuRedo.Enabled = True
            mnuRedo.Text = String.Format(Localisation.Translator.Translate("Redo - {0}"), CurrentFile.UndoManager.RedoName)
            cmdRedo.Enabled = True
            If CurrentFile.UndoManager.RedoPoints.Count > 1 Then
                For Each redoPoint As NamedData(Of INetworkFile) In CurrentFile.UndoManager.RedoPoints
                    Dim button As New ToolStripButton(redoPoint.name, Nothing, AddressOf RedoToSelectedPoint)
                    button.Tag = redoPoint
                    cmdRedo.DropDownItems.Add(button)
                    ' The same check-after-add limit caps the redo list at 10 entries, e.g. 12
                    ' redo points give 10.
                    If cmdRedo.DropDownItems.Count > 9 Then Exit For
                Next
            End If
        Else
            mnuRedo.Enabled = False
            mnuRedo.Text = Localisation.Translator.Translate("Redo")
            cmdRedo.Enabled = False
            cmdRedo.Text = Localisation.Translator.Translate("Redo")
        End If
    End Sub

    Public Sub RefreshAllState()
        ' Skipped while the form is being torn down (File > Exit disposes it, releasing its open
        ' screens, which refresh it): its MDI area is gone then.
        If Me.Disposing Then Exit Sub
        ' Layout is suspended so the whole series of updates is applied in one pass.
        ' RefreshExtraPanels runs last, so an override sees the lists, menus and title already
        ' updated.
        Me.SuspendLayout()
        RefreshAnalysisSetList()
        RefreshDemandSetList()
        RefreshTimeSegmentList()
        UpdateCommandStates()
        UpdateMenuState()
        UpdateNavigationButtons()
        UpdateWindowTitle()
        RefreshExtraPanels()
        Me.ResumeLayout()
    End Sub

    Protected Overridable Sub RefreshExtraPanels()
    End Sub

    Protected Overridable Sub UpdateNavigationExtras()
    End Sub

    ''' <summary>
    ''' Navigation buttons are always updated. The current set is synced only when CanSyncSelection
    ''' allows it and exactly one item is active. Each set that changes raises its own hard refresh.
    ''' </summary>
    Private Sub SyncSelectedSets(ByVal sender As Object) Handles _selectedItems.ActiveDataItemsChanged
        UpdateNavigationButtons()
        If CanSyncSelection() AndAlso CurrentFile.SelectedItems.ActiveDataItems.Count = 1 Then
            Dim selectedAnalysisSet As IFrameworkAnalysisSet = TryCast(CurrentFile.SelectedItems.ActiveDataItems.First().DataNode, IFrameworkAnalysisSet)
            Dim selectedDemandSet As IFrameworkDemandSet = TryCast(CurrentFile.SelectedItems.ActiveDataItems.First().DataNode, IFrameworkDemandSet)

            ' Compares by Index.Value, so selecting the set that is already current does nothing.
            If selectedAnalysisSet IsNot Nothing AndAlso selectedAnalysisSet.Index.Value <> CurrentFile.AnalysisSetManager.CurrentDataSet.Index.Value Then
                ' The analysis set is looked up by index in the file's own list, and that instance
                ' is selected. If no set in the list has the index, nothing changes.
                Dim matchingSet As IFrameworkAnalysisSet = (From candidate As IFrameworkAnalysisSet In CurrentFile.Data.AnalysisSets.AnalysisSet
                                                            Where candidate.Index.Value = selectedAnalysisSet.Index.Value
                                                            Select candidate).FirstOrDefault()
                If matchingSet IsNot Nothing Then
                    CurrentFile.AnalysisSetManager.SelectAnalysisSet(matchingSet, False, False)
                    CurrentFile.RaiseRefresh(True, Me)
                End If
            End If

            If selectedDemandSet IsNot Nothing AndAlso selectedDemandSet.Index.Value <> CurrentFile.DemandSetManager.CurrentDataSet.Index.Value Then
                CurrentFile.DemandSetManager.SelectDemandSet(selectedDemandSet, False, False)
                CurrentFile.RaiseRefresh(True, Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Default allows syncing; a derived form can return False to stop the active item from
    ''' changing the current sets.
    ''' </summary>
    Protected Overridable Function CanSyncSelection() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Forwards field-selection changes to the OnSelectionChanged hook, which is empty by default.
    ''' </summary>
    Private Sub HandleSelectionChanged(ByVal sender As Object) Handles _selectedItems.ActiveDataFieldChanged
        OnSelectionChanged()
    End Sub

    Protected Overridable Sub OnSelectionChanged()
    End Sub

    ''' <summary>
    ''' With a file open, the title is e.g. "AppTitle - C:\...\net.t14 *": the path is abbreviated
    ''' to 80 characters and " *" is added when the file is dirty.
    ''' </summary>
    Private Sub UpdateWindowTitle()
        If _currentFile IsNot Nothing Then
            Dim dirtyMarker As String = If(_currentFile.Dirty, " *", "")
            Text = String.Format("{0} - {1}{2}", GetAppTitle(), _currentFile.FileName.GetAbbreviatedFileName(80), dirtyMarker)
            Return
        End If
        Text = GetAppTitle()
    End Sub

    ''' <summary>
    ''' All four buttons stay disabled when hidden items are shown or no file is open. Up and Down
    ''' also need an open data outline for this file that reports CanMoveUpDown.
    ''' </summary>
    Private Sub UpdateNavigationButtons()
        Dim canGoPrevious As Boolean = False
        Dim canGoNext As Boolean = False
        Dim canMoveUpDown As Boolean = False

        If Not AppState.ShowHiddenItems AndAlso _currentFile IsNot Nothing Then
            If _currentFile.SelectedItems.CanGoToPrevious Then
                canGoPrevious = True
            End If
            If _currentFile.SelectedItems.CanGoToNext Then
                canGoNext = True
            End If
            Dim outline As FrameworkGui.Forms.frmDataOutline = CType(frmTemplateMDIChild.FindOpenForm(_currentFile, GetType(FrameworkGui.Forms.frmDataOutline)), FrameworkGui.Forms.frmDataOutline)
            If outline IsNot Nothing AndAlso outline.CanMoveUpDown Then
                canMoveUpDown = True
            End If
        End If

        cmdPrev.Enabled = canGoPrevious
        cmdNext.Enabled = canGoNext
        cmdDown.Enabled = canMoveUpDown
        cmdUp.Enabled = canMoveUpDown
        UpdateNavigationExtras()
    End Sub

    ''' <summary>
    ''' Every data refresh of the current file rebuilds all form state, whether the refresh is hard
    ''' or soft.
    ''' </summary>
    Private Sub HandleFileRefresh(ByVal hardRefresh As Boolean, ByVal sender As Object) Handles _currentFile.RefreshFileData
        RefreshAllState()
    End Sub

    ''' <summary>
    ''' Before a hard refresh, records the active MDI child and its focused control so
    ''' RestoreActiveChild can refocus them afterwards. A soft refresh leaves the saved fields
    ''' unchanged.
    ''' </summary>
    Private Sub CaptureActiveChild(ByVal hardRefresh As Boolean, ByVal sender As Object) Handles _currentFile.RefreshFileDataStart
        If hardRefresh Then
            _activeChildForm = ActiveMdiChild
            If _activeChildForm Is Nothing Then
                _focusedControl = Nothing
                Return
            End If
            _focusedControl = ActiveMdiChild.ActiveControl
        End If
    End Sub

    ''' <summary>
    ''' After a hard refresh, refocuses the saved child form. A data editor is asked, through
    ''' FindFocusControl, which control to focus in place of the saved one.
    ''' </summary>
    Private Sub RestoreActiveChild(ByVal hardRefresh As Boolean, ByVal sender As Object) Handles _currentFile.RefreshFileDataEnd
        If hardRefresh AndAlso _activeChildForm IsNot Nothing Then
            _activeChildForm.Focus()
            If TypeOf _activeChildForm Is FrameworkGui.Forms.frmDataEditor Then
                _focusedControl = CType(_activeChildForm, FrameworkGui.Forms.frmDataEditor).FindFocusControl(_focusedControl)
            End If
            If _focusedControl IsNot Nothing Then
                _focusedControl.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until a file manager exists. Most items simply follow whether a file is open.
    ''' Autorun also needs a runner and a non-demo application, and its check mark shows whether a
    ''' run was requested. The translator menu is visible only when debug flags are enabled.
    ''' </summary>
    Private Sub UpdateMenuState()
        If _currentFileManager IsNot Nothing Then
            Dim hasFile As Boolean = CurrentFile IsNot Nothing
            Dim outlineOpen As Boolean = hasFile AndAlso frmTemplateMDIChild.IsFormOpen(_currentFile, GetType(FrameworkGui.Forms.frmDataOutline))
            Dim editorOpen As Boolean = hasFile AndAlso frmTemplateMDIChild.IsFormOpen(_currentFile, GetType(FrameworkGui.Forms.frmDataEditor))
            Dim taskListOpen As Boolean = hasFile AndAlso frmTemplateMDIChild.IsFormOpen(_currentFile, GetType(FrameworkGui.Forms.frmTaskList))
            Dim layoutManagerOpen As Boolean = hasFile AndAlso frmTemplateMDIChild.IsFormOpen(_currentFile, GetType(frmWindowLayoutManager))
            Dim hasValidator As Boolean = hasFile AndAlso _currentFile.Validator IsNot Nothing
            Dim hasRunner As Boolean = hasFile AndAlso _currentFile.Runner IsNot Nothing

            mnuCloseAllFiles.Enabled = _currentFileManager.CurrentOpenFiles.Count > 0
            mnuEmailDataFileToELVITRO.Enabled = hasFile
            mnuCloneFile.Enabled = hasFile
            mnuSaveAs.Enabled = hasFile
            cmdSave.Enabled = hasFile
            mnuSave.Enabled = hasFile
            mnuClose.Enabled = hasFile
            cmdDataOutline.Enabled = hasFile
            cmdDataEditor.Enabled = hasFile
            cmdTaskList.Enabled = hasFile
            cmdDataGrid.Enabled = hasFile
            cmdWindowManager.Enabled = hasFile
            If Not hasRunner Then
                cmdAutorun.Enabled = False
            Else
                cmdAutorun.Enabled = hasFile And Not AppHost.ElvitroApplication.Demo
                cmdAutorun.Checked = hasFile AndAlso _currentFile.Runner.RunRequested
            End If
            mnuLicenceManager.Enabled = True
            cmdGenerateReport.Enabled = hasFile
            cmdReport.Enabled = hasFile
            mnuHelpDataFieldFinder.Enabled = hasFile
            mnuOpenFolder.Enabled = hasFile AndAlso _currentFile.FileName.Present
            mnuEdit.Enabled = hasFile
            mnuGoTo.Enabled = hasFile
            mnuData.Enabled = hasFile
            mnuWindows.Enabled = hasFile
            pnlAnalysisSets.Enabled = hasFile
            mnuGlossary.Enabled = hasFile
            cmdGlossary.Enabled = hasFile
            mnuTranslator.Enabled = hasFile And Not AppHost.ElvitroApplication.Demo
            mnuTranslator.Visible = DebugFlags.IsEnabled()
            cmdXyGraph.Enabled = hasFile
            mnuXYGraph.Enabled = hasFile
            cmdDataOutline.Checked = outlineOpen
            cmdTaskList.Checked = taskListOpen
            ' ForeColor is reset each pass so the white text used for errors does not persist once
            ' the errors are gone.
            cmdTaskList.ForeColor = Color.Black

            If Not hasValidator Then
                cmdTaskList.Enabled = False
                cmdTaskList.BackColor = Color.Transparent
            Else
                cmdTaskList.Enabled = True
                cmdTaskList.BackColor = Color.Transparent
                If hasFile Then
                    ' Task-list colour precedence: suppressed validation gives cyan, then errors
                    ' give the title colour with white text, then warnings give the label colour;
                    ' otherwise the button stays transparent.
                    If CurrentFile.ValidationSuppressed Then
                        cmdTaskList.BackColor = Color.Cyan
                    ElseIf _currentFile.Validator.Errors.Count > 0 Then
                        cmdTaskList.BackColor = AppState.TitleTextColor.GetColor
                        cmdTaskList.ForeColor = Color.White
                    ElseIf _currentFile.Validator.Warnings.Count > 0 Then
                        cmdTaskList.BackColor = AppState.LabelTextColor.GetColor
                    End If
                End If
            End If

            ' The audit trail turns yellow when the file's event log has entries; with no file
            ' open, its colour is left as it was.
            If _currentFile IsNot Nothing Then
                If _currentFile.EventLogManager.GetFileEventLog.Count() = 0 Then
                    cmdAuditTrail.BackColor = Color.Transparent
                Else
                    cmdAuditTrail.BackColor = Color.Yellow
                End If
            End If

            If hasFile Then
                mnuAdvancedMode.Checked = CurrentFile.Data.Mode.AdvancedMode.Value
            End If
            cmdAuditTrail.Enabled = hasFile
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the OnMenuStateUpdated hook, which is empty by default.
    ''' </summary>
    Private Sub HandleMenuRefresh()
        OnMenuStateUpdated()
    End Sub

    Protected Overridable Sub OnMenuStateUpdated()
    End Sub

    Protected Sub SetToolStripRenderer(ByVal toolStrip As ToolStrip)
        ' The renderer is given the task list, audit trail and autorun buttons, the three whose
        ' back colour or check state UpdateMenuState changes.
        toolStrip.Renderer = New ButtonGroupRenderer(New List(Of ToolStripButton) From {cmdTaskList, cmdAuditTrail, cmdAutorun})
    End Sub

End Class


End Namespace
