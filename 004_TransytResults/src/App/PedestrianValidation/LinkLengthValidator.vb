' Flags a link whose length in metres lies outside 0 to 30 inclusive, adding an Error2 issue
' against that link.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS

Namespace App.PedestrianValidation

Friend Class LinkLengthValidator

    Public Shared Sub ValidateLinkLength(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt, ByVal link As Link)

        Dim lengthInMetres As Double = link.Length.Value.metre
        ' Exactly 0 m passes; {1} in the message is the literal lower bound 0.
        If lengthInMetres < 0 Then

            dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Data")), String.Format(Localisation.Translator.Translate("Link {0} CPDM Model requires all links to be greater than or equal to {1}m long. (Use CTM or PDM)"), link.UniqueID.Value, 0), "", link)

        End If


        ' The two bounds cannot both fail, so a link gets at most one length issue; 30.5 m fails
        ' here, 30 m passes.
        If lengthInMetres > 30 Then

            dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Data")), String.Format(Localisation.Translator.Translate("Link {0} CPDM Model requires all links to be less than or equal to {1}m long."), link.UniqueID.Value, 30), "", link)

        End If

    End Sub
End Class
End Namespace
