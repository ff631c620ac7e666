' Checks the traffic-node references of links, then passes on to validateArms and to
' validatePedestrianCrossing for each crossing. It first collects the distinct exit IDs from every
' location of every OD matrix. A link whose ID appears in that list is exempt from the missing
' traffic node notice. The same list is passed to validateArms.
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports ValidationResults

Namespace TRANSYT.FileValidation.Validators
Partial Public Class ValidatorTrafficNodes

    Public Shared Sub Validate(errors As ValidationIssueCollector, dataFile As DataFileTransyt)

        ' Holds each exit ID once. Contains is a linear search.
        Dim downstreamExits As New List(Of String)

        For Each matrix In dataFile.TransytData.Network.ODMatrices.ODMatrixs
            For Each location In matrix.Locations.Locations
                ' Entries come from the location's comma-separated exits and are later matched
                ' against link UniqueIDs.
                For Each [exit] In location.Exits.ValueCsv
                    If Not downstreamExits.Contains([exit]) Then
                        downstreamExits.Add([exit])
                    End If
                Next
            Next
        Next

        For Each link In dataFile.TransytData.Network.Links.Links
            validateLink(errors, dataFile, link, downstreamExits)

        Next

        validateArms(errors, dataFile, downstreamExits)

        For Each pedCrossing In dataFile.TransytData.Network.PedestrianCrossings.PedestrianCrossings
            validatePedestrianCrossing(errors, dataFile, pedCrossing)
        Next

    End Sub

    Private Shared Sub validateLink(errors As ValidationIssueCollector, dataFile As DataFileTransyt, link As TRANSYTData.Link, downstreamExits As List(Of String))

        ' Minor shared links are skipped entirely.
        If Not link.IsMinorShared.Value Then
            If link.TrafficNode.Value = "" Then
                Dim linkDownstreamExits As Boolean = downstreamExits.Contains(link.UniqueID.Value)
                ' A link with no traffic node gets an Information notice only if it has downstream
                ' objects and is not an OD exit. A link with nothing downstream, or one that is an
                ' exit, is accepted silently.
                If link.DownstreamObj.Count > 0 And Not linkDownstreamExits Then
                    errors.AddIssue(dataFile, ViewMode.Information,
                                   String.Format(Translator.Translate("Link Data")),
                                   String.Format(Translator.Translate("Link {0} does not specify a traffic node."),
                                       link.UniqueID.Value),
                                   "", link)
                    Exit Sub
                End If
            Else
                ' A traffic node ID that is set but does not resolve to a node is a Warning, which
                ' is stronger than the notice for a blank ID.
                If link.DownstreamTrafficNodeObj Is Nothing Then
                    errors.AddIssue(dataFile, ViewMode.Warning,
                              String.Format(Translator.Translate("Link Data")),
                              String.Format(Translator.Translate("Link {0}: Traffic Node ID {1} is missing."), link.UniqueID.Value, link.TrafficNode.Value),
                          "", link)
                End If
            End If
        End If

    End Sub

End Class
End Namespace
