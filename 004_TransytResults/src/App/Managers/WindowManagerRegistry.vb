' Keeps one window manager per open data file, keyed by the file, and keeps that map in step with
' the open-file manager given to the constructor. Managers are created on demand by
' GetWindowManager, or when the file manager reports a file added or removed. Files that are no
' longer open have all their windows closed and their manager dropped.
Imports Framework.DataFileNS
Namespace App.Managers
Friend Class WindowManagerRegistry


    Dim windowManagers As New Dictionary(Of DataFile, FrameworkGui.DataFileNS.WindowManager)

    Public Function GetWindowManager(dataFile As DataFile) As FrameworkGui.DataFileNS.WindowManager
        If Not windowManagers.ContainsKey(dataFile) Then
            windowManagers.Add(dataFile, New FrameworkGui.DataFileNS.WindowManager(dataFile))
        End If
        Return windowManagers.Item(dataFile)
    End Function
    Private WithEvents _fileManager As App.FileManagement.OpenFileManager

    Public Sub New(fileManagerIn As App.FileManagement.OpenFileManager)
        _fileManager = fileManagerIn
    End Sub

    Public Sub Dispose()
        ' Setting the WithEvents field to Nothing detaches the FileAdded and FileRemoved handlers.
        _fileManager = Nothing
    End Sub


    ''' <summary>
    ''' Runs for both events and ignores its argument: it checks the whole map against
    ''' CurrentOpenFiles, so either event gives the same result.
    ''' </summary>
    Private Sub DataFileAdded(dataFile As DataFile) Handles _fileManager.FileAdded, _fileManager.FileRemoved
        For Each child As DataFile In _fileManager.CurrentOpenFiles
            If Not windowManagers.ContainsKey(child) Then windowManagers.Add(child, New FrameworkGui.DataFileNS.WindowManager(child))
        Next




        ' Loops over a copy of the keys because removing entries while enumerating the live Keys
        ' collection would throw.
        For Each dataFileWindowManagers As DataFile In New List(Of DataFile)(windowManagers.Keys)
            If Not _fileManager.CurrentOpenFiles.Contains(dataFileWindowManagers) Then
                windowManagers.Item(dataFileWindowManagers).CloseAllWindows()
                windowManagers.Remove(dataFileWindowManagers)
            End If
        Next

    End Sub

End Class
End Namespace
