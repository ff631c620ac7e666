' Rebuilds each controller stream's stage plan from imported timing data, taken either from a
' per-stream analysis set or from parallel per-stream dictionaries. Both public routines follow
' the same path. First they rebuild library and resultant stages with lengths, drag gates and end
' times. Next they split the cyclic sequence into base and extra stages, fold extra stages onto
' base stages through MapStageId, and drop them, keeping their end times as multiple-cycling stage
' ends. Then they recreate gaining and losing delays and stage-phase membership from each phase's
' green periods, and save, switch to stage-based manipulation and reload each stream.
Imports SignalModel
Imports App.Serialization

Namespace TransytImport
''' <summary>
''' Holds only shared members and keeps no state between calls; all working data lives in the
''' SignalControllerModel built for each stream.
''' </summary>
Friend Class SignalPlanBuilder

    ''' <summary>
    ''' Reads stages and phases from the analysis set at the data file's current set index, under
    ''' each stream's UniqueID. Every stream needs a key in analysisModels, and that set must exist,
    ''' or the lookups throw. useColourColumn picks whether a green period's gaining delay is parsed
    ''' from Colour or Signal; the losing delay is always parsed from Note.
    ''' </summary>
    Public Shared Sub ApplyAnalysisSetTimings(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal transytModel As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal analysisModels As IDictionary(Of String, AnalysisModel), ByVal useColourColumn As Boolean)
        For Each controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In transytModel.Network.ControllerStreams.ControllerStreams
            Dim uniqueID As String = controllerStream.UniqueID.Value
            Dim currentSetIndex As Integer = dataFile.AnalysisSetManager.CurrentDataSet.Index.Value
            Dim signalController As New SignalControllerModel(dataFile, controllerStream)
            signalController.ApplyFirstStageSequence()
            Dim guiStagesByAnalysisStage As New Dictionary(Of Stage, TransytSignals.Model.GuiResultantStage)
            Dim analysisStagesByGuiStage As New Dictionary(Of TransytSignals.Model.GuiResultantStage, Stage)
            ' The freshly loaded model is emptied of stages and delays, so the plan below is built
            ' only from the analysis set.
            signalController.ResultantStages.Clear()
            signalController.LibraryStages.Clear()
            signalController.Delays.Clear()
            ' Stage fields carry the timing data: Name is the stage id, Description is parsed as
            ' the stage length, Code as the drag-gate flag, and Units, read in the next loop, as a
            ' time. Each library stage starts with no phase ids; phases are added near the end.
            For Each analysisStage As Stage In analysisModels(uniqueID).AnalysisSets(currentSetIndex).Stages.Values
                Dim stageId As String = analysisStage.Name
                Dim stageLength As Integer = XmlHelpers.UtilXmlIO.ParseInteger(analysisStage.Description)
                Dim dragGate As Boolean = XmlHelpers.UtilXmlIO.ParseBoolean(analysisStage.Code)
                Dim libraryStage As New PlanLibraryStage(signalController, stageId, stageLength, New List(Of String), False)
                Dim newStage As New TransytSignals.Model.GuiResultantStage(signalController, libraryStage, 0, dragGate)
                guiStagesByAnalysisStage.Add(analysisStage, newStage)
                ' The reverse map lets the next loop get from a resultant stage back to the
                ' analysis Stage that holds its timing.
                analysisStagesByGuiStage.Add(newStage, analysisStage)
                signalController.LibraryStages.Add(libraryStage.Id, libraryStage)
                signalController.ResultantStages.Add(newStage)
            Next
            ' A stage's EndTime is the Units value of the stage that follows it, not its own. With
            ' stages A, B, C in sequence carrying Units 0, 30 and 55, A ends at 30 and B at 55.
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                Dim nextStage As TransytSignals.Model.GuiResultantStage = resultantStage.FindNextStage(signalController.ResultantStages)
                Dim nextAnalysisStage As Stage = analysisStagesByGuiStage(nextStage)
                Dim endTime As Integer = XmlHelpers.UtilXmlIO.ParseInteger(nextAnalysisStage.Units)
                resultantStage.EndTime = endTime
            Next
            Dim baseStageIds As New List(Of String)
            Dim extraStageIds As New List(Of String)
            Dim firstBaseStage As TransytSignals.Model.GuiResultantStage = Nothing
            Dim firstExtraStage As TransytSignals.Model.GuiResultantStage = Nothing
            ' Scans a copy for run boundaries, and because each match overwrites the last, each
            ' variable ends up holding the last boundary in list order. firstExtraStage is a
            ' non-base stage preceded by a base stage; firstBaseStage is a base stage preceded by
            ' a non-base one. With A, B base and C, D extra cycling A, B, C, D, firstBaseStage is
            ' A and firstExtraStage is C.
            For Each candidate As TransytSignals.Model.GuiResultantStage In New List(Of TransytSignals.Model.GuiResultantStage)(signalController.ResultantStages)
                Dim previousStage As TransytSignals.Model.GuiResultantStage = candidate.FindPreviousStage(signalController.ResultantStages)
                If (previousStage.IsBaseStage And Not candidate.IsBaseStage) Then
                    firstExtraStage = candidate
                End If
                If (Not previousStage.IsBaseStage And candidate.IsBaseStage) Then
                    firstBaseStage = candidate
                End If
            Next
            ' No boundary exists when every stage, or none, is a base stage; the walk then starts
            ' at the first stage and collects nothing if none is base, while firstExtraStage stays
            ' Nothing and extraStageIds stays empty.
            If ((firstBaseStage Is Nothing) AndAlso (signalController.ResultantStages.Count > 0)) Then
                firstBaseStage = signalController.ResultantStages(0)
            End If
            If (Not firstBaseStage Is Nothing) Then
                Dim currentStage As TransytSignals.Model.GuiResultantStage = firstBaseStage
                ' The lap ends only when FindNextStage returns to firstBaseStage, so baseStageIds
                ' holds base ids in sequence order from that stage; MapStageId relies on this
                ' order.
                Do
                    If currentStage.IsBaseStage Then
                        baseStageIds.Add(currentStage.LibraryStageID)
                    End If
                    currentStage = currentStage.FindNextStage(signalController.ResultantStages)
                    ' Stops after one full lap, so base stages of every run are collected.
                    If currentStage.Equals(firstBaseStage) Then
                        Exit Do
                    End If
                Loop
            End If
            If (Not firstExtraStage Is Nothing) Then
                Dim currentStage As TransytSignals.Model.GuiResultantStage = firstExtraStage
                ' Extra ids are listed in sequence order from firstExtraStage, so the extra at
                ' position k is later mapped to the base at position k mod the base count.
                Do
                    If Not currentStage.IsBaseStage Then
                        extraStageIds.Add(currentStage.LibraryStageID)
                    End If
                    currentStage = currentStage.FindNextStage(signalController.ResultantStages)
                    ' Stops after one full lap round the sequence, so extra stages of every run are collected.
                    If currentStage.Equals(firstExtraStage) Then
                        Exit Do
                    End If
                Loop
            End If
            Dim stageEnds As New List(Of String)
            ' Removal walks the rotated copy, so taking stages out of ResultantStages does not
            ' disturb the loop, and stageEnds lists the extra stages' end times starting with the
            ' extras after the rotated copy's first base run.
            Dim orderedStages As List(Of TransytSignals.Model.GuiResultantStage) = RotateToFirstBaseStage(signalController.ResultantStages)
            For Each orderedStage As TransytSignals.Model.GuiResultantStage In orderedStages
                If Not orderedStage.IsBaseStage Then
                    signalController.ResultantStages.Remove(orderedStage)
                    signalController.LibraryStages.Remove(orderedStage.LibraryStage.Id)
                    stageEnds.Add(CStr(orderedStage.EndTime))
                End If
            Next
            ' Delays are attached to the surviving base stages. A phase's gaining delay goes on
            ' the transition into its mapped start stage, and its losing delay on the transition
            ' into its mapped end stage. A value of zero or less adds nothing, and the gaining
            ' value is passed to GainingDelay twice.
            For Each phase As PlanPhase In signalController.Phases.Values
                signalController.Phases(phase.Id).GreenPeriods.Clear()
                If analysisModels(uniqueID).AnalysisSets(currentSetIndex).Phases.ContainsKey(phase.Id) Then
                    For Each period As LinSigGreenPeriod In analysisModels(uniqueID).AnalysisSets(currentSetIndex).Phases(phase.Id).GreenPeriods
                        Dim startStageId As String = MapStageId(baseStageIds, extraStageIds, period.Start)
                        Dim endStageId As String = MapStageId(baseStageIds, extraStageIds, period.End)
                        Dim gainingDelay As Integer = 0
                        If useColourColumn Then
                            gainingDelay = XmlHelpers.UtilXmlIO.ParseInteger(period.Colour)
                        Else
                            gainingDelay = XmlHelpers.UtilXmlIO.ParseInteger(period.Signal)
                        End If
                        Dim losingDelay As Integer = XmlHelpers.UtilXmlIO.ParseInteger(period.Note)
                        ' Extra stages are already removed, so FindPreviousStage sees only base
                        ' stages and each delay runs between two base stages.
                        For Each delayStage As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                            If ((gainingDelay > 0) And (delayStage.LibraryStage.Id = startStageId)) Then
                                Dim previousStage As TransytSignals.Model.GuiResultantStage = delayStage.FindPreviousStage(signalController.ResultantStages)
                                signalController.Delays.Add(New GainingDelay(phase.Id, gainingDelay, gainingDelay, previousStage.LibraryStage.Id, delayStage.LibraryStage.Id))
                            End If
                            If ((losingDelay > 0) And (delayStage.LibraryStage.Id = endStageId)) Then
                                Dim previousStage As TransytSignals.Model.GuiResultantStage = delayStage.FindPreviousStage(signalController.ResultantStages)
                                signalController.Delays.Add(New LosingDelay(phase.Id, losingDelay, previousStage.LibraryStage.Id, delayStage.LibraryStage.Id))
                            End If
                        Next
                    Next
                End If
            Next
            ' Second pass assigns phases to stages: from the mapped start stage forward, the phase
            ' id is added to every stage up to, but not including, the mapped end stage.
            For Each phase As PlanPhase In signalController.Phases.Values
                signalController.Phases(phase.Id).GreenPeriods.Clear()
                If analysisModels(uniqueID).AnalysisSets(currentSetIndex).Phases.ContainsKey(phase.Id) Then
                    For Each period As LinSigGreenPeriod In analysisModels(uniqueID).AnalysisSets(currentSetIndex).Phases(phase.Id).GreenPeriods
                        Dim startStageId As String = MapStageId(baseStageIds, extraStageIds, period.Start)
                        Dim endStageId As String = MapStageId(baseStageIds, extraStageIds, period.End)
                        Dim startStage As TransytSignals.Model.GuiResultantStage = Nothing
                        Dim endStage As TransytSignals.Model.GuiResultantStage = Nothing
                        For Each candidate As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                            If (candidate.LibraryStage.Id = startStageId) Then
                                startStage = candidate
                            End If
                            If (candidate.LibraryStage.Id = endStageId) Then
                                endStage = candidate
                            End If
                        Next
                        ' Both ends must be found. The loop body runs before its test, so when
                        ' start and end are the same stage the walk goes all the way round and
                        ' every stage gets the phase. With stages A, B, C and a period from A to
                        ' C, only A and B get it.
                        If (Not startStage Is Nothing) And (Not endStage Is Nothing) Then
                            Dim currentStage As TransytSignals.Model.GuiResultantStage = startStage
                            Do
                                currentStage.LibraryStage.PhaseIds.Add(phase.Id)
                                currentStage = currentStage.FindNextStage(signalController.ResultantStages)
                            Loop While Not currentStage.Equals(endStage)
                        End If
                    Next
                End If
            Next
            ' The rebuilt stages, delays and phases are saved to the stream first; the
            ' manipulation mode and stage-end CSV are then written directly, and a new model is
            ' loaded from the stream so ApplyFirstStageSequence and Rebuild run after all these
            ' writes.
            signalController.SaveToModel()
            signalController.XSignalController.Advanced.SignalsManipulationMode.Value = BendContracts.ManipulationMode.ManipulationModeValue.StageBased
            signalController.XSequence.MultipleCyclingStageEnds.ValueCsv = stageEnds
            signalController = New SignalControllerModel(dataFile, controllerStream)
            signalController.ApplyFirstStageSequence()
            signalController.Rebuild()
        Next
    End Sub

    ''' <summary>
    ''' Returns a copy rotated to begin at a base stage that directly follows a non-base stage; the
    ''' input list is left as it was. When all stages are base, none are, or the list is empty, the
    ''' copy keeps its original order, since either loop below would otherwise never stop.
    ''' </summary>
    Private Shared Function RotateToFirstBaseStage(ByVal stages As IList(Of TransytSignals.Model.GuiResultantStage)) As List(Of TransytSignals.Model.GuiResultantStage)
        Dim rotated As New List(Of TransytSignals.Model.GuiResultantStage)(stages)
        Dim allBase As Boolean = True
        Dim noneBase As Boolean = True
        For Each candidate As TransytSignals.Model.GuiResultantStage In stages
            If Not candidate.IsBaseStage Then
                allBase = False
            End If
            If candidate.IsBaseStage Then
                noneBase = False
            End If
        Next
        If Not (allBase Or noneBase) Then
            ' With A, B base and C extra, [A, B, C] becomes [C, A, B] as base stages leave the
            ' front, then [A, B, C] once C moves; [C, A, B] reaches [A, B, C] in one step of the
            ' second loop.
            Do While rotated(0).IsBaseStage
                Dim item As TransytSignals.Model.GuiResultantStage = rotated(0)
                rotated.Remove(item)
                rotated.Add(item)
            Loop
            Do While Not rotated(0).IsBaseStage
                Dim item As TransytSignals.Model.GuiResultantStage = rotated(0)
                rotated.Remove(item)
                rotated.Add(item)
            Loop
        End If
        Return rotated
    End Function

    ''' <summary>
    ''' Same rebuild as ApplyAnalysisSetTimings, fed by dictionaries keyed by stream UniqueID and,
    ''' for phases, by phase id. Lists under one key are parallel: index i of the four stream lists
    ''' describes one stage, and index i of the four phase lists describes one green period. Every
    ''' stream, and every phase of its controller, must have entries or the lookups throw.
    ''' </summary>
    Public Shared Sub ApplyTimingDictionaries(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal transytModel As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, ByVal phaseStartStages As Dictionary(Of String, List(Of String)), ByVal phaseGainingDelays As Dictionary(Of String, List(Of Integer)), ByVal phaseEndStages As Dictionary(Of String, List(Of String)), ByVal phaseLosingDelays As Dictionary(Of String, List(Of Integer)), ByVal streamStageIds As Dictionary(Of String, List(Of String)), ByVal streamStageEndTimes As Dictionary(Of String, List(Of Integer)), ByVal streamStageLengths As Dictionary(Of String, List(Of Integer)), ByVal streamDragGates As Dictionary(Of String, List(Of Boolean)))
        For Each controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In transytModel.Network.ControllerStreams.ControllerStreams
            ' The stream's cycle time is overwritten with the network cycle time before the
            ' controller model is built from it.
            controllerStream.CycleTime.Value = transytModel.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value
            Dim signalController As New SignalControllerModel(dataFile, controllerStream)
            signalController.ApplyFirstStageSequence()
            Dim guiStagesByIndex As New Dictionary(Of Integer, TransytSignals.Model.GuiResultantStage)
            Dim indexesByGuiStage As New Dictionary(Of TransytSignals.Model.GuiResultantStage, Integer)
            Dim uniqueId As String = controllerStream.UniqueID.Value
            ' Only streamStageIds sets the count; the length, drag-gate and end-time lists must
            ' hold at least that many items.
            Dim stageCount As Integer = streamStageIds(uniqueId).Count
            signalController.ResultantStages.Clear()
            signalController.LibraryStages.Clear()
            signalController.Delays.Clear()
            For stageIndex As Integer = 0 To stageCount - 1
                Dim stageId As String = streamStageIds(uniqueId)(stageIndex)
                Dim stageLength As Integer = streamStageLengths(uniqueId)(stageIndex)
                Dim dragGate As Boolean = streamDragGates(uniqueId)(stageIndex)
                Dim libraryStage As New PlanLibraryStage(signalController, stageId, stageLength, New List(Of String), False)
                Dim newStage As New TransytSignals.Model.GuiResultantStage(signalController, libraryStage, 0, dragGate)
                guiStagesByIndex.Add(stageIndex, newStage)
                indexesByGuiStage.Add(newStage, stageIndex)
                signalController.LibraryStages.Add(libraryStage.Id, libraryStage)
                signalController.ResultantStages.Add(newStage)
            Next
            ' As in the analysis-set path, a stage's EndTime is the entry for the stage that
            ' follows it, found through indexesByGuiStage.
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                Dim nextStage As TransytSignals.Model.GuiResultantStage = resultantStage.FindNextStage(signalController.ResultantStages)
                Dim key As Integer = indexesByGuiStage(nextStage)
                Dim endTime As Integer = streamStageEndTimes(uniqueId)(key)
                resultantStage.EndTime = endTime
            Next
            ' Stage end times are repeated once per extra cycle, each shifted by an equal share of
            ' Cycletime. With Cycletime 90, a count of 2 and end times 20 and 45, the offset is
            ' 45, giving 65 and 90. Cycletime 100 with a count of 3 gives offsets 33 and 67 once
            ' CInt rounds 33.33 and 66.67. A count of 1 or less leaves the list empty.
            Dim cyclingCount As Integer = App.SignalDefaults.StreamSettingsConverter.GetMultipleCyclingCount(controllerStream.UseSequenceObj)
            Dim cyclingStageEnds As New List(Of String)
            For cycleIndex As Integer = 1 To cyclingCount - 1
                Dim offset As Integer = CInt(signalController.Cycletime / cyclingCount * cycleIndex)
                For Each cycleStage As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                    cyclingStageEnds.Add(CStr((cycleStage.EndTime + offset)))
                Next
            Next
            Dim baseStageIds As New List(Of String)
            Dim extraStageIds As New List(Of String)
            Dim firstBaseStage As TransytSignals.Model.GuiResultantStage = Nothing
            Dim firstExtraStage As TransytSignals.Model.GuiResultantStage = Nothing
            For Each candidate As TransytSignals.Model.GuiResultantStage In New List(Of TransytSignals.Model.GuiResultantStage)(signalController.ResultantStages)
                Dim previousStage As TransytSignals.Model.GuiResultantStage = candidate.FindPreviousStage(signalController.ResultantStages)
                If (previousStage.IsBaseStage And Not candidate.IsBaseStage) Then
                    firstExtraStage = candidate
                End If
                If (Not previousStage.IsBaseStage And candidate.IsBaseStage) Then
                    firstBaseStage = candidate
                End If
            Next
            If ((firstBaseStage Is Nothing) AndAlso (signalController.ResultantStages.Count > 0)) Then
                firstBaseStage = signalController.ResultantStages.Item(0)
            End If
            If (Not firstBaseStage Is Nothing) Then
                Dim currentStage As TransytSignals.Model.GuiResultantStage = firstBaseStage
                Do
                    If currentStage.IsBaseStage Then
                        baseStageIds.Add(currentStage.LibraryStageID)
                    End If
                    currentStage = currentStage.FindNextStage(signalController.ResultantStages)
                    If currentStage.Equals(firstBaseStage) Then
                        Exit Do
                    End If
                Loop
            End If
            If (Not firstExtraStage Is Nothing) Then
                Dim currentStage As TransytSignals.Model.GuiResultantStage = firstExtraStage
                Do
                    If Not currentStage.IsBaseStage Then
                        extraStageIds.Add(currentStage.LibraryStageID)
                    End If
                    currentStage = currentStage.FindNextStage(signalController.ResultantStages)
                    If currentStage.Equals(firstExtraStage) Then
                        Exit Do
                    End If
                Loop
            End If
            Dim stageEnds As New List(Of String)
            ' Unlike the analysis-set path, extra stages are removed in list order without
            ' rotation, so stageEnds follows stage index order.
            For Each copiedStage As TransytSignals.Model.GuiResultantStage In New List(Of TransytSignals.Model.GuiResultantStage)(signalController.ResultantStages)
                If Not copiedStage.IsBaseStage Then
                    signalController.ResultantStages.Remove(copiedStage)
                    signalController.LibraryStages.Remove(copiedStage.LibraryStage.Id)
                    stageEnds.Add(CStr(copiedStage.EndTime))
                End If
            Next
            For Each phase As PlanPhase In signalController.Phases.Values
                ' Gaining and losing values come from the same period index as the start and end
                ' stages; zero or less adds no delay.
                For periodIndex As Integer = 0 To phaseStartStages(phase.Id).Count - 1
                    Dim startStageId As String = MapStageId(baseStageIds, extraStageIds, phaseStartStages(phase.Id)(periodIndex))
                    Dim endStageId As String = MapStageId(baseStageIds, extraStageIds, phaseEndStages(phase.Id)(periodIndex))
                    Dim gainingDelay As Integer = phaseGainingDelays(phase.Id)(periodIndex)
                    Dim losingDelay As Integer = phaseLosingDelays(phase.Id)(periodIndex)
                    For Each delayStage As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                        If ((gainingDelay > 0) And (delayStage.LibraryStage.Id = startStageId)) Then
                            Dim previousStage As TransytSignals.Model.GuiResultantStage = delayStage.FindPreviousStage(signalController.ResultantStages)
                            signalController.Delays.Add(New GainingDelay(phase.Id, gainingDelay, gainingDelay, previousStage.LibraryStage.Id, delayStage.LibraryStage.Id))
                        End If
                        If ((losingDelay > 0) And (delayStage.LibraryStage.Id = endStageId)) Then
                            Dim previousStage As TransytSignals.Model.GuiResultantStage = delayStage.FindPreviousStage(signalController.ResultantStages)
                            signalController.Delays.Add(New LosingDelay(phase.Id, losingDelay, previousStage.LibraryStage.Id, delayStage.LibraryStage.Id))
                        End If
                    Next
                Next
            Next
            For Each phase As PlanPhase In signalController.Phases.Values
                Dim periodCount As Integer = phaseStartStages(phase.Id).Count
                phase.GreenPeriods.Clear()
                For periodIndex As Integer = 0 To periodCount - 1
                    Dim startStageId As String = MapStageId(baseStageIds, extraStageIds, phaseStartStages(phase.Id)(periodIndex))
                    Dim endStageId As String = MapStageId(baseStageIds, extraStageIds, phaseEndStages(phase.Id)(periodIndex))
                    Dim startStage As TransytSignals.Model.GuiResultantStage = Nothing
                    Dim endStage As TransytSignals.Model.GuiResultantStage = Nothing
                    For Each candidate As TransytSignals.Model.GuiResultantStage In signalController.ResultantStages
                        If (candidate.LibraryStage.Id = startStageId) Then
                            startStage = candidate
                        End If
                        If (candidate.LibraryStage.Id = endStageId) Then
                            endStage = candidate
                        End If
                    Next
                    ' Same walk as in ApplyAnalysisSetTimings: the end stage is excluded, and
                    ' equal start and end stages give the phase to every stage.
                    If (Not startStage Is Nothing) And (Not endStage Is Nothing) Then
                        Dim currentStage As TransytSignals.Model.GuiResultantStage = startStage
                        Do
                            currentStage.LibraryStage.PhaseIds.Add(phase.Id)
                            currentStage = currentStage.FindNextStage(signalController.ResultantStages)
                        Loop While Not currentStage.Equals(endStage)
                    End If
                Next
            Next
            ' With no extra stages but more than one cycle, the computed cycling ends are used
            ' instead, with the last one swapped against the last stage's own end time. Continuing
            ' 20 and 45 with offset 45, the list 65, 90 becomes 65, 45 and the last stage now ends
            ' at 90. A non-empty cycling list implies at least one stage, so the last-item index
            ' exists.
            If ((stageEnds.Count = 0) And (cyclingStageEnds.Count > 0)) Then
                Dim lastStage As TransytSignals.Model.GuiResultantStage = signalController.ResultantStages.Item((signalController.ResultantStages.Count - 1))
                Dim lastEndTime As Integer = lastStage.EndTime
                lastStage.EndTime = CInt(cyclingStageEnds.Item((cyclingStageEnds.Count - 1)))
                cyclingStageEnds.Item((cyclingStageEnds.Count - 1)) = CStr(lastEndTime)
                stageEnds = cyclingStageEnds
            End If
            signalController.SaveToModel()
            signalController.XSignalController.Advanced.SignalsManipulationMode.Value = BendContracts.ManipulationMode.ManipulationModeValue.StageBased
            signalController.XSequence.MultipleCyclingStageEnds.ValueCsv = stageEnds
            signalController = New SignalControllerModel(dataFile, controllerStream)
            signalController.ApplyFirstStageSequence()
            signalController.Rebuild()
        Next
    End Sub

    ''' <summary>
    ''' Maps a stage id onto a base stage id. A base id maps to itself, and an extra id at position
    ''' k maps to baseStageIds(k mod base count). With bases A, B and extras C, D, E, that sends C
    ''' to A, D to B and E to A. Any other id gives an empty string. An extra id needs a non-empty
    ''' base list, since its position is taken modulo that list's count.
    ''' </summary>
    Private Shared Function MapStageId(ByVal baseStageIds As List(Of String), ByVal extraStageIds As List(Of String), ByVal stageId As String) As String
        Dim result As String
        If baseStageIds.Contains(stageId) Then
            result = stageId
        ElseIf extraStageIds.Contains(stageId) Then
            Dim index As Integer = (extraStageIds.IndexOf(stageId) Mod baseStageIds.Count)
            result = baseStageIds.Item(index)
        Else
            result = ""
        End If
        Return result
    End Function

End Class
End Namespace
