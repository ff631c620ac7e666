' Represents one signal phase of a controller stream: its green limits, displacements, pedestrian
' flag and blackout time, plus the green periods that place it within the cycle. The periods are
' attached after construction through SetGreenPeriods, because each period is built with the phase
' object itself. The activity queries then just ask each period in turn.
Namespace SignalControl
Public Class ControllerStreamPhase

    Public ReadOnly Controller As ControllerStreamModel
    Public ReadOnly Id As String
    Public ReadOnly MinimumGreen As Integer = -1
    Public ReadOnly MaximumGreen As Integer = -1
    Public ReadOnly StartDisplacement As Integer = -1
    Public ReadOnly EndDisplacement As Integer = -1
    Public ReadOnly IsPedestrian As Boolean = False
    Public ReadOnly BlackoutTime As Integer = -1

    ''' <summary>
    ''' Holds the very list passed to SetGreenPeriods rather than a copy, and GreenPeriods hands out
    ''' that same list.
    ''' </summary>
    Private periodList As New List(Of PhaseGreenPeriod)
    Public ReadOnly Property GreenPeriods As IList(Of PhaseGreenPeriod)
        Get
            Return periodList
        End Get
    End Property

    Public Sub New(ByVal controllerStreamIn As ControllerStreamModel, ByVal idIn As String, ByVal minimumIn As Integer, ByVal maximumIn As Integer, ByVal startDisplacementIn As Integer, ByVal endDisplacementIn As Integer, ByVal pedestrianIn As Boolean, ByVal blackoutIn As Integer)

        Controller = controllerStreamIn
        Id = idIn
        MinimumGreen = minimumIn
        MaximumGreen = maximumIn
        StartDisplacement = startDisplacementIn
        EndDisplacement = endDisplacementIn
        IsPedestrian = pedestrianIn
        BlackoutTime = blackoutIn

    End Sub

    Public Sub SetGreenPeriods(ByVal periodsIn As List(Of PhaseGreenPeriod))

        '******************************************************************
        '  PURPOSE:
        '  Allocates the inputted list of Controller Substages to the
        '  Phase object.
        '******************************************************************

        periodList = periodsIn

    End Sub

    Public Function IsEffectiveAt(ByVal time As Integer) As Boolean

        '******************************************************************
        '  PURPOSE:
        '  Returns True if any of the ControllerSubstages are active
        '  at the time displacement
        '******************************************************************

        For Each period As PhaseGreenPeriod In periodList
            ' Each period wraps the time modulo the cycle and tests its displaced (effective)
            ' window. With no periods the loop is skipped and the result is False.
            If period.IsEffectiveAt(time) Then
                Return True
            End If
        Next

        Return False

    End Function

    Public Function IsActualAt(ByVal time As Integer) As Boolean
        '******************************************************************
        '  PURPOSE:
        '  Returns True if any of the ControllerSubstages are active
        '  at the time displacement
        '******************************************************************

        For Each cs As PhaseGreenPeriod In periodList
            ' Works like IsEffectiveAt but tests each period's actual start and end, without start
            ' or end displacements. A period whose actual start equals its end counts as green for
            ' the whole cycle.
            If cs.IsActualAt(time) Then
                Return True
            End If
        Next

        Return False

    End Function

End Class
End Namespace
