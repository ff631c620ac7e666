' Holds five fixed numbers for later use: two dispersion coefficients, an acceleration and two
' travel-time coefficients. The constructor sets them once, and ReadOnly stops any later change.
Namespace NetworkModel
''' <summary>
''' The -1.0 initializers are always overwritten by the only constructor, so they are never
''' observed.
''' </summary>
Public Class DispersionParameters
    Public ReadOnly DispersionCoefficient1 As Double = -1.0
    Public ReadOnly DispersionCoefficient2 As Double = -1.0
    Public ReadOnly Acceleration As Double = -1.0
    Public ReadOnly TravelTimeCoefficient1 As Double = -1.0
    Public ReadOnly TravelTimeCoefficient2 As Double = -1.0
    ''' <summary>
    ''' Arguments are stored in the order given, with no range check, so negative or NaN values are
    ''' kept as passed.
    ''' </summary>
    Public Sub New(ByVal DispersionCoefficient1In As Double, ByVal DispersionCoefficient2In As Double, ByVal AccelerationIn As Double, ByVal TravelTimeCoefficient1In As Double, ByVal TravelTimeCoefficient2In As Double)
        DispersionCoefficient1 = DispersionCoefficient1In
        DispersionCoefficient2 = DispersionCoefficient2In
        Acceleration = AccelerationIn
        TravelTimeCoefficient1 = TravelTimeCoefficient1In
        TravelTimeCoefficient2 = TravelTimeCoefficient2In
    End Sub
End Class
End Namespace
