Namespace MeasureModel
''' <summary>
''' An amount of traffic counted in vehicles. It need not be whole: a mean queue of 2.4 vehicles is
''' held as 2.4.
''' </summary>
Public Structure Fraction
    ''' <summary>
    ''' Private variable for the number of vehicles.
    ''' </summary>
    Private mvarVehicles As Double

    Public Shared ReadOnly Zero As Fraction = New Fraction(0.0)

    ''' <summary>
    ''' (Read Only) Number of vehicles.
    ''' </summary>
    Public ReadOnly Property value() As Double
        Get
            value = mvarVehicles
        End Get
    End Property

    <DebuggerStepThrough()>
    Public Sub New(ByVal vehiclesIn As Double)
        mvarVehicles = vehiclesIn
    End Sub

    <DebuggerStepThrough()>
    Public Shared Operator +(l As Fraction, r As Fraction) As Fraction
        Return New Fraction(l.mvarVehicles + r.mvarVehicles)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator -(l As Fraction, r As Fraction) As Fraction
        Return New Fraction(l.mvarVehicles - r.mvarVehicles)
    End Operator
    <DebuggerStepThrough()>
    Public Shared Operator *(l As Fraction, r As Double) As Fraction
        Return New Fraction(l.mvarVehicles * r)
    End Operator

    <DebuggerStepThrough()>
    Public Overrides Function ToString() As String
        Return (String.Format("{0} Vehicles", Math.Round(value, 3)))
    End Function

End Structure
End Namespace
