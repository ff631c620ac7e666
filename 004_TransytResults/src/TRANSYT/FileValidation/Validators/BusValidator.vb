' Reports a Warning for each bus source of a link whose upstream link carries no buses. Each
' link's sources are walked in turn, and sources of any other traffic type are skipped. A source
' whose upstream is not a link, such as a traffic stream or nothing at all, is not reported.
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
''' <summary>
''' Checks bus routes: a bus source of a link must come from a link that carries buses.
''' </summary>
Public Class BusValidator

    Public Shared Sub Validate(ByVal errors As ValidationIssueCollector, ByVal dataFile As DataFileTransyt)
        For Each link As Link In dataFile.TransytData.Network.Links.Links
            For Each source As LinkSourcesSource In link.Sources.Sources
                If source.SourceTrafficType.Value <> MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses Then Continue For

                Dim upstreamLink As Link = TryCast(source.UpstreamObj, Link)
                ' TryCast gives Nothing when the upstream is missing or is not a link, so only a
                ' resolved link is judged.
                If upstreamLink IsNot Nothing AndAlso Not upstreamLink.IsBusLink Then
                    errors.AddIssue(dataFile, ViewMode.Warning, Translator.Translate("Buses"),
                                    String.Format(Translator.Translate("Link {0} has a bus source from link {1}, which carries no buses."), link.UniqueID.Value, upstreamLink.UniqueID.Value),
                                    "", source)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
