Imports Cpdm.Units
Imports MeasureModel

Namespace FrameworkModelUnits.Flow
''' <summary>
''' A flow of passenger car units per unit of time, held as PCU per hour. Minutes and seconds are
''' worked out on each read, so 1800 PCU/hr reads as 30 PCU/min and 0.5 PCU/s.
''' </summary>
Public Structure UnitFlowPCU
    ''' <summary>
    ''' Private variable for the flow in PCU per hour.
    ''' </summary>
    Private mvarPerHour As Double

    Public Shared ReadOnly Zero As UnitFlowPCU = New UnitFlowPCU(0.0)

    ''' <summary>
    ''' (Read Only) PCU per hour.
    ''' </summary>
    Public ReadOnly Property hour() As Double
        Get
            hour = mvarPerHour
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) PCU per minute.
    ''' </summary>
    Public ReadOnly Property minute() As Double
        Get
            minute = mvarPerHour / 60
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) PCU per second.
    ''' </summary>
    Public ReadOnly Property second() As Double
        Get
            second = mvarPerHour / 3600
        End Get
    End Property

    ''' <summary>
    ''' value is a number of PCU per one units of time: 0.5 per second and 30 per minute both
    ''' become 1800 per hour.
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
    ''' Takes a value already in PCU per hour. Zero and the operators use it to skip conversion.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_h_in As Double)
        mvarPerHour = value_h_in
    End Sub

    Public Shared Function Add(l As UnitFlowPCU, r As UnitFlowPCU) As UnitFlowPCU
        Return New UnitFlowPCU(l.mvarPerHour + r.mvarPerHour)
    End Function
    Public Shared Function Subtract(l As UnitFlowPCU, r As UnitFlowPCU) As UnitFlowPCU
        Return New UnitFlowPCU(l.mvarPerHour - r.mvarPerHour)
    End Function
    Public Shared Function Multiply(l As UnitFlowPCU, r As Double) As UnitFlowPCU
        Return New UnitFlowPCU(l.mvarPerHour * r)
    End Function
    Public Shared Function Multiply(l As Double, r As UnitFlowPCU) As UnitFlowPCU
        Return New UnitFlowPCU(l * r.mvarPerHour)
    End Function
    ''' <summary>
    ''' The PCU that pass in timeIn: 1800 PCU/hr over 10 seconds gives 5 PCU.
    ''' </summary>
    Public Shared Function Multiply(l As UnitFlowPCU, timeIn As Duration) As Occupancy
        Return New Occupancy(l.mvarPerHour * timeIn.hour)
    End Function
    Public Shared Function Divide(l As UnitFlowPCU, r As Double) As UnitFlowPCU
        Return New UnitFlowPCU(l.mvarPerHour / r)
    End Function
    ''' <summary>
    ''' The ratio of two flows, e.g. 600 over 1800 PCU/hr gives 1/3.
    ''' </summary>
    Public Shared Function Divide(l As UnitFlowPCU, r As UnitFlowPCU) As Double
        Return l.mvarPerHour / r.mvarPerHour
    End Function
    Public Shared Function Min(l As UnitFlowPCU, r As UnitFlowPCU) As UnitFlowPCU
        Return New UnitFlowPCU(Math.Min(l.mvarPerHour, r.mvarPerHour))
    End Function
    Public Shared Function Max(l As UnitFlowPCU, r As UnitFlowPCU) As UnitFlowPCU
        Return New UnitFlowPCU(Math.Max(l.mvarPerHour, r.mvarPerHour))
    End Function
    Public Shared Function AreEqual(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return l.mvarPerHour = r.mvarPerHour
    End Function
    Public Shared Function IsGreaterThan(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return l.mvarPerHour > r.mvarPerHour
    End Function
    Public Shared Function IsLessThan(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return l.mvarPerHour < r.mvarPerHour
    End Function
    Public Shared Function IsAtMost(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return l.mvarPerHour <= r.mvarPerHour
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As UnitFlowPCU, r As UnitFlowPCU) As UnitFlowPCU
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As UnitFlowPCU, r As UnitFlowPCU) As UnitFlowPCU
        Return Subtract(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As UnitFlowPCU, r As Double) As UnitFlowPCU
        Return Multiply(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Double, r As UnitFlowPCU) As UnitFlowPCU
        Return Multiply(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As UnitFlowPCU, r As UnitFlowPCU) As Double
        Return Divide(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator =(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return AreEqual(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <>(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return Not AreEqual(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return IsGreaterThan(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return IsLessThan(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >=(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return l.mvarPerHour >= r.mvarPerHour
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <=(l As UnitFlowPCU, r As UnitFlowPCU) As Boolean
        Return IsAtMost(l, r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} PCU per Hour", Math.Round(hour, 3)))
    End Function

End Structure
End Namespace
