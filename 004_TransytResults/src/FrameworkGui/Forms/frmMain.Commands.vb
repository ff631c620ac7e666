' Runs the main MDI window's commands and its file switching. InitializeMainWindow creates the
' docking host, binds the file list and status services and sets up menus, so it must run before
' any handler that reads the file manager or the docking host. When the file manager reports a new
' current file, OnCurrentFileChanged moves docking from the old file's window manager to the new
' one, opens a default outline window when no layout applies, and points the cached file, undo
' manager and selection fields at the new file. Menu and toolbar handlers then act on CurrentFile,
' or on the active docked child cast to frmTemplateMDIChild, and demo mode stops print, copy,
' paste and email before they act. Overridable hooks let derived forms add pending-change checks,
' report gating, autorun handling and run-completion handling.
Imports Framework.Flags
Imports Framework.DataFileNS
Imports Framework.TransDataItemNS
Imports Framework.CalculationsNS
Imports Framework.SignsNS
Imports ELVITRO
Imports NewsUpdates
Imports App.FileManagement
Imports App.WindowLayouts
Imports MdiLayout
Imports UndoManagement
Imports ActiveDataNavigation
Imports Licensing
Imports App.FileLoading
Imports App.Common
Imports App.Managers
Imports App.Base
Imports App.Utilities

