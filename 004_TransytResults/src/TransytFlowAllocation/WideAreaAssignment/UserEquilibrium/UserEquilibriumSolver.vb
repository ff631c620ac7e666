Imports Cpdm.Units
Imports ProgressReporting
Imports App.WideAreaAllocation
Imports TRANSYTDataModel.Utilities

Namespace TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
    ''' <summary>
    ''' Shares the demand of each origin, destination and vehicle type among its paths so that no
    ''' used path costs more than another (Wardrop's user equilibrium), by the method of successive
    ''' averages. The flows are left in the paths' flow.
    ''' </summary>
    Friend Class UserEquilibriumSolver
        Private Const MaxIterations As Integer = 500
        ''' <summary>
        ''' Relative gap at which the flows count as in equilibrium: the cost of the flows above
        ''' the cost of sending every pcu by the cheapest path, over the latter.
        ''' </summary>
        Private Const GapTolerance As Double = 0.0001

        Private ReadOnly _groups As New List(Of PathGroup)

        Private Class PathGroup
            Public Demand As FlowRate
            Public Paths As List(Of UEPath)
            Public Shares As Double()
        End Class

        Public Sub New(ByVal pathsByType As Dictionary(Of VehicleType, List(Of UEPath)), ByVal demand As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate))))
            If pathsByType Is Nothing Then Throw New ArgumentNullException("pathsByType")
            If demand Is Nothing Then Throw New ArgumentNullException("demand")
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                For Each odPaths In typePaths.Value.GroupBy(Function(p) Tuple.Create(p.LocationStart, p.LocationEnd))
                    Dim odDemand As FlowRate = FlowRate.Zero
                    Dim toDestinations As IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate)) = Nothing
                    Dim byType As Dictionary(Of VehicleType, FlowRate) = Nothing
                    If demand.TryGetValue(odPaths.Key.Item1, toDestinations) AndAlso toDestinations.TryGetValue(odPaths.Key.Item2, byType) Then
                        byType.TryGetValue(typePaths.Key, odDemand)
                    End If
                    ' Fixed flows above the demand leave nothing to share.
                    If odDemand.pcu.hour < 0 Then odDemand = odDemand * 0.0
                    _groups.Add(New PathGroup With {.Demand = odDemand, .Paths = odPaths.ToList(), .Shares = New Double(odPaths.Count - 1) {}})
                Next
            Next
        End Sub

        Public Sub Process(ByVal progress As IWorkerBase)
            ' Start with all of each demand on its cheapest path at the loads of the other flows.
            For Each group As PathGroup In _groups
                group.Shares(CheapestPath(group)) = 1.0
                ApplyShares(group)
            Next

            For iteration As Integer = 1 To MaxIterations
                If progress IsNot Nothing AndAlso progress.CancellationPending Then Exit For
                Dim gap As Double = RelativeGap()
                If progress IsNot Nothing Then progress.ReportProgress(100.0 * iteration / MaxIterations, String.Format("User equilibrium: iteration {0}, gap {1:0.######}", iteration, gap))
                If gap < GapTolerance Then Exit For

                ' Move a step of 1/(iteration+1) of each group towards its cheapest path. The
                ' cheapest paths are all found before any flow moves.
                Dim stepSize As Double = 1.0 / (iteration + 1)
                Dim cheapest As New List(Of Integer)
                For Each group As PathGroup In _groups
                    cheapest.Add(CheapestPath(group))
                Next
                For index As Integer = 0 To _groups.Count - 1
                    Dim group As PathGroup = _groups(index)
                    For i As Integer = 0 To group.Shares.Length - 1
                        Dim target As Double = If(i = cheapest(index), 1.0, 0.0)
                        group.Shares(i) += stepSize * (target - group.Shares(i))
                    Next
                    ApplyShares(group)
                Next
            Next
        End Sub

        Private Shared Sub ApplyShares(ByVal group As PathGroup)
            For i As Integer = 0 To group.Paths.Count - 1
                group.Paths(i).flow = group.Demand * group.Shares(i)
            Next
        End Sub

        Private Shared Function CheapestPath(ByVal group As PathGroup) As Integer
            Dim best As Integer = 0
            Dim bestCost As Double = Double.PositiveInfinity
            For i As Integer = 0 To group.Paths.Count - 1
                Dim cost As Double = group.Paths(i).GetCost()
                If cost < bestCost Then
                    best = i
                    bestCost = cost
                End If
            Next
            Return best
        End Function

        Private Function RelativeGap() As Double
            Dim totalCost As Double = 0.0
            Dim cheapestCost As Double = 0.0
            For Each group As PathGroup In _groups
                Dim demand As Double = group.Demand.pcu.hour
                If demand <= 0 Then Continue For
                Dim minimum As Double = Double.PositiveInfinity
                For i As Integer = 0 To group.Paths.Count - 1
                    Dim cost As Double = group.Paths(i).GetCost()
                    totalCost += demand * group.Shares(i) * cost
                    minimum = Math.Min(minimum, cost)
                Next
                cheapestCost += demand * minimum
            Next
            If cheapestCost <= 0 Then Return 0.0
            Return (totalCost - cheapestCost) / cheapestCost
        End Function
    End Class
End Namespace
