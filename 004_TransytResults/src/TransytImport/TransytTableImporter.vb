' Imports a TRANSYT table file, then points every stored network view along negative Z and
' multiplies its position by 10000 before returning the file.
Namespace TransytImport
Friend Class TransytTableImporter
    Inherits ModelImporterBase

    Public Overrides Function LoadDataFile(fileName As String, updatesEnabled As Boolean) As Framework.DataFileNS.DataFile
        Dim dataFile As Framework.DataFileNS.DataFile = TRANSYT.ImportExport.TableImport.ImportFile(fileName, New ImportOptions(), updatesEnabled)

        ' The DirectCast assumes the importer returns a DataFileTransyt, and any other type throws
        ' InvalidCastException.
        For Each view As TRANSYTDataModel.TRANSYTData.View In DirectCast(dataFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Netcon.Views.Views
            view.LookAt.Value = New Framework.GenericClasses.Geometry.Vector3D(0, 0, -1)
            view.Position.Value = view.Position.Value * 10000
        Next

        Return dataFile
    End Function
End Class
End Namespace
