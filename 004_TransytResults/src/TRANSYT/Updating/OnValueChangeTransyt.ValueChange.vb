' Recalculates dependent signal timings after a single value in a TRANSYT data file is edited,
' choosing what to do from the schema name of the edited object. For stage, green-period and split
' edits, it builds a SignalControllerModel for the owning controller stream and calls
' ApplyFirstStageSequence. It then moves one time by the difference between the new and old
' values, recomputes the dependent times and writes the model back with SaveToModel. Cycle-time
' reductions reapply stage timings to the affected streams, and a network cycle-time reduction
' optimises every stream.
Imports Framework.DataFileNS
Imports TransytSignals.Model
Imports Core
Imports DataTypes
Imports BendContracts
Imports SignalModel
Imports App.SignalDefaults
Imports DataFileRules

Namespace TRANSYT.Updating

Partial Public Class OnValueChangeTransyt
    Inherits ValueChangeHandlerBase

    ''' <summary>
    ''' oldValue and newValue arrive as strings and are converted to Integer in each branch, so a
    ''' non-numeric value throws there. The checks are separate If blocks rather than ElseIf, but
    ''' their schema names differ, so at most one timing branch runs per edit.
    ''' </summary>
    Protected Overrides Sub ApplyValueChange(dataFile As Framework.DataFileNS.DataFile, dataObject As IXmlTextSerializable, oldValue As String, ByRef newValue As String, doingUndo As Boolean)
        ' CType throws if the file is not a DataFileTransyt, before any branch runs.
        Dim dataFileTransyt = CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt)

        If TypeOf dataObject Is PcuFlowItem Then
            ' Any field edit on a PcuFlowItem bumps the counter, including edits applied by undo.
            dataFile.Data.Mode.FileChangedForDemoRunsCount.Value += 1
        End If

        If (dataObject.Schema.Name = "CycleTime") And (dataObject.Parent.Schema.Name = "ControllerStream") Then
            ' Only a reduction is handled. For example, 90 to 60 reapplies timings, while 60 to 90
            ' or an unchanged value leaves every stream as it is.
            If CInt(oldValue) > CInt(newValue) Then

                Dim controllerStream = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.ControllerStream)

                ' Every stream whose cycle time follows a controller stream, and whose referenced
                ' ID matches the edited stream, gets the new cycle time pushed into its stage
                ' timings.
                For Each someController In dataFile.EnumerateObjects()
                    If someController.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.ControllerStream Then
' Cycle Time is controlled by the Controller
                        If someController.CycleTimeControllerStream.Value = controllerStream.UniqueID.Value Then
                            ApplyCycleTimeToStream(someController, CInt(newValue), dataFileTransyt)
                        End If
                    End If
                Next
                ' The edited stream itself is retimed only when its own cycle time source is
                ' Manual.
                If controllerStream.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.Manual Then
' If The cycle time is adjusted from the controller stream then adjust its actions directly
                    ApplyCycleTimeToStream(controllerStream, CInt(newValue), dataFileTransyt)
                End If

            End If
        End If

        If (dataObject.Schema.Name = "NetworkCycleTime") Then
            If CInt(oldValue) > CInt(newValue) Then

                ' OnUpdating is skipped while undoing, but the optimisation below still runs in
                ' both cases.
                If Not doingUndo Then
' If The network Cycle Time is adjusted from the controller then adjust all the cycle times of the controllers and their associated actions
                    OnUpdating()
                End If
                ControllerStreamTools.OptimiseAllStreams(dataFileTransyt, True, CInt(newValue), True)
            End If
        End If

        ' The edited stage's start is not moved directly. Instead, the end of the stage found by
        ' FindPreviousStage shifts by the same delta, and UpdateStartTimes then derives the start.
        ' For example, a start moved from 20 to 25 shifts a previous end of 18 to 23 before
        ' WrapToCycle.
        If (dataObject.Schema.Name = "TRANSYTStageStart") Then ' Manage the start of a stage in a resultant stage
            Dim updatedStage = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.ResultantStage)
            Dim UpdatedStageIndex = updatedStage.Index.Value
            Dim OldOffset As Integer = oldValue
            Dim NewOffset As Integer = newValue

            Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, updatedStage.Parent.Parent)
            resultantStagesDataModels.ApplyFirstStageSequence()
            ' Index is 1-based, so Index - 1 selects the edited stage's own entry in
            ' ResultantStages, and the search for its predecessor starts from there.
            Dim previousStage As GuiResultantStage = resultantStagesDataModels.ResultantStages(UpdatedStageIndex - 1).FindPreviousStage(resultantStagesDataModels.ResultantStages)

            previousStage.EndTime = resultantStagesDataModels.WrapToCycle(previousStage.EndTime + NewOffset - OldOffset)

            resultantStagesDataModels.UpdateStartTimes()
            resultantStagesDataModels.SaveToModel()
        End If

        ' The same previous-stage shift is applied as for TRANSYTStageStart, on the same
        ' ResultantStage parent type.
        If (dataObject.Schema.Name = "StageStart") Then ' Manage the start of a stage in a controller Detection system
            Dim updatedStage = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.ResultantStage)
            Dim UpdatedStageIndex = updatedStage.Index.Value
            Dim OldOffset As Integer = oldValue
            Dim NewOffset As Integer = newValue


            Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, updatedStage.Parent.Parent)
            resultantStagesDataModels.ApplyFirstStageSequence()
            Dim previousStage As GuiResultantStage = resultantStagesDataModels.ResultantStages(UpdatedStageIndex - 1).FindPreviousStage(resultantStagesDataModels.ResultantStages)

            previousStage.EndTime = resultantStagesDataModels.WrapToCycle(previousStage.EndTime + NewOffset - OldOffset)

            resultantStagesDataModels.UpdateStartTimes()
            resultantStagesDataModels.SaveToModel()
        End If

        If (dataObject.Schema.Name = "StageEnd") Then 'Start the end of a stage in a controller detection system
            Dim updatedStage = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.ResultantStage)
            Dim UpdatedStageIndex = updatedStage.Index.Value
            Dim OldOffset As Integer = oldValue
            Dim NewOffset As Integer = newValue

            Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, updatedStage.Parent.Parent)
            resultantStagesDataModels.ApplyFirstStageSequence()
            ' Unlike the start branches, the stage shifted here is the edited stage's own entry,
            ' not the one returned by FindPreviousStage.
            Dim previousStage As GuiResultantStage = resultantStagesDataModels.ResultantStages(UpdatedStageIndex - 1)

            previousStage.EndTime = resultantStagesDataModels.WrapToCycle(previousStage.EndTime + NewOffset - OldOffset)

            resultantStagesDataModels.UpdateStartTimes()
            resultantStagesDataModels.SaveToModel()
        End If


        If (dataObject.Schema.Name = "StartTime") And (dataObject.Parent.Schema.Name = "GreenPeriod") Then
            Dim updatedGreenPeriod = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.GreenPeriod)
            Dim GreenPeriodNumber As Integer = updatedGreenPeriod.Index.Value
            Dim TransytPhaseUniqueId As String = updatedGreenPeriod.Parent.Parent.UniqueID.Value
            Dim OldTime As Integer = oldValue
            Dim NewTime As Integer = newValue


            ' GreenPeriod's parent chain is walked four levels up to reach the controller stream
            ' that the model is built for, while two levels up gives the phase whose unique ID
            ' keys Phases below.
            Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, updatedGreenPeriod.Parent.Parent.Parent.Parent)
            resultantStagesDataModels.ApplyFirstStageSequence()
            ' In stage-based mode (Off), the edit stays as entered. Nothing dependent is
            ' recalculated and nothing is saved.
            If resultantStagesDataModels.SignalsManipulationMode = App.SignalDefaults.StreamSettingsConverter.ManipulationMode.Off Then
                Return
            End If

            ' The 1-based green-period Index becomes a 0-based position in GreenPeriods.
            Dim greenPeriod As PhaseGreenPeriod = resultantStagesDataModels.Phases(TransytPhaseUniqueId).GreenPeriods(GreenPeriodNumber - 1)

            ' The model's stored start shifts by the edit delta. For example, an edit from 10 to
            ' 14 moves a stored 10 to 14, then passes it through WrapToCycle.
            greenPeriod.StartTime = resultantStagesDataModels.WrapToCycle(greenPeriod.StartTime + NewTime - OldTime)

            ' Green-period edits refresh banned stage changes instead of calling UpdateStartTimes,
            ' so stage times are not rederived here.
            resultantStagesDataModels.RefreshBannedStageChanges()
            resultantStagesDataModels.SaveToModel()
        End If

        If (dataObject.Schema.Name = "EndTime") And (dataObject.Parent.Schema.Name = "GreenPeriod") Then
            Dim updatedGreenPeriod = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.GreenPeriod)
            Dim GreenPeriodNumber As Integer = updatedGreenPeriod.Index.Value
            Dim TransytPhaseUniqueId As String = updatedGreenPeriod.Parent.Parent.UniqueID.Value
            Dim OldTime As Integer = oldValue
            Dim NewTime As Integer = newValue


            Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, updatedGreenPeriod.Parent.Parent.Parent.Parent)
            resultantStagesDataModels.ApplyFirstStageSequence()
            ' Same early exit as for StartTime: in Off mode, nothing is saved.
            If resultantStagesDataModels.SignalsManipulationMode = App.SignalDefaults.StreamSettingsConverter.ManipulationMode.Off Then
                Return
            End If

            Dim greenPeriod As PhaseGreenPeriod = resultantStagesDataModels.Phases(TransytPhaseUniqueId).GreenPeriods(GreenPeriodNumber - 1)

            ' The end shifts by the delta in the same way the start does in the previous branch.
            greenPeriod.EndTime = resultantStagesDataModels.WrapToCycle(greenPeriod.EndTime + NewTime - OldTime)

            resultantStagesDataModels.RefreshBannedStageChanges()
            resultantStagesDataModels.SaveToModel()
        End If

        If (dataObject.Schema.Name = "SCATSSplitTime") Then    ' Manage the change of time in a SCATS split
            Dim updatedStage = CType(dataObject.Parent, TRANSYTDataModel.TRANSYTData.ResultantStage)
            ' The split is read as a percentage of the stream's cycle time. For example, 40 on a
            ' 90 s cycle gives 40 * 90 / 100 = 36 s. CInt rounds halves to even, so 25 % of 90
            ' (22.5) gives 22.
            Dim NewStageGreenTime = CInt(CInt(newValue) * updatedStage.Parent.Parent.CycleTime.Value / 100)


            Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, updatedStage.Parent.Parent)
            resultantStagesDataModels.ApplyFirstStageSequence()
            Dim updatedGuiStage As GuiResultantStage = resultantStagesDataModels.ResultantStages(updatedStage.Index.Value - 1)

            ' The following stage is needed because the interstage time depends on the pair of
            ' stages.
            Dim nextStage As GuiResultantStage = updatedGuiStage.FindNextStage(resultantStagesDataModels.ResultantStages)

            Dim requiredTSP = DelayCalculator.CalculateInterstageTime(resultantStagesDataModels, updatedGuiStage.LibraryStage, nextStage.LibraryStage)
            ' End equals start minus interstage plus green. For example, start 10, interstage 5
            ' and green 36 give 41. A negative result becomes positive through Math.Abs rather
            ' than WrapToCycle.
            updatedGuiStage.EndTime = Math.Abs(updatedGuiStage.StartTime - requiredTSP + NewStageGreenTime)

            resultantStagesDataModels.UpdateStartTimes()
            resultantStagesDataModels.SaveToModel()
        End If

    End Sub

    ''' <summary>
    ''' Shared by both controller-stream cycle-time paths. It rebuilds the stream's model, refits
    ''' stage timings to the given cycle time and saves, so each call fully rewrites that stream's
    ''' stage timings.
    ''' </summary>
    Protected Sub ApplyCycleTimeToStream(controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, cycleTime As Integer, dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)
        Dim resultantStagesDataModels As New SignalControllerModel(dataFileTransyt, controllerStream)
        resultantStagesDataModels.ApplyFirstStageSequence()
        StageTimingTools.ApplyStageTimings(resultantStagesDataModels, True, cycleTime)
        resultantStagesDataModels.SaveToModel()
    End Sub
End Class

End Namespace
