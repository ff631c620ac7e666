' Holds one fixed set of fuel figures: consumption for cruising, delay, stops and in total, plus
' the matching fuel economy figures, all set once by the constructor.
Namespace App.Stopline.Timesteps
    Public Class FuelResults
        Public ReadOnly FuelCruise As Double
        Public ReadOnly FuelDelay As Double
        Public ReadOnly FuelStops As Double
        Public ReadOnly FuelTotal As Double
        Public ReadOnly FuelEconomyCruise As Double
        Public ReadOnly FuelEconomyDelay As Double
        Public ReadOnly FuelEconomyStops As Double
        Public ReadOnly FuelEconomyTotal As Double

        ''' <summary>
        ''' Each argument is stored as given, with no checks, and the two totals are taken as passed
        ''' rather than summed from their parts.
        ''' </summary>
        Public Sub New(ByVal FuelCruiseIn As Double, ByVal FuelDelayIn As Double, ByVal FuelStopsIn As Double, ByVal FuelTotalIn As Double, ByVal FuelEconomyCruiseIn As Double, ByVal FuelEconomyDelayIn As Double, ByVal FuelEconomyStopsIn As Double, ByVal FuelEconomyTotalIn As Double)
            FuelCruise = FuelCruiseIn
            FuelDelay = FuelDelayIn
            FuelStops = FuelStopsIn
            FuelTotal = FuelTotalIn
            FuelEconomyCruise = FuelEconomyCruiseIn
            FuelEconomyDelay = FuelEconomyDelayIn
            FuelEconomyStops = FuelEconomyStopsIn
            FuelEconomyTotal = FuelEconomyTotalIn
        End Sub
    End Class
End Namespace
