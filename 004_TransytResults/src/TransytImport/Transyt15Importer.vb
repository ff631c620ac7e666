' Loads a file through TableImport.ImportFile, passing a new Transyt15ImportOptions as its rule
' set along with the silent flag.
Namespace TransytImport
    Friend Class Transyt15Importer
        Inherits ModelImporterBase

        Public Overrides Function LoadDataFile(fileName As String, silent As Boolean) As Framework.DataFileNS.DataFile
            Return TRANSYT.ImportExport.TableImport.ImportFile(fileName, New Transyt15ImportOptions, silent)
        End Function

    End Class
End Namespace
