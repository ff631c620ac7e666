Imports Cpdm.Units

Namespace Cpdm.Units
''' <summary>
''' A flow of vehicles per unit of time, held as vehicles per hour. Minutes and seconds are worked
''' out on each read.
''' </summary>
Public Structure VehicleFlowRate
    ''' <summary>
    ''' Private variable for the rate per hour.
    ''' </summary>
    Private mvarPerHour As Double

    Public Shared ReadOnly Zero As VehicleFlowRate = New VehicleFlowRate(0.0)

    ''' <summary>
    ''' (Read Only) Rate per hour.
    ''' </summary>
    Public ReadOnly Property hour() As Double
        Get
            hour = mvarPerHour
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Rate per minute.
    ''' </summary>
    Public ReadOnly Property minute() As Double
        Get
            minute = mvarPerHour / 60
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Rate per second.
    ''' </summary>
    Public ReadOnly Property second() As Double
        Get
            second = mvarPerHour / 3600
        End Get
    End Property

    ''' <summary>
    ''' value is a number per one units of time: 0.5 per second and 30 per minute both become
    ''' 1800 per hour.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As Kind)
        If (units = Kind.Seconds) Then
            value = value * 60
            units = Kind.Minutes
        End If
        If (units = Kind.Minutes) Then
            value = value * 60
            units = Kind.Hours
        End If
        mvarPerHour = value
    End Sub
    ''' <summary>
    ''' Takes a value already per hour. Zero and the operators use it to skip conversion.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_h_in As Double)
        mvarPerHour = value_h_in
    End Sub

    Public Shared Function Add(l As VehicleFlowRate, r As VehicleFlowRate) As VehicleFlowRate
        Return New VehicleFlowRate(l.mvarPerHour + r.mvarPerHour)
    End Function
    Public Shared Function Multiply(l As VehicleFlowRate, r As Double) As VehicleFlowRate
        Return New VehicleFlowRate(l.mvarPerHour * r)
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As VehicleFlowRate, r As VehicleFlowRate) As VehicleFlowRate
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As VehicleFlowRate, r As VehicleFlowRate) As VehicleFlowRate
        Return New VehicleFlowRate(l.mvarPerHour - r.mvarPerHour)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As VehicleFlowRate, r As Double) As VehicleFlowRate
        Return Multiply(l, r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Vehicles per Hour", Math.Round(hour, 3)))
    End Function

End Structure
End Namespace
