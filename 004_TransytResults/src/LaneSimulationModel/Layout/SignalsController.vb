' Runs a signal plan through scheduled junction and signal events. The controller posts an opening
' stage-end event, and each stage's Run and Finish keep the cycle going. Run queues the stage's
' own end and green-end events for the items that lose green. Finish queues the next stage's start
' and green-begin events for its items. Phase lags shift those times. Before posting events, Run
' picks which linked stage follows, skipping stages whose Period rules them out this cycle and
' drawing against each Probability; Finish reads that choice, so Run must come before the matching
' Finish.
Option Explicit On
Option Strict On
Imports Control
Imports Events
Imports Animation
Imports Cpdm.Units
Imports LaneSimulationModel.Vehicles
Imports LaneSimulation.Context

Namespace LaneSimulationModel.Layout
Public Class SignalsController

    Public Id As String

    Public Stages As List(Of SignalStage)

    Public Lags As List(Of PhaseLag)

    Public CurrentStage As SignalStage

    Private moPrevStage As SignalStage

    Public CycleTime As Integer

    Public OwningNetwork As Network

    Private mnFirstStageStart As Integer

    Public Sub New(IDin As String, stages_in As List(Of SignalStage), cycleTimeIn As Integer, firstStageStartIn As Integer, lagsIn As List(Of PhaseLag))
        Id = IDin
        Stages = stages_in
        CycleTime = cycleTimeIn
        mnFirstStageStart = firstStageStartIn
        Lags = lagsIn
    End Sub

    ''' <summary>
    ''' Posts a stageEnds event for the last stage at the given time plus the first-stage start
    ''' offset, rather than a start event. Before any Run, that stage's successor is its plain
    ''' NextStage.
    ''' </summary>
    Public Sub ScheduleStage(model As SimulationContext, time As SimulationStep)
        'start the controller running Stage 1 (or last stage)
        model.Results.AddEvent(New JunctionStageEvent(Duration.Add(New Duration(mnFirstStageStart, Kind.Seconds), time.Time),
                                                StateC.stageEnds, Stages.Last))

    End Sub

    ''' <summary>
    ''' Position within the cycle: with time.Time.second at 125 and CycleTime at 90 this gives 35.
    ''' The result is boxed as Object.
    ''' </summary>
    Public Function CycleOffset(time As SimulationStep) As Object
        Return time.Time.second Mod CycleTime
    End Function

    ''' <summary>
    ''' Does nothing while no stage is current. Otherwise every signalled lane and crossing is
    ''' checked: green items must be in CurrentStage and red items must not. Lagged greens and
    ''' displacements can leave the two out of step for a time.
    ''' </summary>
    Public Sub ApplyStageSignals(m As SimulationContext, t As SimulationStep)
        If CurrentStage IsNot Nothing Then
            Dim items As IEnumerable(Of ItemWithSignals) = (From s As TrafficStream In OwningNetwork.TrafficStreams
                                                            From lnk As Lane In s.Lanes
                                                            Where (Not lnk.Signals Is Nothing)
                                                            Select CType(lnk, ItemWithSignals)).Concat((From cr As Crossing In OwningNetwork.Crossings
                                                                                Where Not cr.Signals Is Nothing
                                                                                Select CType(cr, ItemWithSignals)))

            Dim anyNotHappen As Boolean = True

            For Each item In items
                If item.Signals.IsActive Then
                    'signals green but item not in current stage
                    If Not CurrentStage.Items.Contains(item) Then
                        anyNotHappen = False
                    End If
                Else
                    'if red, item should not be in current stage
                    If CurrentStage.Items.Contains(item) Then
                        anyNotHappen = False
                    End If
                End If
            Next
            ' While the signals match, the stage name is logged only when it differs from
            ' moPrevStage, so a steady stage is logged once.
            If anyNotHappen Then
                If moPrevStage IsNot CurrentStage Then
                    moPrevStage = CurrentStage
                    If m.CurrentAnimationLog IsNot Nothing Then m.CurrentAnimationLog.Add(
                        New StageEvent(t.Time, Id, CurrentStage.Name, t.Time, Animation.Option.Stgchg))
                End If
            Else
                ' On a mismatch a blank stage name is logged on every call. Clearing moPrevStage
                ' makes the stage be logged again once the signals match it.
                moPrevStage = Nothing
                If m.CurrentAnimationLog IsNot Nothing Then m.CurrentAnimationLog.Add(
                    New StageEvent(t.Time, Id, "", t.Time, Animation.Option.Stgchg))
            End If

        End If
    End Sub
