' Checks that a signal-controlled traffic stream points at a controller stream and signal phases
' that exist, and that those phases fit the stream. Validate is the only entry point and hands
' each problem to the private helpers, which report it through the ValidationIssueCollector. No
' helper throws or stops validation, so one stream can produce several issues in a single call.
' Each phase that is found is checked in a fixed order: first its phase type, then whether any
' stage of the controller's sequences runs it. Phase 2 is looked at only when the stream enables
' it.
Imports System.Linq
Imports TRANSYT.DataFileNS
Imports Framework.FrameworkData
Imports Localisation
Imports ValidationResults
Imports DataTypes
Imports TRANSYTDataModel
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT.FileValidation.Validators

    ''' <summary>
    ''' Holds only shared methods and keeps no state, so every call works only from the arguments
    ''' passed in.
    ''' </summary>
    Public Class ValidatorSignalsControllingItemsExistTrafficStream

#Region "Public Methods"
        ''' <summary>
        ''' Runs every check for one traffic stream and writes the results to errorHandler. It
        ''' returns nothing, and a stream that passes every check adds no issue at all.
        ''' </summary>
        Public Shared Sub Validate(ByVal errorHandler As ValidationIssueCollector, ByVal transytFile As DataFileTransyt, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream)

            ' Streams that are not signalised have no controller references, so none of the checks
            ' below apply to them.
            If Not stream.IsSignalControlled.Value Then
                Return
            End If

            ' The lookup uses the referenced controller ID. A result of Nothing covers both an
            ' empty reference and an ID that matches no controller, and
            ' MissingControllerStreamError tells these two cases apart.
            Dim controller = transytFile.TransytData.Network.GetControllerStream(stream.Signals.ControllerStream.Value)
            If controller Is Nothing Then
                MissingControllerStreamError(errorHandler, transytFile, stream)
            Else
                ' The controller is indexed by phase ID. A result of Nothing means this controller
                ' has no phase with that ID, including when the reference is empty.
                Dim phase = controller(stream.Signals.Phase.Value)
                If phase Is Nothing Then
                    'This will happen if the phase is not referenced
                    MissingSignalPhaseError(errorHandler, transytFile, stream)
                Else
                    'Checks the signal phase type
                    CheckSignalPhaseType(errorHandler, transytFile, stream, phase)

                    'Checks to see if it reaches stage combination
                    CheckControllerStreamReachesTrafficStream(errorHandler, transytFile, controller, stream, phase.UniqueID.Value)

                End If

                ' Phase 2 is checked whether or not phase 1 was found. A stream whose two phase
                ' references are both broken therefore gets two separate errors.
                If stream.Signals.Phase2Enabled.Value Then
                    Dim controllerPhase2 = controller(stream.Signals.Phase2.Value)
                    If controllerPhase2 Is Nothing Then
                        MissingSignalPhase2Error(errorHandler, transytFile, stream)
                    Else
                        'Checks the signal phase type
                        CheckSignalPhaseType(errorHandler, transytFile, stream, controllerPhase2)

                        'Checks to see if phase reaches stage combination
                        CheckControllerStreamReachesTrafficStream(errorHandler, transytFile, controller, stream, controllerPhase2.UniqueID.Value)
                    End If

                End If
            End If

        End Sub
