Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks each OD matrix: its values against the schema ranges, and that each entry and exit of
''' its locations names a link, traffic stream or crossing side end of the network.
''' </summary>
Public Class ODMatrixValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        Dim network As TRANSYTDataModel.TRANSYTData.Network = dataFile.TransytData.Network
        For Each matrix As ODMatrix In network.ODMatrices.ODMatrixs
            ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, matrix, Translator.Translate("OD Matrix"))

            For Each location As ODMatrixLocationsLocation In matrix.Locations.Locations
                Dim ends As New List(Of String)(location.Entries.ValueCsv)
                ends.AddRange(location.Exits.ValueCsv)
                For Each endId As String In ends
                    If Not Global.TRANSYT.CycleTiming.OdMatrixReferenceCleaner.IsKnownReference(dataFile, endId) Then
                        errors.AddIssue(dataFile, ViewMode.Warning, Translator.Translate("OD Matrix"),
                                        String.Format(Translator.Translate("OD Matrix {0}, location {1}: entry or exit {2} is not a link, traffic stream or crossing side of the network."),
                                                      ValidatorChecks.ItemName(matrix), ValidatorChecks.ItemName(location), endId),
                                        "", location)
                    End If
                Next
            Next
        Next
    End Sub

End Class
End Namespace
