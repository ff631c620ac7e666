' Keeps a list of at most 16 recently used files and stores it as a small XML string in the
' framework settings. The constructor loads the list from those settings, so
' AppHost.SettingsFramework must already be set. The tracker follows the file manager's
' current-file changes and the current data file's dirty-state changes. Both call
' RecordRecentFile, which updates the list, raises LastFileListChanged and writes the settings
' back.
Imports Framework.DataFileNS
Imports App.Common
Imports App.Utilities

Namespace App.FileManagement
Public Class RecentFilesTracker

    Public Delegate Sub RecentFilesChangedHandler()

    Public Event LastFileListChanged As RecentFilesChangedHandler

    ''' <summary>
    ''' Because this is WithEvents, assigning the field attaches the CurrentFileChanged handler, and
    ''' assigning Nothing detaches it.
    ''' </summary>
    WithEvents _fileManager As OpenFileManager = Nothing


    ''' <summary>
    ''' The list is ordered oldest first. New or reused entries are appended at the end.
    ''' </summary>
    Private _lastFiles As New List(Of DocumentFile)
    Public ReadOnly Property LastFiles() As ICollection(Of DocumentFile)
        Get
            Return _lastFiles
        End Get
    End Property

    ''' <summary>
    ''' This is the currently open data file. Reassigning the field moves the DirtyStatusChanged
    ''' handler from the old file to the new one.
    ''' </summary>
    WithEvents _dataFile As DataFile = Nothing

    Public Sub New(ByVal fileManagerIn As OpenFileManager)
        _fileManager = fileManagerIn

        ReadFileFromSettings()
    End Sub

    Private Sub ReadFileFromSettings()
        Dim xnd As New Xml.XmlDocument
        ' If the stored text is not valid XML, the document stays empty, SelectNodes matches
        ' nothing, and the list starts empty.
        Try
            xnd.InnerXml = AppHost.SettingsFramework.Last_Files
        Catch ex As Exception

        End Try

        For Each xnd_sub As Xml.XmlNode In xnd.SelectNodes("//Filename")
            Dim litem As New DocumentFile
            litem.FileName = xnd_sub.InnerText
            _lastFiles.Add(litem)
        Next
    End Sub

    Private Sub WriteFileToSettings()
        Dim stringL As String = ""
        stringL &= "<Filenames>"
        For Each file As DocumentFile In _lastFiles
            ' File names are escaped so that characters such as "&" or "<" survive the round trip
            ' through ReadFileFromSettings.
            stringL &= "<Filename>" & Security.SecurityElement.Escape(file.FileName) & "</Filename>"
        Next
        stringL &= "</Filenames>"
        AppHost.SettingsFramework.Last_Files = stringL
        AppHost.SettingsFramework.Save()
    End Sub

    ''' <summary>
    ''' Clearing the WithEvents fields unhooks both event handlers.
    ''' </summary>
    Public Sub Dispose()
        _fileManager = Nothing
        _dataFile = Nothing
    End Sub

    Public Sub RecordRecentFile(ByVal dataFileIn As DataFile)
        ' A file is recorded only when it has no unsaved changes and its path exists on disk.
        ' Otherwise nothing changes and no event is raised.
        If dataFileIn.Dirty = False Then
            If Not dataFileIn.FileName Is Nothing AndAlso IO.File.Exists(dataFileIn.FileName.FileName) Then
                Dim existing_path As DocumentFile = Nothing
                Dim existing_blank As DocumentFile = Nothing
                ' A single pass finds a matching path and a blank entry. If several match, the
                ' last one found is the one removed.
                For Each file As DocumentFile In _lastFiles
                    If dataFileIn.FileName.FileName = file.FileName Then
                        existing_path = file
                    End If
                    If file.FileName = "" Then
                        existing_blank = file
                    End If
                Next
                If Not existing_path Is Nothing Then
                    _lastFiles.Remove(existing_path)
                End If
                If Not existing_blank Is Nothing Then
                    _lastFiles.Remove(existing_blank)
                End If

                Dim new_item As New DocumentFile
                new_item.FileName = dataFileIn.FileName.FileName
                _lastFiles.Add(new_item)

                ' With 16 entries, adding a new path gives 17, so the oldest entry at index 0 is
                ' dropped. Re-adding a path already in the list just moves it to the end, and the
                ' count does not change.
                If _lastFiles.Count > 16 Then
                    _lastFiles.RemoveAt(0)
                End If

                RaiseEvent LastFileListChanged()

                WriteFileToSettings()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Add the new current file to the last file list
    ''' </summary>
    Private Sub currentFileChanged(ByVal previousDataFile As DataFile, ByVal newDataFile As DataFile, ByVal isNewFile As Boolean, ByVal loadedFromFile As Boolean) Handles _fileManager.CurrentFileChanged
        If newDataFile IsNot Nothing Then
            RecordRecentFile(newDataFile)
        End If

        _dataFile = newDataFile

        ' This is raised even when nothing was recorded. When a file was recorded, listeners
        ' receive the event twice.
        RaiseEvent LastFileListChanged()
    End Sub

    ''' <summary>
    ''' When the current datafile is saved, make sure it is on the list
    ''' </summary>
    Private Sub DataFileDirtyStatusChanged() Handles _dataFile.DirtyStatusChanged
        ' This fires on changes to either dirty or clean. RecordRecentFile ignores the dirty case,
        ' so in effect a file is recorded after it is saved.
        RecordRecentFile(_dataFile)
    End Sub

End Class
End Namespace
