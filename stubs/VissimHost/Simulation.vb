' Stand-in for the microsimulator's simulation (see Vissim.vb): RunContinuous reads each
' controller's current signal timings from its signal file and computes, for every link with a
' signal head, its delay, queue and travel-time measurements from a simple delay model, and writes
' the network performance file beside the network file.

Imports System.IO

''' <summary>
''' Delay model per signalled link: flow q (veh/h, varied by up to ±5% with the random seed),
''' saturation flow s and the group's effective green g in a cycle of C s give the capacity
''' c = s·g/C and x = q/c; the delay is Webster's uniform delay plus the time-dependent overflow
''' delay over the simulated period, a vehicle stops with the share (1 − g/C)/(1 − q/s) (at most 1),
''' a queue holds 6 m per vehicle and lane, and the travel time is the link length at the link's
''' speed (km/h) plus the delay.
''' </summary>
Public Class Simulation
    Inherits NetObject

    Private ReadOnly _vissim As Vissim
    Private ReadOnly _measuredLinks As New List(Of SignalHead)

    Friend Sub New(vissimIn As Vissim)
        _vissim = vissimIn
        AttValue("SimPeriod") = 3600
        AttValue("SimRes") = 10
        AttValue("SimSpeed") = 10
        AttValue("RandSeed") = 42
    End Sub

    ''' <summary>
    ''' One delay measurement, queue counter and travel-time measurement per link with a signal
    ''' head (its first head), all 0 until a run.
    ''' </summary>
    Friend Sub AddMeasurements()
        For Each head As SignalHead In _vissim.Net.SignalHeads
            If _measuredLinks.Any(Function(measured) measured.Lane.Link Is head.Lane.Link) Then Continue For
            _measuredLinks.Add(head)
            Dim measurementNo As Integer = _measuredLinks.Count
            _vissim.Net.DelayMeasurements.Items.Add(NewMeasurement(measurementNo, "StopDelay(Avg,Avg,All)", "Stops(Avg,Avg,All)", "VehDelay(Avg,Avg,All)", "Vehs(Avg,Avg,All)", "PersDelay(Avg,Avg,All)", "Pers(Avg,Avg,All)"))
            _vissim.Net.QueueCounters.Items.Add(NewMeasurement(measurementNo, "QLen(Avg,Avg)", "QLenMax(Avg,Avg)", "QStops(Avg,Avg)"))
            _vissim.Net.VehicleTravelTimeMeasurements.Items.Add(NewMeasurement(measurementNo, "Vehs(Avg,Avg,All)", "TravTm(Avg,Avg,All)"))
        Next
    End Sub

    Private Shared Function NewMeasurement(measurementNo As Integer, ParamArray attributes As String()) As NetObject
        Dim measurement As New NetObject
        measurement.AttValue("No") = measurementNo
        For Each attribute As String In attributes
            measurement.AttValue(attribute) = 0.0
        Next
        Return measurement
    End Function

    Public Sub RunContinuous()
        Dim period As Double = Number("SimPeriod")
        Dim seed As Integer = CInt(AttValue("RandSeed"))
        Dim totalVehicles, totalDelay, totalStops, totalTravelTime As Double

        For index As Integer = 0 To _measuredLinks.Count - 1
            Dim head As SignalHead = _measuredLinks(index)
            Dim link As Link = head.Lane.Link
            Dim lanes As Double = link.Number("NumLanes")
            Dim timings As GreenTime = GreenTime.Read(head.SG)
            Dim cycle As Double = timings.CycleMs / 1000
            Dim greenRatio As Double = Math.Max(0.01, Math.Min(1, timings.GreenMs / timings.CycleMs))
            Dim flow As Double = link.Number("Flow") * (1 + 0.1 * (New Random(seed * 1000 + CInt(link.AttValue("No"))).NextDouble() - 0.5))
            Dim saturationFlow As Double = link.Number("SatFlow")
            Dim capacity As Double = saturationFlow * greenRatio
            Dim saturation As Double = flow / capacity
            Dim hours As Double = Math.Max(period, 1) / 3600

            Dim uniformDelay As Double = 0.5 * cycle * (1 - greenRatio) ^ 2 / (1 - Math.Min(1, saturation) * greenRatio)
            Dim overflowDelay As Double = 900 * hours * ((saturation - 1) + Math.Sqrt((saturation - 1) ^ 2 + 4 * saturation / (capacity * hours)))
            Dim delay As Double = uniformDelay + overflowDelay
            Dim stopShare As Double = Math.Min(1, (1 - greenRatio) / (1 - Math.Min(0.99, flow / saturationFlow)))
            Dim vehicles As Double = flow * period / 3600
            Dim travelTime As Double = link.Length() / (link.Number("Speed") / 3.6) + delay
            Dim overflowQueue As Double = Math.Max(0, (saturation - 1) * capacity * hours / 2)

            Dim delayMeasurement As NetObject = _vissim.Net.DelayMeasurements.Items(index)
            delayMeasurement.AttValue("StopDelay(Avg,Avg,All)") = Math.Max(0, delay - 4 * stopShare)
            delayMeasurement.AttValue("Stops(Avg,Avg,All)") = stopShare
            delayMeasurement.AttValue("VehDelay(Avg,Avg,All)") = delay
            delayMeasurement.AttValue("Vehs(Avg,Avg,All)") = vehicles
            delayMeasurement.AttValue("PersDelay(Avg,Avg,All)") = delay
            delayMeasurement.AttValue("Pers(Avg,Avg,All)") = vehicles

            Dim queueCounter As NetObject = _vissim.Net.QueueCounters.Items(index)
            queueCounter.AttValue("QLen(Avg,Avg)") = flow / 3600 * delay * 6 / lanes
            queueCounter.AttValue("QLenMax(Avg,Avg)") = (flow / 3600 * cycle * (1 - greenRatio) + overflowQueue) * 6 / lanes
            queueCounter.AttValue("QStops(Avg,Avg)") = vehicles * stopShare

            Dim travelTimeMeasurement As NetObject = _vissim.Net.VehicleTravelTimeMeasurements.Items(index)
            travelTimeMeasurement.AttValue("Vehs(Avg,Avg,All)") = vehicles
            travelTimeMeasurement.AttValue("TravTm(Avg,Avg,All)") = travelTime

            totalVehicles += vehicles
            totalDelay += delay * vehicles
            totalStops += stopShare * vehicles
            totalTravelTime += travelTime * vehicles
        Next

        WriteNetworkPerformance(totalVehicles, totalDelay, totalStops, totalTravelTime)
    End Sub

    ''' <summary>
    ''' "&lt;network&gt;_Vehicle Network Performance Evaluation Results_001.att": a header line with
    ''' the column names after SIMRUN and one row of values; delays and stops per vehicle, travel
    ''' time in total (s).
    ''' </summary>
    Private Sub WriteNetworkPerformance(vehicles As Double, delay As Double, stops As Double, travelTime As Double)
        Dim fileName As String = Path.Combine(Path.GetDirectoryName(_vissim.NetworkFile), Path.GetFileNameWithoutExtension(_vissim.NetworkFile) & "_Vehicle Network Performance Evaluation Results_001.att")
        Dim perVehicle As Double = Math.Max(vehicles, 1)
        Dim values As String = String.Join(";", {delay / perVehicle, stops / perVehicle, travelTime, vehicles}.Select(Function(value) value.ToString("0.###", Globalization.CultureInfo.InvariantCulture)))
        File.WriteAllText(fileName, "* Network performance (stand-in)" & vbCrLf & "SIMRUN;DELAYAVG(ALL);STOPSAVG(ALL);TRAVTMTOT(ALL);VEHACT(ALL)" & vbCrLf & "1;" & values)
    End Sub

End Class
