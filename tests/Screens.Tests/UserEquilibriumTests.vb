Imports App.WideAreaAllocation
Imports Cpdm.Units
Imports TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel.Utilities

''' <summary>
''' The local-matrix assignment shares an OD pair's demand among its paths until the paths in use
''' take the same time.
''' </summary>
Public Class UserEquilibriumTests

    ''' <summary>
    ''' A path item with the length, cruise speed and capacity the assignment reads.
    ''' </summary>
    Private Class RoadItem
        Inherits TransytFlowAllocation.AllocationNetwork.ODMatrixPathItem

        Public Sub New(ByVal id As String, ByVal metres As Double, ByVal capacityPcuPerHour As Double)
            MyBase.New(New FrameworkModelUnits.Flow.UnitFlowPCU(2 * capacityPcuPerHour, Kind.Hours), New FrameworkModelUnits.Flow.UnitFlowPCU(capacityPcuPerHour, Kind.Hours), False, New FrameworkModelUnits.UnitDistance(metres, Phase.Metre), New Speed(36, SpeedUnit.KilometresPerHour), 0.5, False, id, Nothing, 1.0)
        End Sub

        Public Overrides ReadOnly Property Flow As FlowAllocation.Paths.FlowSet
            Get
                Return New FlowAllocation.Paths.FlowSet()
            End Get
        End Property
        Public Overrides Sub SetFlow(ByVal flowIn As FlowAllocation.Paths.FlowSet)
        End Sub
        Public Overrides Sub Clear()
        End Sub
        Public Overrides Sub SetUniformFlow(ByVal flowIn As FlowRate, ByVal index As Integer, ByVal flowName As String)
        End Sub
        Public Overrides Sub SetIndex(ByVal index As Integer)
        End Sub
    End Class

    <Fact>
    Public Sub DemandIsSharedSoThatUsedPathsTakeTheSameTime()
        Dim settings As New FlowAllocation.AllocationSettings(New Duration(60, Kind.Minutes), New Duration(90, Kind.Seconds))
        Dim shortRoad As New UELink(New RoadItem("1", 200, 600), settings)
        Dim longRoad As New UELink(New RoadItem("2", 400, 1800), settings)
        Dim origin As New WideAreaLocation("A")
        Dim destination As New WideAreaLocation("B")
        Dim normal As MetaEnumerationAllocationType.MetaEnumAllocationType = MetaEnumerationAllocationType.MetaEnumAllocationType.Normal
        Dim paths As New List(Of UEPath) From {
            New UEPath(New List(Of UELink) From {shortRoad}, origin, destination, normal),
            New UEPath(New List(Of UELink) From {longRoad}, origin, destination, normal)}

        Dim demand As New Dictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate)))
        demand.Add(origin, New Dictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate)) From {
            {destination, New Dictionary(Of VehicleType, FlowRate) From {{VehicleType.Kind0, New FlowRate(New FrameworkModelUnits.Flow.UnitFlowPCU(1200, Kind.Hours), 1.0)}}}})

        Dim solver As New UserEquilibriumSolver(New Dictionary(Of VehicleType, List(Of UEPath)) From {{VehicleType.Kind0, paths}}, demand)
        solver.Process(New ProgressReporting.ProgressReporter(Nothing, 1))

        ' The whole demand is carried; the short road alone could not take it, so the long road
        ' carries some, and the two end up taking about the same time.
        Assert.Equal(1200.0, paths.Sum(Function(path) path.flow.pcu.hour), 3)
        Assert.True(paths(1).flow.pcu.hour > 0)
        Assert.InRange(paths(0).GetCost() / paths(1).GetCost(), 0.9, 1.1)
    End Sub

End Class
