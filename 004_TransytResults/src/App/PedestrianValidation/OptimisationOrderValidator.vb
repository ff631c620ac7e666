' Checks the advanced optimisation order, a list of controller stream IDs where a leading "-"
' marks a stream grouped with the next unprefixed entry, its group parent. An empty list adds only
' an information note. The main loop reports an overlong list, grouped entries with no parent
' after them and unknown IDs. The group cycle-time check then walks the same list.
Imports Framework.DataModel.Types
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData

Namespace App.PedestrianValidation
Friend Class OptimisationOrderValidator

    Public Shared Sub ValidateOptimisationOrder(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As DataFileTransyt)

        Dim orderCsv As MetaCSV = dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder
        ' An empty list is only informational, and the checks below still run over it without
        ' finding anything.
        If orderCsv.ValueCsv.Count = 0 Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Information, String.Format(Localisation.Translator.Translate("Optimisation Order"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Because the optimisation list is blank, no optimisation will occur."), New Object(-1) {}), "", orderCsv.Parent)
        End If

        Dim nList As IList(Of String) = orderCsv.ValueCsv
        ' At most 200 entries are allowed; an overlong list is reported, but every entry is still
        ' scanned.
        If nList.Count > 200 Then
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Order"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Too many Controller Streams in optimisation order, (Max: {0} Currently: {1})"), 200, nList.Count), "", orderCsv.Parent)
        End If
        Dim position As Integer = -1
        For Each current As String In nList
            position += 1
            ' The flag stays True only if this entry and every entry after it are prefixed. That
            ' means a grouped entry with no parent after it. The scan starts from this entry's own
            ' position, so a repeated ID is checked where it appears.
            Dim flag As Boolean = True
            ' For "A,-B,-C", the scans from B and from C see only prefixed entries, so each gets
            ' an error. For "-B,A", the scan from B stops at A.
            For i As Integer = position To nList.Count - 1
                If Not nList(i).StartsWith("-") Then
                    flag = False
                    Exit For
                End If
            Next
            If flag Then
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Order"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Controller Stream {0} is indicated to belong to an offset group but no group parent Controller Stream is specified."), current), "", orderCsv.Parent)
            End If
            ' Only one leading "-" is stripped before the lookup. An entry that is just "-"
            ' becomes empty and skips the existence check.
            If current.StartsWith("-") Then
                current = current.Substring(1)
            End If
            If current <> "" AndAlso dataFile.TransytData.Network.GetControllerStream(current) Is Nothing Then
                issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Order"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Controller Stream {0} does not exist."), current), "", orderCsv.Parent)
            End If
        Next
        CheckGroupCycleTimes(issues, dataFile, nList)
    End Sub

    ''' <summary>
    ''' Collects prefixed IDs into a pending group. At each unprefixed entry, it compares that
    ''' parent's cycle time with every pending member and then starts a new group. Any ID that does
    ''' not resolve to a stream ends the whole check at once, leaving later groups unchecked;
    ''' unknown IDs are reported by the main loop instead.
    ''' </summary>
    Private Shared Sub CheckGroupCycleTimes(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As DataFileTransyt, ByVal orderList As IList(Of String))
        Dim orderCsv As MetaCSV = dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder
        Dim stream As TRANSYTDataModel.TRANSYTData.ControllerStream = Nothing
        Dim groupList As New List(Of String)
        For Each orderEntry As String In orderList
            ' Replace removes every "-", not only a leading one, unlike the Substring in the main
            ' loop.
            Dim streamId As String = orderEntry.Replace("-", "")
            If orderEntry.StartsWith("-") Then
                groupList.Add(streamId)
            Else
                stream = dataFile.TransytData.Network.GetControllerStream(streamId)
                If stream Is Nothing Then
                    Exit Sub
                End If
                Dim value As Integer = stream.CycleTime.Value
                Dim flag As Boolean = True
                For Each current As String In groupList
                    stream = dataFile.TransytData.Network.GetControllerStream(current)
                    If stream Is Nothing Then
                        Exit Sub
                    End If
                    If value <> stream.CycleTime.Value Then
                        flag = False
                    End If
                Next
                ' Example: for "-B,-C,A" with cycle times B 90, C 90 and A 60, the check fails.
                ' The parent is appended, so the message lists "B,C,A". Members left at the end of
                ' the list with no parent are never compared.
                If Not flag Then
                    groupList.Add(streamId)
                    issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Optimisation Order"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Grouped Controller Streams {0} must have same cycle time."), String.Join(",", groupList)), "", orderCsv.Parent)
                End If
                ' The group is cleared whether or not it matched, so each parent is compared only
                ' with the members directly before it.
                groupList.Clear()
            End If
        Next
    End Sub

End Class
End Namespace
