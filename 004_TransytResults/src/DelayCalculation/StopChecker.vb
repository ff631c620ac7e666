' Decides whether the simulation may stop: every lane of every stream must report CanStop for each
' timesegment against the configured stop value.
Imports Control
Imports LaneSimulation.Context
Imports LaneSimulationModel.Layout

Namespace DelayCalculation
    Friend Class StopChecker

        Public Shared Function AllTimesegmentsCanStop(ByVal context As SimulationContext, ByVal roadNetwork As Network) As Boolean
            Dim options As SimulationOptions = context.Options
            For Each stream As TrafficStream In roadNetwork.TrafficStreams
                For Each streamLane As Lane In stream.Lanes
                    ' The first lane segment that cannot stop ends the check with False, and a
                    ' network with no streams or lanes returns True. Each lane needs at least
                    ' TimesegmentCount segment records.
                    For segment As Integer = 0 To context.Options.TimesegmentCount - 1
                        If Not streamLane.Timesegments(segment).CanStop(options.StopCriteriaValue) Then
                            Return False
                        End If
                    Next
                Next
            Next
            Return True
        End Function
    End Class
End Namespace
