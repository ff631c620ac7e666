' Models one green period of a phase, anchored to a starting stage and an ending stage plus a lag
' on each, all within the controller's cycle. ComputeTimes must run after the stage start times
' are set and before any time, duration or activity query. Until it runs, the four times stay -1
' and both states stay Normal. The activity queries then test a cycle time against the stored
' windows, and an end earlier than the start is treated as wrapping past zero.
Namespace SignalControl
Public Class PhaseGreenPeriod
    Public ReadOnly Controller As ControllerStreamModel
    Public ReadOnly Phase As ControllerStreamPhase
    Public ReadOnly StartLag As Integer = -1
    Public ReadOnly EndLag As Integer = -1
    Public ReadOnly StartStage As Stage = Nothing
    Public ReadOnly EndStage As Stage = Nothing
    Private actualStart As Integer = -1

    Private actualEnd As Integer = -1
    Private effectiveStart As Integer = -1
    Private effectiveEnd As Integer = -1
    Private actualState As TypeA = TypeA.Normal
    Private effectiveState As TypeA = TypeA.Normal


    Public ReadOnly Property EffectiveStartTime As Integer
        Get
            Return effectiveStart
        End Get
    End Property

    Public ReadOnly Property EffectiveEndTime As Integer
        Get
            Return effectiveEnd
        End Get
    End Property
    Public ReadOnly Property ActualStartTime As Integer
        Get
            Return actualStart
        End Get
    End Property
    Public ReadOnly Property ActualEndTime As Integer
        Get
            Return actualEnd
        End Get
    End Property
    Public ReadOnly Property StartStageId As Integer
        Get
            Return StartStage.Id
        End Get
    End Property
    Public ReadOnly Property EndStageId As Integer
        Get
            Return EndStage.Id
        End Get
    End Property
    Public ReadOnly Property ActualDuration As Integer
        Get
            ' Equal start and end is read as a full cycle, not zero. Otherwise a wrapped period
            ' adds one cycle: with cycle 90, start 85 and end 12, the difference is -73, which
            ' becomes 17.
            If ActualEndTime = ActualStartTime Then
                Return Controller.CycleTime
            Else
                Dim result As Integer = ActualEndTime - ActualStartTime
                If result < 0 Then
                    result += Controller.CycleTime
                End If
                Return result
            End If
        End Get
    End Property
    Public Sub New(ByVal controllerStreamIn As ControllerStreamModel, ByVal phaseIn As ControllerStreamPhase, ByVal startStageIn As Stage, ByVal endStageIn As Stage, ByVal startLagIn As Integer, ByVal endLagIn As Integer)
        Controller = controllerStreamIn
        Phase = phaseIn
        StartStage = startStageIn
        EndStage = endStageIn
        StartLag = startLagIn
        EndLag = endLagIn
    End Sub
    Public Sub ComputeTimes()

        Dim startDisp As Integer = -1
        Dim endDisp As Integer = -1

        ' Pedestrian phases ignore the controller-wide displacements and extend their end by the
        ' blackout time. Other phases add the controller's signal displacements to their own.
        If Phase.IsPedestrian Then
            startDisp = Phase.StartDisplacement
            endDisp = Phase.BlackoutTime + Phase.EndDisplacement
        Else
            startDisp = Phase.StartDisplacement + Controller.Signals.StartDisplacement
            endDisp = Phase.EndDisplacement + Controller.Signals.EndDisplacement
        End If

        ' Example with cycle 90: a start stage at 80 with lag 5 gives actual start 85, and an end
        ' stage at 10 with lag 2 gives actual end 12. A start displacement of 3 then puts the
        ' effective start at 88.
        Me.actualStart = (StartStage.StartTime + Me.StartLag) Mod Controller.CycleTime
        Me.actualEnd = (EndStage.StartTime + Me.EndLag) Mod Controller.CycleTime
        Me.effectiveStart = (StartStage.StartTime + Me.StartLag + startDisp) Mod Controller.CycleTime
        Me.effectiveEnd = (EndStage.StartTime + Me.EndLag + endDisp) Mod Controller.CycleTime

        'Decide if need to analyse phase assuming it is active at all times
        effectiveState = TypeA.Normal
        ' The effective length is the actual duration shifted by the two displacements. For
        ' example, duration 17 with start displacement 3 and end displacement 2 gives 16, which
        ' stays Normal. A negative length means no effective green at all, and a length of a whole
        ' cycle or more means green throughout.
        Dim effectiveDuration As Integer = Me.ActualDuration
        If startDisp > endDisp + effectiveDuration Then 'case 2
            effectiveState = TypeA.NeverActive
        ElseIf endDisp + effectiveDuration - startDisp >= Controller.CycleTime Then 'case 3
            effectiveState = TypeA.AlwaysActive
        End If

        actualState = TypeA.Normal
        ' Equal actual start and end times mean green for the whole cycle, matching ActualDuration.
        If actualStart = actualEnd Then actualState = TypeA.AlwaysActive

    End Sub

    Public Function IsEffectiveAt(ByVal time As Integer) As Boolean

        '******************************************************************
        '  PURPOSE:
        '  Returns True if the Phase is active at that time displacement
        '******************************************************************

        Dim currentTime As Integer = time Mod Controller.CycleTime

        If effectiveState = TypeA.AlwaysActive Then
            Return True
        ElseIf effectiveState = TypeA.NeverActive Then
            Return False
        ElseIf currentTime >= effectiveStart And currentTime < effectiveEnd Then
            Return True
        ElseIf currentTime >= effectiveStart And effectiveEnd < effectiveStart Then
            Return True
        ElseIf currentTime < effectiveEnd And effectiveEnd < effectiveStart Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Function IsActualAt(ByVal time As Integer) As Boolean
        '******************************************************************
        '  PURPOSE:
        '  Returns True if the Phase is active in that stage time displacement
        '******************************************************************

        Dim currentTime As Integer = time Mod Controller.CycleTime

        ' Uses the same window tests as IsEffectiveAt, applied to the actual times set by
        ' ComputeTimes.
        If actualState = TypeA.AlwaysActive Then
            Return True
        ElseIf actualState = TypeA.NeverActive Then
            Return False
        ElseIf currentTime >= actualStart And currentTime < actualEnd Then
            Return True
        ElseIf currentTime >= actualStart And actualEnd < actualStart Then
            Return True
        ElseIf currentTime < actualEnd And actualEnd < actualStart Then
            Return True
        Else
            Return False
        End If

    End Function

End Class
End Namespace
