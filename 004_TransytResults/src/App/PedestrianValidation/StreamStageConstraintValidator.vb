' Checks the stage-constraint settings of each controller stream whose EnableStageConstraint flag
' is on, and adds every finding as an Error2 issue under "Stage Constraints", attached to the
' stream's Optimisation object. For each such stream it checks the first library stage against the
' stream itself and records the stream in a list of first streams. It then resolves
' ControllerStream2 through the network and checks the second library stage against that other
' stream. Streams with the flag off produce no issues, and one stream can produce several issues
' in a single pass.
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel
Imports ValidationResults

Namespace App.PedestrianValidation
Friend Class StreamStageConstraintValidator
    Public Shared Sub CheckStreamStageConstraints(errors As ValidationIssueCollector, dataFile As DataFileTransyt)
        ' Filled as the loop goes. A stream is reported at the Contains check if the same object
        ' is reached again after it has been added.
        Dim firstControllerStreams As New List(Of TRANSYTData.ControllerStream)
        For Each controllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams

            ' This flag is the only gate. Every check below applies only to streams that opted in.
            If controllerStream.Optimisation.EnableStageConstraint.Value = True Then

                If controllerStream IsNot Nothing Then
                    ' A blank ID is reported first, so the lookup in the ElseIf only ever runs
                    ' with a non-empty stage ID.
                    If controllerStream.Optimisation.LibraryStage1.Value = String.Empty Then
                        errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                               Translator.Translate("Library Stage ID cannot be blank. Please enter valid stage for controller stream {0}."),
                                                               controllerStream.UniqueID.Value), "", controllerStream.Optimisation)

                    ElseIf controllerStream.getLibraryStageObjByID(controllerStream.Optimisation.LibraryStage1.Value) Is Nothing Then
                        ' The stage lookup is made on this stream itself, so an ID that exists
                        ' only on another stream is still reported here.
                        errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                               Translator.Translate("Libary Stage ID: {0} is not valid. Please enter valid stage for controller stream {1}."),
                                                               controllerStream.Optimisation.LibraryStage1.Value, controllerStream.UniqueID.Value), "", controllerStream.Optimisation)

                    End If
                    ' The list's Contains uses the default equality of ControllerStream to decide
                    ' whether the stream was already recorded.
                    If firstControllerStreams.Contains(controllerStream) Then
                        errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                                Translator.Translate("Controller Stream: {0} cannot be specified as the first controller stream more than once."), controllerStream.UniqueID.Value), "", controllerStream.Optimisation)
                    Else
                        firstControllerStreams.Add(controllerStream)
                    End If

                Else
                    errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                                Translator.Translate("Start Controller Stream :Controller Stream ID {0} is not valid. Please enter valid controller stream ID"), controllerStream.UniqueID.Value), "", controllerStream.Optimisation)

                End If
                ' This compares the stream's own ID with its target ID as values. Checking does
                ' not stop here, so the second-stage checks below still run for a self-reference.
                If controllerStream.UniqueID.Value = controllerStream.Optimisation.ControllerStream2.Value Then
                    errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(Translator.Translate("Stage locking cannot be applied on same controller streams.")), "", controllerStream.Optimisation)
                End If

                ' Nothing means that no stream in the network matches the ID, including when the
                ' ID is empty. That case is reported in the Else branch.
                Dim controllerStream2 = dataFile.TransytData.Network.GetControllerStream(controllerStream.Optimisation.ControllerStream2.Value)
                If controllerStream2 IsNot Nothing Then
                    ' The order is the same as for the first stage: blank first, then a lookup.
                    ' Here the lookup is made on controllerStream2, and the messages name
                    ' ControllerStream2's ID rather than this stream's.
                    If controllerStream.Optimisation.LibraryStage2.Value = String.Empty Then
                        errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                               Translator.Translate("Library Stage ID cannot be blank. Please enter valid stage for controller stream {0}."),
                                                               controllerStream.Optimisation.ControllerStream2.Value), "", controllerStream.Optimisation)
                    ElseIf controllerStream2.getLibraryStageObjByID(controllerStream.Optimisation.LibraryStage2.Value) Is Nothing Then
                        errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                               Translator.Translate("Library Stage ID: {0} is not valid. Please enter valid stage for controller stream {1}."),
                                                               controllerStream.Optimisation.LibraryStage2.Value, controllerStream.Optimisation.ControllerStream2.Value), "", controllerStream.Optimisation)
                    End If
                Else
                    ' The raw ControllerStream2 value goes into the message as entered, so it may
                    ' be empty.
                    errors.AddIssue(dataFile, ViewMode.Error2, Translator.Translate("Stage Constraints"), String.Format(
                                                           Translator.Translate("To ControllerStream: Controller Stream ID {0} is not valid. Please enter valid controller stream ID"), controllerStream.Optimisation.ControllerStream2.Value), "", controllerStream.Optimisation)

                End If

            End If

        Next
    End Sub


End Class
End Namespace