Namespace FrameworkGui.Forms
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Protected WithEvents cmdStoreUndoPoint As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents mnuCopySignals As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents mnuPasteSignals As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Created in InitializeMainWindow and Nothing until then, so DockingPanel and ActiveMdiChild
    ''' depend on that call having run.
    ''' </summary>
    Private WithEvents _dockingHost As MdiLayout.DockPanel

    Public ReadOnly Property DockingPanel() As MdiLayout.DockPanel
        Get
            Return Me._dockingHost
        End Get
    End Property

    ''' <summary>
    ''' Hides the Form property of the same name: the active child comes from the docking host's MDI
    ''' client, and the handlers below cast this value.
    ''' </summary>
    Public ReadOnly Property ActiveMdiChild() As System.Windows.Forms.Form
        Get
            Return Me._dockingHost.ActiveMDIChild
        End Get
    End Property

    ''' <summary>
    ''' Public so other code can stop CheckForUpdates from asking for a news refresh: when True, the
    ''' refresh flag passed on is False.
    ''' </summary>
    Public IsUpdateSuppressed As Boolean = False
    Private IsUpdateInProgress As Boolean = False
    Private IsRunning As Boolean = False
    Private StartTime As DateTime = System.DateTime.Now
    Private IsInitialized As Boolean = False
    Private IsAutorunEnabled As Boolean = False

    Protected ReadOnly Property CurrentFileManager() As OpenFileManager
        Get
            Return _currentFileManager
        End Get
    End Property

    Private WithEvents _layoutManager As WindowLayoutStore

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Docking is suspended on the old file before the default window may load, and resumed on the
    ''' new file afterwards. AndAlso short-circuits, so ApplyDefaultLayout is called only when both
    ''' forceChange and noDefaultWindow are False, and the outline window opens only when that call
    ''' returns False.
    ''' </summary>
    Private Sub OnCurrentFileChanged(ByVal previousFile As Framework.DataFileNS.DataFile, ByVal newFile As Framework.DataFileNS.DataFile, _
            ByVal noDefaultWindow As Boolean, ByVal forceChange As Boolean) Handles _currentFileManager.CurrentFileChanged
        If Not previousFile Is Nothing Then
            AppManagers.WindowManagerManager.GetWindowManager(previousFile).SuspendDocking()
        End If

        If forceChange = False AndAlso noDefaultWindow = False AndAlso AppManagers.WindowLayoutsManager.ApplyDefaultLayout(newFile) = False Then
            frmTemplateMDIChild.LoadForm(newFile, GetType(FrameworkGui.Forms.frmDataOutline), False, True, True)
        End If

        If Not newFile Is Nothing Then
            AppManagers.WindowManagerManager.GetWindowManager(newFile).ResumeDocking()
        End If

        ' Cleared first so that, when newFile is Nothing because the last file closed, the cached
        ' references stay Nothing rather than still pointing at the previous file.
        _currentFile = Nothing
        _undoManager = Nothing
        _selectedItems = Nothing

        If Not previousFile Is Nothing Then
            previousFile.RaiseActivateChanged(False)
        End If

        If Not newFile Is Nothing Then
            newFile.RaiseActivateChanged(True)
            _currentFile = newFile
            _undoManager = _currentFile.UndoManager
            _selectedItems = _currentFile.SelectedItems
        End If

        ' Menu state is refreshed only after the fields are reassigned, so the undo and redo menus
        ' read the new file's undo manager. The file's own refresh comes last.
        RefreshAllState()
        UpdateUndoRedoMenus()
        If Not _currentFile Is Nothing Then
            _currentFile.RaiseRefresh(False, Me)
        End If

    End Sub


    Public ReadOnly Property CurrentFile() As Framework.DataFileNS.DataFile
        Get
            Return Me._currentFile
        End Get
    End Property

    ''' <summary>
    ''' Because the handler is bound through Handles, it follows whichever file is in _currentFile
    ''' and is rebound each time OnCurrentFileChanged reassigns that field.
    ''' </summary>
    Private Sub OnDirtyStatusChanged() Handles _currentFile.DirtyStatusChanged
        UpdateWindowTitle()
    End Sub


    ''' <summary>
    ''' Does nothing in the designer. Services are read from AppState and AppManagers before the
    ''' docking panel is built, and the mouse-down hooks attach after the menus exist.
    ''' </summary>
    Protected Sub InitializeMainWindow()
        If Not DesignMode Then
            AppManagers.SetMainForm(Me)
            Me._licenceManager = AppHost.ElvitroApplication.Licences
            Me._layoutManager = AppManagers.WindowLayoutsManager
            MainMenu.Visible = False
            toolstripMain.Visible = False
            ' Sets the working directory to the executable's folder, so relative paths resolve
            ' beside it whatever the launch directory was.
            My.Computer.FileSystem.CurrentDirectory = System.Windows.Forms.Application.StartupPath
            _statusManager = AppState.StatusManager
            _currentFileManager = AppState.FileManager

            mnuQuickFileList.Visible = False
            ' The quick file menu item is hidden and handed to the file list control, which is
            ' bound to the same manager that raises CurrentFileChanged.
            FileListControl1.BindFileManager(Me._currentFileManager, mnuQuickFileList)

            Me._dockingHost = New MdiLayout.DockPanel
            Me.Controls.Add(Me._dockingHost)
            Me._dockingHost.Dock = System.Windows.Forms.DockStyle.Fill
            ' The panel is added and set to fill before it is attached. The snapper wraps the
            ' panel's MDI client and is disposed in frmMain_Disposed.
            Me._dockingHost.Attach(Me)
            _mdiClientBinder = New MdiFormSnapper(Me._dockingHost.MDIClient)

            RebuildWindowLayoutMenu()

            ' Hooks only the items present at this moment. Items added to either strip later get
            ' no mouse-down handler.
            HookMouseDownHandlers()

            UpdateUndoRedoMenus()

            FileListControl1.Visible = True
            FileListControl1.Dock = DockStyle.Bottom
            FileListControl1.Height = 30

            RefreshAllState()

            _updateInfo = New UpdateInfo
            AppState.StatusManager.ResetStatus()
            ' Message filters apply to the whole application message loop, so this wheel filter
            ' sees messages for every form, not just this one.
            System.Windows.Forms.Application.AddMessageFilter(New WheelFilter)
        End If
    End Sub

    ''' <summary>
    ''' HasPendingChanges is called only for what an override does, because its result is not used
    ''' here. Window state is refreshed only once a file manager exists.
    ''' </summary>
    Private Sub UpdateFileState()
        HasPendingChanges()
        If Not _currentFileManager Is Nothing Then RefreshWindowState()
    End Sub

