' Reports an Error for each input number of each traffic stream, or of its sections, that lies
' outside its schema range, with the stream named by ValidatorChecks.ItemName.
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks each traffic stream's values against the schema ranges.
''' </summary>
Public Class TrafficStreamValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each stream As TrafficStream In dataFile.TransytData.Network.GetAllTrafficStreams()
            ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, stream, Translator.Translate("Traffic Stream Data"))
        Next
    End Sub

End Class
End Namespace
