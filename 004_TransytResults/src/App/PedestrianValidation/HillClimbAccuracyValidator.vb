' Checks the two advanced optimisation lists, hill climb increments and out-profile accuracy, and
' then tidies the accuracy list in place. Each list may hold at most 15 items, and the two must be
' the same length; each breach adds an error. After the checks, every "0" accuracy entry is
' replaced by the schema default and the list is written back.
Imports TRANSYT.DataFileNS

Namespace App.PedestrianValidation
Friend Class HillClimbAccuracyValidator

    Public Shared Sub ValidateHillClimbAccuracy(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As DataFileTransyt)

        Dim incrementsCsv As Framework.DataModel.Types.MetaCSV = dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.HillClimbIncrements
        Dim nList As IList(Of String) = incrementsCsv.ValueCsv
        If nList.Count > 15 Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Options"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Too many hill climb increments, (Max: {0}; Currently: {1})"), 15, nList.Count), "", incrementsCsv.Parent)
        End If

        Dim accuracyCsv As Framework.DataModel.Types.MetaCSV = dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy
        Dim nList2 As IList(Of String) = accuracyCsv.ValueCsv
        If nList2.Count > 15 Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Options"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Too many out profile accuracy items, (Max: {0}; Currently: {1})"), 15, nList2.Count), "", accuracyCsv.Parent)
        End If

        ' This runs even when a list is already over the limit, so one bad file can get several
        ' errors. For example, 16 increments and 3 accuracy items give the increments over-limit
        ' error and the mismatch error.
        If nList2.Count <> nList.Count Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Options"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Number of Hill Climb Increments does not match the number of items for the Out Profile Accuracy, (Increment items: {0}; accuracy items: {1})"), nList.Count, nList2.Count), "", accuracyCsv.Parent)
        End If

        ' The rewrite comes after the checks, so the counts above are of the list as entered. For
        ' example, "5,0,2" keeps its three items, with the middle one becoming the default; only
        ' an exact "0" is replaced.
        Dim accuracyList As New List(Of String)
        For Each current As String In nList2
            If current = "0" Then
                current = accuracyCsv.Schema.[Default]
            End If
            accuracyList.Add(current)
        Next
        accuracyCsv.ValueCsv = accuracyList
    End Sub

End Class
End Namespace
