' Turns the signal model's validation results for each controller stream into entries in the
' shared issue collector, all under the translated "Signal Timings" heading and attached to that
' stream. Per stream it builds a SignalControllerModel, applies the first stage sequence, asks
' SignalsValidation for issues, then maps each issue's severity to a view mode.
Imports Localisation
Imports SignalIssues
Imports SignalModel
Imports TRANSYT.DataFileNS
Imports TransytSignals.Validation
Imports ValidationResults

Namespace App.PedestrianValidation
Friend Class SignalTimingValidator

    Public Shared Sub ValidateSignalTimings(errors As ValidationIssueCollector, dataFile As DataFileTransyt)
        For Each controllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            Dim controllerModel As New SignalControllerModel(dataFile, controllerStream)
            ' This runs before GetValidationIssues, so the issues describe the model after the
            ' first stage sequence has been applied.
            controllerModel.ApplyFirstStageSequence()
            Dim issues As List(Of Global.Validation.ValidationIssue) = SignalsValidation.GetValidationIssues(controllerModel)
            ' Read once per stream. Only the Violation branch below uses it.
            Dim autoRedistribute As Boolean = controllerStream.Optimisation.AutoRedistribute.Value

            For Each issue In issues
                ' Both Error and an unrepaired Violation end up as Error2, while Notice is shown
                ' as Information.
                Select Case issue.ErrorType
                    Case Global.Validation.ValidationIssue.Severity.Error
                        errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Signal Timings"), issue.Message, "Signal Timings", controllerStream)
                    Case Global.Validation.ValidationIssue.Severity.Warning
                        errors.AddIssue(dataFile, ViewMode.Warning, Translator.Translate("Signal Timings"), issue.Message, "Signal Timings", controllerStream)
                    Case Global.Validation.ValidationIssue.Severity.Notice
                        errors.AddIssue(dataFile, ViewMode.Information, Translator.Translate("Signal Timings"), issue.Message, "Signal Timings", controllerStream)
                    Case Global.Validation.ValidationIssue.Severity.Violation
                        ' A violation is reported as Critical2 only when AutoRedistribute is on
                        ' for this stream. Otherwise it counts as an error. A severity not listed
                        ' here adds nothing.
                        If autoRedistribute Then
                            errors.AddIssue(dataFile, ViewMode.Critical2, Translator.Translate("Signal Timings"),
                                            String.Format(Translator.Translate("{0} (This will be repaired automatically if doing a full optimised run.)"), issue.Message),
                                            "Signal Timings", controllerStream)
                        Else
                            errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Signal Timings"), issue.Message, "Signal Timings", controllerStream)
                        End If
                End Select
            Next
        Next
    End Sub

End Class
End Namespace
