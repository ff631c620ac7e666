' Models signal timings as controller streams, each a ring of stages whose start times within one
' cycle define their lengths, grouped under a signal plan that also holds phases, intergreens,
' offset and green-split groups and stage constraints. Stages are linked to their neighbours when
' a stream's collections are loaded. A stage's end and length are read from the next stage's
' start, so timing changes are made by setting start times. When a stream repeats its stages over
' several equal sub-cycles, advancing or spreading a stage copies its start into the matching
' stage of each other sub-cycle. The plan offers snapshots and restores of all start times,
' validity checks and penalty sums for intergreen overlaps and stage constraints, and passes
' itself to the optimiser.
Imports App.FileLoading

Namespace SignalControl
    ''' <summary>
    ''' One controller stream: a cycle time, the stages keyed by Id, the phases keyed by a string,
    ''' and the intergreen table between phases. The collections start empty and are replaced by
    ''' Load.
    ''' </summary>
    Public Class ControllerStreamModel
        Public ReadOnly Signals As SignalPlan
        Public ReadOnly Id As String
        ''' <summary>
        ''' When True, the stages are split evenly over NumberOfCycles sub-cycles of equal length,
        ''' and each sub-cycle copies the others' timings through SpreadMultipleCycles.
        ''' </summary>
        Public ReadOnly EqualLengthMultipleCycling As Boolean = False
        ''' <summary>
        ''' Stage start times are held modulo this value.
        ''' </summary>
        Public ReadOnly CycleTime As Integer = -1 ' The controller stream cycle time
        ''' <summary>
        ''' Number of times the stage sequence repeats within CycleTime; 1 leaves
        ''' RedistributeOffsets and SpreadMultipleCycles without effect.
        ''' </summary>
        Public ReadOnly NumberOfCycles As Integer = 1
        ''' <summary>
        ''' When True, DistributeStages only validates and leaves start times alone.
        ''' </summary>
        Public ReadOnly ValidateOnly As Boolean = False
        ''' <summary>
        ''' Read by SignalPlan.RunOptimisation to decide whether DistributeStages runs for this
        ''' stream before optimisation.
        ''' </summary>
        Public ReadOnly CanAutoRedistribute As Boolean = False
        Public ReadOnly OptimisationLevel As TypeC = TypeC.None
        ''' <summary>
        ''' LinkNeighbours relies on the keys running from 1 to Count.
        ''' </summary>
        Private stagesDictionary As New Dictionary(Of Integer, Stage) 'The Id is the Index in arraylist + 1.
        Private phasesDictionary As New Dictionary(Of String, ControllerStreamPhase)
        ''' <summary>
        ''' The outer key is the phase whose green ends and the inner key is the phase whose green
        ''' must wait. CalculateOverlapPenalty looks up every ordered pair, including a phase with
        ''' itself, and treats negative values as no constraint.
        ''' </summary>
        Private intergreensDictionary As New Dictionary(Of ControllerStreamPhase, Dictionary(Of ControllerStreamPhase, Integer))
        ''' <summary>
        ''' These properties return the live dictionaries, so changes made through them alter this
        ''' stream.
        ''' </summary>
        ReadOnly Property TRANSYTStages As IDictionary(Of Integer, Stage)
            Get
                Return stagesDictionary
            End Get
        End Property
        ReadOnly Property Phases As IDictionary(Of String, ControllerStreamPhase)
            Get
                Return phasesDictionary
            End Get
        End Property
        ReadOnly Property Intergreens As Dictionary(Of ControllerStreamPhase, Dictionary(Of ControllerStreamPhase, Integer))
            Get
                Return intergreensDictionary
            End Get
        End Property
        Public Sub New(ByVal signalsIn As SignalPlan, ByVal idIn As String, ByVal cycletimeIn As Integer, ByVal optimisationLevelIn As TypeC, ByVal canAutoRedistributeIn As Boolean, ByVal equalLengthMultipleCyclingIn As Boolean, ByVal numberOfCyclesIn As Integer)
            Signals = signalsIn
            Id = idIn
            CycleTime = cycletimeIn
            OptimisationLevel = optimisationLevelIn
            CanAutoRedistribute = canAutoRedistributeIn
            EqualLengthMultipleCycling = equalLengthMultipleCyclingIn
            NumberOfCycles = numberOfCyclesIn
        End Sub
        ''' <summary>
        ''' Keeps the given collections as they are, then links every stage to its neighbours before
        ''' RedistributeOffsets, because stage ends and lengths read the next stage and would hit
        ''' Nothing on unlinked stages.
        ''' </summary>
        Public Sub Load(ByVal stagesIn As Dictionary(Of Integer, Stage), ByVal phasesIn As Dictionary(Of String, ControllerStreamPhase), ByVal intergreensIn As Dictionary(Of ControllerStreamPhase, Dictionary(Of ControllerStreamPhase, Integer)))
            stagesDictionary = stagesIn
            phasesDictionary = phasesIn
            intergreensDictionary = intergreensIn
            For Each current As Stage In stagesDictionary.Values
                current.LinkNeighbours()
            Next
            RedistributeOffsets()
        End Sub
        ''' <summary>
        ''' Moves every stage by the same amount, so lengths are unchanged and no sub-cycle copying
        ''' is needed. SetStartTime wraps each result into the cycle: cycle 60, start 55 and offset
        ''' 10 give 65 Mod 60 = 5.
        ''' </summary>
        Public Sub ShiftStages(ByVal offset As Integer)
            For Each current As Stage In stagesDictionary.Values
                current.SetStartTime(current.StartTime + offset)
            Next
        End Sub
        ''' <summary>
        ''' Snapshot of each stage's wrapped start time by Id, which RestoreStartTimes uses to undo
        ''' trial changes; Add throws if two stages share an Id.
        ''' </summary>
        Public Function GetStartTimes() As Dictionary(Of Integer, Integer)
            Dim dictionary As New Dictionary(Of Integer, Integer)
            For Each current As Stage In stagesDictionary.Values
                dictionary.Add(current.Id, current.StartTime)
            Next
            Return dictionary
        End Function
        ''' <summary>
        ''' Every stage Id must be present in startTimes, otherwise the lookup throws part way
        ''' through, leaving the earlier stages already restored.
        ''' </summary>
        Public Sub RestoreStartTimes(ByVal startTimes As Dictionary(Of Integer, Integer))
            For Each current As Stage In stagesDictionary.Values
                current.SetStartTime(startTimes(current.Id))
            Next
        End Sub
        ''' <summary>
        ''' Copies sourceStage's start into the stage at the same position in every other sub-cycle,
        ''' shifted by whole sub-cycle lengths. For example, 6 stages, 2 cycles and cycle 90 give 3
        ''' stages and 45 per sub-cycle, so stage 2 at 10 sets stage 5 to 55, and stage 5 at 55 sets
        ''' stage 2 back to (55 + 45) Mod 90 = 10.
        ''' </summary>
        Public Sub SpreadMultipleCycles(ByVal sourceStage As Stage)
            ' CInt rounds to nearest with ties to even, so counts not divisible by NumberOfCycles
            ' give rounded sub-cycle sizes. Both divisions run before the flag is checked.
            Dim stagesPerCycle As Integer = CInt(TRANSYTStages.Count / NumberOfCycles)
            Dim subCycleLength As Integer = CInt(CycleTime / NumberOfCycles)
            If EqualLengthMultipleCycling Then
                For i = 1 To NumberOfCycles - 1
                    ' Ids are 1-based, so the -1 and +1 turn them into a 0-based ring position for
                    ' the Mod and back: stage 5 with i = 1 and 3 stages per cycle gives (5 + 3 -
                    ' 1) Mod 6 + 1 = 2.
                    Dim targetStageId As Integer = (sourceStage.Id + i * stagesPerCycle - 1) Mod TRANSYTStages.Count + 1
                    Dim targetStage = TRANSYTStages.Item(targetStageId)
                    Dim targetStartTime As Integer = (sourceStage.StartTime + i * subCycleLength) Mod CycleTime
                    targetStage.SetStartTime(targetStartTime)
                Next
            End If
        End Sub
        ''' <summary>
        ''' A stream is valid when no stage is below its minimum and the circular lengths add up to
        ''' exactly one cycle. The sum catches starts that are out of Id order: cycle 60 with starts
        ''' 0, 40 and 20 gives lengths 40, 40 and 40, a total of 120.
        ''' </summary>
        Private Function AreStagesValid() As Boolean
            For Each stage As Stage In TRANSYTStages.Values
                If stage.SpareLength < 0 Then
                    Return False
                End If
            Next
            Dim totalLength As Integer = 0
            For Each stage As Stage In TRANSYTStages.Values
                totalLength += stage.Length
            Next
            If totalLength <> CycleTime Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' With throwOnInvalid the method either throws, with the stream report in the message, or
        ''' returns True, so False only comes from the non-throwing path.
        ''' </summary>
        Public Function CheckSignals(ByVal throwOnInvalid As Boolean) As Boolean
            If throwOnInvalid Then
                If Not AreStagesValid() Then
                    Throw New Exception(String.Format("Invalid Signals !!{0}{0}{1}", ControlChars.NewLine, BuildReport()))
                End If
                Return True
            End If
            Return AreStagesValid()
        End Function
        ''' <summary>
        ''' Text dump of every stage and every phase green period, used in the invalid-signals
        ''' exception and by SignalPlan.DescribeStreams. It reads neighbour Ids, so the stages must
        ''' already have been linked by Load.
        ''' </summary>
        Public Function BuildReport() As String
            Dim text As String = String.Format("Signal Controller: {0}{1}{1}", Id, ControlChars.NewLine)
            For Each stage As Stage In TRANSYTStages.Values
                ' The Maximum column is always printed as -1.
                text += String.Format("Stage: {0} - Start Time: {1} - End Time: {2} - Length: {3} - Spare length: {4} - Previous Stage: {5} - Next Stage: {6} - Minimum: {7} - Maximum: {8}", New Object() {stage.Id, stage.StartTime, stage.EndTime, stage.Length, stage.SpareLength, stage.PreviousStage.Id, stage.NextStage.Id, stage.MinimumLength, -1})
                text += ControlChars.NewLine
            Next
            text += ControlChars.NewLine
            For Each phase As ControllerStreamPhase In Phases.Values
                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    ' Recomputes the green period's times before printing them, so building a
                    ' report also refreshes those values.
                    greenPeriod.ComputeTimes()
                    text += String.Format("Phase: {0} - GreenPeriod - Start Time: {1} - End Time: {2} - Duration: {3} - Minimum: {4} - Maximum: {5} - Effective Start Time: {6} - Effective End Time: {7}", New Object() {phase.Id, greenPeriod.ActualStartTime, greenPeriod.ActualEndTime, greenPeriod.ActualDuration, phase.MinimumGreen, phase.MaximumGreen, greenPeriod.EffectiveStartTime, greenPeriod.EffectiveEndTime})
                    text += ControlChars.NewLine
                Next
            Next
            Return text
        End Function
        ''' <summary>
        ''' Acts only on streams that repeat their stages over more than one sub-cycle. It measures
        ''' the time the first sub-cycle's stages leave free in the cycle. If that is less than the
        ''' other sub-cycles need, it packs every stage back to back at its minimum length. It then
        ''' copies each stage across sub-cycles with SpreadMultipleCycles.
        ''' </summary>
        Public Sub RedistributeOffsets()

            If NumberOfCycles <> 1 Then 'could be anything or true repeating stages
                ' Example: cycle 120 over 2 sub-cycles, with first-sub-cycle lengths of 30, 30 and
                ' 30, leaves 30 free.
                Dim freeTime = Me.CycleTime
                Dim stgInCycle As Integer = CInt(TRANSYTStages.Count / NumberOfCycles)

                For stgNum = 0 To stgInCycle - 1
                    ' The first sub-cycle is taken as stage Ids 1 to stgInCycle.
                    Dim stageId As Integer = stgNum Mod TRANSYTStages.Count + 1
                    Dim stage As Stage = TRANSYTStages.Item(stageId)
                    freeTime -= stage.Length
                Next

                Dim minFreeTimeReq As Integer
                If EqualLengthMultipleCycling Then
                    ' With equal-length sub-cycles the requirement is one sub-cycle's length, 60
                    ' in the example above, so 30 free triggers repacking.
                    minFreeTimeReq = CInt(CycleTime / NumberOfCycles)
                Else
                    Dim totalMin As Integer = 0
                    For stgNum = 0 To stgInCycle - 1
                        Dim stageId As Integer = stgNum Mod TRANSYTStages.Count + 1
                        Dim stage As Stage = TRANSYTStages.Item(stageId)
                        totalMin += stage.MinimumLength
                    Next
                    ' Otherwise each further sub-cycle needs at least the first sub-cycle's
                    ' minimums: minimums of 10, 10 and 10 over 3 sub-cycles need 60.
                    minFreeTimeReq = totalMin * (NumberOfCycles - 1)
                End If

                If freeTime < minFreeTimeReq Then
                    ' Packing starts at the first enumerated stage's current start and follows the
                    ' dictionary's enumeration order. With minimums of 10 and a first start of 5,
                    ' the starts become 5, 15, 25 and so on.
                    Dim nextStartTime As Integer = -1
                    For Each stage As Stage In TRANSYTStages.Values
                        If nextStartTime < 0 Then
                            nextStartTime = stage.StartTime
                        End If
                        stage.SetStartTime(nextStartTime)
                        nextStartTime += stage.MinimumLength
                    Next
                End If

                ' Runs for every stage, so later sub-cycles are written from earlier ones and then
                ' copied back. The copies land on the same starts as long as NumberOfCycles
                ' sub-cycle lengths add up to CycleTime, as in the 90 and 45 example.
                For Each stage As Stage In TRANSYTStages.Values
                    SpreadMultipleCycles(stage)
                Next

            End If


        End Sub
        ''' <summary>
        ''' Builds a fresh timing from minimums: each stage gets its minimum plus an equal share of
        ''' the leftover cycle time, in enumeration order from time 0. Sub-cycles are then copied,
        ''' and the result must pass validation or an exception is thrown.
        ''' </summary>
        Public Sub DistributeStages()
            If ValidateOnly Then
                CheckSignals(True)
                Return
            End If
            ' The first pass only sums the minimum lengths; the start times it sets are
            ' overwritten by the second pass.
            Dim stagetimesum As Integer = 0
            For Each current As Stage In TRANSYTStages.Values
                current.SetStartTime(stagetimesum)
                stagetimesum += current.MinimumLength
            Next

            ' Floor drops the remainder, which goes to the last stage because its length runs to
            ' the first stage's start at 0. Cycle 101 with minimums 10, 20 and 25 gives a share of
            ' 15, starts of 0, 25 and 60, and lengths of 25, 35 and 41.
            Dim freetime As Integer = CInt(Math.Floor((Me.CycleTime - stagetimesum) / Me.TRANSYTStages.Count))

            stagetimesum = 0
            For Each current As Stage In TRANSYTStages.Values
                current.SetStartTime(stagetimesum)
                stagetimesum += current.MinimumLength + freetime
            Next

            For Each current As Stage In TRANSYTStages.Values
                SpreadMultipleCycles(current)
            Next

            ' Throws, with the stream report, if the new timing is invalid.
            CheckSignals(True)
        End Sub
    End Class



    ''' <summary>
    ''' The whole signal plan: all controller streams by Id, their groupings, the stage constraints
    ''' and the penalty weights. Its methods run over every stream at once.
    ''' </summary>
    Public Class SignalPlan
        Public ReadOnly StartDisplacement As Integer = -1
        Public ReadOnly EndDisplacement As Integer = -1
        Public ReadOnly PhaseMinimumBrokenPenalty As Double = -1
        Public ReadOnly PhaseMaximumBrokenPenalty As Double = -1
        Public ReadOnly IntergreenBrokenPenalty As Double = -1
        ''' <summary>
        ''' Set to 100000 by the constructor, whatever the other weights are.
        ''' </summary>
        Public ReadOnly MaximumPenalty As Double = -1
        Private controllerStreamsDictionary As New Dictionary(Of String, ControllerStreamModel)
        Private controllerStreamGroupsList As New List(Of ControllerGroup)
        ''' <summary>
        ''' Offset groups map a stream to the streams grouped with it. Green-split groups map a
        ''' stage to its grouped stages, and StageSet reads them for each of its stages.
        ''' </summary>
        Private controllerOffsetGroupsDictionary As New Dictionary(Of ControllerStreamModel, List(Of ControllerStreamModel))
        Private controllerGreenSplitGroupsDictionary As New Dictionary(Of Stage, List(Of Stage))
        Private stageConstraintsList As New List(Of StageConstraint)

        ReadOnly Property ControllerStreams As IDictionary(Of String, ControllerStreamModel)
            Get
                Return controllerStreamsDictionary
            End Get
        End Property
        ReadOnly Property ControllerStreamGroups As IList(Of ControllerGroup)
            Get
                Return controllerStreamGroupsList
            End Get
        End Property
        ReadOnly Property ControllerOffsetGroups As IDictionary(Of ControllerStreamModel, List(Of ControllerStreamModel))
            Get
                Return controllerOffsetGroupsDictionary
            End Get
        End Property
        ReadOnly Property ControllerGreenSplitGroups As IDictionary(Of Stage, List(Of Stage))
            Get
                Return controllerGreenSplitGroupsDictionary
            End Get
        End Property
        ReadOnly Property StageConstraints As IList(Of StageConstraint)
            Get
                Return stageConstraintsList
            End Get
        End Property
        Public Sub New(ByVal startDisplacementIn As Integer, ByVal endDisplacementIn As Integer, ByVal phaseMinimumBrokenPenaltyIn As Double, ByVal phaseMaximumBrokenPenaltyIn As Double, ByVal intergreenBrokenPenaltyIn As Double)
            StartDisplacement = startDisplacementIn
            EndDisplacement = endDisplacementIn
            PhaseMinimumBrokenPenalty = phaseMinimumBrokenPenaltyIn
            PhaseMaximumBrokenPenalty = phaseMaximumBrokenPenaltyIn
            IntergreenBrokenPenalty = intergreenBrokenPenaltyIn
            MaximumPenalty = 100000
        End Sub
        ''' <summary>
        ''' The load methods keep the given collections themselves rather than copies, so later
        ''' edits to those collections show through the plan.
        ''' </summary>
        Public Sub LoadStreams(ByVal streamsIn As Dictionary(Of String, ControllerStreamModel), ByVal groupsIn As List(Of ControllerGroup))
            controllerStreamsDictionary = streamsIn
            controllerStreamGroupsList = groupsIn
        End Sub
        Public Sub LoadConstraints(ByVal constraintsIn As List(Of StageConstraint))
            stageConstraintsList = constraintsIn
        End Sub
        Public Sub LoadGroups(ByVal offsetGroupsIn As Dictionary(Of ControllerStreamModel, List(Of ControllerStreamModel)), ByVal greenSplitGroupsIn As Dictionary(Of Stage, List(Of Stage)))
            controllerOffsetGroupsDictionary = offsetGroupsIn
            controllerGreenSplitGroupsDictionary = greenSplitGroupsIn
        End Sub
        ''' <summary>
        ''' Comma-separated stream Ids; Trim removes the trailing comma, and an empty list gives an
        ''' empty string.
        ''' </summary>
        Private Function JoinStreamIds(ByVal streams As List(Of ControllerStreamModel)) As String
            Dim text As String = ""
            For Each current As ControllerStreamModel In streams
                text = text & current.Id & ","
            Next
            text = text.Trim(","c)
            Return text
        End Function
        ''' <summary>
        ''' Recomputes the green period times of every phase in every stream.
        ''' CalculateOverlapPenalty reads the computed times without calling ComputeTimes itself.
        ''' </summary>
        Public Sub ApplyGreenPeriods()
            For Each stream As ControllerStreamModel In controllerStreamsDictionary.Values
                For Each phase As ControllerStreamPhase In stream.Phases.Values
                    For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                        greenPeriod.ComputeTimes()
                    Next
                Next
            Next
        End Sub
        ''' <summary>
        ''' Two-level snapshot keyed by stream Id and then stage Id, for RestoreStreamStartTimes;
        ''' duplicate stream Ids would make Add throw.
        ''' </summary>
        Public Function GetStreamStartTimes() As Dictionary(Of String, Dictionary(Of Integer, Integer))
            Dim dictionary As New Dictionary(Of String, Dictionary(Of Integer, Integer))
            For Each current As ControllerStreamModel In controllerStreamsDictionary.Values
                dictionary.Add(current.Id, current.GetStartTimes())
            Next
            Return dictionary
        End Function
        ''' <summary>
        ''' Needs an entry for every stream Id currently in the plan.
        ''' </summary>
        Public Sub RestoreStreamStartTimes(ByVal startTimes As Dictionary(Of String, Dictionary(Of Integer, Integer)))
            For Each current As ControllerStreamModel In controllerStreamsDictionary.Values
                current.RestoreStartTimes(startTimes.Item(current.Id))
            Next
        End Sub
        ''' <summary>
        ''' Streams flagged for automatic redistribution first get fresh timings, which throws if
        ''' any comes out invalid. The optimiser then runs over the whole plan in controller mode,
        ''' with Nothing as its second argument.
        ''' </summary>
        Public Sub RunOptimisation()
            For Each current As ControllerStreamModel In controllerStreamsDictionary.Values
                If current.CanAutoRedistribute Then
                    current.DistributeStages()
                End If
            Next
            Dim ss As New SignalOptimisation.SignalOptimiser(Me, Nothing, New List(Of String)(New String() {"15", "40", "-1", "15", "40", "1", "-1", "1"}), New List(Of String)(New String() {"15", "40", "-1", "15", "40", "1", "-1", "1"}), False, SignalOptimisation.SignalOptimiser.OptimisationMode.Controller)
            ss.Optimise(Nothing)
        End Sub
        ''' <summary>
        ''' Stops at the first invalid stream; with throwOnInvalid, that stream's check throws
        ''' instead of returning False.
        ''' </summary>
        Public Function ValidateAllStreams(ByVal throwOnInvalid As Boolean) As Boolean
            For Each current As ControllerStreamModel In controllerStreamsDictionary.Values
                If Not current.CheckSignals(throwOnInvalid) Then
                    Return False
                End If
            Next
            Return True
        End Function
        ''' <summary>
        ''' For every ordered pair of phases with a non-negative intergreen, sums how far the second
        ''' phase's green periods reach into the window that follows each green end of the first
        ''' phase. Every pair, including a phase with itself, needs an entry in the intergreen
        ''' table, or the lookup throws.
        ''' </summary>
        Public Function CalculateOverlapPenalty(ByVal controllerStream As ControllerStreamModel) As Integer
            Dim totalOverlap As Integer = 0
            For Each phase As ControllerStreamPhase In controllerStream.Phases.Values
                For Each otherPhase As ControllerStreamPhase In controllerStream.Phases.Values
                    Dim intergreen As Integer = controllerStream.Intergreens(phase)(otherPhase)
                    If intergreen >= 0 Then
                        For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                            Dim greenEnd As Integer = greenPeriod.ActualEndTime
                            ' The window wraps past the end of the cycle: green end 58 with
                            ' intergreen 5 in a 60 cycle runs from 58 to 3.
                            Dim intergreenEnd As Integer = (greenEnd + intergreen) Mod controllerStream.CycleTime
                            For Each otherGreenPeriod As PhaseGreenPeriod In otherPhase.GreenPeriods
                                If CircularRangeMath.RangesOverlap(greenEnd, intergreenEnd, otherGreenPeriod.ActualStartTime, otherGreenPeriod.ActualEndTime) Then
                                    Dim array = CircularRangeMath.GetOverlapSegment(greenEnd, intergreenEnd, otherGreenPeriod.ActualStartTime, otherGreenPeriod.ActualEndTime)
                                    ' The segment length is measured circularly from its first end
                                    ' to its second, so a segment from 58 to 2 in a 60 cycle
                                    ' counts (2 - 58 + 60) Mod 60 = 4; ends that coincide count 0.
                                    Dim overlapLength As Integer = (array(1) - array(0) + controllerStream.CycleTime) Mod controllerStream.CycleTime
                                    totalOverlap += overlapLength
                                End If
                            Next
                        Next
                    End If
                Next
            Next
            Return totalOverlap
        End Function
        ''' <summary>
        ''' Sums the start and end mismatches of every constraint that has a stage on this stream,
        ''' reduced Mod the first stage's cycle time. Example: cycle 60, stage 1 starting at 10,
        ''' stage 2 starting at 5, a start offset of 3 and equal interstage lengths add |10 - 8| =
        ''' 2.
        ''' </summary>
        Public Function CalculateConstraintPenalty(ByVal controllerStream As ControllerStreamModel) As Integer
            Dim num As Integer = 0
            For Each current As StageConstraint In stageConstraintsList
                If current.Stage1.Controller.Id = controllerStream.Id Or current.Stage2.Controller.Id = controllerStream.Id Then
                    If current.HasStartConstraint Then
                        ' Differing interstage lengths shift the compared starts: interstages of 7
                        ' and 5 add 2 to the difference before the absolute value.
                        num += (Math.Abs(current.Stage1.StartTime - (current.Stage2.StartTime + current.StartOffset) + (current.Stage1.InterstageLength - current.Stage2.InterstageLength))) Mod current.Stage1.Controller.CycleTime
                    End If
                    If current.HasEndConstraint Then
                        ' The difference is taken in one direction: ends of 58 and 0 with no
                        ' offset in a 60 cycle add 58.
                        num += (Math.Abs(current.Stage1.EndTime - (current.Stage2.EndTime + current.EndOffset))) Mod current.Stage1.Controller.CycleTime
                    End If
                End If
            Next
            Return num
        End Function
        ''' <summary>
        ''' Each stream's report prefixed by its Id; BuildReport also recomputes the green period
        ''' times.
        ''' </summary>
        Public Function DescribeStreams() As String
            Dim text As String = ""
            For Each current As ControllerStreamModel In ControllerStreams.Values
                text += String.Format("{0} - {1}", current.Id, current.BuildReport() + ControlChars.NewLine)
            Next
            Return text
        End Function
    End Class
    ''' <summary>
    ''' One stage of a controller stream. It stores only a start time, and its end is the next
    ''' stage's start, so the stages form a ring whose lengths add up to whole cycles.
    ''' </summary>
    Public Class Stage
        Public ReadOnly Controller As ControllerStreamModel
        Public ReadOnly Id As Integer
        Public ReadOnly MinimumLength As Integer
        ''' <summary>
        ''' Enters the start-constraint penalty in SignalPlan.
        ''' </summary>
        Public ReadOnly InterstageLength As Integer
        ''' <summary>
        ''' The setters keep this in the range 0 to CycleTime - 1. The constructor stores its value
        ''' unwrapped, and StartTime wraps it when read.
        ''' </summary>
        Private startTimeValue As Integer
        Private nextStageValue As Stage
        Private previousStageValue As Stage

        ReadOnly Property StartTime As Integer
            Get
                Return Me.startTimeValue Mod Controller.CycleTime 'adjust for the cycle time of the controller stream
            End Get
        End Property

        ReadOnly Property EndTime As Integer
            Get
                ' Needs LinkNeighbours to have run; before that, NextStage is Nothing.
                Return NextStage.StartTime Mod Controller.CycleTime 'adjust for the cycle time of the controller stream
            End Get
        End Property

        ReadOnly Property NextStage As Stage
            Get
                Return Me.nextStageValue
            End Get
        End Property
        ReadOnly Property PreviousStage As Stage
            Get
                Return Me.previousStageValue
            End Get
        End Property
        ''' <summary>
        ''' Circular distance to the next stage's start: start 50 and next start 10 in a 60 cycle
        ''' give 10 - 50 + 60 = 20. Equal starts give 0, so a stream with one stage, which is its
        ''' own next stage, has length 0.
        ''' </summary>
        ReadOnly Property Length As Integer
            Get
                Dim num As Integer = EndTime - StartTime
                If num < 0 Then
                    num += Controller.CycleTime
                End If
                Return num
            End Get
        End Property
        ''' <summary>
        ''' Negative when the stage is shorter than its minimum, which makes the stream invalid.
        ''' </summary>
        ReadOnly Property SpareLength As Integer
            Get
                Dim num As Integer = Me.Length - MinimumLength
                Return num
            End Get
        End Property

        Public Sub New(ByVal controllerStreamIn As ControllerStreamModel, ByVal idIn As Integer, ByVal initialStartTimeIn As Integer, ByVal minimumIn As Integer, ByVal interstageIn As Integer)
            Me.Controller = controllerStreamIn
            Me.Id = idIn
            Me.MinimumLength = minimumIn
            Me.InterstageLength = interstageIn
            Me.startTimeValue = initialStartTimeIn
        End Sub
        ''' <summary>
        ''' Wraps at the ends of the Id range: with 4 stages, stage 1's previous stage is stage 4
        ''' and stage 4's next stage is stage 1. The fallback keys Count and 1 exist only if the Ids
        ''' run from 1 to Count.
        ''' </summary>
        Public Sub LinkNeighbours()
            If Controller.TRANSYTStages.ContainsKey(Id - 1) Then
                Me.previousStageValue = Controller.TRANSYTStages.Item(Id - 1)
            Else
                Me.previousStageValue = Controller.TRANSYTStages.Item(Controller.TRANSYTStages.Count)
            End If

            If Controller.TRANSYTStages.ContainsKey(Me.Id + 1) Then
                Me.nextStageValue = Controller.TRANSYTStages.Item(Me.Id + 1)
            Else
                Me.nextStageValue = Controller.TRANSYTStages.Item(1)
            End If

        End Sub
        ''' <summary>
        ''' Moves only this stage's start, which lengthens the previous stage and shortens this one
        ''' by offset. It then copies the new start to the matching stages of the other sub-cycles.
        ''' </summary>
        Public Sub AdvanceStartTime(ByVal offset As Integer)
            Me.startTimeValue += offset
            If startTimeValue < 0 Then
                Me.startTimeValue += Controller.CycleTime
            End If
            startTimeValue = startTimeValue Mod Controller.CycleTime
            Me.Controller.SpreadMultipleCycles(Me)
        End Sub
        ''' <summary>
        ''' Unlike AdvanceStartTime, it does not copy across sub-cycles, and it always returns True.
        ''' One cycle is added to a negative value before the Mod, so -10 in a 60 cycle becomes 50,
        ''' while values below -CycleTime stay negative.
        ''' </summary>
        Public Function SetStartTime(ByVal startTimeIn As Integer) As Boolean
            Me.startTimeValue = startTimeIn
            If startTimeValue < 0 Then
                Me.startTimeValue += Controller.CycleTime
            End If
            startTimeValue = startTimeValue Mod Controller.CycleTime
            Return True
        End Function
        ''' <summary>
        ''' Phases with a green period that starts or ends in this stage. A phase is listed once for
        ''' each such green period, so it can appear more than once.
        ''' </summary>
        ReadOnly Property PhasesInStage As IList(Of ControllerStreamPhase)
            Get
                Dim phaseList As New List(Of ControllerStreamPhase)
                For Each phase As ControllerStreamPhase In Controller.Phases.Values
                    For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                        If greenPeriod.StartStageId = Me.Id Or greenPeriod.EndStageId = Me.Id Then
                            phaseList.Add(phase)
                        End If
                    Next
                Next
                Return phaseList
            End Get
        End Property
    End Class
End Namespace
