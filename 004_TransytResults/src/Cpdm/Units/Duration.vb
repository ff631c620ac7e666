Namespace Cpdm.Units
''' <summary>
''' A length of time, or a time measured from the model start, held in seconds. Hours and minutes
''' are worked out on each read.
''' </summary>
Public Structure Duration
    ''' <summary>
    ''' Private variable for the time in seconds.
    ''' </summary>
    Private mvarSeconds As Double

    Public Shared ReadOnly Zero As Duration = New Duration(0.0)

    ''' <summary>
    ''' (Read Only) Time in hours.
    ''' </summary>
    Public ReadOnly Property hour() As Double
        Get
            hour = mvarSeconds / 3600
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Time in minutes.
    ''' </summary>
    Public ReadOnly Property minute() As Double
        Get
            minute = mvarSeconds / 60
        End Get
    End Property

    Public ReadOnly Property second() As Double
        Get
            second = mvarSeconds
        End Get
    End Property

    ''' <summary>
    ''' value is read in units: 0.25 hours and 15 minutes both become 900 seconds.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As Kind)
        If (units = Kind.Hours) Then
            value = value * 60
            units = Kind.Minutes
        End If
        If (units = Kind.Minutes) Then
            value = value * 60
            units = Kind.Seconds
        End If
        mvarSeconds = value
    End Sub
    ''' <summary>
    ''' Takes a value already in seconds. Zero and the operators use it to skip conversion.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_s_in As Double)
        mvarSeconds = value_s_in
    End Sub

    Public Shared Function Add(l As Duration, r As Duration) As Duration
        Return New Duration(l.mvarSeconds + r.mvarSeconds)
    End Function
    Public Shared Function Subtract(l As Duration, r As Duration) As Duration
        Return New Duration(l.mvarSeconds - r.mvarSeconds)
    End Function
    Public Shared Function Multiply(l As Duration, r As Double) As Duration
        Return New Duration(l.mvarSeconds * r)
    End Function
    Public Shared Function Divide(l As Duration, r As Double) As Duration
        Return New Duration(l.mvarSeconds / r)
    End Function
    ''' <summary>
    ''' How many times r fits in l, e.g. a 3600 s period over a 90 s cycle gives 40.
    ''' </summary>
    Public Shared Function Divide(l As Duration, r As Duration) As Double
        Return l.mvarSeconds / r.mvarSeconds
    End Function
    Public Shared Function AreEqual(l As Duration, r As Duration) As Boolean
        Return l.mvarSeconds = r.mvarSeconds
    End Function
    Public Shared Function AreNotEqual(l As Duration, r As Duration) As Boolean
        Return l.mvarSeconds <> r.mvarSeconds
    End Function
    Public Shared Function IsGreaterThan(l As Duration, r As Duration) As Boolean
        Return l.mvarSeconds > r.mvarSeconds
    End Function
    Public Shared Function IsBefore(l As Duration, r As Duration) As Boolean
        Return l.mvarSeconds < r.mvarSeconds
    End Function
    Public Shared Function IsAtMost(l As Duration, r As Duration) As Boolean
        Return l.mvarSeconds <= r.mvarSeconds
    End Function
    Public Shared Function IsAtLeast(l As Duration, r As Duration) As Boolean
        Return l.mvarSeconds >= r.mvarSeconds
    End Function
    ''' <summary>
    ''' The position of this time within repeats of periodIn. VB Mod keeps the sign of this time,
    ''' so 130 s in a 60 s period gives 10 s and -20 s gives -20 s; callers lift negative results
    ''' by adding the period.
    ''' </summary>
    Public Function Recycle(periodIn As Duration) As Duration
        Return New Duration(mvarSeconds Mod periodIn.mvarSeconds)
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As Duration, r As Duration) As Duration
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As Duration, r As Duration) As Duration
        Return Subtract(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Duration, r As Double) As Duration
        Return Multiply(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Double, r As Duration) As Duration
        Return Multiply(r, l)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As Duration, r As Double) As Duration
        Return Divide(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator =(l As Duration, r As Duration) As Boolean
        Return AreEqual(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <>(l As Duration, r As Duration) As Boolean
        Return AreNotEqual(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >(l As Duration, r As Duration) As Boolean
        Return IsGreaterThan(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <(l As Duration, r As Duration) As Boolean
        Return IsBefore(l, r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Seconds", Math.Round(second, 3)))
    End Function

End Structure
End Namespace
