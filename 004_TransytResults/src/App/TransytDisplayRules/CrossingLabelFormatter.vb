Namespace App.TransytDisplayRules
    ''' <summary>
    ''' Applies the crossing-specific heading and visibility rules, with each type test run
    ''' independently.
    ''' </summary>
    Friend Class CrossingLabelFormatter


        Public Shared Function FormatCrossingLabel(dataFile_0 As Framework.DataFileNS.DataFile, pedestrianCrossing_0 As TRANSYTDataModel.TRANSYTData.PedestrianCrossing, interface3_0 As Core.IModelObject, class695_0 As DataEditorFields.ReportSection) As DataEditorFields.ReportSection

            ' Conflict sections apply only when walk-on-red is allowed. This covers both the
            ' collection and each individual conflict.
            If TypeOf interface3_0 Is TransytResults.PedestrianCrossingConflicts Or TypeOf interface3_0 Is TRANSYTDataModel.TRANSYTData.ConflictsConflict Then
                If Not pedestrianCrossing_0.AllowWalkOnRed.Value Then
                    class695_0.VisibleInReport = False
                End If
            End If

            ' Vehicle summaries never apply to a pedestrian crossing.
            If TypeOf interface3_0 Is TransytResults.SideVehicleSummary Then
                class695_0.VisibleInReport = False
            End If

            If TypeOf interface3_0 Is TRANSYTDataModel.TRANSYTData.Side Then

                ' A side gets its style suffix only when its parent crossing allows walk-on-red.
                ' Trim stops stray spaces, so "Side 1 " becomes "Side 1 Pavement".
                If (CType(interface3_0, TRANSYTDataModel.TRANSYTData.Side)).Parent.AllowWalkOnRed.Value Then

                    Select Case (CType(interface3_0, TRANSYTDataModel.TRANSYTData.Side)).PedestrianCrossingStyle.Value

                        Case TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement
                            'Only modify text when displaying this, because otherwise we can't change it back?!
                            class695_0.Heading = String.Format(Localisation.Translator.Translate("{0} Pavement"), class695_0.Heading.Trim())

                        Case TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island
                            'Only modify text when displaying this, because otherwise we can't change it back?!
                            class695_0.Heading = String.Format(Localisation.Translator.Translate("{0} Island"), class695_0.Heading.Trim())

                        Case Else
                            ' This is reachable only under walk-on-red, so an unknown style throws
                            ' only there.
                            Throw New Exception("Unknown Side Style")
                    End Select

                End If

            End If
            If TypeOf interface3_0 Is TRANSYTDataModel.TRANSYTData.ConflictsConflict Then
                Dim conflictsConflict As TRANSYTDataModel.TRANSYTData.ConflictsConflict = CType(interface3_0, TRANSYTDataModel.TRANSYTData.ConflictsConflict)
                ' Only TrafficStream and LinkShare controllers are handled here, and any other
                ' kind throws.
                Select Case conflictsConflict.ControllingType.Value
                    Case TransytResults.ControllingTypeSetting.ControllingType.TrafficStream
                        class695_0.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), conflictsConflict.ControllingTrafficStream.Value)
                    Case TransytResults.ControllingTypeSetting.ControllingType.LinkShare
                        class695_0.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), conflictsConflict.ControllingLink.Value)
                    Case Else
                        Throw New NotImplementedException("Unknown Item")
                End Select
            End If
            ' These are hidden in every mode, before the advanced-mode rule below.
            If TypeOf interface3_0 Is TransytResults.SideFlareResults Or TypeOf interface3_0 Is TransytResults.SideFuelResults Then
                class695_0.VisibleInReport = False
            End If
            ' Outside advanced mode these result sections are hidden.
            If TypeOf interface3_0 Is TransytResults.FlowsAndSignalsModel Or TypeOf interface3_0 Is TransytResults.SideStopsAndDelays Or TypeOf interface3_0 Is TransytResults.SideQueuesAndBlocking Or TypeOf interface3_0 Is TransytResults.SideFlareResults Then
                If Not dataFile_0.Data.Mode.AdvancedMode.Value Then
                    class695_0.VisibleInReport = False
                End If
            End If
            Return class695_0
        End Function

    End Class
End Namespace
