' Shows a strip of buttons, one per file open in an OpenFileManager, and keeps the manager's
' recent-file list as menu entries in a host menu's dropdown. BindFileManager must run first: it
' supplies the manager, its recent-file tracker, the anchor menu item and that item's owner.
' FileAdded, FileRemoved, LastFileListChanged and Resize each rebuild the buttons or the menu
' entries. Each button redraws itself on its file's dirty change or the manager's current-file
' change. A right click stores the button's file in the context menu's Tag, and the clone,
' open-folder and close handlers read it back from there.
Imports Framework.DataFileNS
Imports System.Collections.Generic
Imports System.Drawing.Drawing2D
Imports App.Base
Imports App.FileLoading
Imports App.FileManagement
Imports App.Managers
Imports App.Utilities

Namespace FrameworkGui.Controls
Public Class File_List_Control

    'Hosting menu item
    Dim _hostMenuItem As ToolStripMenuItem = Nothing

    ''' <summary>
    ''' Recent-file entries are inserted just above this item in the dropdown of its owner, which
    ''' becomes _hostMenuItem.
    ''' </summary>
    Dim _anchorMenuItem As ToolStripMenuItem = Nothing

    ''' <summary>
    ''' Declared WithEvents so the FileAdded and FileRemoved handlers attach when this is assigned
    ''' and detach when it is set to Nothing.
    ''' </summary>
    Private WithEvents _currentFileManager As OpenFileManager

    Private WithEvents _lastFileList As RecentFilesTracker

    ''' <summary>
    ''' A flat button bound to one DataFile; it listens to that file and to the manager so its
    ''' caption and colour stay current.
    ''' </summary>
    Private Class OpenFileButton
        Inherits Button

        Private WithEvents _dataFile As DataFile

        Private WithEvents _fileManager As OpenFileManager

        Private Shared ReadOnly _buttonFont As New Font("Tahoma", 8.0!, FontStyle.Bold)

        Public Sub New(ByVal fileManagerIn As OpenFileManager, ByVal dataFileIn As DataFile)

            _dataFile = Nothing
            _fileManager = Nothing

            _fileManager = fileManagerIn
            _dataFile = dataFileIn

        End Sub


        ''' <summary>
        ''' Clearing the WithEvents fields unhooks both handlers, so a removed button stops
        ''' reacting; refresh must not run afterwards because it reads _dataFile.
        ''' </summary>
        Public Sub Detach()
            _dataFile = Nothing
            _fileManager = Nothing
        End Sub

        ''' <summary>
        ''' Keeps a 10 px horizontal and 2 px vertical gap, e.g. a 200 px slot gives a 190 px
        ''' button; refresh runs after sizing because the gradient bitmaps take Width and Height.
        ''' </summary>
        Public Sub PlaceAt(ByVal topLeft As Point, ByVal availableWidth As Integer, ByVal availableHeight As Integer)
            Me.Width = availableWidth - 10
            Me.Height = availableHeight - 2

            Me.Left = topLeft.X
            Me.Top = topLeft.Y

            refresh()
        End Sub

        Private Sub refresh()
            ' Fixed at 1, so the flat colour branch runs; the gradient-bitmap branch runs only
            ' when this is 0.
            Dim flatStyleMode = 1

            ' The caption is the name abbreviated to 60 characters, with " *" added while the file
            ' has unsaved changes.
            If _dataFile.Dirty Then
                Me.Text = _dataFile.FileName.GetAbbreviatedFileName(60) & " *"
            Else
                Me.Text = _dataFile.FileName.GetAbbreviatedFileName(60)
            End If

            Me.Font = _buttonFont
            Me.Cursor = Cursors.Hand

            If Not (flatStyleMode = 0) Then
                Me.Padding = New Padding(0)
                Me.Margin = New Padding(0)

                Me.FlatStyle = FlatStyle.Flat

                ' The current file gets the darker shade, so exactly one button stands out when
                ' the current file is among the open files.
                If _dataFile.Equals(_fileManager.CurrentFile) Then
                    Me.BackColor = Color.FromArgb(255, 170, 170, 255)
                Else
                    Me.BackColor = Color.FromArgb(255, 230, 222, 255)
                End If

            Else

                ' Builds both gradient images, then shows the selected one for the current file
                ' and the normal one otherwise.
                Dim normalImage As New Bitmap(Me.Width, Me.Height)
                Dim normalGraphics As Graphics = Graphics.FromImage(normalImage)
                Dim normalBounds As RectangleF = normalImage.GetBounds(GraphicsUnit.Display)
                Dim normalBrush As New LinearGradientBrush(normalBounds, Color.FromArgb(255, 230, 222, 255), Color.FromArgb(255, 240, 240, 255), LinearGradientMode.ForwardDiagonal)
                normalGraphics.FillRectangle(normalBrush, normalBounds)

                normalBrush.Dispose()
                Dim selectedImage As New Bitmap(Me.Width, Me.Height)
                Dim selectedGraphics As Graphics = Graphics.FromImage(selectedImage)
                Dim selectedBounds As RectangleF = selectedImage.GetBounds(GraphicsUnit.Display)
                Dim selectedBrush As New LinearGradientBrush(selectedBounds, Color.FromArgb(255, 170, 170, 255), Color.FromArgb(255, 215, 215, 250), LinearGradientMode.ForwardDiagonal)

                selectedGraphics.FillRectangle(selectedBrush, selectedBounds)

                selectedBrush.Dispose()

                If _dataFile.Equals(_fileManager.CurrentFile) Then
                    Me.BackgroundImage = selectedImage
                Else

                    Me.BackgroundImage = normalImage
                End If

            End If
        End Sub

        Private Sub _dataFile_DirtyStatusChanged() Handles _dataFile.DirtyStatusChanged
            refresh()

        End Sub

        Private Sub _fileManager_CurrentFileChanged(ByVal previousFile As DataFile, ByVal currentFile As DataFile, ByVal flagA As Boolean, ByVal flagB As Boolean) Handles _fileManager.CurrentFileChanged

            refresh()

        End Sub

        ''' <summary>
        ''' Making this file current raises CurrentFileChanged, which in turn recolours every
        ''' button.
        ''' </summary>
        Private Sub OpenFileButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click
            _fileManager.SetCurrentFile(_dataFile, True, False)
        End Sub

        Private Sub OpenFileButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown


            'Right click
            If e.Button = Windows.Forms.MouseButtons.Right = True Then

                ' Assumes the button sits in picOpenFiles and that picOpenFiles sits directly in
                ' this control; the Tag carries the file to the menu handlers, and Open Folder is
                ' enabled only when the file name is present.
                CType(Me.Parent.Parent, File_List_Control).ctxMenu.Tag = _dataFile
                CType(Me.Parent.Parent, File_List_Control).mnuOpenFolder.Enabled = _dataFile.FileName.Present
                CType(Me.Parent.Parent, File_List_Control).ctxMenu.Show(Me, e.Location)
            End If


        End Sub

    End Class

    ''' <summary>
    ''' The anchor must already belong to a dropdown, since its OwnerItem becomes the host for the
    ''' recent-file entries.
    ''' </summary>
    Public Sub BindFileManager(ByVal fileManager_In As OpenFileManager, ByVal anchorMenuItem As ToolStripMenuItem)
        _currentFileManager = fileManager_In
        _lastFileList = _currentFileManager.LastFiles
        _anchorMenuItem = anchorMenuItem
        _hostMenuItem = _anchorMenuItem.OwnerItem
    End Sub

    ''' <summary>
    ''' Buttons are detached first, then the container is cleared, and only then disposed, so no
    ''' disposed button stays in the Controls collection or still handles events.
    ''' </summary>
    Private Sub removeAssociatedFileList_Control()


        Dim removedButtons As New List(Of OpenFileButton)
        ' Every child of picOpenFiles is treated as an OpenFileButton.
        For Each associatedControl As OpenFileButton In picOpenFiles.Controls

            associatedControl.Detach()
            removedButtons.Add(associatedControl)

        Next
        picOpenFiles.Controls.Clear()
        For Each removedButton As OpenFileButton In removedButtons
            removedButton.Dispose()
        Next

    End Sub


    ''' <summary>
    ''' The caller ensures count is at least 1. For example, a 620 px width with 3 files gives
    ''' (620-20)/3 = 200 px slots, while a single file's 600 px is capped to 400.
    ''' </summary>
    Private Sub updateAssociatedFileList_Control()

        Dim count As Integer = _currentFileManager.CurrentOpenFiles.Count

        Dim buttonWidth As Integer = Math.Round((Me.Width - 20) / count)

        Dim buttonHeight As Integer = Me.Height - 5

        If buttonWidth > 400 Then
            buttonWidth = 400
        End If

        ' When slots are under 10 px wide, from many files or a narrow control, no buttons are
        ' drawn at all.
        If (buttonWidth - 10) >= 0 Then
            Dim controlLeftEdge As Integer = 10

            For Each openFile As DataFile In _currentFileManager.CurrentOpenFiles


                Dim button As New OpenFileButton(_currentFileManager, openFile)

                ' The button is 5 px shorter than the control and its top is half of that
                ' difference, which roughly centres it vertically.
                button.PlaceAt(New Point(controlLeftEdge, (Me.Height - buttonHeight) / 2), buttonWidth, buttonHeight)

                picOpenFiles.Controls.Add(button)

                controlLeftEdge += buttonWidth
            Next openFile

        End If

    End Sub

    ''' <summary>
    ''' Existing buttons are always released before any rebuild, so buttons never accumulate across
    ''' refreshes.
    ''' </summary>
    Private Sub refreshAssociatedFileList_Control()

        'Blank out so that any existing controls are released.
        removeAssociatedFileList_Control()

        If _currentFileManager IsNot Nothing AndAlso _currentFileManager.CurrentOpenFiles.Count >= 1 Then
            updateAssociatedFileList_Control()
        End If

    End Sub


    Private Sub mnuLastFiles_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' The Tag is the DocumentFile attached when the entry was created in
        ' prepareLastFilesDropDowns.
        Dim lastFile As DocumentFile = CType(CType(sender, ToolStripItem).Tag, DocumentFile)

        ' Nothing opens when CanOpenMoreFiles refuses, and any failure while opening is shown to
        ' the user as a message.
        If DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) Then
            Try
                DataFileUtilities.UtilDataFile.OpenFileByName(lastFile.FileName, False, False)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Recent entries are recognised only by a DocumentFile Tag, so other items in the dropdown are
    ''' left alone.
    ''' </summary>
    Private Sub purgeOldRecentFileDropDowns()
        'Find the old dropdowns that use LastFile objects
        'And remove them
        '(Trying to move them makes them disappear, for some reason
        'and replacing them they could get mixed in with new entries.)

        If _hostMenuItem IsNot Nothing Then
            Dim toolStripMenuItem_List As List(Of ToolStripItem) = New List(Of ToolStripItem)

            For Each toolStripItem_In As ToolStripItem In _hostMenuItem.DropDown.Items
                If toolStripItem_In.Tag IsNot Nothing AndAlso TypeOf toolStripItem_In.Tag Is DocumentFile Then

                    toolStripMenuItem_List.Add(toolStripItem_In)

                End If
            Next

            ' Removal happens in a second pass because removing items while enumerating
            ' DropDown.Items would change that collection.
            For Each toolStripItem_In As ToolStripItem In toolStripMenuItem_List
                _hostMenuItem.DropDown.Items.Remove(toolStripItem_In)
                RemoveHandler toolStripItem_In.Click, AddressOf mnuLastFiles_Click
            Next
        End If

    End Sub

    ''' <summary>
    ''' Each entry is inserted at the index of the previous one, so it lands above it. For files A
    ''' then B, the menu reads B, A, anchor, which reverses the tracker's order.
    ''' </summary>
    Private Sub prepareLastFilesDropDowns()

        Dim previousItem As ToolStripItem

        'Insert at the beginning of the list. (start with an entry that doesn't move)
        previousItem = Me._anchorMenuItem

        For Each lastFile As DocumentFile In _currentFileManager.LastFiles.LastFiles

            If lastFile.FileName IsNot Nothing Then

                Dim recentItem As ToolStripMenuItem = New ToolStripMenuItem(lastFile.GetAbbreviatedFileName(60))
                recentItem.Tag = lastFile

                ' Files that no longer exist on disk stay listed but are struck through.
                If Not IO.File.Exists(lastFile.FileName) Then

                    recentItem.Font = New Font(recentItem.Font, FontStyle.Strikeout)

                End If

                AddHandler recentItem.Click, AddressOf mnuLastFiles_Click

                _hostMenuItem.DropDownItems.Insert(_hostMenuItem.DropDownItems.IndexOf(previousItem), recentItem)
                previousItem = recentItem

            End If


        Next

    End Sub

    ''' <summary>
    ''' Purging always runs before adding, so repeated refreshes never duplicate entries.
    ''' </summary>
    Private Sub refreshLastFilesDropDowns() Handles _lastFileList.LastFileListChanged

        If _hostMenuItem Is Nothing Then Exit Sub

        purgeOldRecentFileDropDowns()

        If _currentFileManager IsNot Nothing Then


            prepareLastFilesDropDowns()

        End If
    End Sub

    ''' <summary>
    ''' Adding or removing a file changes both the button strip and the recent list, so both are
    ''' rebuilt.
    ''' </summary>
    Private Sub _currentFileManager_FileAdded() Handles _currentFileManager.FileAdded

        refreshAssociatedFileList_Control()

        refreshLastFilesDropDowns()

    End Sub


    Private Sub _currentFileManager_FileRemoved() Handles _currentFileManager.FileRemoved

        refreshAssociatedFileList_Control()

        refreshLastFilesDropDowns()

    End Sub


    ''' <summary>
    ''' A new size changes the slot widths, so the buttons are recreated at their new widths.
    ''' </summary>
    Private Sub File_List_Control_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        refreshAssociatedFileList_Control()
        refreshLastFilesDropDowns()

    End Sub

    ''' <summary>
    ''' Clearing the WithEvents fields after removing buttons and menu entries stops manager and
    ''' tracker events from reaching this control.
    ''' </summary>
    Private Sub cleanup()

        'Clean up the associated file list control
        removeAssociatedFileList_Control()

        'Clean up the last files menus
        purgeOldRecentFileDropDowns()

        _currentFileManager = Nothing
        _lastFileList = Nothing

    End Sub

    Private Sub mnuCloneFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCloneFile.Click

        ' The target file is the one stored in the context menu's Tag by the last right click on a
        ' button.
        Dim dataFileTarget As DataFile = CType(Me.ctxMenu.Tag, DataFile)

        AppManagers.MainForm.SaveFile(dataFileTarget, False)

    End Sub


    Private Sub mnuOpenFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuOpenFolder.Click

        ShellHelper.OpenContainingFolder(CType(Me.ctxMenu.Tag, DataFile), True)

    End Sub

    Private Sub mnuCloseFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCloseFile.Click

        FileCommands.ConfirmAndCloseFile(CType(Me.ctxMenu.Tag, DataFile), False, True)

    End Sub
End Class
End Namespace
