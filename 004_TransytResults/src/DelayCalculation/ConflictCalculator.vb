' Supplies the numbers a give-way movement needs: the arrival pattern a vehicle follows, the
' headway between arrivals for a flow, a critical gap scaled between two flows, and the capacity
' left for a movement after opposing flows are subtracted. All methods are Shared and keep no
' state of their own. Randomness is drawn from the context's RandomSource, so headway results
' depend on the order in which draws are made.
Imports Control
Imports Cpdm.Units
Imports FrameworkModelUnits.Flow
Imports LaneSimulation.Context
Imports LaneSimulation.Support
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Vehicles

Namespace DelayCalculation
    Friend Class ConflictCalculator

        ''' <summary>
        ''' A very high flow, 9999 PCU per hour, used in place of a real capacity limit.
        ''' </summary>
        Private Shared Function DefaultCapacity() As UnitFlowPCU
            Return New UnitFlowPCU(9999, Kind.Hours)
        End Function

        ''' <summary>
        ''' Every lane gets the same default capacity; the lane argument does not change the result.
        ''' </summary>
        Public Shared Function GetLaneCapacity(ByVal targetLane As Lane) As UnitFlowPCU
            Return DefaultCapacity()
        End Function

        ''' <summary>
        ''' Random arrivals map to Exponential. A following vehicle is Staggered unless its current
        ''' type is Uniform, and any other vehicle is Uniform. The vehicle, lane, leader and
        ''' approach arguments do not affect the choice.
        ''' </summary>
        Public Shared Function GetGiveWayState(ByVal movingVehicle As Vehicle, ByVal targetLane As Lane, ByVal randomArrival As Boolean, ByVal currentType As PathType, ByVal isFollowing As Boolean, ByVal leadVehicle As Vehicle, ByVal approach As SignalApproach) As PathType
            Dim state As PathType
            If randomArrival Then
                state = PathType.Exponential
            ElseIf isFollowing Then
                If currentType <> PathType.Uniform Then
                    state = PathType.Staggered
                Else
                    state = PathType.Uniform
                End If
            Else
                state = PathType.Uniform
            End If
            Return state
        End Function

        Public Shared Function CalculateHeadway(ByVal targetLane As Lane, ByVal context As SimulationContext, ByVal flow As FlowRate, ByVal headwayType As PathType) As Duration
            Dim headway As Duration
            ' Zero flow gives a 999 h headway, except for Immediate, which falls through to a zero
            ' headway; above 1000 veh/s the headway is zero.
            If Not (headwayType = PathType.Immediate) And flow.veh.second = 0 Then
                headway = New Duration(999, Kind.Hours)
            ElseIf flow.veh.second > 1000 Then
                headway = New Duration(0, Kind.Hours)
            Else
                Select Case headwayType
                    Case PathType.Uniform
                        ' Uniform spacing is the reciprocal of the flow: 0.5 veh/s gives 2 s.
                        headway = New Duration(1 / flow.veh.second, Kind.Seconds)
                    Case PathType.Staggered
                        ' On a signalled lane, Staggered draws a random fraction of the uniform
                        ' headway, or zero when uniform arrivals are set. On an unsignalled lane
                        ' it picks zero or the full uniform headway with equal chance.
                        If targetLane.Signals IsNot Nothing Then
                            If context.Options.UniformArrivals Then
                                headway = New Duration(0, Kind.Seconds)
                            Else
                                headway = New Duration(context.RandomSource.NextDoubleOpen() * (1 / flow.veh.second), Kind.Seconds)
                            End If
                        ElseIf context.RandomSource.NextDoubleOpen() <= 0.5 Then
                            headway = New Duration(0, Kind.Seconds)
                        Else
                            headway = New Duration(1 / flow.veh.second, Kind.Seconds)
                        End If
                    Case PathType.Exponential
                        ' Drawn from an exponential distribution through RandomVariates, with the
                        ' flow in vehicles per second as the parameter.
                        headway = New Duration(RandomVariates.SampleExponential(context.RandomSource, flow.veh.second), Kind.Seconds)
                    Case PathType.Immediate
                        headway = New Duration(0, Kind.Seconds)
                End Select
            End If
            Return headway
        End Function

        ''' <summary>
        ''' Takes the part of the critical gap that exceeds the opposing headway, scales it by the
        ''' ratio of own to opposing headway, and adds it to the own headway. Example: opposing 0.25
        ''' veh/s (4 s), own 0.5 veh/s (2 s) and a 5 s gap give 2 + (5 - 4) x 2/4 = 2.5 s.
        ''' </summary>
        Public Shared Function CalculateCriticalGap(ByVal opposingFlow As FlowRate, ByVal criticalGap As Duration, ByVal ownFlow As FlowRate) As Duration
            Dim opposingHeadway As Duration = New Duration(1 / opposingFlow.veh.second, Kind.Seconds)
            Dim ownHeadway As Duration = New Duration(1 / ownFlow.veh.second, Kind.Seconds)
            ' Zero flows are given a 999 h headway, so the ratio below stays finite; if both flows
            ' are zero the ratio is 1.
            If opposingFlow.veh.second = 0 Then
                opposingHeadway = New Duration(999, Kind.Hours)
            End If
            If ownFlow.veh.second = 0 Then
                ownHeadway = New Duration(999, Kind.Hours)
            End If
            Dim scaledGap As Duration = (criticalGap - opposingHeadway) * (ownHeadway.second / opposingHeadway.second)
            Return ownHeadway + scaledGap
        End Function

        ''' <summary>
        ''' Finds the conflict record for the vehicle's movement and reduces its opposed maximum
        ''' flow by each opposing stream's departing flow, weighted by PercentOpposing/100 and
        ''' SlopeCoefficient. It returns the reduced capacity with False, or MaxFlowUnopposed with
        ''' True when nothing reduced it.
        ''' </summary>
        Public Shared Function GetConflictFlow(ByVal roadNetwork As Network, ByVal movingVehicle As Vehicle, ByVal conflicts As List(Of StreamConflict), ByVal conflictKind As PathKind, Optional ByVal simStep As SimulationStep = Nothing) As Tuple(Of UnitFlowPCU?, Boolean)
            Dim result As Tuple(Of UnitFlowPCU?, Boolean)
            Dim conflict As StreamConflict = Nothing
            Dim capacity As UnitFlowPCU
            ' With a single conflict, the first entry is used without checking its destination.
            ' Otherwise the first entry whose DestinationTrafficStream matches the vehicle's
            ' desired next stream is taken.
            If conflictKind = PathKind.SingleConflict Then
                conflict = conflicts.First()
            Else
                For Each candidate As StreamConflict In conflicts
                    If candidate.DestinationTrafficStream = movingVehicle.DesiredNextTrafficStream.Name Then
                        conflict = candidate
                        Exit For
                    End If
                Next
            End If
            If conflict Is Nothing Then
                Throw New WindowException(String.Format("Vehicle attempting giveway movement to {0} but no conflict data found", movingVehicle.DesiredNextTrafficStream.Name))
            End If
            capacity = conflict.MaxFlowOpposed
            For Each detail As ConflictDetail In conflict.Conflicts
                Dim fromStream As TrafficStream = roadNetwork(detail.FromStream)
                ' Type 0 uses the opposing stream's whole departing flow (Nothing as destination);
                ' any other type uses only its flow towards ToStream. Example: 1800 opposed, with
                ' 600 opposing at 50 % and slope 0.5, leaves 1800 - 150 = 1650.
                If CInt(detail.ControllingType) = 0 Then
                    Dim opposing As FlowRate = fromStream.GetDepartingFlow(Nothing) * (detail.PercentOpposing / 100)
                    capacity = capacity - opposing.pcu * detail.SlopeCoefficient
                Else
                    Dim toStream As TrafficStream = roadNetwork(detail.ToStream)
                    Dim controlledOpposing As FlowRate = fromStream.GetDepartingFlow(toStream) * (detail.PercentOpposing / 100)
                    capacity = capacity - controlledOpposing.pcu * detail.SlopeCoefficient
                End If
            Next
            ' With non-negative flows and coefficients the loop can only lower capacity, so this
            ' branch means no reduction applied and the movement is reported as unopposed.
            If capacity >= conflict.MaxFlowOpposed Then
                result = New Tuple(Of UnitFlowPCU?, Boolean)(New Nullable(Of UnitFlowPCU)(conflict.MaxFlowUnopposed), True)
            Else
                result = New Tuple(Of UnitFlowPCU?, Boolean)(New Nullable(Of UnitFlowPCU)(capacity), False)
            End If
            Return result
        End Function
    End Class
End Namespace
