' Reports pedestrian crossing signal problems to a validation collector. Three error helpers each
' word their message differently for a blank reference and for one that names a missing item. A
' fourth check warns about the phase a crossing uses. Every message is translated, formatted with
' the crossing's ID and attached to the crossing's Signals object, so each issue points at the
' same place in the data.
Imports TRANSYTDataModel.TRANSYTData
Imports ValidationResults
Imports Localisation

Namespace App.PedestrianValidation

Partial Friend Class PedestrianCrossingSignalChecks

    ''' <summary>
    ''' An empty controller reference and one naming a controller that does not exist get
    ''' different messages.
    ''' </summary>
    Private Shared Sub MissingControllerStreamError(ByVal issues As ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal crossing As PedestrianCrossing)
        If crossing.Signals.ControllerStream.Value = "" Then
            issues.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0} does not reference a Controller Stream"), crossing.UniqueID.Value), String.Empty, crossing.Signals)
        Else
            ' The reference is quoted in the message so the user can see which controller stream
            ' name failed to resolve.
            issues.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Controller Stream {1} is missing."), crossing.UniqueID.Value, crossing.Signals.ControllerStream.Value), String.Empty, crossing.Signals)
        End If
    End Sub

    ''' <summary>
    ''' This follows the controller check. The non-blank message also names the controller stream,
    ''' since a phase ID only has meaning within its stream.
    ''' </summary>
    Private Shared Sub MissingSignalPhaseError(ByVal issues As ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal crossing As PedestrianCrossing)
        If crossing.Signals.Phase.Value = "" Then
            issues.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0} does not reference a Signal Phase."), crossing.UniqueID.Value), String.Empty, crossing.Signals)
        Else
            issues.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Controller Stream {1} Signal Phase {2} is missing."), crossing.UniqueID.Value, crossing.Signals.ControllerStream.Value, crossing.Signals.Phase.Value), String.Empty, crossing.Signals)
        End If
    End Sub

    ''' <summary>
    ''' Both branches raise an error. A blank Phase2 value is reported as a Phase 2 that is declared
    ''' but points at nothing, rather than being ignored.
    ''' </summary>
    Private Shared Sub MissingSignalPhase2Error(ByVal issues As ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal crossing As PedestrianCrossing)
        If crossing.Signals.Phase2.Value = "" Then
            issues.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0} declares a Signal Phase 2 but does not reference an existing Signal Phase."), crossing.UniqueID.Value), String.Empty, crossing.Signals)
        Else
            issues.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Controller Stream {1} Signal Phase 2 {2} is missing."), crossing.UniqueID.Value, crossing.Signals.ControllerStream.Value, crossing.Signals.Phase2.Value), String.Empty, crossing.Signals)
        End If
    End Sub

    ''' <summary>
    ''' A crossing is expected on a pedestrian phase, and the phase should run in the controller's
    ''' current stage sequence; either failure is a signals warning.
    ''' </summary>
    Private Shared Sub CheckSignalPhase(ByVal issues As ValidationIssueCollector, ByVal dataFile As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal crossing As PedestrianCrossing, ByVal phase As SignalPhase)
        ' A phase type other than pedestrian only warns and does not return early, so the stage
        ' check below still runs for the same phase.
        If phase.Type.Value <> Global.Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
            issues.AddIssue(dataFile, ViewMode.SignalsWarning, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0}: Phase {1} phase type is {2}, expected pedestrian."), crossing.UniqueID.Value, phase.UniqueID.Value, phase.Type.Value), String.Empty, crossing.Signals)
        End If

        ' The phase's grandparent is taken as its controller stream. The assignment needs that
        ' object to be a ControllerStream.
        Dim controller As ControllerStream = phase.Parent.Parent
        ' When the controller has no sequence selected, the stage check is skipped and no warning
        ' is raised.
        If controller.UseSequenceObj IsNot Nothing Then
            ' The phase counts as running if any library stage in the sequence has a
            ' phases-in-stage CSV value that contains the phase's ID. A count of zero triggers the
            ' warning.
            If (From stage As LibraryStage In controller.UseSequenceObj.GetLibraryStages() Where stage.PhasesInStage.ValueCsv.Contains(phase.UniqueID.Value)).Count = 0 Then
                ' This issue uses the general Warning level, unlike the SignalsWarning raised for
                ' a wrong phase type above.
                issues.AddIssue(dataFile, ViewMode.Warning, Translator.Translate("Pedestrian Crossing Signals"), String.Format(Translator.Translate("Pedestrian Crossing {0} controlling phase {1} never runs in the current stage sequence."), crossing.UniqueID.Value, phase.UniqueID.Value), String.Empty, crossing.Signals)
            End If
        End If
    End Sub

End Class

End Namespace
