' Measures how long a vehicle waited between its last recorded step and the current step. That
' wait is either recorded against a lane or stream timesegment, or returned as a single-vehicle
' adjustment. The lane and stream methods compute identical values and differ only in where the
' delay is stored.
Imports Cpdm.Units
Imports DelayMetrics
Imports LaneSimulation.Context
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Vehicles

Namespace DelayCalculation
    Friend Class DelayUpdater

        ''' <summary>
        ''' The delay is recorded against the timesegment of the vehicle's last step, not the
        ''' current one, so a wait that crosses a segment boundary counts fully to the earlier
        ''' segment.
        ''' </summary>
        Public Shared Sub ApplyLaneDelay(ByVal simStep As SimulationStep, ByVal movingVehicle As Vehicle, ByVal targetLane As Lane, Optional ByVal recordDelay As Boolean = True)
            Dim delay As AverageDelayPerVeh = New AverageDelayPerVeh((simStep.Time - movingVehicle.LastTimeStep.Time).second, Kind.Seconds)
            targetLane.Timesegments(movingVehicle.LastTimeStep.TimeSegment).AccumulateDelayPerArrival(delay, simStep.Trial, recordDelay)
        End Sub

        ''' <summary>
        ''' Unlike ApplyLaneDelay, this counts only time within the current timesegment. With 900 s
        ''' segments, a last step at 850 s in segment 0 and a current time of 1000 s in segment 1,
        ''' the start moves to 900 s, giving 100 s.
        ''' </summary>
        Public Shared Function GetLaneDelayAdjustment(ByVal context As SimulationContext, ByVal simStep As SimulationStep, ByVal movingVehicle As Vehicle) As VehiclePcuDelay
            Dim startTime As Duration = movingVehicle.LastTimeStep.Time
            If movingVehicle.LastTimeStep.TimeSegment < simStep.TimeSegment Then
                startTime = simStep.TimeSegment * context.Options.timesegmentLength
            End If
            Return New VehiclePcuDelay(New VehicleTotalDelay((simStep.Time - startTime).second, Kind.Seconds), 1)
        End Function

        ''' <summary>
        ''' Stream counterpart of ApplyLaneDelay, using the TrafficStream's timesegment record and
        ''' its AddDelayPerArr.
        ''' </summary>
        Public Shared Sub ApplyStreamDelay(ByVal simStep As SimulationStep, ByVal movingVehicle As Vehicle, ByVal stream As TrafficStream, Optional ByVal recordDelay As Boolean = True)
            Dim delay As AverageDelayPerVeh = New AverageDelayPerVeh((simStep.Time - movingVehicle.LastTimeStep.Time).second, Kind.Seconds)
            stream.Timesegments(movingVehicle.LastTimeStep.TimeSegment).AddDelayPerArr(delay, simStep.Trial, recordDelay)
        End Sub

        ''' <summary>
        ''' Same clipping to the start of the current timesegment as GetLaneDelayAdjustment.
        ''' </summary>
        Public Shared Function GetStreamDelayAdjustment(ByVal context As SimulationContext, ByVal simStep As SimulationStep, ByVal movingVehicle As Vehicle) As VehiclePcuDelay
            Dim startTime As Duration = movingVehicle.LastTimeStep.Time
            If movingVehicle.LastTimeStep.TimeSegment < simStep.TimeSegment Then
                startTime = simStep.TimeSegment * context.Options.timesegmentLength
            End If
            Return New VehiclePcuDelay(New VehicleTotalDelay((simStep.Time - startTime).second, Kind.Seconds), 1)
        End Function
    End Class
End Namespace
