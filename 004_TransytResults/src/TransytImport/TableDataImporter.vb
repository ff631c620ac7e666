' Implements the base importer's file loading by passing the path and updates flag to
' TableImport.ImportFile with a fresh Transyt13FileFormat.
Imports Framework.DataFileNS
Imports TRANSYT.ImportExport

Namespace TransytImport
Friend Class TableDataImporter
    Inherits ModelImporterBase

    Public Overrides Function LoadDataFile(filePath As String, updatesEnabled As Boolean) _
        As DataFile
        Return TableImport.ImportFile(filePath, New Transyt13FileFormat(), updatesEnabled)
    End Function
End Class
End Namespace
