Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks each arm: its values against the schema ranges, and that it has a traffic stream.
''' </summary>
Public Class ArmValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each arm As Arm In dataFile.TransytData.Network.GetAllArms()
            ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, arm, Translator.Translate("Arm Data"))

            If arm.TrafficStreams.TrafficStreams.Count = 0 Then
                errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Arm Data"),
                                String.Format(Translator.Translate("Arm {0} has no traffic streams."), ValidatorChecks.ItemName(arm)),
                                "", arm)
            End If
        Next
    End Sub

End Class
End Namespace
