Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS

Namespace App.PedestrianValidation

Friend Class MajorMinorLinkValidator

    Public Shared Sub ValidateMajorMinorLinks(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt)

        For Each link As Link In dataFileTransyt.TransytData.Network.Links.Links
            Call DoRuleRR20(dataIssues, dataFileTransyt, link)
        Next

    End Sub


    Private Shared Sub DoRuleRR20(ByVal dataIssues As ValidationResults.ValidationIssueCollector, ByVal dataFileTransyt As DataFileTransyt, ByVal link As Link)

        ' A shared minor link must resolve to its major link. The message shows the stored
        ' MajorLink text that failed to resolve.
        If link.IsMinorShared.Value = True AndAlso link.MajorLinkObj Is Nothing Then 'If this is shared and the major link selected is null
            dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Data")), String.Format(Localisation.Translator.Translate("Link {0}: this link's major link ({1}) is missing."), link.UniqueID.Value, link.MajorLink.Value), "", link)

        End If

        ' This can only fire when the first check did not, because that one needs MajorLinkObj to
        ' be Nothing. A link whose major link has its own major link is reported, so major links
        ' never chain.
        If link.MajorLinkObj IsNot Nothing Then ' if the Major link object exists
            If link.MajorLinkObj.MajorLinkObj IsNot Nothing Then 'if the major link has a value set for its major link, thus its a shared link AND major
                dataIssues.AddIssue(dataFileTransyt, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Link Data")), String.Format(Localisation.Translator.Translate("Link {0} Major Link {1} is a minor link, a link cannot be Major and Minor."), link.UniqueID.Value, link.MajorLink.Value), "", link) 'Major link has a major link
            End If
        End If
    End Sub

End Class

End Namespace
