' Generates candidate stage sequences for one controller and writes them into its TRANSYT data.
' WriteStageSequences builds a SignalControllerModel and collects the phase IDs, each library
' stage's phases and the banned stage-change matrix. EnumerateSequences and its recursive
' permuteStages use these to list cyclic orders of library stages that together cover every phase.
' The results are sorted shortest first, rotated to a canonical start, deduplicated and capped at
' ten. They replace the stored sequences, and each is then applied, timed and saved through the
' model.
Imports Framework.DataFileNS
Imports SignalModel
Imports Utilities
Imports App.SignalDefaults

Namespace App.SignalStages
Friend Class StageSequenceWriter
    ''' <summary>
    ''' Existing stage sequences in the stream are replaced. The ArgumentException that
    ''' EnumerateSequences raises for a phase in no library stage propagates before anything is
    ''' cleared.
    ''' </summary>
    Public Shared Sub WriteStageSequences(dataFile As DataFile, controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream)
        Dim staticNetwork As New SignalControllerModel(dataFile, controllerStream)
        staticNetwork.ApplyFirstStageSequence()
        Dim allPhases As New List(Of String)
        For Each phase In staticNetwork.Phases.Values
            allPhases.Add(phase.Id)
        Next
        Dim libraryStages As New Dictionary(Of String, List(Of String))
        For Each libraryStage In staticNetwork.LibraryStages.Values
            libraryStages.Add(libraryStage.Id, New List(Of String)(libraryStage.PhaseIds))
        Next
        'need to determine if a certain stage change is banned
        Dim bannedStageChanges As New Dictionary(Of String, Dictionary(Of String, Boolean))
        ' Flattens the model's banned-change lookup into maps keyed by library stage ID, so
        ' permuteStages can test a change with strings alone.
        For Each fromLibraryStage In staticNetwork.LibraryStages.Values
            Dim subMap As New Dictionary(Of String, Boolean)
            For Each toLibraryStage In staticNetwork.LibraryStages.Values
                subMap.Add(toLibraryStage.Id, staticNetwork.BannedStageChanges(fromLibraryStage)(toLibraryStage))
            Next
            bannedStageChanges.Add(fromLibraryStage.Id, subMap)
        Next

        Dim allPhasesInAllLibraryStages As List(Of List(Of String)) = EnumerateSequences(libraryStages, allPhases, bannedStageChanges)
        ' Shorter sequences sort first, so the ten kept favour those with the fewest stages.
        allPhasesInAllLibraryStages.Sort(New PhaseListComparer)
        ' If no valid sequence exists, a single empty sequence is still written.
        If allPhasesInAllLibraryStages.Count = 0 Then
            allPhasesInAllLibraryStages.Add(New List(Of String))
        End If
        Dim validLibraryStageIntersections As New Dictionary(Of String, List(Of String))
        For Each libraryStageGroup In allPhasesInAllLibraryStages
            ' Rotations of one cyclic sequence share a key after RotateToCanonical. For example,
            ' 2,3,1 and 3,1,2 both become 1,2,3 with key "1,2,3,", and only the first is kept.
            libraryStageGroup = RotateToCanonical(libraryStageGroup)
            Dim key As String = JoinPhaseIds(libraryStageGroup)
            If Not validLibraryStageIntersections.ContainsKey(key) Then
                validLibraryStageIntersections.Add(key, libraryStageGroup)
            End If
            If validLibraryStageIntersections.Count >= 10 Then
                Exit For
            End If
        Next

        'Now add to the data

        Dim controllerData As TransytResults.StageSequenceSet = controllerStream.StageSequences
        controllerData.StageSequences.Clear()

        For Each libraryStageIntersection As List(Of String) In validLibraryStageIntersections.Values
            With DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.StageSequence)(dataFile, controllerData, True, False)
                .StageIDs.ValueCsv = libraryStageIntersection
            End With
        Next

        ' Each stored sequence is applied to the same model, timed through StageTimingTools, and
        ' saved back.
        For Each libraryStageIntersection In controllerStream.StageSequences.StageSequences
            staticNetwork.ApplyStageSequence(libraryStageIntersection)
            StageTimingTools.ApplyStageTimings(staticNetwork, True, 0)
            staticNetwork.SaveToModel()
        Next
    End Sub

#Region "Get all permutations of all phases and their corresponding library stage sequences"

    ''' <summary>
    ''' Throws ArgumentException when a phase belongs to no library stage, since no sequence could
    ''' cover it. Otherwise it returns everything permuteStages finds, repeats included.
    ''' </summary>
    Public Shared Function EnumerateSequences(libraryStages As Dictionary(Of String, List(Of String)), allPhases As List(Of String), bannedStageChanges As Dictionary(Of String, Dictionary(Of String, Boolean))) As List(Of List(Of String))
        For Each phase In allPhases
            Dim valid As Boolean = False
            For Each stage In libraryStages.Values
                If stage.Contains(phase) Then
                    valid = True
                    Exit For
                End If
            Next
            If Not valid Then Throw New ArgumentException(String.Format(Localisation.Translator.Translate("Phase {0} does not occur in any Stages !"), phase))
        Next
        Dim allResultantStages As New List(Of List(Of String))
        permuteStages(libraryStages, allPhases, New List(Of String), "", bannedStageChanges, allResultantStages)
        Return allResultantStages
    End Function

    ''' <summary>
    ''' A depth-first search. For each uncovered phase and each unused library stage containing it,
    ''' if the change from lastAddedStage is not banned, the stage is added, its phases leave the
    ''' remaining set, and the search recurses on copies so branches share no state. A stage is used
    ''' at most once per sequence because it leaves the cloned dictionary. The same sequence can be
    ''' reached through different phase orders.
    ''' </summary>
    Private Shared Sub permuteStages(allStages As Dictionary(Of String, List(Of String)), remainingPhases As List(Of String), currentSolution As List(Of String), lastAddedStage As String, bannedStageChanges As Dictionary(Of String, Dictionary(Of String, Boolean)), ByRef fullSolutionSet As List(Of List(Of String)))
    'permutes the stages which could possible control all the Phases
        For Each phase As String In remainingPhases
            For Each kvp As KeyValuePair(Of String, List(Of String)) In allStages
                If kvp.Value.Contains(phase) Then
                    If lastAddedStage = "" OrElse Not bannedStageChanges(lastAddedStage)(kvp.Key) Then
                        Dim allStagesClone As List(Of String) = New List(Of String)(remainingPhases)
                        Dim dicAllStagesClone As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))(allStages)
                        Dim currentSolutionClone As New List(Of String)(currentSolution)
                        For Each s As String In kvp.Value
                            If allStagesClone.Contains(s) Then
                                allStagesClone.Remove(s)
                            End If
                        Next
                        dicAllStagesClone.Remove(kvp.Key)
                        currentSolutionClone.Add(kvp.Key)
                        ' Once every phase is covered, the sequence is treated as a cycle and
                        ' dropped if the change from its last stage back to its first is banned.
                        If allStagesClone.Count = 0 Then
                            Dim phaseMustBeControlledBy As String = currentSolutionClone(0)
                            If bannedStageChanges(kvp.Key)(phaseMustBeControlledBy) Then Continue For
                            fullSolutionSet.Add(currentSolutionClone)
                        Else
                            permuteStages(dicAllStagesClone, allStagesClone, currentSolutionClone, kvp.Key, bannedStageChanges, fullSolutionSet)
                        End If
                        'Avoid an OutOfMemoryException if this will just run forever trying to find the last valid stage, therefore we are just going to stop and run with the ones generated so far
                        If fullSolutionSet.Count > 50000 Then
                            ' Return leaves only this call, but every caller checks the same count
                            ' after its recursive call, so the whole search unwinds.
                            Return
                        End If
                    End If
                End If
            Next
        Next
    End Sub
