Namespace MeasureModel
''' <summary>
''' An amount of traffic counted in passenger car units, such as a queue or the content of a cell.
''' </summary>
Public Structure Occupancy
    ''' <summary>
    ''' Private variable for the number of PCU.
    ''' </summary>
    Private mvarPcu As Double

    Public Shared ReadOnly Zero As Occupancy = New Occupancy(0.0)

    ''' <summary>
    ''' (Read Only) Number of PCU.
    ''' </summary>
    Public ReadOnly Property value() As Double
        Get
            value = mvarPcu
        End Get
    End Property

    <DebuggerStepThrough()>
    Public Sub New(ByVal pcuIn As Double)
        mvarPcu = pcuIn
    End Sub

    Public Shared Function Add(l As Occupancy, r As Occupancy) As Occupancy
        Return New Occupancy(l.mvarPcu + r.mvarPcu)
    End Function
    Public Shared Function Subtract(l As Occupancy, r As Occupancy) As Occupancy
        Return New Occupancy(l.mvarPcu - r.mvarPcu)
    End Function
    Public Shared Function Multiply(l As Occupancy, r As Double) As Occupancy
        Return New Occupancy(l.mvarPcu * r)
    End Function
    Public Shared Function Multiply(l As Double, r As Occupancy) As Occupancy
        Return New Occupancy(l * r.mvarPcu)
    End Function
    Public Shared Function Divide(l As Occupancy, r As Double) As Occupancy
        Return New Occupancy(l.mvarPcu / r)
    End Function
    ''' <summary>
    ''' The ratio of two amounts, e.g. a 15 PCU queue in 60 PCU of storage gives 0.25.
    ''' </summary>
    Public Shared Function Divide(l As Occupancy, r As Occupancy) As Double
        Return l.mvarPcu / r.mvarPcu
    End Function
    ''' <summary>
    ''' The flow that moves this amount in the given time, e.g. 6 PCU in 2 seconds gives 3 PCU per
    ''' second.
    ''' </summary>
    Public Shared Function Divide(l As Occupancy, r As Cpdm.Units.Duration) As FrameworkModelUnits.Flow.UnitFlowPCU
        Return New FrameworkModelUnits.Flow.UnitFlowPCU(l.mvarPcu / r.second, Cpdm.Units.Kind.Seconds)
    End Function
    Public Shared Function Max(l As Occupancy, r As Occupancy) As Occupancy
        Return New Occupancy(Math.Max(l.mvarPcu, r.mvarPcu))
    End Function
    Public Shared Function IsGreaterThan(l As Occupancy, r As Occupancy) As Boolean
        Return l.mvarPcu > r.mvarPcu
    End Function
    Public Shared Function IsLessThan(l As Occupancy, r As Occupancy) As Boolean
        Return l.mvarPcu < r.mvarPcu
    End Function
    Public Shared Function IsAtLeast(l As Occupancy, r As Occupancy) As Boolean
        Return l.mvarPcu >= r.mvarPcu
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As Occupancy, r As Occupancy) As Occupancy
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As Occupancy, r As Occupancy) As Occupancy
        Return Subtract(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Occupancy, r As Double) As Occupancy
        Return Multiply(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As Occupancy, r As Occupancy) As Double
        Return Divide(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >(l As Occupancy, r As Occupancy) As Boolean
        Return IsGreaterThan(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <(l As Occupancy, r As Occupancy) As Boolean
        Return IsLessThan(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >=(l As Occupancy, r As Occupancy) As Boolean
        Return IsAtLeast(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <=(l As Occupancy, r As Occupancy) As Boolean
        Return l.mvarPcu <= r.mvarPcu
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} PCU", Math.Round(value, 3)))
    End Function

End Structure
End Namespace
