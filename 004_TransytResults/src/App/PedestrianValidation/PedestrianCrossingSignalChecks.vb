Namespace App.PedestrianValidation

Partial Friend Class PedestrianCrossingSignalChecks

    Public Shared Sub ValidateCrossingSignals(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
        Dim controllerStream = dataFile.TransytData.Network.GetControllerStream(crossing.Signals.ControllerStream.Value)

        ' With no controller stream, only the controller error is raised and neither phase is looked up.
        If controllerStream Is Nothing Then
            MissingControllerStreamError(issues, dataFile, crossing)
        Else
            Dim signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase
            signalPhase = controllerStream(crossing.Signals.Phase.Value)

            ' A phase value that gives Nothing is reported missing instead of being checked.
            If signalPhase Is Nothing Then
                MissingSignalPhaseError(issues, dataFile, crossing)
            Else
                CheckSignalPhase(issues, dataFile, crossing, signalPhase)
            End If

            ' Phase 2 is ignored unless Phase2Enabled is set. A resolved phase 2 goes through the
            ' same phase check as phase 1.
            If crossing.Signals.Phase2Enabled.Value Then
                Dim signalPhase2 As TRANSYTDataModel.TRANSYTData.SignalPhase
                signalPhase2 = controllerStream(crossing.Signals.Phase2.Value)

                If signalPhase2 Is Nothing Then
                    MissingSignalPhase2Error(issues, dataFile, crossing)
                Else
                    CheckSignalPhase(issues, dataFile, crossing, signalPhase2)
                End If
            End If
        End If
    End Sub

End Class

End Namespace