#End Region


#Region "Helper Methods"
    ''' <summary>
    ''' Each ID is followed by a comma, so 2 and 5 give "2,5,".
    ''' </summary>
    Public Shared Function JoinPhaseIds(phases As List(Of String)) As String
        Dim result As String = ""
        For Each phase In phases
            result += phase
            result += ","
        Next
        Return result
    End Function

    Public Class PhaseListComparer
        Implements IComparer(Of List(Of String))

        ''' <summary>
        ''' Orders by length first, putting a two-stage sequence before any three-stage one, then by
        ''' the joined ID string.
        ''' </summary>
        Public Function Compare(x As List(Of String), y As List(Of String)) As Integer Implements IComparer(Of List(Of String)).Compare
            If x.Count <> y.Count Then Return x.Count - y.Count
            Return JoinPhaseIds(x).CompareTo(JoinPhaseIds(y))
        End Function
    End Class

    ''' <summary>
    ''' Rotates the list in place, without copying, so that for numeric IDs the numerically lowest
    ''' comes first. It uses three reversals: 3,1,2 with index 1 goes to 3,1,2, then 3,2,1, then
    ''' 1,2,3.
    ''' </summary>
    Public Shared Function RotateToCanonical(libraryStageGroup As List(Of String)) As List(Of String)
        If libraryStageGroup.Count = 0 Then Return libraryStageGroup
        Dim lowestStage As String = libraryStageGroup(0)
        Dim comparer = New NumericAwareComparer
        For Each libraryStage In libraryStageGroup
            If comparer.Compare(lowestStage, libraryStage) < 0 Then
                lowestStage = libraryStage
            End If
        Next
        Dim index As Int32 = libraryStageGroup.IndexOf(lowestStage)
        libraryStageGroup.Reverse(0, index)
        libraryStageGroup.Reverse(index, libraryStageGroup.Count - index)
        libraryStageGroup.Reverse()
        Return libraryStageGroup
    End Function
#End Region

    Public Class NumericAwareComparer
        Implements IComparer(Of String)

        ''' <summary>
        ''' Numeric pairs compare in descending order; for example, Compare("2", "10") returns 8.
        ''' Any other pair falls back to String.CompareTo.
        ''' </summary>
        Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
            If IsNumeric(x) And IsNumeric(y) Then
                Return CInt(y) - CInt(x)
            End If
            Return x.CompareTo(y)
        End Function
    End Class

End Class
End Namespace
