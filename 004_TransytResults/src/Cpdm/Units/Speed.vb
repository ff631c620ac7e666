Namespace Cpdm.Units
''' <summary>
''' A speed, held in kilometres per hour.
''' </summary>
Public Structure Speed
    ''' <summary>
    ''' Private variable for the speed in kilometres per hour.
    ''' </summary>
    Private mvarKph As Double

    ''' <summary>
    ''' A mile is 1.609344 km.
    ''' </summary>
    Private Const KilometresPerMile As Double = 1.609344

    Public Shared ReadOnly Zero As Speed = New Speed(0.0)

    ''' <summary>
    ''' (Read Only) Speed in kilometres per hour.
    ''' </summary>
    Public ReadOnly Property kph() As Double
        Get
            kph = mvarKph
        End Get
    End Property

    ''' <summary>
    ''' (Read Only) Speed in metres per second.
    ''' </summary>
    Public ReadOnly Property mps() As Double
        Get
            mps = mvarKph / 3.6
        End Get
    End Property

    ''' <summary>
    ''' 30 mph is held as 48.28 kph.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As SpeedUnit)
        If (units = SpeedUnit.MilesPerHour) Then
            value = value * KilometresPerMile
            units = SpeedUnit.KilometresPerHour
        End If
        mvarKph = value
    End Sub
    ''' <summary>
    ''' Takes a value already in kilometres per hour.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_kph_in As Double)
        mvarKph = value_kph_in
    End Sub

    Public Shared Function Add(l As Speed, r As Speed) As Speed
        Return New Speed(l.mvarKph + r.mvarKph)
    End Function
    Public Shared Function Multiply(l As Speed, r As Double) As Speed
        Return New Speed(l.mvarKph * r)
    End Function
    Public Shared Function Divide(l As Speed, r As Double) As Speed
        Return New Speed(l.mvarKph / r)
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As Speed, r As Speed) As Speed
        Return Add(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Speed, r As Double) As Speed
        Return Multiply(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator /(l As Speed, r As Double) As Speed
        Return Divide(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >(l As Speed, r As Speed) As Boolean
        Return l.mvarKph > r.mvarKph
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <(l As Speed, r As Speed) As Boolean
        Return l.mvarKph < r.mvarKph
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator =(l As Speed, r As Speed) As Boolean
        Return l.mvarKph = r.mvarKph
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <>(l As Speed, r As Speed) As Boolean
        Return l.mvarKph <> r.mvarKph
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} kph", Math.Round(kph, 3)))
    End Function

End Structure
End Namespace
