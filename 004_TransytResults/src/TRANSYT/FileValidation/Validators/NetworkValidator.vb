Imports Localisation
Imports TRANSYT.DataFileNS
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks the network-wide options: their values against the schema ranges, and the Triangular
''' PDM option against the user preference.
''' </summary>
Public Class NetworkValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, dataFile.TransytData.Network.NetworkOptions, Translator.Translate("Network Options"))
        App.PedestrianValidation.PdmOptionChecks.ValidatePdmOptions(errors, dataFile)
    End Sub

End Class
End Namespace
