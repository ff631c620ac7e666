' Checks the unit value types by building each value in one unit and reading it back in another,
' so every assertion is a worked conversion. Flows are held per hour, times in seconds, distances
' in metres and speeds in kilometres per hour. Products and quotients of these types are checked
' to give the expected type. The mixed PCU and vehicle types are checked to keep both counts, and
' a factor that stays consistent under sums, differences and scaling. Each test builds its own
' values, so the tests share no state.
Imports Cpdm.Units
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports MeasureModel

''' <summary>
''' The unit value types the model computes with: flows per hour and per second, PCU and vehicles,
''' times, distances and speeds.
''' </summary>
Public Class UnitTests

    ''' <summary>
    ''' Passed as the precision argument of Assert.Equal for doubles, so values are compared after
    ''' rounding to 9 decimal places; the assertions without it compare exactly.
    ''' </summary>
    Private Const Tolerance As Integer = 9

    <Fact>
    Public Sub FlowPerSecondOrMinuteIsHeldPerHour()
        ' 0.5 per second is 0.5 × 3600 = 1800 per hour, and 30 per minute is 30 × 60 = 1800 per
        ' hour, so the two compare equal.
        Dim perSecond As New UnitFlowPCU(0.5, Kind.Seconds)
        Dim perMinute As New UnitFlowPCU(30, Kind.Minutes)

        Assert.Equal(1800, perSecond.hour, Tolerance)
        Assert.True(perSecond = perMinute)
        ' The reverse reading: 1800 / 3600 = 0.5 per second.
        Assert.Equal(0.5, New UnitFlowPCU(1800, Kind.Hours).second, Tolerance)
    End Sub

    <Fact>
    Public Sub FlowTimesTimeIsAnAmountAndAmountOverTimeIsAFlow()
        ' 1800 per hour is 0.5 per second; over 10 seconds that is 0.5 × 10 = 5 PCU.
        Dim passed As Occupancy = UnitFlowPCU.Multiply(New UnitFlowPCU(1800, Kind.Hours), New Duration(10, Kind.Seconds))
        Assert.Equal(5, passed.value, Tolerance)

        ' 6 over 2 seconds is 3 per second, which is 3 × 3600 = 10800 per hour.
        Dim flow As UnitFlowPCU = Occupancy.Divide(New Occupancy(6), New Duration(2, Kind.Seconds))
        Assert.Equal(3, flow.second, Tolerance)
        Assert.Equal(10800, flow.hour, Tolerance)
    End Sub

    <Fact>
    Public Sub TimeInHoursOrMinutesIsHeldInSeconds()
        ' 0.25 × 3600 = 900 seconds and 15 × 60 = 900 seconds.
        Assert.Equal(900, New Duration(0.25, Kind.Hours).second, Tolerance)
        Assert.Equal(900, New Duration(15, Kind.Minutes).second, Tolerance)
        ' Dividing two durations gives a plain ratio: 3600 / 90 = 40.
        Assert.Equal(40, Duration.Divide(New Duration(1, Kind.Hours), New Duration(90, Kind.Seconds)), Tolerance)
    End Sub

    <Fact>
    Public Sub RecycleKeepsTheSignOfTheTime()
        Dim cycle As New Duration(60, Kind.Seconds)
        ' 130 seconds on a 60-second cycle wraps to 130 − 2 × 60 = 10, while −20 stays −20 rather
        ' than wrapping to 40.
        Assert.Equal(10, New Duration(130, Kind.Seconds).Recycle(cycle).second, Tolerance)
        Assert.Equal(-20, New Duration(-20, Kind.Seconds).Recycle(cycle).second, Tolerance)
    End Sub

    <Fact>
    Public Sub DistanceInKilometresOrMilesIsHeldInMetres()
        ' 0.4 km × 1000 = 400 m; a mile is 1609.344 m in both directions.
        Assert.Equal(400, New UnitDistance(0.4, Phase.Kilometre).metre, Tolerance)
        Assert.Equal(1609.344, New UnitDistance(1, Phase.Mile).metre, Tolerance)
        Assert.Equal(1, New UnitDistance(1609.344, Phase.Metre).mile, Tolerance)
    End Sub

    <Fact>
    Public Sub SpeedInMilesPerHourIsHeldInKilometresPerHour()
        ' 30 × 1.609344 = 48.28032 km/h, and 36 km/h is 36 / 3.6 = 10 m/s.
        Dim thirtyMph As New Speed(30, SpeedUnit.MilesPerHour)
        Assert.Equal(48.28032, thirtyMph.kph, Tolerance)
        Assert.Equal(10, New Speed(36, SpeedUnit.KilometresPerHour).mps, Tolerance)
    End Sub

    <Fact>
    Public Sub DistanceOverSpeedIsTheTravelTime()
        ' 36 km/h is 10 m/s, so 100 m takes 100 / 10 = 10 s.
        Dim travel As Duration = UnitDistance.Divide(New UnitDistance(100, Phase.Metre), New Speed(36, SpeedUnit.KilometresPerHour))
        Assert.Equal(10, travel.second, Tolerance)
    End Sub

    <Fact>
    Public Sub FlowRateConvertsBetweenPcuAndVehiclesByItsFactor()
        ' The factor is PCU per vehicle: 900 PCU/h ÷ 1.5 = 600 veh/h, and 600 veh/h × 1.5 = 900
        ' PCU/h.
        Dim fromPcu As New FlowRate(New UnitFlowPCU(900, Kind.Hours), 1.5)
        Dim fromVehicles As New FlowRate(New VehicleFlowRate(600, Kind.Hours), 1.5)

        Assert.Equal(600, fromPcu.veh.hour, Tolerance)
        Assert.Equal(900, fromVehicles.pcu.hour, Tolerance)
    End Sub

    <Fact>
    Public Sub FlowRateSumsAndDifferencesKeepBothCountsAndTheirFactor()
        Dim heavy As New FlowRate(New VehicleFlowRate(600, Kind.Hours), 1.5)
        Dim cars As New FlowRate(New VehicleFlowRate(600, Kind.Hours), 1.0)

        ' The counts add separately: PCU 900 + 600 = 1500 and vehicles 600 + 600 = 1200. The
        ' factor comes from the new counts, 1500 / 1200 = 1.25.
        Dim sum As FlowRate = heavy + cars
        Assert.Equal(1500, sum.pcu.hour, Tolerance)
        Assert.Equal(1200, sum.veh.hour, Tolerance)
        Assert.Equal(1.25, sum.PcuFactor, Tolerance)

        ' Taking the cars away leaves 900 PCU over 600 vehicles, which gives back 1.5. Dividing or
        ' multiplying scales both counts alike, so the factor is unchanged.
        Dim back As FlowRate = sum - cars
        Assert.Equal(1.5, back.PcuFactor, Tolerance)
        Assert.Equal(1.5, (heavy / 3).PcuFactor, Tolerance)
        Assert.Equal(1.5, (heavy * 2).PcuFactor, Tolerance)

        ' No vehicles left: the factor falls back to 1 rather than dividing by zero.
        Assert.Equal(1, (heavy - heavy).PcuFactor)
    End Sub

    <Fact>
    Public Sub QueueConvertsBetweenVehiclesAndPcuByItsFactor()
        ' 4 vehicles × 1.5 = 6 PCU, and 6 PCU ÷ 1.5 = 4 vehicles.
        Assert.Equal(6, New QueueState(New Fraction(4), 1.5).pcu.value, Tolerance)
        Assert.Equal(4, New QueueState(New Occupancy(6), 1.5).veh.value, Tolerance)
    End Sub

    <Fact>
    Public Sub QueueSumsAndDifferencesKeepBothCountsAndTheirFactor()
        Dim heavy As New QueueState(New Fraction(4), 1.5)
        Dim cars As New QueueState(New Fraction(4), 1.0)

        ' PCU 6 + 4 = 10 over vehicles 4 + 4 = 8 gives 10 / 8 = 1.25. Removing the cars gives back
        ' 6 / 4 = 1.5, and an empty queue falls back to 1 as the flow rate does.
        Dim sum As QueueState = heavy + cars
        Assert.Equal(10, sum.pcu.value, Tolerance)
        Assert.Equal(8, sum.veh.value, Tolerance)
        Assert.Equal(1.25, sum.PcuFactor, Tolerance)
        Assert.Equal(1.5, (sum - cars).PcuFactor, Tolerance)
        Assert.Equal(1.5, (heavy / 4).PcuFactor, Tolerance)
        Assert.Equal(1, (heavy - heavy).PcuFactor)
    End Sub

    <Fact>
    Public Sub QueueOverTimeIsAFlowOfBothCounts()
        ' 5 vehicles over 10 seconds is 0.5 per second, or 1800 per hour. The PCU side is 7.5 over
        ' 10 seconds, or 2700 per hour, so the factor 1.5 carries through to the flow.
        Dim flow As FlowRate = New QueueState(New Fraction(5), 1.5) / New Duration(10, Kind.Seconds)

        Assert.Equal(1800, flow.veh.hour, Tolerance)
        Assert.Equal(2700, flow.pcu.hour, Tolerance)
        Assert.Equal(1.5, flow.PcuFactor, Tolerance)
    End Sub

End Class
