' Operations a batch file updater needs for one file format: listing file names, testing and
' opening a file, validating it, reading its lines, saving it and checking validator issues.
Namespace FileUpdateBatch

    Friend Interface IFileHandler

        Function GetFileNames() As Generic.List(Of String)

        ''' <summary>
        ''' CanOpen and OpenFile both take a FileInfo; SaveFile2 writes a DataFile back to a
        ''' FileInfo.
        ''' </summary>
        Overloads Function CanOpen(ByVal fileDetails As System.IO.FileInfo) As Boolean
        Overloads Function OpenFile(ByVal fileDetails As System.IO.FileInfo) As Framework.DataFileNS.DataFile

        Sub SaveFile2(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal fileDetails As System.IO.FileInfo)
        Function GetLines(ByVal dataFile As Framework.DataFileNS.DataFile) As Generic.List(Of String)
        Function IsValid(ByVal dataFile As Framework.DataFileNS.DataFile) As Boolean
        Function GetFormat() As String
        Function GetExtension(ByVal WhichColumnForDefaultCheck As String) As String
        ''' <summary>
        ''' ComputeScore takes a value string with a default interval count, interval duration and
        ''' description, and returns a Double.
        ''' </summary>
        Function ComputeScore(value As String, defaultNoOfIntervals As Double, defaultIntervalDuration As Double, description As String) As Double
        Function CheckIssue(fileValidatorIssue As Framework.FileValidation.FileValidatorIssue) As Boolean

    End Interface
End Namespace
