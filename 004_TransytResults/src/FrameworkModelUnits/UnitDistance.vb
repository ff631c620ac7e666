Imports Cpdm.Units

Namespace FrameworkModelUnits
''' <summary>
''' A distance, held in metres. Kilometres are worked out on each read.
''' </summary>
Public Structure UnitDistance
    ''' <summary>
    ''' Private variable for the distance in metres.
    ''' </summary>
    Private mvarMetres As Double

    ''' <summary>
    ''' A mile is 1609.344 m.
    ''' </summary>
    Private Const MetresPerMile As Double = 1609.344

    Public Shared ReadOnly Zero As UnitDistance = New UnitDistance(0.0)

    ''' <summary>
    ''' (Read Only) Distance in metres.
    ''' </summary>
    Public ReadOnly Property metre() As Double
        Get
            metre = mvarMetres
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Distance in kilometres.
    ''' </summary>
    Public ReadOnly Property kilometre() As Double
        Get
            kilometre = mvarMetres / 1000
        End Get
    End Property
    ''' <summary>
    ''' (Read Only) Distance in miles.
    ''' </summary>
    Public ReadOnly Property mile() As Double
        Get
            mile = mvarMetres / MetresPerMile
        End Get
    End Property

    ''' <summary>
    ''' value is read in units: 0.4 km becomes 400 m.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal value As Double, ByVal units As Phase)
        If (units = Phase.Kilometre) Then
            value = value * 1000
            units = Phase.Metre
        End If
        If (units = Phase.Mile) Then
            value = value * MetresPerMile
            units = Phase.Metre
        End If
        mvarMetres = value
    End Sub
    ''' <summary>
    ''' Takes a value already in metres.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Sub New(ByVal value_m_in As Double)
        mvarMetres = value_m_in
    End Sub

    Public Shared Function Subtract(l As UnitDistance, r As UnitDistance) As UnitDistance
        Return New UnitDistance(l.mvarMetres - r.mvarMetres)
    End Function
    Public Shared Function Multiply(l As UnitDistance, r As Double) As UnitDistance
        Return New UnitDistance(l.mvarMetres * r)
    End Function
    Public Shared Function Multiply(l As Double, r As UnitDistance) As UnitDistance
        Return New UnitDistance(l * r.mvarMetres)
    End Function
    Public Shared Function Divide(l As UnitDistance, r As Double) As UnitDistance
        Return New UnitDistance(l.mvarMetres / r)
    End Function
    ''' <summary>
    ''' The ratio of two distances, e.g. 30 m over 120 m gives 0.25.
    ''' </summary>
    Public Shared Function Divide(l As UnitDistance, r As UnitDistance) As Double
        Return l.mvarMetres / r.mvarMetres
    End Function
    ''' <summary>
    ''' The time to cover this distance at speedIn: 100 m at 36 kph takes 10 s.
    ''' </summary>
    Public Shared Function Divide(l As UnitDistance, speedIn As Speed) As Duration
        Return New Duration(l.kilometre / speedIn.kph, Kind.Hours)
    End Function
    Public Shared Function IsLessThan(l As UnitDistance, r As UnitDistance) As Boolean
        Return l.mvarMetres < r.mvarMetres
    End Function

    <DebuggerStepThrough()>
    Public Shared Operator +(l As UnitDistance, r As UnitDistance) As UnitDistance
        Return New UnitDistance(l.mvarMetres + r.mvarMetres)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator >(l As UnitDistance, r As UnitDistance) As Boolean
        Return l.mvarMetres > r.mvarMetres
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <(l As UnitDistance, r As UnitDistance) As Boolean
        Return IsLessThan(l, r)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator =(l As UnitDistance, r As UnitDistance) As Boolean
        Return l.mvarMetres = r.mvarMetres
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator <>(l As UnitDistance, r As UnitDistance) As Boolean
        Return l.mvarMetres <> r.mvarMetres
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Metres", Math.Round(metre, 3)))
    End Function

End Structure
End Namespace
