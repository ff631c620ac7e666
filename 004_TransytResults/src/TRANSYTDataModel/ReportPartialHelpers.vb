' Helpers for building reports that flatten the network data model's nested per-junction and
' per-controller collections into single collections, filter origin-destination matrix paths by
' flow type, list the fuel parameter coefficient sets, and pick a flow for one vehicle type. Each
' function reads only its argument and returns a new array, list or value, so there is no shared
' state and no required call order. The LINQ queries run in full before returning, so each result
' reflects the network as it was at the moment of the call.
Imports Core
Imports DataTypes
Imports TransytResults


Namespace TRANSYTDataModel
Partial Public Module ReportPartialHelpers

    ''' <summary>
    ''' The runtime type picks which GetFlow is called, and the returned field is passed back
    ''' unchanged.
    ''' </summary>
    Public Function ResolveVehicleCategory(ByVal vehicleFuelResult As IFlowMatrixFlowAndResult, ByVal vehicleType As Utilities.VehicleType) As DoubleField
        Dim odourResult As DoubleField

        ' Any implementation other than AssignmentFlowResult is cast to OdMatrixFlowResult, so
        ' another implementing type throws InvalidCastException, and Nothing fails on the GetFlow
        ' call.
        If TypeOf vehicleFuelResult Is AssignmentFlowResult Then
            odourResult = DirectCast(vehicleFuelResult, AssignmentFlowResult).GetFlow(vehicleType)
        Else
            odourResult = DirectCast(vehicleFuelResult, OdMatrixFlowResult).GetFlow(vehicleType)
        End If

        Return odourResult
    End Function

    Public Function GetRoundaboutEntries(net As TRANSYTData.Network) As ICollection(Of TRANSYTData.EntriesEntry)
        ' Entries are gathered roundabout by roundabout, in collection order. For example, two
        ' roundabouts with 3 and 4 entries give an array of 7. No roundabouts gives an empty
        ' array.
        Return (From rb In net.Priority.Roundabouts.Roundabouts
                From rblnk In rb.Entries.Entrys
                Select rblnk) _
            .ToArray
    End Function

    Public Function GetTJunctionMajorRoads(net As TRANSYTData.Network) As ICollection(Of TRANSYTData.MajorRoad)
        ' Follows the same flattening as GetRoundaboutEntries, but over each T-junction's major
        ' roads. The minor road and slope-and-intercept versions below work the same way.
        Return (From tj In net.Priority.TJunctions.TJunctions
                From mj In tj.MajorRoads
                Select mj) _
            .ToArray
    End Function

    Public Function GetTJunctionMinorRoads(net As TRANSYTData.Network) As ICollection(Of TRANSYTData.MinorRoad)
        Return (From tj In net.Priority.TJunctions.TJunctions
                From mj In tj.MinorRoads
                Select mj) _
            .ToArray
    End Function

    Public Function GetTJunctionSlopeAndIntercepts(net As TRANSYTData.Network) As ICollection(Of TRANSYTData.TJunctionSlopeAndIntercept)
        Return (From tj In net.Priority.TJunctions.TJunctions
                From mj In tj.SlopeAndIntercepts
                Select mj) _
            .ToArray
    End Function

    Public Function GetCrossRoadMajorRoadsA(ByVal net As TRANSYTData.Network) As IList(Of TRANSYTData.MajorRoadA)
        ' The crossroad helpers return lists rather than arrays. Arms A and C are read as major
        ' roads and arms B and D as minor roads, each from its own per-junction collection.
        Return (From junc In net.Priority.CrossRoads.CrossRoads
                From mrl In junc.MajorRoadAs
                Select mrl).ToList
    End Function

    Public Function GetCrossRoadMajorRoadsC(ByVal net As TRANSYTData.Network) As IList(Of TRANSYTData.MajorRoadC)
        Return (From junc In net.Priority.CrossRoads.CrossRoads
                From mrl In junc.MajorRoadCs
                Select mrl).ToList
    End Function

    Public Function GetCrossRoadMinorRoadsB(ByVal net As TRANSYTData.Network) As IList(Of TRANSYTData.MinorRoadB)
        Return (From junc In net.Priority.CrossRoads.CrossRoads
                From mrl In junc.MinorRoadBs
                Select mrl).ToList
    End Function

    Public Function GetCrossRoadMinorRoadsD(ByVal net As TRANSYTData.Network) As IList(Of TRANSYTData.MinorRoadD)
        Return (From junc In net.Priority.CrossRoads.CrossRoads
                From mrl In junc.MinorRoadDs
                Select mrl).ToList
    End Function

    Public Function GetCrossRoadSlopeAndIntercepts(ByVal net As TRANSYTData.Network) As IList(Of TRANSYTData.CrossRoadSlopeAndIntercept)
        Return (From junc In net.Priority.CrossRoads.CrossRoads
                From mrl In junc.SlopeAndIntercepts
                Select mrl).ToList
    End Function

    ''' <summary>
    ''' Only paths whose normal flow type is permitted are kept, so the result can be shorter than
    ''' the path list. The bus, tram and pedestrian versions below follow the same rule for their
    ''' own flow type.
    ''' </summary>
    Public Function GetNormalFlowPaths(matrix As TRANSYTData.ODMatrix) As ICollection(Of TRANSYTData.ODMatrixPathsPathNormalFlows)
        ' Each path is tested through its PermittedFlowType.Value. For example, 5 paths where only
        ' 2 permit normal flows give 2 items, each the path's NormalFlows part rather than the
        ' path itself.
        Return (From path In matrix.Paths.Paths
                Where path.NormalFlows.PermittedFlowType.Value
                Select path.NormalFlows).ToArray()
    End Function

    Public Function GetBusFlowPaths(matrix As TRANSYTData.ODMatrix) As ICollection(Of TRANSYTData.ODMatrixPathsPathBusFlows)
        Return (From path In matrix.Paths.Paths
                Where path.BusFlows.PermittedFlowType.Value
                Select path.BusFlows).ToArray()
    End Function

    Public Function GetTramFlowPaths(matrix As TRANSYTData.ODMatrix) As ICollection(Of TRANSYTData.ODMatrixPathsPathTramFlows)
        Return (From path In matrix.Paths.Paths
                Where path.TramFlows.PermittedFlowType.Value
                Select path.TramFlows).ToArray()
    End Function

    Public Function GetPedestrianFlowPaths(matrix As TRANSYTData.ODMatrix) As ICollection(Of TRANSYTData.ODMatrixPathsPathPedestrianFlows)
        Return (From path In matrix.Paths.Paths
                Where path.PedestrianFlows.PermittedFlowType.Value
                Select path.PedestrianFlows).ToArray()
    End Function

    Public Function GetVehicleFleetEntries(ByVal lfocam As FuelParameters) As ICollection(Of IEquationCoefficients)
        ' Always builds seven items in a fixed order: petrol car, diesel car, petrol LGV, diesel
        ' LGV, OGV1, OGV2, PSV. Members are placed in the array as read, with no check for
        ' Nothing.
        Return (New IEquationCoefficients() {lfocam.CarPetrol, lfocam.CarDiesel, lfocam.LGVPetrol, lfocam.LGVDiesel, lfocam.OGV1, lfocam.OGV2, lfocam.PSV})
    End Function

    Public Function GetPhaseDelays(ByVal netwk As TRANSYTData.Network) As ICollection(Of TRANSYTData.PhaseDelay)
        ' Phase delays are collected across every controller stream, keeping stream order and then
        ' delay order within each stream.
        Return (From ctrlr In netwk.ControllerStreams.ControllerStreams
                From phs In ctrlr.Delays.Delays
                Select phs).ToArray

    End Function
End Module
End Namespace
