Imports App.WideAreaAllocation
Imports ns179
Imports ProgressReporting
Imports TRANSYTDataModel.Utilities

Namespace TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
''' <summary>
''' Shares the demand between each origin and destination among its paths so that no traveller can
''' save time by changing path (user equilibrium), by the method of successive averages.
''' </summary>
Friend Class UserEquilibriumSolver

    Private Const Rounds As Integer = 50

    Private ReadOnly _paths As Dictionary(Of VehicleType, List(Of UEPath))
    Private ReadOnly _demand As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate)))

    Public Sub New(ByVal pathsIn As Dictionary(Of VehicleType, List(Of UEPath)), ByVal demandIn As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate))))
        _paths = pathsIn
        _demand = demandIn
    End Sub

    ''' <summary>
    ''' In round n the links are loaded with the flows of every path, each pair's demand is sent
    ''' down its cheapest path, and every path's flow moves 1/n of the way towards that: the first
    ''' round puts all the demand on the path cheapest when empty.
    ''' </summary>
    Public Sub Process(ByVal progress As ProgressReporter)
        For round As Integer = 1 To Rounds
            LoadLinks()
            Dim stepSize As Double = 1.0 / round
            For Each vehicleType As VehicleType In _paths.Keys
                For Each pair In _paths(vehicleType).GroupBy(Function(path) Tuple.Create(path.LocationStart, path.LocationEnd))
                    Dim demand As FlowRate = DemandOf(pair.Key.Item1, pair.Key.Item2, vehicleType)
                    Dim cheapest As UEPath = pair.OrderBy(Function(path) path.GetCost()).First()
                    For Each path As UEPath In pair
                        Dim target As FlowRate = If(path Is cheapest, demand, FlowRate.Zero)
                        path.flow = path.flow * (1.0 - stepSize) + target * stepSize
                    Next
                Next
            Next
            progress.ReportProgress(100.0 * round / Rounds, "User Equilibrium")
        Next
        LoadLinks()
    End Sub

    Private Function DemandOf(ByVal origin As WideAreaLocation, ByVal destination As WideAreaLocation, ByVal vehicleType As VehicleType) As FlowRate
        If _demand.ContainsKey(origin) AndAlso _demand(origin).ContainsKey(destination) AndAlso _demand(origin)(destination).ContainsKey(vehicleType) Then
            Return _demand(origin)(destination)(vehicleType)
        End If
        Return FlowRate.Zero
    End Function

    Private Sub LoadLinks()
        Dim allPaths As List(Of UEPath) = _paths.Values.SelectMany(Function(paths) paths).ToList()
        For Each link As UELink In allPaths.SelectMany(Function(path) path.Links)
            link.Load = 0.0
        Next
        For Each path As UEPath In allPaths
            For Each link As UELink In path.Links
                link.Load += path.flow.pcu.hour
            Next
        Next
    End Sub

End Class
End Namespace
