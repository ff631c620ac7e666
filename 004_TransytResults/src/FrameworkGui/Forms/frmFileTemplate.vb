' A modal dialog for picking a document to open: from the library tab, which lists files with the
' application's extension found in the install folder's LibraryFiles and the user's library
' folder; from the recent-files tab; or through a browse dialog. OK, a double-click or a browsed
' file stores the choice in selectedLibraryFileName and ifOpenedFromLibrary, and the caller reads
' them after closing through SelectedTemplate and LibraryFile. The New button and Cancel both
' close with DialogResult.Cancel, so the caller must check NewFileSelected to tell them apart.
' Each listed file is wrapped in a TemplateFileEntry, which sets its display text and caches the
' thumbnail shown for the selected library item.
Imports App.Common
Imports App.Utilities
Imports App.FileLoading
Imports Localisation
Imports Framework.DataFileNS

Namespace FrameworkGui.Forms
Class frmFileTemplate
    ''' <summary>
    ''' Set only by OK, a double-click or a browsed file, and cleared by Cancel; it holds a whole
    ''' entry, not a file name.
    ''' </summary>
    Private selectedLibraryFileName As TemplateFileEntry = Nothing
    ''' <summary>
    ''' True only for a choice made on the library tab; recent and browsed files leave it False.
    ''' </summary>
    Private ifOpenedFromLibrary As Boolean = False
    ''' <summary>
    ''' Set only by the New button, whose result is Cancel, so this flag is the only sign that New
    ''' was pressed.
    ''' </summary>
    Private _newFileSelected As Boolean = False

    ''' <summary>
    ''' Must be set before the form loads, because only the Load handler reads it.
    ''' </summary>
    Public Property AllowNew As Boolean = True

    Public ReadOnly Property NewFileSelected() As Boolean
        Get
            Return _newFileSelected
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing after Cancel or New, or when the dialog was closed without a choice.
    ''' </summary>
    Public ReadOnly Property SelectedTemplate() As DocumentFile
        Get
            If selectedLibraryFileName Is Nothing Then
                Return Nothing
            End If
            Return selectedLibraryFileName.Filename
        End Get
    End Property

    Public ReadOnly Property LibraryFile() As Boolean
        Get
            Return ifOpenedFromLibrary
        End Get
    End Property

    ' Load the list with the existing templates.
    Private Sub frmFileTemplate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Variable owner drawing makes the list raise MeasureItem and DrawItem, which the handlers
        ' below use to size each item and colour the application's own templates.
        listLibraryfiles.DrawMode = DrawMode.OwnerDrawVariable

        ' Each loader selects its first item, and selecting a library item loads its thumbnail.
        LoadLibraryFiles()
        LoadRecentFiles()

        ' Start the form with the tabs on the library page.
        MainTabs.SelectedTab = tabFileLibrary

        If Not AllowNew Then
            NewFileButton.Visible = False
            TableLayoutPanel1.Dock = DockStyle.Fill
        End If
    End Sub

    ''' <summary>Loads the list of file templates in the template folders.</summary>
    Private Sub LoadLibraryFiles()

        ' Load from the library and the the common app data template location.
        Dim files As List(Of TemplateFileEntry) = Nothing
        If txtFilter.Text.Length = 0 Then
            ' An empty filter lists every library file.
            files = GetLibraryFiles()

        Else
            Dim filter As String = ""
            ' Matching is on the full path, lower-cased on both sides, so "ab" becomes "*ab*" and
            ' matches "C:\Lib\Crab.ext" and also any folder name containing "ab". Like treats ? and
            ' # as pattern characters; a [ is matched as itself.
            filter = "*" + txtFilter.Text.ToLower.Replace("[", "[[]") + "*"
            files = GetLibraryFiles().Where(Function(x) x.Filename.FileName.ToLower Like filter).ToList
        End If

        ' The list is refilled from a fresh scan, so every entry and its cached thumbnail are new
        ' after each filter change.
        Me.listLibraryfiles.Items.Clear()
        For Each template As TemplateFileEntry In files
            listLibraryfiles.Items.Add(template)
        Next

        ' Select the first item in the list
        If Me.listLibraryfiles.Items.Count > 0 Then
            Me.listLibraryfiles.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The install folder is added first, so its files come before the user folder's. The Contains
    ''' check is an exact string comparison and only stops the same folder string from being scanned
    ''' twice, which would list each of its files twice.
    ''' </summary>
    Private Shared Function GetLibraryFiles() As List(Of TemplateFileEntry)

        ' Load from the library and the the common app data template location.
        Dim appDataLibraryFolder As String = My.Application.Info.DirectoryPath + "/LibraryFiles"
        Dim userLibraryFolder As String = AppHost.SettingsFramework.LibraryFileFolderPath

        Dim Folders As New List(Of String)

        Folders.Add(appDataLibraryFolder)
        If Not Folders.Contains(userLibraryFolder) Then Folders.Add(userLibraryFolder)

        Return GetLibraryFiles(Folders, appDataLibraryFolder)
    End Function

    ''' <summary>Loads the list of recently opened files.</summary>
    Private Sub LoadRecentFiles()
        ' Add the recent filenames.
        listRecentFiles.Items.Clear()

        ' Insert at index 0 reverses the stored order, so the last entry in LastFiles is shown at
        ' the top. Files no longer on disk are skipped, and entries show an abbreviated path
        ' rather than the bare name.
        For Each aFile As DocumentFile In AppState.FileManager.LastFiles.LastFiles

            If Not IO.File.Exists(aFile.FileName) Then Continue For
            listRecentFiles.Items.Insert(0, New frmFileTemplate.TemplateFileEntry(aFile, False, False))
        Next

        ' Select the first item in the list.
        If Me.listRecentFiles.Items.Count > 0 Then
            Me.listRecentFiles.SelectedIndex = 0
        End If
    End Sub


    ''' <summary>
    ''' Missing folders are skipped without error, and only the top level of each folder is
    ''' searched. The extension test ignores case, so ".EXT" and ".ext" both match. An entry is
    ''' marked as an application template when its folder string equals appFolder exactly.
    ''' </summary>
    Private Shared Function GetLibraryFiles(ByVal list As System.Collections.Generic.List(Of String), ByVal appFolder As String) As List(Of TemplateFileEntry)
        Dim files As List(Of TemplateFileEntry) = New List(Of TemplateFileEntry)

        ' Find the files in the list of libraries.
        For Each directory As String In list
            If IO.Directory.Exists(directory) Then
                For Each file As String In IO.Directory.GetFiles(directory)

                    If file.ToLower.EndsWith(AppHost.ElvitroApplication.FileExtension.ToLower()) Then
                        Dim fileUri As New DocumentFile
                        fileUri.FileName = file

                        Dim isAppFolder As Boolean = directory = appFolder
                        files.Add(New TemplateFileEntry(fileUri, True, isAppFolder))
                    End If

                Next
            End If
        Next

        Return files

    End Function


    ''' <summary>
    ''' Clearing the selection makes SelectedTemplate return Nothing after Cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        selectedLibraryFileName = Nothing
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' The tab is matched by control name, so the choice comes from the list on the visible
        ' tab.
        Dim selectedTab As String = MainTabs.SelectedTab.Name

        ' If we are on the library page.
        If selectedTab = tabFileLibrary.Name Then
            selectedLibraryFileName = DirectCast(listLibraryfiles.SelectedItem, TemplateFileEntry)
            ifOpenedFromLibrary = True
        ElseIf selectedTab = tabRecentFiles.Name Then
            selectedLibraryFileName = DirectCast(listRecentFiles.SelectedItem, TemplateFileEntry)
            ifOpenedFromLibrary = False
        Else
            Throw New Exception("Unknown Tab")
        End If

        ' With an empty list or no selection the dialog stays open after the warning.
        If (selectedLibraryFileName Is Nothing) Then
            MsgBox(Translator.Translate("Please select a file before continuing."), MsgBoxStyle.Exclamation, Translator.Translate("Open File"))
            Return
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Colour precedence: control text by default, blue for application templates, and the
    ''' highlight text colour for a selected item, checked last so it overrides blue.
    ''' </summary>
    Private Sub listLibraryfiles_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles listLibraryfiles.DrawItem

        ' Draw the background
        e.DrawBackground()
        Dim brush As Drawing.Brush = SystemBrushes.ControlText
        Dim font As Drawing.Font = e.Font
        ' Index is -1 when the list has no items, in which case only the background is drawn.
        If e.Index > -1 Then
            Dim template As TemplateFileEntry = DirectCast(listLibraryfiles.Items(e.Index), TemplateFileEntry)

            ' If applying template then draw tempalte in blue.
            If template.IsAppTemplate Then brush = Brushes.Blue

            ' If selected then draw in white.
            If (e.State And DrawItemState.Selected) > 0 Then brush = SystemBrushes.HighlightText

            ' Draw the text
            e.Graphics.DrawString(template.ToString(), font, brush, e.Bounds.X, e.Bounds.Y)
        End If
    End Sub
    ''' <summary>
    ''' Each item's height and width are the measured size of its display text in the list's font,
    ''' rounded by CInt.
    ''' </summary>
    Private Sub listLibraryfiles_MeasureItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles listLibraryfiles.MeasureItem
        ' Set the height and width of an item in a ListBox.
        Dim fileName As SizeF = e.Graphics.MeasureString(listLibraryfiles.Items(e.Index).ToString(), listLibraryfiles.Font)
        e.ItemHeight = CInt(fileName.Height)
        e.ItemWidth = CInt(fileName.Width)
    End Sub

    Private Sub listLibraryfiles_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listLibraryfiles.SelectedValueChanged
        UpdatePictureContols()
    End Sub

    ''' <summary>
    ''' Stretches the source to exactly the target size without keeping its aspect ratio. The source
    ''' is not disposed because it is the entry's cached thumbnail, and the caller owns the returned
    ''' copy.
    ''' </summary>
    Private Function ResizeImage(source As Drawing.Bitmap, targetSize As Size) As Drawing.Bitmap
        Dim resized As New Drawing.Bitmap(targetSize.Width, targetSize.Height)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(resized)
        g.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighQuality
        g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        g.DrawImage(source, 0, 0, targetSize.Width, targetSize.Height)
        g.Dispose()
        Return resized
    End Function

    ''' <summary>
    ''' The old picture is disposed only after the new one is assigned, so the box never shows a
    ''' disposed image; only the resized copy is disposed, never the cached thumbnail.
    ''' </summary>
    Private Sub UpdatePictureContols()
        If listLibraryfiles.SelectedItem Is Nothing Then
            Exit Sub
        End If
        Dim thumbnail As Drawing.Bitmap = DirectCast(listLibraryfiles.SelectedItem, frmFileTemplate.TemplateFileEntry).GetThumbnail()
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Dim oldImage As Drawing.Image = Me.PictureBox1.Image
        Me.PictureBox1.Image = Me.ResizeImage(thumbnail, Me.PictureBox1.Size)
        If oldImage IsNot Nothing Then oldImage.Dispose()
    End Sub

    Private Sub btnBrowseFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseFiles.Click

        ' When this check fails, no file dialog is shown and this dialog stays open.
        If Not DataFileUtilities.UtilDataFile.CanOpenMoreFiles(False) Then
            Exit Sub
        End If

        Dim FileSelect As New OpenFileDialog()
        FileSelect.InitialDirectory = AppState.FileManager.LastFileFolder
        FileSelect.Filter = AppHost.ElvitroApplication.FileNameExtensionOpen
        Dim result = FileSelect.ShowDialog(Me)
        ' The file name is read before the dialog is disposed.
        Dim filename As String = FileSelect.FileName
        FileSelect.Dispose()

        If result = System.Windows.Forms.DialogResult.OK Then

            Dim fileUri As New DocumentFile
            fileUri.FileName = filename

            ' Select the template just chosen.
            selectedLibraryFileName = New TemplateFileEntry(fileUri, False, False)
            ifOpenedFromLibrary = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub LibraryListBox_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles listLibraryfiles.MouseDoubleClick
        ' IndexFromPoint returns -1 when the click falls below the last item, so double-clicking
        ' empty space does nothing.
        Dim index As Integer = listLibraryfiles.IndexFromPoint(e.Location)
        If index > -1 Then
            selectedLibraryFileName = DirectCast(listLibraryfiles.Items(index), TemplateFileEntry)
            ifOpenedFromLibrary = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub _listRecentFiles_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles listRecentFiles.MouseDoubleClick

        ' The index only confirms that the click hit an item; the closed-with entry is the list's
        ' current selection.
        Dim index As Integer = listRecentFiles.IndexFromPoint(e.Location)
        If index >= 0 Then
            selectedLibraryFileName = DirectCast(listRecentFiles.SelectedItem, TemplateFileEntry)
            ifOpenedFromLibrary = False
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, Me.components)

    End Sub

    Private Sub NewFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewFileButton.Click
        _newFileSelected = True
        ' New closes with Cancel; the flag above is what tells the caller a new file was
        ' requested.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtFilter_TextChanged(sender As Object, e As EventArgs) Handles txtFilter.TextChanged
        ' Update with the filter.
        LoadLibraryFiles()
    End Sub

    Private Sub MainTabs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MainTabs.SelectedIndexChanged
        ' The filter controls only apply to the library list, so they are hidden on other tabs;
        ' any filter text stays applied.
        lblFilesearch.Visible = MainTabs.SelectedTab.Name = Me.tabFileLibrary.Name
        txtFilter.Visible = MainTabs.SelectedTab.Name = Me.tabFileLibrary.Name

    End Sub

    ' Class to hold the file information for the listbox.
    Private Class TemplateFileEntry

        Private fileUri As DocumentFile
        ''' <summary>
        ''' Built on the first GetThumbnail call and reused afterwards; this class never disposes
        ''' it.
        ''' </summary>
        Private thumbnail As Bitmap = Nothing
        ''' <summary>
        ''' True shows only the bare name; False shows an abbreviated path. Library entries pass
        ''' True, recent and browsed files pass False.
        ''' </summary>
        Private childAndMainSame As Boolean = True
        ''' <summary>
        ''' True for files from the install folder, which are drawn in blue.
        ''' </summary>
        Private isAppFile As Boolean = False


        Public ReadOnly Property Filename As DocumentFile
            Get
                Return fileUri
            End Get
        End Property

        Public ReadOnly Property IsAppTemplate As Boolean
            Get
                Return isAppFile
            End Get
        End Property

        Public Sub New(ByVal filenameIn As DocumentFile, ByVal displayJustNameIn As Boolean, Optional ByVal isAppTemplateIn As Boolean = False)
            fileUri = filenameIn
            childAndMainSame = displayJustNameIn
            isAppFile = isAppTemplateIn
        End Sub

        ''' <summary>
        ''' The file is read at most once per entry, so reselecting an item is cheap until the list
        ''' is rebuilt.
        ''' </summary>
        Public Function GetThumbnail() As Bitmap
            If thumbnail IsNot Nothing Then
                Return thumbnail
            End If

            thumbnail = BuildThumbnail()
            Return thumbnail

        End Function

        ''' <summary>
        ''' Any failure gives a blank 200 by 200 bitmap: an unreadable file, invalid XML, a missing
        ''' TemplateImage element (the null node then throws on InnerText) or an image that will not
        ''' load.
        ''' </summary>
        Private Function BuildThumbnail() As Bitmap
            Dim bitmap As Bitmap
            Try
                Dim xmlDoc As New Xml.XmlDocument
                ' With no resolver, external entities and DTDs named in the file are not fetched
                ' while it loads.
                xmlDoc.XmlResolver = Nothing
                Using fileStream As IO.Stream = DataFile.OpenFileStream(Me.Filename.FileName)
                    xmlDoc.Load(fileStream)
                End Using
                ' The leading * matches the root element whatever its name, so the path is
                ' FileDescription/TemplateImage directly under the root.
                Dim path As String = xmlDoc.SelectSingleNode("*/FileDescription/TemplateImage").InnerText
                bitmap = FileIo.LoadBitmap(path)

            Catch
                ' If there is a problem then return a default bitmap.
                bitmap = New Bitmap(200, 200)
            End Try

            Return bitmap
        End Function

        Public Overrides Function ToString() As String
            If childAndMainSame Then
                Return fileUri.FileNameNoExtensionOrPath
            End If
            ' Entries built with False show the abbreviated file name, with 100 passed as the
            ' length argument.
            Return Filename.GetAbbreviatedFileName(100)

        End Function
    End Class

End Class
End Namespace
