' Converts between the imported network data and the signal optimisation model, in both
' directions. BuildNetwork reads network-wide displacement bounds and penalties into a SignalPlan,
' then builds each controller stream through CreateControllerStream. Each stream gets its stages
' first, then its phases with their green periods, then its intergreen matrix. The plan is then
' given, in order, the streams with their optimisation groups, the stage constraints, and the
' stream and stage groupings derived from those constraints. WriteResultsBack later copies green
' period times, stage times and stage end lists from the plan back into the data, matching streams
' by id and stages by index.
Namespace SignalControl
Friend Class TransytModelBuilder
    Public Shared Function BuildNetwork(ByVal data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA) As SignalPlan

        'OPTIMISER CONFIG
        Dim config As SignalPlan

        Dim optOptions As TransytResults.NetworkOptionsSection = data.Network.NetworkOptions
        Dim displaceMinBounds As Integer = optOptions.SignalsOptions.StartDisplacement.Value
        Dim displaceMaxBounds As Integer = optOptions.SignalsOptions.EndDisplacement.Value
        Dim minimumBrokenPenalty As Double = optOptions.SignalsOptions.Advanced.PhaseMinimumBrokenPenalty.Value
        Dim maximumBrokenPenalty As Double = optOptions.SignalsOptions.Advanced.PhaseMaximumBrokenPenalty.Value
        Dim intergreenBrokenPenalty As Double = optOptions.SignalsOptions.Advanced.IntergreenBrokenPenalty.Value

        'store global optimiser settings
        config = New SignalPlan(displaceMinBounds, displaceMaxBounds, minimumBrokenPenalty, maximumBrokenPenalty, intergreenBrokenPenalty)

        ' Keyed by stream id, so a duplicated id in the data makes Add throw.
        Dim controllerStreams As New Dictionary(Of String, ControllerStreamModel)

        For Each con As TRANSYTDataModel.TRANSYTData.ControllerStream In data.Network.ControllerStreams.ControllerStreams
            Dim newCon As ControllerStreamModel = CreateControllerStream(config, con)
            controllerStreams.Add(newCon.Id, newCon)
        Next

        'Set Optimisation hierarchy
        Dim tempList As List(Of String) = data.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv

        ' Each entry of the optimisation order names one stream, and a leading dash joins that
        ' stream to the group of the entries after it. For example, -A, B, C gives groups {A, B}
        ' then {C}. Trim strips dashes from both ends before the lookup, and a name not among the
        ' streams throws KeyNotFoundException. Streams that the order list never names end up in
        ' no group.
        Dim orderedOptimisation As New List(Of ControllerGroup)

        Dim vect As New List(Of ControllerStreamModel)

        'cycle through optimisation hierarchy instructions
        For Each optStr As String In tempList
            'add controller to the vector
            vect.Add(controllerStreams(optStr.Trim("-"c)))
            'if it contains a "-" do not add the vector to the hierarchy yet, otherwise add
            If optStr.StartsWith("-") = False Then
                ' ControllerGroup keeps this list itself, so a new list is started for the next
                ' group instead of clearing this one. Its constructor also throws if the chained
                ' streams differ in cycle time.
                orderedOptimisation.Add(New ControllerGroup(vect))
                vect = New List(Of ControllerStreamModel)
            End If
        Next

        'anything left has not been optimised add to the end
        If vect.Count > 0 Then
            ' Only reached when the last entries all carry a dash: A, -B, -C gives {A} then {B,
            ' C}.
            orderedOptimisation.Add(New ControllerGroup(vect))
        End If

        config.LoadStreams(controllerStreams, orderedOptimisation)


        Dim linkedStages As New List(Of StageConstraint)

        For Each csData As TRANSYTDataModel.TRANSYTData.ControllerStream In data.Network.ControllerStreams.ControllerStreams
            ' A stream with stage constraints enabled names one of its own stages and one stage of
            ' a second stream, each by library stage id. Each id is turned into a stage index by
            ' scanning that stream's resultant stages, and the index stays -1 when no stage
            ' matches.
            If csData.Optimisation.EnableStageConstraint.Value = True Then
                Dim stageIdx1 As Integer = -1
                Dim controllerStreamAobj As TRANSYTDataModel.TRANSYTData.ControllerStream
                For Each stg As TRANSYTDataModel.TRANSYTData.ResultantStage In csData.Stages.Stages
                    If stg.LibraryStageID.Value = csData.Optimisation.LibraryStage1.Value Then
                        stageIdx1 = stg.Index.Value
                        Exit For
                    End If
                Next
                Dim stageIdx2 As Integer
                controllerStreamAobj = data.Network.GetControllerStream(csData.Optimisation.ControllerStream2.Value)
                stageIdx2 = -1
                For Each stg As TRANSYTDataModel.TRANSYTData.ResultantStage In controllerStreamAobj.Stages.Stages
                    If stg.LibraryStageID.Value = csData.Optimisation.LibraryStage2.Value Then
                        stageIdx2 = stg.Index.Value
                        Exit For
                    End If
                Next
                Dim controller1 As ControllerStreamModel = controllerStreams(csData.UniqueID.Value)
                Dim controller2 As ControllerStreamModel = controllerStreams(controllerStreamAobj.UniqueID.Value)
                Dim stage1 As Stage = Nothing
                Dim stage2 As Stage = Nothing
                ' The index is then matched to a stage model by Id. If none matches, the stage
                ' stays Nothing and is stored that way in the constraint.
                For Each tstage As Stage In controller1.TRANSYTStages.Values
                    If tstage.Id = stageIdx1 Then
                        stage1 = tstage
                    End If
                Next
                For Each tstage As Stage In controller2.TRANSYTStages.Values
                    If tstage.Id = stageIdx2 Then
                        stage2 = tstage
                    End If
                Next
                Dim hasStartConstrain As Boolean = False
                Dim hasEndConstrain As Boolean = False
                ' StartTime locks only the starts, EndTime only the ends, and StartAndEndTime
                ' both. Any other lock type leaves both flags False, and such a constraint then
                ' adds no pairing below.
                If csData.Optimisation.LockType.Value = BendContracts.LockType.LockTypeValue.StartTime Or csData.Optimisation.LockType.Value = BendContracts.LockType.LockTypeValue.StartAndEndTime Then
                    hasStartConstrain = True
                End If
                If csData.Optimisation.LockType.Value = BendContracts.LockType.LockTypeValue.EndTime Or csData.Optimisation.LockType.Value = BendContracts.LockType.LockTypeValue.StartAndEndTime Then
                    hasEndConstrain = True
                End If
                Dim startOffset As Integer = csData.Optimisation.LockedStartOffset.Value
                Dim endOffset As Integer = csData.Optimisation.LockedEndOffset.Value
                linkedStages.Add(New StageConstraint(stage1, stage2, hasStartConstrain, hasEndConstrain, startOffset, endOffset))
            End If
        Next

        config.LoadConstraints(linkedStages)

        ' Each stream and each stage starts in a group containing only itself, and the pairing
        ' loop then adds linked partners to these lists.
        Dim con1Stages As New Dictionary(Of ControllerStreamModel, List(Of ControllerStreamModel))
        Dim stage1Stages As New Dictionary(Of Stage, List(Of Stage))

        For Each con As ControllerStreamModel In controllerStreams.Values
            con1Stages.Add(con, New List(Of ControllerStreamModel)({con}))
            For Each st As Stage In con.TRANSYTStages.Values
                stage1Stages.Add(st, New List(Of Stage)({st}))
            Next
        Next

        'Note: I am asuming that only stages are linked and not the same phases active at different times
        'Pairing phases at the same time global
        For Each lnk As StageConstraint In linkedStages
            ' Any lock links the two streams in both directions. The Contains checks keep the
            ' lists free of repeats when several constraints join the same pair. Only direct
            ' partners are added, so links A-B and B-C leave A's list as {A, B}.
            If lnk.HasStartConstraint Or lnk.HasEndConstraint Then
                If Not con1Stages(lnk.Stage1.Controller).Contains(lnk.Stage2.Controller) Then
                    con1Stages(lnk.Stage1.Controller).Add(lnk.Stage2.Controller)
                End If
                If Not con1Stages(lnk.Stage2.Controller).Contains(lnk.Stage1.Controller) Then
                    con1Stages(lnk.Stage2.Controller).Add(lnk.Stage1.Controller)
                End If
            End If
            'Pairing identical stages
            If lnk.HasStartConstraint Then
                ' A start lock pairs the two stages themselves, in both directions.
                If Not stage1Stages(lnk.Stage1).Contains(lnk.Stage2) Then
                    stage1Stages(lnk.Stage1).Add(lnk.Stage2)
                End If
                If Not stage1Stages(lnk.Stage2).Contains(lnk.Stage1) Then
                    stage1Stages(lnk.Stage2).Add(lnk.Stage1)
                End If
            End If
            'Pairing consequetive stages
            If lnk.HasEndConstraint Then
                ' An end lock pairs the NextStage of each linked stage rather than the stages
                ' themselves, in both directions.
                If Not stage1Stages(lnk.Stage1.NextStage).Contains(lnk.Stage2.NextStage) Then
                    stage1Stages(lnk.Stage1.NextStage).Add(lnk.Stage2.NextStage)
                End If
                If Not stage1Stages(lnk.Stage2.NextStage).Contains(lnk.Stage1.NextStage) Then
                    stage1Stages(lnk.Stage2.NextStage).Add(lnk.Stage1.NextStage)
                End If
            End If
        Next

        ' The groupings reach the plan last, after the streams, optimisation groups and
        ' constraints have been loaded.
        config.LoadGroups(con1Stages, stage1Stages)

        Return config

    End Function

    Private Shared Function CreateControllerStream(ByVal plan As SignalPlan, ByVal con As TRANSYTDataModel.TRANSYTData.ControllerStream) As ControllerStreamModel

        Dim controllerID As String = con.UniqueID.Value
        Dim cycleTime As Integer = con.CycleTime.Value
        Dim optimisationLevel As TypeC = TypeC.None
        ' OffsetsOnly maps to Offset2 and Full to Splits. A value outside the three cases keeps
        ' the None default.
        Select Case con.Optimisation.OptimisationLevel.Value
            Case Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.None
                optimisationLevel = TypeC.None
            Case Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.OffsetsOnly
                optimisationLevel = TypeC.Offset2
            Case Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel.MetaEnumControllerOptimisationLevel.Full
                optimisationLevel = TypeC.Splits
        End Select
        Dim autoRedistribute As Boolean = con.Optimisation.AutoRedistribute.Value
        Dim StageSequence As TRANSYTDataModel.TRANSYTData.StageSequence = con.UseSequenceObj
        ' The stream's selected stage sequence is required. Without it the exception leaves
        ' BuildNetwork and no plan is returned.
        If StageSequence Is Nothing Then
            Throw New Exception("No Stage Sequence")
        End If
        Dim stageSeq_equalLengthMultipleCycling As Boolean = StageSequence.EqualLengthMultipleCycling.Value
        Dim multipleCycling As Integer = 1
        ' Multiple cycling only applies when equal-length multiple cycling is switched on. Double,
        ' triple and quadruple give 2, 3 and 4, and anything else stays 1.
        If stageSeq_equalLengthMultipleCycling Then
            If StageSequence.MultipleCycling.Value = BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.[Double] Then multipleCycling = 2
            If StageSequence.MultipleCycling.Value = BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Triple Then multipleCycling = 3
            If StageSequence.MultipleCycling.Value = BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.Quadruple Then multipleCycling = 4
        End If

        Dim signalControllerStreamConfig As New ControllerStreamModel(plan, controllerID, cycleTime, optimisationLevel, autoRedistribute, stageSeq_equalLengthMultipleCycling, multipleCycling)

        Dim con1Stages As New Dictionary(Of Integer, Stage)
        ' Stages are built in sorted order and keyed by their index, which green periods and
        ' constraints later use to find them. A repeated index makes Add throw.
        Dim tempStages As List(Of TRANSYTDataModel.TRANSYTData.ResultantStage) = con.Stages.Stages.ToSortedList
        For Each resultStage As TRANSYTDataModel.TRANSYTData.ResultantStage In tempStages
            Dim trnStage As Stage = CreateStage(signalControllerStreamConfig, resultStage)
            con1Stages.Add(trnStage.Id, trnStage)
        Next

        Dim controllerPhases As New Dictionary(Of String, ControllerStreamPhase)

        ' Phases are built only after all stages exist, because each green period looks up its
        ' starting and ending stages by index.
        For Each phs As TRANSYTDataModel.TRANSYTData.SignalPhase In con.Phases.Phases
            Dim ph As ControllerStreamPhase = CreatePhase(signalControllerStreamConfig, phs, con1Stages)
            controllerPhases.Add(ph.Id, ph)
        Next

        ' Every ordered pair of phases, including a phase with itself, starts at -1. Only matrix
        ' entries that name two known phases and carry a non-negative value overwrite it, so -1
        ' remains for pairs the data leaves unset or negative.
        Dim intergreens As New Dictionary(Of ControllerStreamPhase, Dictionary(Of ControllerStreamPhase, Integer))
        For Each ph As ControllerStreamPhase In controllerPhases.Values
            intergreens.Add(ph, New Dictionary(Of ControllerStreamPhase, Integer))
            For Each ph2 As ControllerStreamPhase In controllerPhases.Values
                intergreens(ph).Add(ph2, -1)
            Next
        Next

        For Each ig As TRANSYTDataModel.TRANSYTData.IGelement In con.IntergreenMatrix.IGelements
            Dim FromPhase As String = ig.FromPhase.Value
            Dim ToPhase As String = ig.ToPhase.Value
            If controllerPhases.ContainsKey(FromPhase) AndAlso controllerPhases.ContainsKey(ToPhase) Then
                Dim con1 As ControllerStreamPhase = controllerPhases(FromPhase)
                Dim con2 As ControllerStreamPhase = controllerPhases(ToPhase)
                Dim value As Integer = ig.Value.Value
                If value >= 0 Then
                    intergreens(con1)(con2) = value
                End If
            End If
        Next

        ' Load receives the stages, phases and intergreens together, once all three are complete.
        signalControllerStreamConfig.Load(con1Stages, controllerPhases, intergreens)

        Return signalControllerStreamConfig

    End Function

    Private Shared Function CreateStage(ByVal controller As ControllerStreamModel, ByVal resultantStage As TRANSYTDataModel.TRANSYTData.ResultantStage) As Stage

        ' Passes the stage index (which becomes the stage Id), TRANSYTStageStart, the stage
        ' minimum and the preceding interstage length.
        Return New Stage(controller, resultantStage.Index.Value, resultantStage.TRANSYTStageStart.Value, resultantStage.TRANSYTStageMinimum.Value, resultantStage.TRANSYTPrecedingInterstage.Value)

    End Function

    Private Shared Function CreatePhase(ByVal controller As ControllerStreamModel, ByVal signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase, ByVal con1Stages As Dictionary(Of Integer, Stage)) As ControllerStreamPhase

        Dim transytPhaseID As String = signalPhase.UniqueID.Value
        Dim minimumGreen As Integer = signalPhase.MinimumGreen.Value
        Dim maximumGreen As Integer = signalPhase.MaximumGreen.Value
        Dim startDisplacement As Integer = signalPhase.RelativeStartDisplacement.Value
        Dim endDisplacement As Integer = signalPhase.RelativeEndDisplacement.Value
        Dim isPedestrian As Boolean = signalPhase.Type.Value = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian
        Dim blackoutTime As Integer = signalPhase.BlackoutTime.Value

        Dim controllerPhase As New ControllerStreamPhase(controller, transytPhaseID, minimumGreen, maximumGreen, startDisplacement, endDisplacement, isPedestrian, blackoutTime)

        Dim phaseGreens As New List(Of PhaseGreenPeriod)
        ' Green periods keep the data's order, and WriteResultsBack relies on that order to write
        ' each period back by position.
        For Each trnPhase As TRANSYTDataModel.TRANSYTData.GreenPeriod In signalPhase.GreenPeriods.GreenPeriods
            phaseGreens.Add(CreateGreenPeriod(controller, controllerPhase, trnPhase, con1Stages))
        Next

        controllerPhase.SetGreenPeriods(phaseGreens)

        Return controllerPhase

    End Function
    Private Shared Function CreateGreenPeriod(ByVal controller As ControllerStreamModel, ByVal controllerPhase As ControllerStreamPhase, ByVal trnPhaseGreen As TRANSYTDataModel.TRANSYTData.GreenPeriod, ByVal TransytStages As Dictionary(Of Integer, Stage)) As PhaseGreenPeriod

        ' Both stages are looked up by stage index in the stream's stage dictionary; an index with
        ' no stage throws KeyNotFoundException.
        Return New PhaseGreenPeriod(controller, controllerPhase, TransytStages(trnPhaseGreen.TRANSYTStartingStage.Value), TransytStages(trnPhaseGreen.TRANSYTEndingStage.Value), trnPhaseGreen.TRANSYTStartLag.Value, trnPhaseGreen.TRANSYTEndLag.Value)

    End Function
    Public Shared Sub WriteResultsBack(ByVal plan As SignalPlan, ByVal data As TRANSYTDataModel.TRANSYTData.TRANSYTDATA)

        For Each c2 As ControllerStreamModel In plan.ControllerStreams.Values

            Dim transytControllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = data.Network.GetControllerStream(c2.Id)

            For Each phase As ControllerStreamPhase In c2.Phases.Values
                Dim greenTimes As Integer = 1
                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    ' Green periods are written back by 1-based position within the phase,
                    ' matching the order CreatePhase read them in. Only the actual (undisplaced)
                    ' start and end times are stored.
                    Dim transytPhase As TRANSYTDataModel.TRANSYTData.GreenPeriod = transytControllerStream(phase.Id)(greenTimes)

                    transytPhase.StartTime.Value = greenPeriod.ActualStartTime
                    transytPhase.EndTime.Value = greenPeriod.ActualEndTime

                    greenTimes = greenTimes + 1
                Next
            Next

            For Each trnStage As Stage In c2.TRANSYTStages.Values

                Dim transytStage As TRANSYTDataModel.TRANSYTData.ResultantStage = transytControllerStream.getResultantStageObjByIndex(trnStage.Id)

                ' StageStart is the stage start time plus its interstage length, wrapped into the
                ' cycle: with cycle 90, start 85 and interstage 7, it is 2. The unwrapped start
                ' time goes separately into TRANSYTStageStart.
                transytStage.StageStart.Value = (trnStage.StartTime + trnStage.InterstageLength) Mod c2.CycleTime
                transytStage.StageEnd.Value = trnStage.EndTime
                transytStage.TRANSYTStageStart.Value = trnStage.StartTime

            Next


            Dim baseStageEnds As New List(Of String)
            Dim multipleCyclingStageEnds As New List(Of String)
            ' Stage ends are split by the data's base-stage flag into a base list and a
            ' multiple-cycling list. Each end is written as integer text, in the order the
            ' stream's stage dictionary yields the stages.
            For Each trnStage As Stage In c2.TRANSYTStages.Values
                If transytControllerStream.getResultantStageObjByIndex(trnStage.Id).IsBaseStage.Value = True Then
                    baseStageEnds.Add(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(trnStage.EndTime))
                Else
                    multipleCyclingStageEnds.Add(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(trnStage.EndTime))
                End If
            Next

            ' Both lists go to the stream's selected stage sequence, replacing its stored end
            ' lists.
            Dim stageSeqID As String = transytControllerStream.UseSequence.Value
            Dim seq As TRANSYTDataModel.TRANSYTData.StageSequence = transytControllerStream.getStageSequenceObjByID(stageSeqID)
            seq.StageEnds.ValueCsv = baseStageEnds
            seq.MultipleCyclingStageEnds.ValueCsv = multipleCyclingStageEnds

        Next

    End Sub

End Class
End Namespace
