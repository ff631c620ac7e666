' For each controller stream with the stage constraint enabled, builds a signal controller model,
' applies its first stage sequence, and stores how far the constrained stage's start and end lie
' from the constraint's times. When no constraint is found, both offsets are set to zero.
Namespace Transyt.CycleTiming
Friend Class StageOffsetApplier

  Public Shared Sub ApplyStageOffsets(dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt)

    For Each controllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
      If controllerStream.Optimisation.EnableStageConstraint.Value Then
        Dim controllerModel = New SignalModel.SignalControllerModel(dataFileTransyt, controllerStream)
        controllerModel.ApplyFirstStageSequence()

        Dim constraint As App.SignalDefaults.StageTimingTools.StageConstraint = App.SignalDefaults.StageTimingTools.GetStageConstraint(controllerModel)
        If constraint IsNot Nothing Then
          ' A stage that starts at 12, with a constraint start of 10, gives a start offset of 2.
          controllerStream.Optimisation.CurrentStartOffset.Value = constraint.StageWithConstraint.StartTime - constraint.StartConstraintTimeWithoutOffset
          controllerStream.Optimisation.CurrentEndOffset.Value = constraint.StageWithConstraint.EndTime - constraint.EndConstraintTimeWithoutOffset
        Else
          controllerStream.Optimisation.CurrentStartOffset.Value = 0
          controllerStream.Optimisation.CurrentEndOffset.Value = 0
        End If
      End If
    Next

  End Sub

End Class
End Namespace