#Region "Folding Reflection"


    ''' <summary>
    ''' When no files remain open and the window is not minimised, the close-all handler runs with
    ''' Nothing for sender and args, so that handler must not rely on them.
    ''' </summary>
    Protected Overridable Sub RefreshWindowState()
        CheckForUpdates()
        If _currentFileManager.CurrentOpenFiles.Count = 0 AndAlso WindowState <> FormWindowState.Minimized Then
            CloseAllFilesClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until InitializeMainWindow has created _updateInfo. It passes a clone of the
    ''' version, the demo flag and the inverse of IsUpdateSuppressed.
    ''' </summary>
    Public Sub CheckForUpdates()
        Dim refreshNews As Boolean = Not IsUpdateSuppressed
        If Not _updateInfo Is Nothing Then
            _updateInfo.CheckForUpdates(AppHost.ElvitroApplication.ApplicationNewsFeederName,
                                AppHost.ElvitroApplication.Version.Clone(),
                                AppHost.ElvitroApplication.Demo, refreshNews)
        End If
    End Sub

    ''' <summary>
    ''' Fills the status strip from the result and keeps the news link in the label's Tag. The
    ''' dialog opens on its own only when the new version date differs from the current one.
    ''' </summary>
    Private Sub OnUpdateResult(ByVal result As NewsInfo, ByVal newVerDateDiffersFromCurrent As Boolean) Handles _updateInfo.SetUpdateResult
        statusLabelUpdate.Text = result.Overview
        statusLabelNews.Text = result.News
        statusLabelNews.Tag = result.NewsLink
        If newVerDateDiffersFromCurrent Then
            ShowNewsFeeder()
        End If
    End Sub

    ''' <summary>
    ''' Modal and centred on this form, so the main window is blocked until the news dialog closes.
    ''' </summary>
    Private Sub ShowNewsFeeder()
        Dim news As New NewsUpdates.frmUpdate(AppHost.ElvitroApplication.ApplicationNewsFeederName, AppHost.ElvitroApplication.Version.Clone(), AppHost.ElvitroApplication.Demo)
        news.StartPosition = FormStartPosition.CenterParent
        news.ShowDialog(Me)
    End Sub

    Private Sub OnNewsFeederClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles statusLabelUpdate.Click
        ShowNewsFeeder()
    End Sub

#End Region

    ''' <summary>
    ''' The base returns False. UpdateFileState calls it anyway, so an override can hook in there.
    ''' </summary>
    Protected Overridable Function HasPendingChanges() As Boolean
        Return False
    End Function

