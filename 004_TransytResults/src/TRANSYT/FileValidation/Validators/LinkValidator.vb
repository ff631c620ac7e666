Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks each link: its values against the schema ranges, then the limits of the traffic model
''' the link is modelled with (CTM or CPDM).
''' </summary>
Public Class LinkValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each link As Link In dataFile.TransytData.Network.Links.Links
            ValidatorChecks.ReportValuesOutOfRange(errors, dataFile, link, Translator.Translate("Link Data"))

            Select Case link.Modelling.TrafficModelActive.Value
                Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM
                    ValidatorModelCTM.ValidateLink(errors, dataFile, link)
                Case MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CPDM
                    App.PedestrianValidation.LinkLengthValidator.ValidateLinkLength(errors, dataFile, link)
            End Select
        Next
    End Sub

End Class
End Namespace
