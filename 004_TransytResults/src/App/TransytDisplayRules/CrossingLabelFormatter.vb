' Decides how a report section for a pedestrian crossing is shown. The model object goes through a
' series of independent type checks, and each check may hide the section or rewrite its heading.
' The same section is then returned. No check sets VisibleInReport back to True, so once a section
' is hidden it stays hidden, and a later heading change replaces an earlier one.
Namespace App.TransytDisplayRules
    Friend Class CrossingLabelFormatter


        Public Shared Function FormatCrossingLabel(dataFile As Framework.DataFileNS.DataFile, pedestrianCrossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing, modelObject As Core.IModelObject, section As DataEditorFields.ReportSection) As DataEditorFields.ReportSection

            ' Conflict results are hidden unless the crossing allows walking on red. A
            ' ConflictsConflict that passes this check still gets its heading rewritten further
            ' down.
            If TypeOf modelObject Is TransytResults.PedestrianCrossingConflicts Or TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.ConflictsConflict Then
                If Not pedestrianCrossing.AllowWalkOnRed.Value Then
                    section.VisibleInReport = False
                End If
            End If

            If TypeOf modelObject Is TransytResults.SideVehicleSummary Then
                section.VisibleInReport = False
            End If

            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.Side Then

                ' The walk-on-red flag is read from the side's own Parent, not from the
                ' pedestrianCrossing argument. When that flag is off, the heading is left as it
                ' is.
                If (CType(modelObject, TRANSYTDataModel.TRANSYTData.Side)).Parent.AllowWalkOnRed.Value Then

                    ' The heading is trimmed before the suffix is added, so "Side 1 " becomes
                    ' "Side 1 Pavement" through the translated pattern. A style other than
                    ' Pavement or Island throws.
                    Select Case (CType(modelObject, TRANSYTDataModel.TRANSYTData.Side)).PedestrianCrossingStyle.Value

                        Case TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement
                            'Only modify text when displaying this, because otherwise we can't change it back?!
                            section.Heading = String.Format(Localisation.Translator.Translate("{0} Pavement"), section.Heading.Trim())

                        Case TransytResults.PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island
                            'Only modify text when displaying this, because otherwise we can't change it back?!
                            section.Heading = String.Format(Localisation.Translator.Translate("{0} Island"), section.Heading.Trim())

                        Case Else
                            Throw New Exception("Unknown Side Style")
                    End Select

                End If

            End If
            If TypeOf modelObject Is TRANSYTDataModel.TRANSYTData.ConflictsConflict Then
                Dim conflictsConflict As TRANSYTDataModel.TRANSYTData.ConflictsConflict = CType(modelObject, TRANSYTDataModel.TRANSYTData.ConflictsConflict)
                ' The whole heading is replaced by the opposing item: the traffic stream or the
                ' link, depending on the controlling type. Any other controlling type throws.
                Select Case conflictsConflict.ControllingType.Value
                    Case TransytResults.ControllingTypeSetting.ControllingType.TrafficStream
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), conflictsConflict.ControllingTrafficStream.Value)
                    Case TransytResults.ControllingTypeSetting.ControllingType.LinkShare
                        section.Heading = String.Format(Localisation.Translator.Translate("Opposed by {0}"), conflictsConflict.ControllingLink.Value)
                    Case Else
                        Throw New NotImplementedException("Unknown Item")
                End Select
            End If
            If TypeOf modelObject Is TransytResults.SideFlareResults Or TypeOf modelObject Is TransytResults.SideFuelResults Then
                section.VisibleInReport = False
            End If
            ' Outside advanced mode these detailed results are hidden. SideFlareResults is hidden
            ' by the block above whatever the mode.
            If TypeOf modelObject Is TransytResults.FlowsAndSignalsModel Or TypeOf modelObject Is TransytResults.SideStopsAndDelays Or TypeOf modelObject Is TransytResults.SideQueuesAndBlocking Or TypeOf modelObject Is TransytResults.SideFlareResults Then
                If Not dataFile.Data.Mode.AdvancedMode.Value Then
                    section.VisibleInReport = False
                End If
            End If
            Return section
        End Function

    End Class
End Namespace
