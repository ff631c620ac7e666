' Derives one stopline link's queue parameters from its length, capacity, saturation flow, cruise
' speed and the network timestep. The link is cut into travel segments, each covering one timestep
' of cruising. Segment storage, single-vehicle occupancy and the delay factor follow from a
' density of saturation flow over cruise speed. Walk-on-green capacity from the stopline's flares
' raises the discharge flow and total storage in proportion. All fields are fixed at construction.
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Cpdm.Units
Imports MeasureModel
Namespace NetworkModel
    Public Class StoplineQueueModel
        Public Sub New(ByVal stopline As CtmLink)
            Dim length_ As UnitDistance = stopline._length
            Dim timespan_ As Duration = stopline.AverageCruiseTime
            Dim kph As New Speed(stopline._length.kilometre / timespan_.hour, SpeedUnit.KilometresPerHour)
            Me._travelSegments = Math.Max(1, CInt(Math.Floor(timespan_.second) / stopline._network.TimestepLength.second))
            Dim distancePerLoop As Double = timespan_.second / stopline._network.TimestepLength.second
            Dim distanceOfEachLanePerLoop As New UnitDistance(length_.metre / distancePerLoop, Phase.Metre)
            Me._segmentStorage = New Occupancy(stopline._linkCapacity.value / stopline._length.metre * distanceOfEachLanePerLoop.metre)
            Dim oneMeter As New UnitDistance(length_.metre, Phase.Metre)

            Dim averagecruisespeedInt As Speed = kph
            Dim singleVehicleFlow As UnitFlowPCU = stopline._cellSaturationFlow

            Dim singleVehicleHeadwayInHours As Double = singleVehicleFlow.hour / averagecruisespeedInt.kph
            Me._vehicleOccupancy = New Occupancy(singleVehicleHeadwayInHours / 3600)

            Dim minimumQueuingLength As Double = Math.Max(stopline._linkCapacity.value / oneMeter.kilometre, 2 * singleVehicleHeadwayInHours)

            If stopline._linkCapacity.value / stopline._length.kilometre < 2 * singleVehicleHeadwayInHours Then ' if queuing length is less than 2 vehicle lengths
                Me._segmentStorage = New Occupancy(minimumQueuingLength * distanceOfEachLanePerLoop.kilometre)
            End If
            Me._delayFactor = singleVehicleHeadwayInHours * (1 / (minimumQueuingLength - singleVehicleHeadwayInHours))

            ' A segment is the distance covered at cruise speed in one timestep. For example, 10
            ' m/s × 2 s gives 20 m, so a 200 m link has 10 travel segments, and never fewer than
            ' 1.
            distanceOfEachLanePerLoop = New UnitDistance(stopline.AverageCruiseSpeed.mps * stopline._network.TimestepLength.second, Phase.Metre)

            Me._travelSegments = Math.Max(1, CInt(Math.Floor(stopline._length.metre / distanceOfEachLanePerLoop.metre)))
            Me._approachFlow = stopline._cellSaturationFlow

            ' Saturation flow per hour over cruise speed in km/h gives a density per km. For
            ' example, 1800 / 36 = 50, which over a 0.02 km segment is an occupancy of 1.
            singleVehicleHeadwayInHours = singleVehicleFlow.hour / stopline.AverageCruiseSpeed.kph
            Me._vehicleOccupancy = New Occupancy(singleVehicleHeadwayInHours * distanceOfEachLanePerLoop.kilometre)
            ' Minimum queue density is the larger of capacity per km of link and twice that
            ' density. For example, it is 100 when capacity per km is below 100.
            minimumQueuingLength = Math.Max(stopline._linkCapacity.value / stopline._length.kilometre, 2 * singleVehicleHeadwayInHours)
            Me._minimumQueueLength = New Occupancy(minimumQueuingLength)
            Me._segmentStorage = New Occupancy(minimumQueuingLength * distanceOfEachLanePerLoop.kilometre)

            Dim flow As Double = Me._approachFlow.hour
            Dim walkOnGreenFlow As Double = 0
            ' Walk-on-green flow is the sum of the flares' capacities and stays zero when there
            ' are no flares.
            If stopline._flares.Count > 0 Then walkOnGreenFlow = stoplineWalkOnGreen(stopline).hour
            ' Storage scales by (flow + walk-on-green) / flow, e.g. (1800 + 360) / 1800 = 1.2.
            ' With zero flow the ratio is not finite, so no scaling is applied.
            If flow > 0 Then
                Me._totalSegmentStorage = New Occupancy(Me._segmentStorage.value * (flow + walkOnGreenFlow) / flow)
                Me._dischargeFlow = UnitFlowPCU.Divide(UnitFlowPCU.Multiply(_approachFlow, (flow + walkOnGreenFlow)), flow)
            Else
                Me._totalSegmentStorage = New Occupancy(Me._segmentStorage.value)
                Me._dischargeFlow = UnitFlowPCU.Add(_approachFlow, New UnitFlowPCU(walkOnGreenFlow, Kind.Hours))
            End If
            ' Delay factor is density / (minimum queue density − density). When the twice-density
            ' floor applies it is exactly 1, e.g. 50 / (100 − 50).
            Me._delayFactor = Me._approachFlow.hour / stopline.AverageCruiseSpeed.kph * (1 / (minimumQueuingLength - singleVehicleHeadwayInHours))
            ' If speed × flow is not positive, for example with zero speed or zero flow, the
            ' factor is forced to 0.
            If Not (stopline.AverageCruiseSpeed.kph * Me._approachFlow.hour > 0) Then Me._delayFactor = 0
        End Sub
        ''' <summary>
        ''' Adds up the capacity of every flare on the stopline.
        ''' </summary>
        Private Shared Function stoplineWalkOnGreen(ByVal stopline As CtmLink) As UnitFlowPCU

            Dim total_ As UnitFlowPCU = UnitFlowPCU.Zero
            For Each gapacceptingprofile_ In stopline._flares
                total_ = UnitFlowPCU.Add(total_, gapacceptingprofile_.Capacity)
            Next
            Return total_
        End Function

        Public ReadOnly _approachFlow As New UnitFlowPCU
        Public ReadOnly _dischargeFlow As New UnitFlowPCU
        Public ReadOnly _delayFactor As Double
        Public ReadOnly _segmentStorage As New Occupancy
        Public ReadOnly _totalSegmentStorage As New Occupancy
        Public ReadOnly _minimumQueueLength As New Occupancy
        Public ReadOnly _vehicleOccupancy As New Occupancy
        ''' <summary>
        ''' Starts at 1 and is always overwritten in the constructor with a value of at least 1.
        ''' </summary>
        Public ReadOnly _travelSegments As Integer = 1
    End Class
End Namespace
