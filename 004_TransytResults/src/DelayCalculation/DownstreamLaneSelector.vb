' Chooses the downstream lane a vehicle joins: among lanes with space for it, the one with the
' fewest queued plus in-lane vehicles, with ties broken at random.
Imports LaneSimulation.Context
Imports LaneSimulationModel.Layout
Imports LaneSimulationModel.Maths
Imports LaneSimulationModel.Vehicles

Namespace DelayCalculation
    Friend Class DownstreamLaneSelector

        Public Shared Function SelectDownstreamLane(ByVal randomSource As MTRandom, ByVal arrivingVehicle As Vehicle, ByVal lanes As ICollection(Of Lane), ByVal simStep As SimulationStep, ByVal simModel As SimulationContext) As Lane
            Dim list = New List(Of Lane)
            Dim minJoinSize As Double = 999999
            Dim canJoinPerm As Boolean = False

            For Each l As Lane In lanes
                ' The flag is set for every lane visited, so the exception below is raised only
                ' when the lane collection is empty.
                canJoinPerm = True
                If l.HasSpaceFor(arrivingVehicle) Then
                    ' Load is queued vehicles plus those moving in the lane; equal loads join the
                    ' list, and a lower load restarts it.
                    Dim queueCount = l.Queue.Count + l.VehiclesInLane.Count

                    If queueCount = minJoinSize Then
                        list.Add(l)
                        minJoinSize = queueCount
                    ElseIf queueCount < minJoinSize Then
                        list.Clear()
                        list.Add(l)
                        minJoinSize = queueCount
                    End If
                End If
            Next

            'stage 2: make selection
            Dim returnLane As Lane = Nothing

            'is there a list join perm lane
            If Not canJoinPerm Then
                Throw New Exception("Vehicle Cannot find a valid downstream lane.")
            Else
                If list.Count = 1 Then
                    returnLane = list(0)
                ElseIf list.Count > 0 Then
                    ' NextDoubleClosed can return 1, which would index list.Count, so Min clamps
                    ' it to the last lane. For example, three tied lanes and a draw of 0.5 pick
                    ' index 1.
                    returnLane = list(System.Math.Min(list.Count - 1, CInt(System.Math.Floor(randomSource.NextDoubleClosed() * list.Count))))
                Else
                    ' Reached when no lane has space; the caller receives Nothing.
                    returnLane = Nothing
                End If
            End If

            Return returnLane
        End Function
    End Class
End Namespace
