' Records the outcome of one stopline timestep: the actual and effective signal states, the
' pedestrian phase colour, and four flows measured per hour. Every field is set once in the
' constructor and is read-only after that. Unless justPi is set, the constructor throws
' ArgumentException for any flow whose hour value is NaN, infinite or negative, so readers of a
' checked instance get finite, non-negative flows. StoplineTimestepWithQueue builds on this class
' and adds its own checks after it.
Namespace App.Stopline.Timesteps
Public Class StoplineTimestepBase

    Public ReadOnly SignalEffective As Boolean

    Public ReadOnly SignalActual As Boolean

    Public ReadOnly PedPhase As OpposingFlowCapacity.PeriodColour

    Public ReadOnly OutFlow As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly EntryFlow As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly GoFlowWithoutBlocking As FrameworkModelUnits.Flow.UnitFlowPCU

    Public ReadOnly GoFlowWithBlocking As FrameworkModelUnits.Flow.UnitFlowPCU

    ''' <summary>
    ''' The parameters take actual before effective, and the two go flows before entry and out flow.
    ''' Several arguments share a type, so a swapped order would still compile and would store
    ''' values in the wrong fields.
    ''' </summary>
    Public Sub New(signalActualIn As Boolean,
                   signalEffectiveIn As Boolean,
                   resultPedPhaseIn As OpposingFlowCapacity.PeriodColour,
                   resultGoFlowWithoutBlockingIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   resultGoFlowWithBlockingIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   resultEntryFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   resultOutFlowIn As FrameworkModelUnits.Flow.UnitFlowPCU,
                   justPi As Boolean)

        Me.SignalActual = signalActualIn
        Me.SignalEffective = signalEffectiveIn

        Me.PedPhase = resultPedPhaseIn

        Me.GoFlowWithoutBlocking = resultGoFlowWithoutBlockingIn
        Me.GoFlowWithBlocking = resultGoFlowWithBlockingIn
        Me.EntryFlow = resultEntryFlowIn
        Me.OutFlow = resultOutFlowIn

        ' When justPi is True no check runs, and NaN, infinite or negative flows are stored
        ' unchanged.
        If Not justPi Then
            ' NaN is screened before the sign tests because NaN < 0.0 is False, so a NaN would
            ' otherwise pass the negative check.
            If (Double.IsNaN(Me.GoFlowWithoutBlocking.hour) Or Double.IsInfinity(Me.GoFlowWithoutBlocking.hour)) Then
                Throw New ArgumentException("ERROR: Go Flow is Odd!")
            End If

            If (Double.IsNaN(Me.GoFlowWithBlocking.hour) Or Double.IsInfinity(Me.GoFlowWithBlocking.hour)) Then
                Throw New ArgumentException("ERROR: Go Flow With Block is Odd!")
            End If

            If (Double.IsNaN(Me.EntryFlow.hour) Or Double.IsInfinity(Me.EntryFlow.hour)) Then
                Throw New ArgumentException("ERROR: Entry Flow is Odd!")
            End If

            If (Double.IsNaN(Me.OutFlow.hour) Or Double.IsInfinity(Me.OutFlow.hour)) Then
                Throw New ArgumentException("ERROR: Out Flow is Odd!")
            End If

            ' Only values strictly below zero throw. For example, -0.5 throws but 0.0 is accepted.
            If Me.GoFlowWithoutBlocking.hour < 0.0 Then
                Throw New ArgumentException("ERROR: Stopline Timestep Go Flow Without Blocking is less than 0!!")
            End If

            If Me.GoFlowWithBlocking.hour < 0.0 Then
                Throw New ArgumentException("ERROR: Stopline Timestep Go Flow With Blocking is less than 0!!")
            End If

            If Me.EntryFlow.hour < 0.0 Then
                Throw New ArgumentException("ERROR: Stopline Timestep Entry Flow is less than 0!!")
            End If

            If Me.OutFlow.hour < 0.0 Then
                Throw New ArgumentException("ERROR: Stopline Timestep Out Flow is less than 0!!")
            End If
        End If
    End Sub

    Public Sub Dispose()
        'basically does nothing as no objects are disposable.
    End Sub
End Class
End Namespace
