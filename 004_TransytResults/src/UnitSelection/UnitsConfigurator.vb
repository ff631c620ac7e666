' Turns the unit choices stored in the data file's Options.Units into the unit objects that the
' catalogue base class exposes. The constructor only keeps the data file, and Reset reads the
' options and picks one unit class per quantity through a series of Select Case blocks. Order
' matters inside Reset: the traffic input and results units are chosen first because the flow and
' total-delay units are built around them, and total delay comes before rate of delay, which wraps
' it. Any option value that no branch matches throws NotImplementedException.
Imports TransytResults
Imports Units.Time
Imports Units.Distance
Imports Units.Flow
Imports PcuRateUnits
Imports PedestrianRateUnits
Imports VehicleRateUnits
Imports MassUnits
Imports SpeedUnits
Imports App.Traffic
Imports FuelEconomyUnits
Imports FlowRateUnits

Namespace UnitSelection
Friend Class UnitsConfigurator
    Inherits DefaultBehaviour.UnitsCatalogue

    ''' <summary>
    ''' Only stores the data file; the unit fields are filled later, when Reset runs.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
        MyBase.New()
        Me.dataFileTransyt = dataFileIn
    End Sub

    ''' <summary>
    ''' Read again on every Reset, so a Reset after the options change picks up the new choices.
    ''' </summary>
    Private dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt

    ''' <summary>
    ''' Rebuilds every unit field from the current options. If a Select throws partway through,
    ''' fields assigned earlier in this call keep their new values and later fields keep their old
    ''' ones.
    ''' </summary>
    Public Overrides Sub Reset()
        ' Only the first five blocks use this local; the later blocks read the same Options.Units
        ' through the full path.
        Dim units As UnitSettings = dataFileTransyt.TransytData.Options.Units

        ' Distance is independent of every other choice here.
        Select Case units.DistanceUnits.Value
            Case DistanceUnitsSetting.DistanceUnit.Meters
                Me._distanceUnits = New MetreUnit
            Case DistanceUnitsSetting.DistanceUnit.Feet
                Me._distanceUnits = New FeetUnit
            Case Else
                Throw New NotImplementedException("Unknown Distance Type")
        End Select

        ' Speed is chosen on its own; three options are accepted.
        Dim speed As SpeedUnitsSetting.SpeedUnit = units.SpeedUnits.Value
        Select Case speed
            Case SpeedUnitsSetting.SpeedUnit.Kph
                Me._speedUnits = New KilometresPerHourUnits
            Case SpeedUnitsSetting.SpeedUnit.Mph
                Me._speedUnits = New MilesPerHourUnits
            Case SpeedUnitsSetting.SpeedUnit.MetrePerSecond
                Me._speedUnits = New MetresPerSecondUnits
            Case Else
                Throw New NotImplementedException("Unknown Speed Type")
        End Select

        ' Fuel economy is stored in the volume-per-distance field.
        Dim fuelEconomy As FuelEconomyUnitsSetting.FuelEconomyUnit = units.FuelEconomyUnits.Value
        Select Case fuelEconomy
            'FuelEconomyUnits
            Case FuelEconomyUnitsSetting.FuelEconomyUnit.MilesPerGallon
                Me._volumeDistanceUnits = New MilesPerGallonUnit
            Case FuelEconomyUnitsSetting.FuelEconomyUnit.LitersPerKilometer
                Me._volumeDistanceUnits = New LitresPerKmUnits
            Case FuelEconomyUnitsSetting.FuelEconomyUnit.LitersPer100Kilometers
                Me._volumeDistanceUnits = New LitresPer100KmUnits
            Case Else
                Throw New NotImplementedException("Unknown fuel economy type")
        End Select

        ' Five mass options are accepted; any other value throws.
        Dim mass As MassUnitsSetting.MassUnit = units.MassUnits.Value
        Select Case mass
            Case MassUnitsSetting.MassUnit.Kilograms
                Me._massUnits = New KilogramUnits
            Case MassUnitsSetting.MassUnit.Pounds
                Me._massUnits = New PoundUnits
            Case MassUnitsSetting.MassUnit.LongTons
                Me._massUnits = New LongTonUnits
            Case MassUnitsSetting.MassUnit.ShortTons
                Me._massUnits = New ShortTonUnits
            Case MassUnitsSetting.MassUnit.MetricTons
                Me._massUnits = New MetricTonUnits
            Case Else
                Throw New NotImplementedException("Unknown mass type")
        End Select

        ' Fuel rate is stored in the volume-per-time field.
        Dim fuelRateUnits As FuelRateUnitsSetting.FuelRateUnit = units.FuelRateUnits.Value
        Select Case fuelRateUnits
            Case FuelRateUnitsSetting.FuelRateUnit.LitersPerHour
                Me._volumeTimeUnits = New LitresPerHourUnit
            Case FuelRateUnitsSetting.FuelRateUnit.GallonsPerHour
                Me._volumeTimeUnits = New GallonsPerHourUnit
            Case Else
                Throw New NotImplementedException("Unknown fuel rate type")
        End Select

        ' Must come before the flow block, which wraps this object in the flow input unit.
        Dim trafficUnitsStarts As TrafficUnitsSetting.TrafficUnit = dataFileTransyt.TransytData.Options.Units.TrafficUnitsInput.Value
        Select Case trafficUnitsStarts
            Case TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                Me._trafficInputUnits = New PcuTrafficInputUnits
            Case TrafficUnitsSetting.TrafficUnit.Vehicles
                Me._trafficInputUnits = New VehicleTrafficInputUnits
            Case Else
                Throw New NotImplementedException("Unknown Traffic Type")
        End Select

        ' Chosen separately from the input units, so input can be in vehicles while results are in
        ' PCU. The flow results and total-delay units below both wrap this object.
        Dim trafficUnitsResults As TrafficUnitsSetting.TrafficUnit = dataFileTransyt.TransytData.Options.Units.TrafficUnitsResults.Value
        Select Case trafficUnitsResults
            Case TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
                Me._trafficResultsUnits = New PcuTrafficResultsUnits
            Case TrafficUnitsSetting.TrafficUnit.Vehicles
                Me._trafficResultsUnits = New VehicleTrafficResultsUnits
            Case Else
                Throw New NotImplementedException("Unknown Traffic Type")
        End Select

        'Set to defaults
        Me._flowInputUnits = New PerHourFlowUnit(_trafficInputUnits)
        ' These per-hour and seconds defaults, together with the line above, are replaced by the
        ' Selects below in every branch that does not throw. They remain only if a later Select
        ' throws.
        Me._flowResultsUnits = New FlowPerHourUnits(_trafficResultsUnits)
        Me._flowPcuUnits = New PcuPerHourUnits
        Me._flowVehicleUnits = New VehiclesPerHourUnits
        Me._flowPedestrianUnits = New PedestriansPerHourUnits
        Me._delayAverageUnits = New SecondUnit
        Me._delayTotalUnits = New HourTotalDelayUnit(_trafficResultsUnits)
        ' Built from _delayTotalUnits, so the total-delay unit must already be assigned.
        Me._delayRateUnits = New DelayPerHour(_delayTotalUnits)

        ' Every branch sets all five flow fields to the same time base. For example, PerMinute
        ' with Vehicles input gives a PerMinuteFlowUnit around VehicleTrafficInputUnits, and the
        ' PCU, vehicle and pedestrian flows also per minute.
        Dim flowUnits As FlowUnitsSetting.FlowUnit = dataFileTransyt.TransytData.Options.Units.FlowUnits.Value
        Select Case flowUnits
            Case FlowUnitsSetting.FlowUnit.PerMinute
                Me._flowInputUnits = New PerMinuteFlowUnit(_trafficInputUnits)
                Me._flowResultsUnits = New FlowPerMinuteUnits(_trafficResultsUnits)
                Me._flowPcuUnits = New PcuPerMinuteUnits
                Me._flowVehicleUnits = New VehiclesPerMinuteUnits
                Me._flowPedestrianUnits = New PedestriansPerMinuteUnits
            Case FlowUnitsSetting.FlowUnit.PerHour
                Me._flowInputUnits = New PerHourFlowUnit(_trafficInputUnits)
                Me._flowResultsUnits = New FlowPerHourUnits(_trafficResultsUnits)
                Me._flowPcuUnits = New PcuPerHourUnits
                Me._flowVehicleUnits = New VehiclesPerHourUnits
                Me._flowPedestrianUnits = New PedestriansPerHourUnits
            Case FlowUnitsSetting.FlowUnit.PerTimePeriod
                Me._flowInputUnits = New PerTimeSegmentFlowUnit(_trafficInputUnits)
                Me._flowResultsUnits = New FlowPerTimeSegmentUnits(_trafficResultsUnits)
                Me._flowPcuUnits = New PcuPerTimeSegmentUnits
                Me._flowVehicleUnits = New VehiclesPerTimeSegmentUnits
                Me._flowPedestrianUnits = New PedestriansPerTimeSegmentUnits
            Case Else
                Throw New NotImplementedException("Unknown Flow Type")
        End Select

        ' Average delay does not depend on the traffic units, so it is a plain time unit.
        Dim averageDelayUnits As AverageDelayUnitsSetting.AverageDelayUnit = dataFileTransyt.TransytData.Options.Units.AverageDelayUnits.Value
        Select Case averageDelayUnits
            Case AverageDelayUnitsSetting.AverageDelayUnit.Minutes
                Me._delayAverageUnits = New MinuteUnit

            Case AverageDelayUnitsSetting.AverageDelayUnit.Seconds
                Me._delayAverageUnits = New SecondUnit

            Case Else
                Throw New NotImplementedException("Unknown Average Delay Type")
        End Select

        ' Wraps the results traffic units. For example, Minutes with PCU results gives a
        ' MinuteTotalDelayUnit around PcuTrafficResultsUnits.
        Dim totalDelayUnits As TotalDelayUnitsSetting.TotalDelayUnit = dataFileTransyt.TransytData.Options.Units.TotalDelayUnits.Value
        Select Case totalDelayUnits
            Case TotalDelayUnitsSetting.TotalDelayUnit.Hours
                Me._delayTotalUnits = New HourTotalDelayUnit(_trafficResultsUnits)
            Case TotalDelayUnitsSetting.TotalDelayUnit.Minutes
                Me._delayTotalUnits = New MinuteTotalDelayUnit(_trafficResultsUnits)
            Case Else
                Throw New NotImplementedException("Unknown Total Delay Type")
        End Select

        ' The rate-of-delay class depends on both the total-delay option and the rate option,
        ' which gives four combinations. For example, Minutes total with PerHour rate gives
        ' DelayPerHourMinuteBased around the minute-based total unit just chosen.
        Select Case dataFileTransyt.TransytData.Options.Units.TotalDelayUnits.Value
            Case TotalDelayUnitsSetting.TotalDelayUnit.Hours
                Select Case dataFileTransyt.TransytData.Options.Units.RateOfDelayUnits.Value
                    Case DelayUnitsSetting.DelayUnits.PerHour
                        Me._delayRateUnits = New DelayPerHour(Me._delayTotalUnits)
                    Case DelayUnitsSetting.DelayUnits.PerMinute
                        Me._delayRateUnits = New DelayPerMinute(Me._delayTotalUnits)
                    Case Else
                        Throw New NotImplementedException("Unknown Rate Of Delay Type")
                End Select

            Case TotalDelayUnitsSetting.TotalDelayUnit.Minutes
                Select Case dataFileTransyt.TransytData.Options.Units.RateOfDelayUnits.Value
                    Case DelayUnitsSetting.DelayUnits.PerHour
                        Me._delayRateUnits = New DelayPerHourMinuteBased(Me._delayTotalUnits)
                    Case DelayUnitsSetting.DelayUnits.PerMinute
                        Me._delayRateUnits = New DelayPerMinuteMinuteBased(Me._delayTotalUnits)
                    Case Else
                        Throw New NotImplementedException("Unknown Rate Of Delay Type")
                End Select

            Case Else
                Throw New NotImplementedException("Unknown Total Delay Type")

        End Select

    End Sub
End Class
End Namespace
