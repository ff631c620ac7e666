Imports Core
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks lanes: a link whose saturation flow is restricted and calculated with RR67 needs its
''' lanes, and each lane's values must be within the schema ranges.
''' </summary>
Public Class LaneValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each link As Link In dataFile.TransytData.Network.Links.Links
            If link.HasRestrictedFlow.Value AndAlso link.UseRR67.Value AndAlso link.Lanes.Lanes.Count = 0 Then
                errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Lanes"),
                                String.Format(Translator.Translate("Link {0} uses RR67 for its restricted flow but has no lanes."), link.UniqueID.Value),
                                "", link)
            End If
            For Each lane As IModelObject In link.Lanes.Lanes
                ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, lane, Translator.Translate("Lanes"))
            Next
        Next

        For Each stream As TrafficStream In dataFile.TransytData.Network.GetAllTrafficStreams()
            For Each lane As IModelObject In stream.Lanes.Lanes
                ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, lane, Translator.Translate("Lanes"))
            Next
        Next
    End Sub

End Class
End Namespace
