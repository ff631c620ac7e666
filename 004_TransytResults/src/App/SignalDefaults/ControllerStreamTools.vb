' Provides helpers that act on controller streams: saving library stages, re-optimising stage
' timings across a data file, clearing banned interstage changes, and reading signal state at the
' animator's current time. The timing helper builds a SignalControllerModel for each eligible
' stream, edits it, and writes it back. The four query helpers all compute the display time the
' same way and pass it to PhaseStateQueries.
Imports Framework.DataFileNS
Imports Framework.FrameworkData
Imports Localisation
Imports SignalModel
Imports TransytSignals.Model
Imports TRANSYTDataModel
Imports Utilities
Imports BendContracts
Imports TransytResults

Namespace App.SignalDefaults

Friend Class ControllerStreamTools

    Public Shared Sub SaveLibraryStages(dataFile As DataFile, controllerStream As TRANSYTData.ControllerStream)
        ' Creates the stream's library stage nodes through a prompted node-creation call, using
        ' the stage library's own schema and a translated title.
        DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(dataFile, Translator.Translate("Library Stages"), controllerStream.StageLibrary, controllerStream.StageLibrary.LibraryStages.Schema)
    End Sub

    ''' <summary>
    ''' flag and value are passed unchanged to StageTimingTools.ApplyStageTimings. forceAll includes
    ''' streams whose AutoRedistribute setting is off.
    ''' </summary>
    Public Shared Sub OptimiseAllStreams(ByVal dataFile As DataFile, ByVal flag As Boolean, Optional ByVal value As Integer = 0, Optional ByVal forceAll As Boolean = False)
        For Each cs As TRANSYTData.ControllerStream In dataFile.EnumerateObjects()
            ' A stream is processed when forceAll is set or AutoRedistribute is on, and its cycle
            ' time source is neither ControllerStream nor Manual.
            If (forceAll Or cs.Optimisation.AutoRedistribute.Value) AndAlso (Not (cs.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.ControllerStream) And Not (cs.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.Manual)) Then
                ' The first stage sequence is applied before the timings, so the timings are
                ' computed on that sequence. All edits happen on the model and reach the data file
                ' only through SaveToModel at the end.
                Dim model As New SignalControllerModel(dataFile, cs)
                model.ApplyFirstStageSequence()

                StageTimingTools.ApplyStageTimings(model, flag, value)

                model.SaveToModel()

            End If
        Next
    End Sub

    Public Shared Sub ClearBannedChanges(ByVal controllerStream As TRANSYTData.ControllerStream)
        ' Resets the Banned flag on every element of the stream's interstage matrix, so afterwards
        ' no stage change is marked as banned.
        For Each element As InterstageElement In controllerStream.InterstageMatrix.ISelements
            element.Banned.Value = False
        Next
    End Sub

    ''' <summary>
    ''' This helper and the next three use the same display time: the Animator value for the model's
    ''' cycle time, taken from its second field and converted with CInt.
    ''' </summary>
    Public Shared Function GetPhaseStateAtCycle(model As SignalControllerModel, phase As String) As Status
        Return PhaseStateQueries.GetPhaseState(model, phase, CInt(model.DataFile.Animator(model.Cycletime).second))
    End Function

    Public Shared Function GetEffectivePhaseStateAtCycle(model As SignalControllerModel, phase As String) As Status
        Return PhaseStateQueries.GetEffectivePhaseState(model, phase, CInt(model.DataFile.Animator(model.Cycletime).second))
    End Function

    Public Shared Function FindStageAtCycle(model As SignalControllerModel) As GuiResultantStage
        Return PhaseStateQueries.FindStageAt(model, CInt(model.DataFile.Animator(model.Cycletime).second))
    End Function

    Public Shared Function FindPreviousStageAtCycle(model As SignalControllerModel) As GuiResultantStage
        Return PhaseStateQueries.FindPreviousStageAt(model, CInt(model.DataFile.Animator(model.Cycletime).second))
    End Function
End Class

End Namespace