#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Picks the message by whether the reference is blank. An empty ID reads as "does not
        ''' reference"; a non-empty ID that was not found is named as missing.
        ''' </summary>
        Private Shared Sub MissingControllerStreamError(ByVal errorHandler As ValidationIssueCollector, ByVal transytFile As DataFileTransyt, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream)

            If stream.Signals.ControllerStream.Value = "" Then
                errorHandler.AddIssue(transytFile, ViewMode.Error2, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0} is declared as signalised but does not reference a Controller Stream"), stream.DisplayID.ToString, stream.Signals.ControllerStream.Value), String.Empty, stream.Signals)
            Else
                errorHandler.AddIssue(transytFile, ViewMode.Error2, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0}: Controller Stream {1} is missing."), stream.DisplayID.ToString, stream.Signals.ControllerStream.Value), String.Empty, stream.Signals)
            End If

        End Sub

        ''' <summary>
        ''' Follows the same blank-or-unknown split for the first signal phase. Both messages are
        ''' raised at Error2 severity.
        ''' </summary>
        Private Shared Sub MissingSignalPhaseError(ByVal errorHandler As ValidationIssueCollector, ByVal transytFile As DataFileTransyt, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream)

            If stream.Signals.Phase.Value = "" Then
                errorHandler.AddIssue(transytFile, ViewMode.Error2, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0} is declared as signalised but does not reference a Signal Phase."), stream.DisplayID.ToString, stream.Signals.ControllerStream.Value), String.Empty, stream.Signals)
            Else
                errorHandler.AddIssue(transytFile, ViewMode.Error2, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0}: Controller Stream {1} Signal Phase {2} is missing."), stream.DisplayID.ToString, stream.Signals.ControllerStream.Value, stream.Signals.Phase.Value), String.Empty, stream.Signals)
            End If

        End Sub

        ''' <summary>
        ''' Follows the same split for Signal Phase 2. It is called only when phase 2 is enabled and
        ''' the lookup returned Nothing.
        ''' </summary>
        Private Shared Sub MissingSignalPhase2Error(ByVal errorHandler As ValidationIssueCollector, ByVal transytFile As DataFileTransyt, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream)

            If stream.Signals.Phase2.Value = "" Then
                errorHandler.AddIssue(transytFile, ViewMode.Error2, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0} declares a Signal Phase 2 but does not reference an existing Signal Phase."), stream.DisplayID.ToString, stream.Signals.ControllerStream.Value), String.Empty, stream.Signals)
            Else
                errorHandler.AddIssue(transytFile, ViewMode.Error2, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0}: Controller Stream {1} Signal Phase 2 {2} is missing."), stream.DisplayID.ToString, stream.Signals.ControllerStream.Value, stream.Signals.Phase2.Value), String.Empty, stream.Signals)
            End If

        End Sub

        ''' <summary>
        ''' Adds an issue only for pedestrian, bus, LRT, tram and dummy phase types, and always at
        ''' SignalsWarning severity. Any other phase type passes with no issue.
        ''' </summary>
        Private Shared Sub CheckSignalPhaseType(ByVal errorHandler As ValidationIssueCollector, ByVal transytFile As DataFileTransyt, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal phase As TRANSYTDataModel.TRANSYTData.SignalPhase)
            Select Case phase.Type.Value
                Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian
                    'pedestrians can never be a linked with traffic streams.
                    errorHandler.AddIssue(transytFile, ViewMode.SignalsWarning, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0}: Traffic Stream {0} and Phase {1} phase type is pedestrian, pedestrians cannot use Traffic Streams."), stream.DisplayID.ToString, phase.UniqueID.Value, phase.Type.Value), String.Empty, stream.Signals)
                ' Bus, LRT and tram phases are accepted when the stream's traffic type matches the
                ' phase type. Otherwise a warning says that both were expected to be the phase's
                ' type.
                Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Bus, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT, MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Tram
                    ' An LRT phase is accepted at once when the stream permits trams. Otherwise
                    ' the phase type text must appear inside the stream's traffic type text, so a
                    ' bus phase passes when the traffic type text contains the bus type text.
                    If phase.Type.Value = MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.LRT And stream.TrafficType.TramPermitted Then
                        'OK
                    ElseIf DirectCast(stream.TrafficType, StringNodeBase).Value.Contains(DirectCast(phase.Type, StringNodeBase).Value) Then
                        Return
                    Else
                        errorHandler.AddIssue(transytFile, ViewMode.SignalsWarning, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0}: Traffic Stream {0} and Phase {1} phase type both expected to be {2}."), stream.DisplayID.ToString, phase.UniqueID.Value, phase.Type.Value), String.Empty, stream.Signals)
                    End If

                ' Dummy phases are not rejected. They only raise a warning naming the phase.
                Case MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Dummy
                    'Dummy phases should be deleted
                    errorHandler.AddIssue(transytFile, ViewMode.SignalsWarning, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0} is controlled by dummy phase {1}."), stream.DisplayID.TrafficStream, phase.UniqueID.Value), String.Empty, stream.Signals)

            End Select
        End Sub

        ''' <summary>
        ''' Runs two checks, one against the sequence the controller is currently using and one
        ''' against all of its stage sequences. When UseSequenceObj is Nothing, neither check runs,
        ''' even if stage sequences exist.
        ''' </summary>
        Private Shared Sub CheckControllerStreamReachesTrafficStream(ByVal errorHandler As ValidationIssueCollector, ByVal transytFile As DataFileTransyt, ByVal controller As TRANSYTDataModel.TRANSYTData.ControllerStream, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal unique_id As String)

            'Check controller stream has stage sequences, and passes through correct phase
            If controller.UseSequenceObj IsNot Nothing Then

                'Checks that the currently active stage sequence reaches the stream
                If (From st As LibraryStage In controller.UseSequenceObj.GetLibraryStages() Where st.PhasesInStage.ValueCsv.Contains(unique_id)).Count = 0 Then
                    ' This check uses Warning severity, unlike the SignalsWarning used by the
                    ' other phase checks in this class.
                    errorHandler.AddIssue(transytFile, ViewMode.Warning, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0} controlling phase {1} never runs in the current stage sequence."), stream.DisplayID.TrafficStream, unique_id), String.Empty, stream.Signals)
                End If

                'Checks that the stage sequences reach the stream
                If (From seq In controller.StageSequences.StageSequences From libStage In seq.GetLibraryStages() Where libStage.PhasesInStage.ValueCsv.Contains(unique_id) Select seq).Count = 0 Then
                    ' Lists every sequence ID on the controller in the message, comma-separated,
                    ' because none of them runs the phase. For example, sequences with IDs 1 and 2
                    ' appear as "1,2".
                    Dim sequenceIds = String.Join(",", (From seq In controller.StageSequences.StageSequences Select seq.UniqueID.Value).ToList)
                    errorHandler.AddIssue(transytFile, ViewMode.SignalsWarning, String.Format(Translator.Translate("Traffic Stream Signals")), String.Format(Translator.Translate("Traffic Stream {0} controlling phase {1} never runs in stage sequence {2}."), stream.DisplayID.TrafficStream, unique_id, sequenceIds), String.Empty, stream.Signals)
                End If
            End If ' end control stream from sequence exists
        End Sub

#End Region
    End Class

End Namespace