#Region "Folding MenuHandling"

    ''' <summary>
    ''' MainMenu's loop variable is typed ToolStripMenuItem, so every top-level item on that strip
    ''' must be a menu item or the cast fails. toolstripMain accepts any item type.
    ''' </summary>
    Protected Overridable Sub HookMouseDownHandlers()

        For Each menuitem As ToolStripItem In toolstripMain.Items
            AddHandler menuitem.MouseDown, AddressOf OnToolItemMouseDown
        Next

        For Each menuitem As ToolStripMenuItem In MainMenu.Items
            AddHandler menuitem.MouseDown, AddressOf OnToolItemMouseDown
        Next

    End Sub

    Protected Sub OnToolItemMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        TakeFocusFromMenu(sender)
    End Sub

    Protected Sub OnToolItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        TakeFocusFromMenu(sender)
    End Sub


    ''' <summary>
    ''' Moving focus to Button1 makes Leave and Validating fire on whichever control had focus. If
    ''' Button1 still lacks focus afterwards, the result is False and, for a menu item sender,
    ''' Escape is sent to close the open menu. RunCurrentFile passes Nothing and aborts on False.
    ''' </summary>
    Protected Function TakeFocusFromMenu(ByVal sender As Object) As Boolean
        Dim returnValue As Boolean = True
        Button1.Focus()
        If Button1.Focused = False Then
            returnValue = False
            If TypeOf sender Is System.Windows.Forms.ToolStripMenuItem Then SendKeys.Send("{ESC}")
        End If
        Return returnValue
    End Function

#End Region

    ''' <summary>
    ''' Tears down only when not in design mode and a status manager exists, the same condition
    ''' under which InitializeMainWindow set these up.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not DesignMode AndAlso Not AppState.StatusManager Is Nothing Then
            AppState.StatusManager.Dispose()
            Me._layoutManager = Nothing
            Me._currentFileManager = Nothing
            Me._updateInfo = Nothing
            _mdiClientBinder.Dispose()
            _mdiClientBinder = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Swaps at the same index on oldItem's owning strip. oldItem must currently sit on a strip,
    ''' because Owner is read without a check.
    ''' </summary>
    Protected Sub ReplaceToolItem(ByVal oldItem As System.Windows.Forms.ToolStripItem, ByVal newItem As System.Windows.Forms.ToolStripItem)
        Dim toolStrip As ToolStrip = oldItem.Owner
        Dim index As Integer = toolStrip.Items.IndexOf(oldItem)
        toolStrip.Items.Remove(oldItem)
        toolStrip.Items.Insert(index, newItem)
    End Sub

    ''' <summary>
    ''' newMenu takes oldMenu's place, and the dropdown items are first snapshotted into a list,
    ''' because a WinForms item can have only one owner and inserting it elsewhere removes it from
    ''' the collection being enumerated. SecondOption replaces newMenu's items, ThirdOption appends
    ''' them, FourthOption prepends them, and any other mode moves none.
    ''' </summary>
    Protected Sub MoveDropDownItems(ByVal oldMenu As ToolStripMenuItem, ByVal newMenu As ToolStripMenuItem, ByVal mode As DisplayState)
        Dim owner As ToolStrip = oldMenu.Owner
        Dim index As Integer = owner.Items.IndexOf(CType(oldMenu, ToolStripItem))
        owner.Items.Remove(CType(oldMenu, ToolStripItem))
        owner.Items.Insert(index, CType(newMenu, ToolStripItem))
        Dim arrayList As New List(Of ToolStripItem)
        For Each _item As ToolStripItem In oldMenu.DropDownItems
            arrayList.Add(_item)
        Next
        If mode = DisplayState.SecondOption Then
            newMenu.DropDownItems.Clear()
            For Each _item As ToolStripItem In arrayList
                newMenu.DropDownItems.Insert(newMenu.DropDownItems.Count, _item)
            Next
        End If
        If mode = DisplayState.FourthOption Then
            For Each _item As ToolStripItem In arrayList
                ' Each insert at index 0 reverses the order: old items A, B, C end up as C, B, A
                ' ahead of newMenu's existing items.
                newMenu.DropDownItems.Insert(0, _item)
            Next
        End If
        If mode = DisplayState.ThirdOption Then
            For Each _item As ToolStripItem In arrayList
                newMenu.DropDownItems.Insert(newMenu.DropDownItems.Count, _item)
            Next
        End If
        'Make sure the about menu is last
        Dim aboutMenuName As String = "&About..."
        Dim aboutMenu As ToolStripItem = Nothing
        For Each _item As ToolStripItem In newMenu.DropDownItems
            ' The match is by exact text, including the ampersand mnemonic, so an About item whose
            ' text differs is left in place.
            If aboutMenuName = _item.Text Then aboutMenu = _item : Exit For
        Next
        ' Removing and then re-adding always puts About at the end, whichever mode ran and
        ' whichever menu it came from.
        If Not aboutMenu Is Nothing Then
            newMenu.DropDownItems.Remove(CType(aboutMenu, ToolStripItem))
            newMenu.DropDownItems.Add(CType(aboutMenu, ToolStripItem))
        End If
    End Sub


    Private Sub ExitApplication(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        MyBase.Dispose()
        System.Windows.Forms.Application.Exit()
    End Sub

    ''' <summary>
    ''' CloseAllFiles is called only when the registration state is Trial. Its True return cancels
    ''' the form close, and the file manager is disposed only once the close will go ahead.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If AppHost.ElvitroApplication.Licences.Registered = RegisterState.Trial Then
            If Not _currentFileManager Is Nothing Then
                e.Cancel = FileCommands.CloseAllFiles(True)
                If Not e.Cancel Then _currentFileManager.Dispose()
            End If
        End If
    End Sub

    Protected Overridable Function GetAppTitle() As String
        Return "MyApp " + AppHost.ElvitroApplication.Version.ToString()
    End Function


    ''' <summary>
    ''' The dialog edits the shared print document. ReadPrinterSettings runs whether the user
    ''' confirmed or cancelled, because the dialog result is not checked.
    ''' </summary>
    Private Sub OnPageSetupClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrintSetup.Click
        Dim printSetup As New PageSetupDialog
        printSetup.Document = AppState.PrintDocument
        printSetup.ShowDialog()
        printSetup.Dispose()
        AppState.ReadPrinterSettings()
    End Sub

    ''' <summary>
    ''' With no active child nothing happens. The cast throws if the child is not a
    ''' frmTemplateMDIChild, and the same holds for InvokeChildSecondaryAction.
    ''' </summary>
    Public Sub InvokeChildPrimaryAction()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
        Else
            If Not Me.ActiveMdiChild Is Nothing Then
                CType(Me.ActiveMdiChild, frmTemplateMDIChild).Print()
            End If
        End If
    End Sub

    Private Sub OnPrimaryActionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPrint.Click, cmdPrint.Click
        InvokeChildPrimaryAction()
    End Sub

    Public Sub InvokeChildSecondaryAction()
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
        Else
            If Not Me.ActiveMdiChild Is Nothing Then
                CType(Me.ActiveMdiChild, frmTemplateMDIChild).PrintPreview()
            End If
        End If
    End Sub

    Private Sub OnSecondaryActionClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrintPreview.Click, cmdPrintPreview.Click
        InvokeChildSecondaryAction()
    End Sub

    ''' <summary>
    ''' Bound to the redo menu and button: calls Redo on the current file's undo manager, then
    ''' refreshes with True. CurrentFile must not be Nothing.
    ''' </summary>
    Private Sub OnUndoClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRedo.Click, cmdRedo.ButtonClick
        CurrentFile.UndoManager.Redo()
        CurrentFile.RaiseRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Bound to the undo menu and button: calls Undo, then refreshes the same way. This also
    ''' requires a current file.
    ''' </summary>
    Private Sub OnRedoClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuUndo.Click, cmdUndo.ButtonClick
        CurrentFile.UndoManager.Undo()
        CurrentFile.RaiseRefresh(True, Me)
    End Sub

    Private Sub OnStoreUndoPointClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStoreUndoPoint.Click
        StoreUndoPoint()
    End Sub

    ''' <summary>
    ''' Requires a current file. The label text is translated before it is stored with the undo
    ''' point.
    ''' </summary>
    Protected Sub StoreUndoPoint()
        CurrentFile.UndoManager.StoreUndoPoint(Localisation.Translator.Translate("[Manual undo point]"), True)
    End Sub

    ''' <summary>
    ''' The clipboard is cleared and replaced only when the child returns non-empty text, so an
    ''' empty copy leaves the previous clipboard contents in place.
    ''' </summary>
    Private Sub OnCopySignalsClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCopy.Click, cmdCopy.Click
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
        Else
            If Not Me.ActiveMdiChild Is Nothing Then
                Dim temp As String = CType(Me.ActiveMdiChild, frmTemplateMDIChild).CopyData(False)
                If temp <> "" Then
                    Clipboard.Clear()
                    Clipboard.SetText(temp)
                End If
            End If
        End If
    End Sub


    Private Sub OnPasteSignalsClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPaste.Click, cmdPaste.Click
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
        Else
            If Not Me.ActiveMdiChild Is Nothing Then
                CType(Me.ActiveMdiChild, frmTemplateMDIChild).PasteData(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The button's checked state is written to the runner first, the hook then receives the stored
    ''' value, and the final state refresh lets menus reflect the change.
    ''' </summary>
    Private Sub OnAutorunClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAutorun.Click
        CurrentFile.Runner.RunRequested = cmdAutorun.Checked
        OnAutorunChanged(CurrentFile.Runner.RunRequested)
        RefreshAllState()
    End Sub

    Protected Overridable Sub OnAutorunChanged(ByVal state As Boolean)
    End Sub


    ''' <summary>
    ''' Runs only if focus can leave the menu, so the focused control's Leave and Validating have
    ''' fired first. OnRunCompleted fires only when the interactive run returns True, and the status
    ''' is reset in every case.
    ''' </summary>
    Public Sub RunCurrentFile()
        If TakeFocusFromMenu(Nothing) = True Then
            If CurrentFile.Runner.RunInteractive() = True Then
                OnRunCompleted(True)
            End If
        End If
        AppState.StatusManager.ResetStatus()
    End Sub

    Protected Overridable Sub OnRunCompleted(Optional ByVal RemoveAbortOnly As Boolean = True)
    End Sub

    ''' <summary>
    ''' Reuses the report viewer already open for the current file, or opens one if there is none,
    ''' then regenerates it, so repeated clicks do not stack viewers.
    ''' </summary>
    Private Sub OnReportClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdGenerateReport.Click
        If Not CanShowReport() Then Exit Sub

        'Report Viewer frmtemplate child for current file
        Dim reportform As frmTemplateMDIChild = frmTemplateMDIChild.FindOpenForm(CurrentFile, GetType(FrameworkGui.Forms.frmReportViewer))
        If reportform Is Nothing Then
            reportform = frmTemplateMDIChild.LoadForm(CurrentFile, GetType(FrameworkGui.Forms.frmReportViewer), False, True, True)
        End If

        CType(reportform, FrameworkGui.Forms.frmReportViewer).GenerateReport(True)

    End Sub

    Protected Overridable Function CanShowReport() As Boolean
        Return True
    End Function

    Private Sub OnHelpClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContents.Click, cmdHelp.Click
        ShowHelpFile()
    End Sub

    Protected Overridable Sub ShowHelpFile()
        HelpLauncher.OpenHelpFile(AppHost.ElvitroApplication.HelpFilePdf, "help file", "", 0)
    End Sub

    ''' <summary>
    ''' Any exception from launching the URL is caught and shown as a translated error with the
    ''' exception message, instead of propagating.
    ''' </summary>
    Private Sub OpenOnlineHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOnlineHelp.Click
        Try
            System.Diagnostics.Process.Start(AppHost.ElvitroApplication.HelpOnlineUrl)
        Catch ex As Exception
            MessageBox.Show(String.Format(Localisation.Translator.Translate("Unable to load Online Help:{0}{1}"), vbCrLf, ex.Message), Localisation.Translator.Translate("Online Help"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Reuses the status label's click handler with Nothing arguments, which opens the news dialog.
    ''' </summary>
    Private Sub OnNewsMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCheckForLatestVersion.Click
        OnNewsFeederClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' An unsaved file with an empty file name stops here with an error. A dirty file is saved only
    ''' if the user agrees; declining still attaches the copy last saved to disk. Cancel on the
    ''' confirmation stops before the mailer is called.
    ''' </summary>
    Private Sub EmailDataFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEmailDataFileToELVITRO.Click
        If AppHost.ElvitroApplication.Demo Then
            DemoMode.ShowDemoMessage()
        Else
            If CurrentFile.FileName.FileName = "" Then
                MsgBox(Localisation.Translator.Translate("Please save the file first."), MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, Localisation.Translator.Translate("Email Data File"))
                Exit Sub
            Else
                If CurrentFile.Dirty = True Then
                    If MsgBox(Localisation.Translator.Translate("The file has changed since you last saved it.  Would you like to save it now, so that it can be used as an attachment to the email?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Localisation.Translator.Translate("Email Data File")) = MsgBoxResult.Yes Then
                        Call _currentFile.Save(False)
                    End If
                End If
                Dim msg As String = String.Format(Localisation.Translator.Translate("Click OK to launch an e-mail with the current data file as an attachment which you can send to ELVITRO to obtain support information.  Please fill in the body of the message with your query/comment.{0}"), vbCrLf & vbCrLf)
                If MsgBoxResult.Cancel <> MsgBox(msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, Localisation.Translator.Translate("Email Data File")) Then
                    Dim filename As String = CurrentFile.FileName.FileName
                    OutlookMailer.SendEmailWithAttachment("support@vendor.example", My.Application.Info.Title & " data file", "", filename)
                End If
            End If
        End If
    End Sub

End Class
End Namespace
