' Runs only when the data file uses entry-lane simulation. It adds one warning against the current
' analysis set, then scans every traffic stream on every arm and raises errors for give-way
' settings that simulation cannot model.
Namespace App.PedestrianValidation

Friend Class SimulationModeChecks

    Public Shared Sub ValidateSimulationMode(ByVal issues As ValidationResults.ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt)
        If dataFile.UseEntryLaneSimulation() Then
            ' The warning is attached to the current data set rather than to any network item, and
            ' it is raised even if no stream errors follow.
            issues.AddIssue(dataFile, ValidationResults.ViewMode.Warning, "Simulation", String.Format(Localisation.Translator.Translate("This analysis set uses Simulation mode.  This is provided as an investigative tool and the user should apply judgement when interpreting the results."), New Object(-1) {}), "", dataFile.AnalysisSetManager.CurrentDataSet)

            ' Only give-way streams are checked. The RR67 and visibility checks are independent,
            ' so a stream with both flags set receives two errors, each attached to that stream.
            For Each arm In dataFile.TransytData.Network.Arms.Arms
                For Each trafficStream In arm.TrafficStreams.TrafficStreams
                    If trafficStream.IsGiveWay.IsTrue Then
                        If trafficStream.GiveWayData.UseRR67.IsTrue Then
                            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Simulation: The stepwise opposed offside-turn model cannot be modelled, specify Max Flow (Opposed) and a slope coefficient instead."), trafficStream.DisplayID.ToString()), "", trafficStream)
                        End If
                        If trafficStream.GiveWayData.VisibilityRestricted.IsTrue Then
                            issues.AddIssue(dataFile, ValidationResults.ViewMode.Error2, String.Format(Localisation.Translator.Translate("Give-Way Data"), New Object(-1) {}), String.Format(Localisation.Translator.Translate("Simulation: Visibility restrictions currently cannot be modelled."), trafficStream.DisplayID.ToString()), "", trafficStream)
                        End If
                    End If
                Next
            Next
        End If
    End Sub

End Class

End Namespace
