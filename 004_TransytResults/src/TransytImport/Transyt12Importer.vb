' Loads a file through TableImport.ImportFile, using a new TransytFileConverter and passing the
' silent flag through.
Namespace TransytImport
    Friend Class Transyt12Importer
        Inherits ModelImporterBase

        Public Overrides Function LoadDataFile(fileName As String, silent As Boolean) As Framework.DataFileNS.DataFile
            Return TRANSYT.ImportExport.TableImport.ImportFile(fileName, New TransytFileConverter, silent)
        End Function
    End Class
End Namespace
