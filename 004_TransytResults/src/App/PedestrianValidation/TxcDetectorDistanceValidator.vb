' When the global ShowTxValues setting is on, this flags each link and traffic stream served by a
' phase whose first detector location is greater than its length, because TxC cannot be calculated
' for it. It walks every controller stream and its phases, and asks the network for the links and
' traffic streams matching each controller-stream and phase ID pair. Each finding is an
' Information issue under "Signals Results". Its message names the stream, the phase and the
' item's display path, and it is attached to the offending link or traffic stream. When the
' setting is off, nothing is checked.
Imports AppGlobals
Imports Localisation
Imports TRANSYT.DataFileNS
Imports Utilities
Imports ValidationResults

Namespace App.PedestrianValidation
Friend Class TxcDetectorDistanceValidator

    Public Shared Sub CheckTxcDetectorDistances(errors As ValidationIssueCollector, dataFile As DataFileTransyt)
        ' The setting is global rather than per file, so the same data file gives issues or none
        ' depending on the application's settings.
        If GlobalSettings.settings.ShowTxValues Then
            For Each controllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                Dim controllerStreamID As String = controllerStream.UniqueID.Value
                For Each phase In controllerStream.Phases.Phases
                    Dim phaseID As String = phase.UniqueID.Value

                    ' Links are looked up by the pair of IDs. A link that belongs to more than one
                    ' phase is checked once per phase and can be reported more than once.
                    For Each link In dataFile.TransytData.Network.GetLinksForPhase(controllerStreamID, phaseID)
                        ' Both values are converted to metres before comparing. For example, a
                        ' length of 50 m with a detector at 60 m is reported, while 60 m and 60 m
                        ' is not, since the test is a strict less-than.
                        Dim linkLength As Double = link.Length.Value.metre
                        Dim detectorDistance As Double = link.FirstDetectorLocation.Value.metre
                        If linkLength < detectorDistance Then
                            errors.AddIssue(dataFile, ViewMode.Information,
                                            String.Format(Translator.Translate("Signals Results")),
                                            String.Format(Translator.Translate("{0}, {1}: TxC could not be calculated as {2} first detector distance is larger than its length."),
                                                          DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, controllerStream, True),
                                                          DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, phase, True),
                                                          DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, link, True, True)),
                                            String.Format(Translator.Translate("{0} Data"), DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(link, True, False)),
                                            link)
                        End If
                    Next

                    ' This is the same test for traffic streams. It is a separate loop, so a phase
                    ' with both links and traffic streams reports each type independently.
                    For Each trafficStream In dataFile.TransytData.Network.GetTrafficStreamsForPhase(controllerStreamID, phaseID)
                        Dim streamLength As Double = trafficStream.Length.Value.metre
                        Dim detectorDistance As Double = trafficStream.FirstDetectorLocation.Value.metre
                        If streamLength < detectorDistance Then
                            errors.AddIssue(dataFile, ViewMode.Information,
                                            String.Format(Translator.Translate("Signals Results")),
                                            String.Format(Translator.Translate("{0}, {1}: TxC could not be calculated as {2} first detector distance is larger than its length."),
                                                          DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, controllerStream, True),
                                                          DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, phase, True),
                                                          DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, trafficStream, True, True)),
                                            String.Format(Translator.Translate("{0} Data"), DataModelUtilities.UtilDataModelDisplay.GetAncestorSchemaPath(trafficStream, True, False)),
                                            trafficStream)
                        End If
                    Next
                Next
            Next
        End If
    End Sub

End Class
End Namespace
