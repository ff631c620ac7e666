' Records the files a report writes and hands out names that do not clash with names already
' recorded. UniqueFileName only checks the list; the caller must pass the name it uses to
' RegisterFile for later calls to see it.
Namespace ReportOutput
Public Class ReportFileTracker

#Region "Fields and properties"
    Private ReadOnly _filePath As String
    Private ReadOnly _fileRootName As String

    Private _files As List(Of String) = New List(Of String)()

    Public ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property
    Public ReadOnly Property FileRootName() As String
        Get
            Return _fileRootName
        End Get
    End Property
    ''' <summary>
    ''' Returns the tracker's own list rather than a copy, so callers see its records and can change
    ''' them.
    ''' </summary>
    Public ReadOnly Property GetFilesUsedInReport() As List(Of String)
        Get
            Return _files
        End Get
    End Property
#End Region

#Region "Writing file stuff"
    Public Sub New(ByVal filePathIn As String, ByVal fileRootNameIn As String)
        _filePath = filePathIn
        _fileRootName = fileRootNameIn
    End Sub

    Public Sub RegisterFile(ByVal FileName As String)
        _files.Add(FileName)
    End Sub
    Public Function UniqueFileName(ByVal FileName As String) As String
        ' List Contains compares case-sensitively, so names that differ only in letter case count
        ' as different.
        If FileName.Length >= 240 OrElse _files.Contains(FileName) Then
            Dim OtherFilePath As New App.Utilities.DocumentFile
            OtherFilePath.FileName = FileName
            Dim OtherFilePathNoFileName As String = OtherFilePath.FileName.Substring(0, OtherFilePath.FileName.Length - OtherFilePath.FileNameNoPath.Length)

            Dim retryCount As Integer = 1
            Do
                ' Keeps the folder and extension but replaces the name with a counter. If the name
                ' built from 1 is already recorded, the next try uses 2, and so on until a name is
                ' not in the list.
                OtherFilePath.FileName = OtherFilePathNoFileName & retryCount & OtherFilePath.FileNameExtension
                retryCount += 1
            Loop While _files.Contains(OtherFilePath.FileName)

            Return OtherFilePath.FileName
        Else
            Return FileName
        End If
    End Function
#End Region

End Class
End Namespace
