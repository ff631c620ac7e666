Imports Framework.DataFileNS

Namespace App.FileManagement
''' <summary>
''' The data files open in the program, in the order they were opened, the one of them that is
''' current, the recently used files and the folder files were last opened from.
''' </summary>
Public Class OpenFileManager

    ''' <summary>
    ''' With forceChange the default window layout is not applied (the file was open before); with
    ''' noDefaultWindow no window is opened for the new file.
    ''' </summary>
    Public Event CurrentFileChanged(ByVal previousFile As DataFile, ByVal newFile As DataFile, ByVal noDefaultWindow As Boolean, ByVal forceChange As Boolean)
    Public Event FileAdded(ByVal dataFile As DataFile)
    Public Event FileRemoved(ByVal dataFile As DataFile)

    Private Const MaxOpenFiles As Integer = 10

    Private ReadOnly _openFiles As New List(Of DataFile)
    Private _currentFile As DataFile = Nothing
    Private _lastFiles As RecentFilesTracker

    ''' <summary>
    ''' Reads the recent files from AppHost.SettingsFramework, which must be set.
    ''' </summary>
    Public Sub New()
        _lastFiles = New RecentFilesTracker(Me)
    End Sub

    Public ReadOnly Property CurrentFile() As DataFile
        Get
            Return _currentFile
        End Get
    End Property

    Public ReadOnly Property CurrentOpenFiles() As ObjectModel.ReadOnlyCollection(Of DataFile)
        Get
            Return _openFiles.AsReadOnly()
        End Get
    End Property

    Public ReadOnly Property LastFiles() As RecentFilesTracker
        Get
            Return _lastFiles
        End Get
    End Property

    Public Property LastFileFolder As String = ""

    Public ReadOnly Property MaxNumberOfFilesReached() As Boolean
        Get
            Return _openFiles.Count >= MaxOpenFiles
        End Get
    End Property

    ''' <summary>
    ''' Adds the file to the open files. FileAdded is raised unless silent.
    ''' </summary>
    Public Sub ProcessNewFile(ByVal dataFile As DataFile, ByVal silent As Boolean)
        _openFiles.Add(dataFile)
        If Not silent Then RaiseEvent FileAdded(dataFile)
    End Sub

    ''' <summary>
    ''' Makes the file current. Choosing the file that is already current does nothing unless
    ''' forceChange is set.
    ''' </summary>
    Public Sub SetCurrentFile(ByVal dataFile As DataFile, ByVal forceChange As Boolean, ByVal noDefaultWindow As Boolean)
        If dataFile Is _currentFile AndAlso Not forceChange Then Return

        Dim previousFile As DataFile = _currentFile
        _currentFile = dataFile
        RaiseEvent CurrentFileChanged(previousFile, dataFile, noDefaultWindow, forceChange)
    End Sub

    ''' <summary>
    ''' Takes the file out of the open files. When it was current, no file is current afterwards.
    ''' </summary>
    Public Sub RemoveFile(ByVal dataFile As DataFile)
        If Not _openFiles.Remove(dataFile) Then Return
        RaiseEvent FileRemoved(dataFile)

        If dataFile Is _currentFile Then SetCurrentFile(Nothing, True, True)
    End Sub

    ''' <summary>
    ''' The file name itself when neither an open file nor a file on disk has it; otherwise the
    ''' first free name of the form "name (1).ext", "name (2).ext", ...
    ''' </summary>
    Public Function GetAFileName(ByVal fileName As String) As String
        Dim folder As String = IO.Path.GetDirectoryName(fileName)
        Dim nameOnly As String = IO.Path.GetFileNameWithoutExtension(fileName)
        Dim extension As String = IO.Path.GetExtension(fileName)

        Dim candidate As String = fileName
        Dim number As Integer = 1
        Do While IsFileNameInUse(candidate)
            candidate = IO.Path.Combine(folder, String.Format("{0} ({1}){2}", nameOnly, number, extension))
            number += 1
        Loop
        Return candidate
    End Function

    Private Function IsFileNameInUse(ByVal fileName As String) As Boolean
        If IO.File.Exists(fileName) Then Return True
        For Each openFile As DataFile In _openFiles
            If String.Equals(openFile.FileName.FileName, fileName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Public Sub Dispose()
        _lastFiles.Dispose()
        _openFiles.Clear()
        _currentFile = Nothing
    End Sub

End Class
End Namespace