End Class
End Namespace

Namespace Control
Public Class SignalStage
    Public Name As String
    Public Index As String
    Public Items As List(Of LaneSimulationModel.Layout.ItemWithSignals)
    Public Duration As Integer
    Public NextStage As SignalStage
    Public Controller As LaneSimulationModel.Layout.SignalsController
    ''' <summary>
    ''' Chance that this stage is chosen each time the successor search reaches it; the default of 1
    ''' always selects it.
    ''' </summary>
    Public Probability As Double = 1
    ''' <summary>
    ''' With Period above 1 the stage is eligible only when Counter, bumped on each visit by the
    ''' search, is a multiple of Period. For example, Period 2 skips on counts 1 and 3 and allows
    ''' counts 2 and 4.
    ''' </summary>
    Public Period As Double = 1
    Public Counter As Double = 0

    ''' <summary>
    ''' Successor chosen at the start of Run; Nothing until this stage first runs.
    ''' </summary>
    Private mStgRunsThisCycle As SignalStage

    Public Overrides Function ToString() As String
        Return String.Format("Stage '{0}'  (index={1})", Name, Index)
    End Function

    Private ReadOnly Property NextStageThatRuns As SignalStage
        Get
            ' Falls back to the plain NextStage when no successor has been chosen yet, such as a
            ' Finish with no earlier Run.
            If mStgRunsThisCycle Is Nothing Then
                Return NextStage 'next stage runs
            Else
                Return mStgRunsThisCycle 'this was asigned previously
            End If
        End Get
    End Property

    Private Sub AssignNextStageThatRuns(modelData As SimulationContext)
        'select a randomly linked stage that will run, and if it has a cycle > 1 then only run it if this is the under cycle and offset
        mStgRunsThisCycle = Nothing
        Dim stgCheck = NextStage

        Dim count As Integer = 0
        ' Walks the NextStage chain until one stage passes both the period check and the random
        ' draw. Counter grows on every visit, even when the draw then passes the stage over. Each
        ' step counts toward the limit, so a chain where no stage is ever chosen throws after 100
        ' steps instead of looping.
        While mStgRunsThisCycle Is Nothing
            'check the demand cycle and offset
            If stgCheck.Period > 1 Then
                stgCheck.Counter += 1
                If stgCheck.Counter Mod stgCheck.Period <> 0 Then
                    'not running this cycle
                    stgCheck = stgCheck.NextStage
                    count += 1
                    If count > 100 Then Throw New WindowException("Problem with stage probabilities!")
                    Continue While
                End If
            End If
            'if running then randomly select this stage, otherwise switch to another stage to consider
            If modelData.RandomSource.NextDoubleHalfOpen() < stgCheck.Probability Then
                mStgRunsThisCycle = stgCheck
            Else
                stgCheck = stgCheck.NextStage
            End If
            count += 1
            If count > 100 Then Throw New WindowException("Problem with stage probabilities!")
        End While
    End Sub

    Public Sub Run(modelData As SimulationContext, time As SimulationStep) 'Stage runs
        'select which stage will run for each cycle
        AssignNextStageThatRuns(modelData)
        Controller.CurrentStage = Me
        'begin the stage
        If modelData.CurrentAnimationLog IsNot Nothing Then modelData.CurrentAnimationLog.Add(
            New StageEvent(time.Time, Controller.Id, Name, time.Time, Animation.Option.stage))

        ' The stage end is now plus Duration: a stage started at 100 with Duration 30 ends at 130.
        Dim startTime As Cpdm.Units.Duration = Cpdm.Units.Duration.Add(time.Time, New Cpdm.Units.Duration(Duration, Kind.Seconds))
        modelData.Results.AddEvent(New JunctionStageEvent(startTime, StateC.stageEnds, Me))
        'set signals green in this phase, then remove them for the next cycle it is run
        For Each itm In Items
            If Not NextStageThatRuns.Items.Contains(itm) Then 'don't set it if it is red in next stage (but green this one)
                'find any lag involving this stage and its successor
                Dim lagStartTime As Cpdm.Units.Duration = startTime
                ' Only a lag for this phase on the exact transition from this stage to the chosen
                ' successor applies. DelayBefore keeps the green past the stage end: 130 + 3 gives
                ' an actual green end at 133, and EndDisplacement 2 moves the effective end to
                ' 135, never below zero.
                Dim lagsRep = From l As PhaseLag In Controller.Lags
                              Where l.PhaseName = itm.Signals.PhaseId And
                              l.FromStage = Me.Index And
                              l.ToStage = Me.NextStageThatRuns.Index
                Select Case lagsRep.Count
                    Case 0

                    Case 1
                        lagStartTime = Cpdm.Units.Duration.Add(lagStartTime, New Cpdm.Units.Duration(lagsRep.First().DelayBefore, Kind.Seconds))
                    Case Else
                        Throw New WindowException("More than one phase lag for same stage transition on phase " + itm.Signals.PhaseId)
                End Select

                modelData.Results.AddEvent(New SignalEvent(lagStartTime, StateD.actualGreenEnds, itm))
                modelData.Results.AddEvent(New SignalEvent(New Cpdm.Units.Duration(Math.Max(0, lagStartTime.second + itm.Signals.EndDisplacement), Kind.Seconds), StateD.effectiveGreenEnds, itm))
            End If
        Next
    End Sub

    Public Sub Finish(modelData As SimulationContext, time As SimulationStep) 'Stage finishes
        ' Clearing CurrentStage idles ApplyStageSignals until the next Run. The successor's start
        ' is posted as a ready event at the current time.
        Controller.CurrentStage = Nothing
        modelData.Results.AddReadyEvent(New JunctionStageEvent(time.Time, StateC.stageStarts, NextStageThatRuns))

        For Each itm In NextStageThatRuns.Items 'On each change of Stage
            'find any lag for the phase from the next stage
            Dim endTime As Double = time.Time.second
            ' Lags match on the phase and a FromStage equal to the successor's index, with any
            ' ToStage. Finishing at 130 with DelayAfter 2 and StartDisplacement 2 gives actual
            ' green at 132 and effective green at 134.
            Dim lagsRep = From l As PhaseLag In Controller.Lags
                          Where l.PhaseName = itm.Signals.PhaseId And
                          l.FromStage = NextStageThatRuns.Index
            Select Case lagsRep.Count
                Case 0

                Case 1
                    endTime += lagsRep.First().DelayAfter
                Case Else
                    Throw New WindowException("More than one phase lag for same stage transition on phase " + itm.Signals.PhaseId)
            End Select

            modelData.Results.AddEvent(New SignalEvent(New Cpdm.Units.Duration(endTime, Kind.Seconds), StateD.actualGreenBegins, itm))
            modelData.Results.AddEvent(New SignalEvent(New Cpdm.Units.Duration(Math.Max(0, endTime + itm.Signals.StartDisplacement), Kind.Seconds), StateD.effectiveGreenBegins, itm))
        Next

    End Sub
End Class

''' <summary>
''' Stage names here are compared as strings with SignalStage.Index. Run uses DelayBefore and Finish
''' uses DelayAfter.
''' </summary>
Public Class PhaseLag
    Public PhaseName As String
    Public FromStage As String
    Public ToStage As String
    Public DelayAfter As Integer
    Public DelayBefore As Integer

End Class
End Namespace
