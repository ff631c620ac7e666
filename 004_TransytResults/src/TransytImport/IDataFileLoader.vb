' Loads a data file from a path, optionally validating it.
Namespace TransytImport
    Public Interface IDataFileLoader
        Function LoadDataFile(ByVal filePath As String, ByVal validate As Boolean) As Framework.DataFileNS.DataFile
    End Interface
End Namespace
