' Computes intergreens for one controller stream and writes them into its intergreen matrix. The
' traffic streams, links and pedestrian crossings assigned to the controller become conflict
' nodes, and give-way nodes are linked to their controlling nodes. IntergreenBuilder turns these
' nodes and the controller's phases into phase-to-phase intergreens. These are reduced to the
' largest value per losing/gaining phase pair, and the matrix is then updated under the
' IntergreenOptions flags. Calculate runs these steps in that order and is the only public entry
' point.
Imports ConflictItems
Imports ConflictModel
Imports FrameworkModelUnits
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType

Namespace IntergreenCalculation

    Friend Class IntergreenCalculator

        ''' <summary>
        ''' Null options throw, while a null controller stream returns without doing anything. The
        ''' network scale value is passed unchanged to IntergreenBuilder.
        ''' </summary>
        Public Shared Sub Calculate(theTransytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                    controllerStream As ControllerStream,
                                    calculationOptions As IntergreenOptions)
            If calculationOptions Is Nothing Then Throw New ArgumentNullException("calculationOptions")
            If controllerStream Is Nothing Then Exit Sub
            Dim pcu = theTransytData.Netcon.Scale.Scale.Value
            Dim streamsInController = IntergreenCalculator.GetStreamsInController(theTransytData, controllerStream)
            Dim phases = controllerStream.Phases.Phases
            Dim intgs = IntergreenCalculator.GetMaxIntergreenData(IntergreenBuilder.BuildIntergreens(phases, streamsInController, pcu))
            IntergreenCalculator.UpdateIntergreens(controllerStream, phases, intgs, calculationOptions)
        End Sub

        ''' <summary>
        ''' Collapses every conflict into one value per losing phase and gaining phase, keeping the
        ''' largest. Example: two conflicts from A to B giving 5 s and 120 s become 5 and 99, so 99
        ''' is stored for A to B.
        ''' </summary>
        Private Shared Function GetMaxIntergreenData(conflicts As IEnumerable(Of PhaseIntergreen)) As Dictionary(Of SignalPhase, Dictionary(Of SignalPhase, Integer))
            If conflicts Is Nothing Then Throw New ArgumentNullException("conflicts")
            Dim maxIntergreens = New Dictionary(Of SignalPhase, Dictionary(Of SignalPhase, Integer))
            For Each conflict In conflicts
                Dim losingPhase = conflict.LosingPhase
                Dim gainingPhase = conflict.GainingPhase
                If Not maxIntergreens.ContainsKey(losingPhase) Then
                    maxIntergreens.Add(losingPhase, New Dictionary(Of SignalPhase, Integer))
                End If
                ' Seeding with -1 means the first conflict for a pair always replaces the seed,
                ' because every computed value is at least 0.
                If Not maxIntergreens(losingPhase).ContainsKey(gainingPhase) Then maxIntergreens(losingPhase).Add(gainingPhase, -1)
                Dim existingIntergreen = maxIntergreens(losingPhase)(gainingPhase)
                Dim thisIntergreen As Integer = 0
                ' An explicit time takes precedence over a distance lookup.
                If conflict.IntergreenTimeSeconds.HasValue Then
                    thisIntergreen = conflict.IntergreenTimeSeconds.Value
                    ' Clamped to the range 0 to 99, so 120 becomes 99 and -3 becomes 0.
                    thisIntergreen = Math.Min(thisIntergreen, 99)
                    thisIntergreen = Math.Max(thisIntergreen, 0)
                ElseIf UnitDistance.IsLessThan(conflict.IntergreenDistance,
                                           IntergreenTable.MaximumSupportedDistance) Then
                    thisIntergreen = IntergreenTable.GetIntergreenForDistance(conflict.IntergreenDistance)
                Else
                    ' A distance at or beyond the table's supported maximum gives 0 instead of a
                    ' lookup.
                    thisIntergreen = 0
                End If
                maxIntergreens(conflict.LosingPhase)(conflict.GainingPhase) = Math.Max(thisIntergreen,
                                                                                        existingIntergreen)
            Next
            Return maxIntergreens
        End Function

        ''' <summary>
        ''' Visits every ordered pair of the controller's phases, including each phase paired with
        ''' itself. A matrix value of -1 is treated as empty. FindNewConflictsAndValues takes
        ''' precedence over UpdateExistingValues: it fills only empty cells and leaves set values
        ''' alone. UpdateExistingValues touches only cells that are 0 or more. Example: with an
        ''' existing 6 and a computed 4, IncreaseIntergreensOnly keeps 6, otherwise the cell becomes
        ''' 4.
        ''' </summary>
        Private Shared Sub UpdateIntergreens(controllerStream As ControllerStream,
                                             phases As IEnumerable(Of SignalPhase),
                                             ig As Dictionary(Of SignalPhase, Dictionary(Of SignalPhase, Integer)),
                                             calculationOptions As IntergreenOptions)
            Dim fromPhase As SignalPhase
            Dim toPhase As SignalPhase
            For Each fromPhase In controllerStream.Phases.Phases
                For Each toPhase In controllerStream.Phases.Phases
                    Dim thisintergreen = controllerStream.IntergreenMatrix.FromToElement(fromPhase.UniqueID.Value, toPhase.UniqueID.Value)
                    ' Clearing runs before the other checks, so it also empties pairs with no
                    ' computed value. Those pairs stay -1, and with FindNewConflictsAndValues
                    ' every computed pair is rewritten.
                    If calculationOptions.ClearAllExisting Then thisintergreen.Value.Value = -1
                    If ig.ContainsKey(fromPhase) AndAlso ig(fromPhase).ContainsKey(toPhase) Then
                        ' With UpdateOnlyRelevant set, only pairs whose phases run in consecutive
                        ' stages of the sequence are changed.
                        If Not calculationOptions.UpdateOnlyRelevant OrElse
                           StageContainsBothPhases(controllerStream, thisintergreen) Then
                            If calculationOptions.FindNewConflictsAndValues Then
                                If thisintergreen.Value.Value = -1 Then thisintergreen.Value.Value = ig(fromPhase)(toPhase)
                            ElseIf calculationOptions.UpdateExistingValues Then
                                If thisintergreen.Value.Value >= 0 Then
                                    If calculationOptions.IncreaseIntergreensOnly Then
                                        thisintergreen.Value.Value = Math.Max(ig(fromPhase)(toPhase),
                                                                                     thisintergreen.Value.Value)
                                    Else
                                        thisintergreen.Value.Value = ig(fromPhase)(toPhase)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Walks the sequence's stages as consecutive pairs, starting with the last stage followed
        ''' by the first, so the wrap-around is included. It is true when the from-phase is in one
        ''' stage and the to-phase is in the next. For stages S1, S2, S3 it checks (S3,S1), (S1,S2),
        ''' (S2,S3). A missing sequence or an empty stage list gives False.
        ''' </summary>
        Private Shared Function StageContainsBothPhases(controllerStream As ControllerStream,
                                                        intergreen As IGelement) As Boolean
            Dim stageSequence = controllerStream.UseSequenceObj
            If stageSequence Is Nothing Then Return False
            Dim libraryStages = stageSequence.GetLibraryStages()
            Dim stageNumber As Integer = libraryStages.Count
            Dim LastStage = libraryStages.LastOrDefault
            Dim fromPhase = intergreen.FromPhase.Value
            Dim toPhase = intergreen.ToPhase.Value
            For Each libraryStage As LibraryStage In libraryStages
                If LastStage.PhasesInStage.ValueCsv.Contains(fromPhase) AndAlso
                    libraryStage.PhasesInStage.ValueCsv.Contains(toPhase) Then Return True
                LastStage = libraryStage
            Next
            Return False
        End Function

        ''' <summary>
        ''' Builds one conflict node per traffic stream, link and crossing controlled by this
        ''' controller stream, keyed by the model object itself. A second pass then records give-way
        ''' conflicts between these nodes. Dictionary.Add throws if the same object is added twice.
        ''' </summary>
        Private Shared Function GetStreamsInController(theTransytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA,
                                                       controllerStream As ControllerStream) As IEnumerable(Of ConflictNode)
            Dim trafficItems = New Dictionary(Of Object, ConflictNode)
            For Each trafficStream As TrafficStream In
                TRANSYTDataModel.ReportPartialHelpers.GetTrafficStreams(theTransytData.Network)
                ' Keying by the model object lets the later passes find a controlling object's
                ' node directly.
                If controllerStream.Equals(trafficStream.ControllerStreamObj) Then _
                    trafficItems.Add(trafficStream, ConflictNode.FromTrafficStream(trafficStream))
            Next
            For Each link As Link In theTransytData.Network.Links.Links
                If controllerStream.Equals(link.ControllerStreamObj) Then _
                    trafficItems.Add(link, ConflictNode.FromLink(link))
            Next
            For Each crossing In theTransytData.Network.PedestrianCrossings.PedestrianCrossings
                If controllerStream.Equals(crossing.ControllerStreamObj) Then _
                    trafficItems.Add(crossing, ConflictNode.FromCrossing(crossing))
            Next
            For Each stream As TrafficStream In
                TRANSYTDataModel.ReportPartialHelpers.GetTrafficStreams(theTransytData.Network)
                ' Only give-way streams belonging to this controller are linked. The
                ' opposed-traffic setting chooses per-movement conflicts or all-movement
                ' conflicts, and any other value adds nothing.
                If trafficItems.Keys.Contains(stream) AndAlso
                        stream.IsGiveWay.Value Then
                    Select Case stream.GiveWayData.OpposedTraffic.Value
                        Case MetaEnumGiveWayDataMovementType.Movement
                            For Each movement As Movement In stream.GiveWayData.Movements
                                For Each movementConflict As MovementConflict In movement.Conflicts
                                    Dim controllingObject = movementConflict.GetControllingObject
                                    ' A null controlling object, or one under another controller,
                                    ' is skipped, so conflicts only join nodes of this controller.
                                    If Not controllingObject Is Nothing AndAlso
                                            trafficItems.ContainsKey(controllingObject) Then _
                                        trafficItems(stream).AddGivewayConflict(trafficItems(controllingObject))
                                Next
                            Next
                        Case MetaEnumGiveWayDataMovementType.AllTraffic
                            For Each movementConflict As AllMovementsConflict In stream.GiveWayData.AllMovements.Conflicts
                                Dim controllingObject = movementConflict.GetControllingObject
                                If Not controllingObject Is Nothing AndAlso
                                        trafficItems.ContainsKey(controllingObject) Then _
                                    trafficItems(stream).AddGivewayConflict(trafficItems(controllingObject))
                            Next
                    End Select
                End If
            Next
            For Each link As Link In theTransytData.Network.Links.Links
                ' Give-way links are handled like streams, but their conflicts are read from a
                ' single list.
                If trafficItems.Keys.Contains(link) AndAlso
                        link.IsGiveWay.Value Then
                    For Each linkConflict In link.GiveWayData.Conflicts
                        Dim controllingObject = linkConflict.GetControllingObject
                        If Not controllingObject Is Nothing AndAlso
                                trafficItems.ContainsKey(controllingObject) Then _
                            trafficItems(link).AddGivewayConflict(trafficItems(controllingObject))
                    Next
                End If
            Next
            ' The returned nodes are in dictionary order: streams first, then links, then
            ' crossings.
            Return trafficItems.Values
        End Function

    End Class

End Namespace
