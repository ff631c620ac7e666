' Runs a user-equilibrium flow allocation for a wide-area route assignment and writes the
' resulting per-path, per-vehicle-type flows back onto its assigned paths. CreatePaths turns each
' assigned path into one UEPath per stream vehicle type, sharing UELink objects between paths that
' use the same path item, and records in originalPaths which assigned path each UEPath came from.
' BuildDemand turns the OD flow matrix into an origin, destination and vehicle type lookup. Paths
' with a non-normal allocation type have their flow deducted from that demand and are loaded as
' given, while normal paths go to UserEquilibriumSolver. The solved and fixed paths are put back
' into their original per-type order. CollectResults then groups flows and costs by assigned path,
' and LoadFlows pushes them onto the paths unless a local matrix is associated.
Imports App.TransytHelpers
Imports Cpdm.Units
Imports FlowAllocation.Paths
Imports FlowAllocation
Imports ProgressReporting
Imports TransytFlowAllocation.WideAreaAssignment.UserEquilibrium
Imports TransytFlowAllocation.AllocationNetwork
Imports TRANSYTDataModel.Utilities
Imports TRANSYTDataModel.TRANSYTData
Imports FrameworkModelUnits.Flow

Namespace App.WideAreaAllocation
    ''' <summary>
    ''' Keeps the settings for the life of the instance, plus a path map that each allocation call
    ''' replaces through CreatePaths, so the map always belongs to the latest call.
    ''' </summary>
    Friend Class UserEquilibriumAllocator
        'Dictionary to find the original path from which each UEPath was created
        'one original may map to many UEPaths in different vehicle types
        Private originalPaths As Dictionary(Of UEPath, AssignedPath)
        ''' <summary>
        ''' Given to every UELink created in CreatePaths; set once in the constructor, which rejects
        ''' Nothing.
        ''' </summary>
        Private settings As AllocationSettings

        ''' <summary>
        ''' Solves the equilibrium for one period and, when the matrix has no associated local
        ''' matrix, writes the flows onto the assigned paths; it returns nothing, so callers that
        ''' need costs use AllocateWithCosts, which repeats these same steps.
        ''' </summary>
        Public Sub Allocate(ByVal worker As IWorkerBase,
                            ByVal wideAreaMatrix As RouteAssignment,
                            ByVal periodIndex As Integer,
                            ByVal vehicleTypes As List(Of VehicleType))
            ' A single-step reporter that is handed to the solver so it can report progress
            ' through the worker.
            Dim progress As New ProgressReporter(worker, 1, "")
            If (wideAreaMatrix Is Nothing) Then
                Throw New ArgumentNullException("WideAreaMatrix")
            End If
            'Clear the flows
            ClearFlows(wideAreaMatrix, periodIndex)
            'Create UEPath Items from ODMatrix Path Items
            Dim pathsByType As Dictionary(Of VehicleType, List(Of UEPath)) = CreatePaths(wideAreaMatrix)

            ' Records each path's position within its vehicle type's list, so that after solving
            ' the paths can be put back in the order CreatePaths produced, e.g. positions 0, 1 and
            ' 2 for three assigned paths under Kind0.
            Dim indexedPaths As New Dictionary(Of VehicleType, Dictionary(Of Integer, UEPath))
            Dim index As Integer = 0
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                indexedPaths.Add(typePaths.Key, New Dictionary(Of Integer, UEPath))
                index = 0
                For Each typePath As UEPath In typePaths.Value
                    indexedPaths(typePaths.Key).Add(index, typePath)
                    index += 1
                Next
            Next

            'Split the set into one set for solution and one for fixed flow loading
            Dim solvePaths As New Dictionary(Of VehicleType, List(Of UEPath)) 'For solution
            Dim loadPaths As New Dictionary(Of VehicleType, List(Of UEPath)) 'For loading fixed or dynamic

            ' Every vehicle type gets a load list even if none of its paths are fixed, so later
            ' lookups by type never miss.
            For Each vehType As VehicleType In pathsByType.Keys
                loadPaths.Add(vehType, New List(Of UEPath))
            Next

            ' Demand starts as the full matrix flow, and the loop below reduces it by each
            ' non-normal path's flow, so the solver only spreads what is left. Example: an OD pair
            ' with 500 pcu/h of Kind0 demand and one fixed path of 120 pcu/h leaves 380 pcu/h for
            ' the normal paths. Disabled paths carry zero flow and so deduct nothing.
            Dim demand As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate))) = BuildDemand(wideAreaMatrix)
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                Dim solveList As New List(Of UEPath)
                For Each typePath As UEPath In typePaths.Value
                    'Only original paths with normal flows are solved
                    If (typePath.AllocationType = MetaEnumerationAllocationType.MetaEnumAllocationType.Normal) Then
                        solveList.Add(typePath)
                    Else
                        ' The lookup needs the path's origin-destination pair to be present in the
                        ' flow matrix; a pair absent from it raises a key-not-found error here.
                        demand(typePath.LocationStart)(typePath.LocationEnd)(typePaths.Key) -= typePath.flow
                        loadPaths(typePaths.Key).Add(typePath)
                    End If
                Next
                ' Each type gets a solve list even when it has no normal paths, so the solver is
                ' given every vehicle type.
                solvePaths.Add(typePaths.Key, solveList)
            Next

            ' The solver receives only the normal paths and the demand left after the fixed and
            ' percentage deductions.
            Dim costCalculator As New UserEquilibriumSolver(solvePaths, demand)
            costCalculator.Process(progress)

            'Including bus or tram or no flow in choice
            For Each outerKVP As KeyValuePair(Of VehicleType, List(Of UEPath)) In solvePaths
                ' Both dictionaries hold the same vehicle type keys, so this appends each type's
                ' solved list to that type's load list. The load lists then hold every path, with
                ' the non-normal ones first.
                For Each innerKVP As KeyValuePair(Of VehicleType, List(Of UEPath)) In loadPaths
                    If outerKVP.Key.Equals(innerKVP.Key) Then
                        loadPaths(innerKVP.Key).AddRange(solvePaths(outerKVP.Key))
                    End If
                Next
            Next

            'Replace the indexed paths with the solved paths
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In loadPaths
                ' Each load path is compared with every indexed path of its type, so the work
                ' grows with the square of the paths per type. Every match is overwritten, so a
                ' path that IsSamePath matches to several entries replaces all of them.
                For Each solvedPath As UEPath In typePaths.Value
                    index = 0
                    While index < indexedPaths(typePaths.Key).Count
                        If UEPath.IsSamePath(indexedPaths(typePaths.Key)(index), solvedPath) Then
                            indexedPaths(typePaths.Key)(index) = solvedPath
                        End If
                        index += 1
                    End While
                Next
            Next

            'Rebuild the path set from the updated indexed paths
            loadPaths.Clear()
            ' Fresh empty lists per type, refilled below from the indexed positions.
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                loadPaths.Add(typePaths.Key, New List(Of UEPath))
            Next

            ' Reads the paths back in the order the indexed dictionaries enumerate their
            ' positions, so the rebuilt lists follow the creation order rather than the
            ' non-normal-then-normal order of the merged lists.
            For Each typeIndex As KeyValuePair(Of VehicleType, Dictionary(Of Integer, UEPath)) In indexedPaths
                For Each position As Integer In indexedPaths(typeIndex.Key).Keys
                    loadPaths(typeIndex.Key).Add(indexedPaths(typeIndex.Key)(position))
                Next
            Next

            'Load the fixed flows into the network
            If (wideAreaMatrix.AssociatedLocalMatrix Is Nothing) Then
                ' Flows are written onto the assigned paths only when no local matrix is
                ' associated; otherwise the solved flows stay only in the UEPath objects.
                LoadFlows(wideAreaMatrix, loadPaths, periodIndex, vehicleTypes)
            End If
        End Sub

        ''' <summary>
        ''' Performs the same steps as Allocate and also returns, for each assigned path, its flow
        ''' and cost per vehicle type. The result is built even when no flows are written back to
        ''' the paths.
        ''' </summary>
        Public Function AllocateWithCosts(ByVal worker As IWorkerBase,
                            ByVal wideAreaMatrix As RouteAssignment,
                            ByVal periodIndex As Integer,
                            ByVal vehicleTypes As List(Of VehicleType)) As Dictionary(Of AssignedPath, PathCostResult)
            If (wideAreaMatrix Is Nothing) Then
                Throw New ArgumentNullException("WideAreaMatrix")
            End If
            Dim progress As New ProgressReporter(worker, 1, "")
            If (wideAreaMatrix Is Nothing) Then
                Throw New ArgumentNullException("WideAreaMatrix")
            End If
            'Clear the flows
            ClearFlows(wideAreaMatrix, periodIndex)
            'Create UEPath Items from ODMatrix Path Items
            Dim pathsByType As Dictionary(Of VehicleType, List(Of UEPath)) = CreatePaths(wideAreaMatrix)

            Dim indexedPaths As New Dictionary(Of VehicleType, Dictionary(Of Integer, UEPath))
            Dim index As Integer = 0
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                indexedPaths.Add(typePaths.Key, New Dictionary(Of Integer, UEPath))
                index = 0
                For Each typePath As UEPath In typePaths.Value
                    indexedPaths(typePaths.Key).Add(index, typePath)
                    index += 1
                Next
            Next

            'Split the set into one set for solution and one for fixed flow loading
            Dim solvePaths As New Dictionary(Of VehicleType, List(Of UEPath)) 'For solution
            Dim loadPaths As New Dictionary(Of VehicleType, List(Of UEPath)) 'For loading fixed or dynamic

            For Each vehType As VehicleType In pathsByType.Keys
                loadPaths.Add(vehType, New List(Of UEPath))
            Next

            Dim demand As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate))) = BuildDemand(wideAreaMatrix)
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                Dim solveList As New List(Of UEPath)
                For Each typePath As UEPath In typePaths.Value
                    'Only original paths with normal flows are solved
                    If (typePath.AllocationType = MetaEnumerationAllocationType.MetaEnumAllocationType.Normal) Then
                        solveList.Add(typePath)
                    Else
                        demand(typePath.LocationStart)(typePath.LocationEnd)(typePaths.Key) -= typePath.flow
                        loadPaths(typePaths.Key).Add(typePath)
                    End If
                Next
                solvePaths.Add(typePaths.Key, solveList)
            Next

            Dim costCalculator As New UserEquilibriumSolver(solvePaths, demand)
            costCalculator.Process(progress)

            'Including bus or tram or no flow in choice
            For Each outerKVP As KeyValuePair(Of VehicleType, List(Of UEPath)) In solvePaths
                For Each innerKVP As KeyValuePair(Of VehicleType, List(Of UEPath)) In loadPaths
                    If outerKVP.Key.Equals(innerKVP.Key) Then
                        loadPaths(innerKVP.Key).AddRange(solvePaths(outerKVP.Key))
                    End If
                Next
            Next

            'Replace the indexed paths with the solved paths
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In loadPaths
                For Each solvedPath As UEPath In typePaths.Value
                    index = 0
                    While index < indexedPaths(typePaths.Key).Count
                        If UEPath.IsSamePath(indexedPaths(typePaths.Key)(index), solvedPath) Then
                            indexedPaths(typePaths.Key)(index) = solvedPath
                        End If
                        index += 1
                    End While
                Next
            Next

            'Rebuild the path set from the updated indexed paths
            loadPaths.Clear()
            For Each typePaths As KeyValuePair(Of VehicleType, List(Of UEPath)) In pathsByType
                loadPaths.Add(typePaths.Key, New List(Of UEPath))
            Next

            For Each typeIndex As KeyValuePair(Of VehicleType, Dictionary(Of Integer, UEPath)) In indexedPaths
                For Each position As Integer In indexedPaths(typeIndex.Key).Keys
                    loadPaths(typeIndex.Key).Add(indexedPaths(typeIndex.Key)(position))
                Next
            Next

            'Load the fixed flows into the network
            If (wideAreaMatrix.AssociatedLocalMatrix Is Nothing) Then
                LoadFlows(wideAreaMatrix, loadPaths, periodIndex, vehicleTypes)
            End If

            ' Results come from the rebuilt lists, which hold one UEPath per assigned path for
            ' each stream vehicle type, so each assigned path gets one flow and one cost per type.
            Return CollectResults(loadPaths)
        End Function


        ''' <summary>
        ''' Builds a UEPath for every pairing of stream vehicle type and assigned path, and resets
        ''' originalPaths, so any mapping from an earlier call is discarded.
        ''' </summary>
        Private Function CreatePaths(ByVal wideAreaMatrix As RouteAssignment) As Dictionary(Of VehicleType, List(Of UEPath))
            If (wideAreaMatrix Is Nothing) Then
                Throw New ArgumentNullException("WideAreaMatrix")
            End If
            Me.originalPaths = New Dictionary(Of UEPath, AssignedPath)()
            Dim pathsByType As New Dictionary(Of VehicleType, List(Of UEPath))()
            ' Caches one UELink per path item across all paths and vehicle types, so paths that
            ' share an item refer to the same link object.
            Dim linksByItem As New Dictionary(Of ODMatrixPathItem, UELink)()
            For Each vehType In VehicleTypeHelper.StreamVehicleTypes()
                pathsByType.Add(vehType, New List(Of UEPath)())
                For Each path In wideAreaMatrix.Paths
                    Dim links As New List(Of UELink)()
                    For Each item In path.PathItems
                        Dim link As UELink = Nothing
                        If linksByItem.ContainsKey(item) Then
                            link = linksByItem(item)
                        Else
                            link = New UELink(item, Me.settings)
                            linksByItem.Add(item, link)
                        End If
                        links.Add(link)
                    Next
                    Dim newPath As UEPath = Nothing
                    ' A path that does not permit the type still gets a UEPath, marked Disabled,
                    ' so each type keeps one entry per assigned path.
                    If path.PermittedVehicleTypes.Contains(vehType) Then
                        If vehType.Equals(VehicleType.Kind0) Then
                            newPath = New UEPath(links, path.Origin, path.Destination, path.Path.NormalFlows.AllocationType.Value)
                        ElseIf vehType.Equals(VehicleType.Kind1) Then
                            newPath = New UEPath(links, path.Origin, path.Destination, path.Path.BusFlows.AllocationType.Value)
                        ElseIf vehType.Equals(VehicleType.Kind2) Then
                            newPath = New UEPath(links, path.Origin, path.Destination, path.Path.TramFlows.AllocationType.Value)
                        End If
                    Else
                        newPath = New UEPath(links, path.Origin, path.Destination, MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled)
                    End If
                    ' Disabled paths are zeroed here; the percentage and fixed branches below do
                    ' not apply to them.
                    If newPath.AllocationType = MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                        newPath.flow = FlowRate.Zero
                    End If
                    ' Percentage paths take a share of the matrix demand for their OD pair. The
                    ' type's pcu per hour is summed over the matching matrix entries and then
                    ' scaled. Example: 800 pcu/h in total and a percentage of 25 gives 800 * 25 /
                    ' 100 = 200 pcu/h. The path's existing PCU factor is kept.
                    If newPath.AllocationType = MetaEnumerationAllocationType.MetaEnumAllocationType.Percentage Then
                        Dim total As Double = 0.0
                        For Each entry As OdFlowEntry In wideAreaMatrix.FlowMatrix
                            If entry.Origin.Equals(newPath.LocationStart) And entry.Destination.Equals(newPath.LocationEnd) Then
                                total += entry.Flows(vehType).pcu.hour
                            End If
                        Next
                        Select Case vehType
                            Case VehicleType.Kind0
                                newPath.flow = New FlowRate(New UnitFlowPCU(path.Path.NormalFlows.Percentage.Value * total / 100.0, Kind.Hours), newPath.flow.PcuFactor)
                            Case VehicleType.Kind1
                                newPath.flow = New FlowRate(New UnitFlowPCU(path.Path.BusFlows.Percentage.Value * total / 100.0, Kind.Hours), newPath.flow.PcuFactor)
                            Case VehicleType.Kind2
                                newPath.flow = New FlowRate(New UnitFlowPCU(path.Path.TramFlows.Percentage.Value * total / 100.0, Kind.Hours), newPath.flow.PcuFactor)
                        End Select
                    End If
                    ' Fixed paths take the stored hourly fixed flow for the vehicle type as given,
                    ' again keeping the existing PCU factor.
                    If newPath.AllocationType = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                        Select Case vehType
                            Case VehicleType.Kind0
                                newPath.flow = New FlowRate(New UnitFlowPCU(path.Path.NormalFlows.FixedFlow.Value.hour, Kind.Hours), newPath.flow.PcuFactor)
                            Case VehicleType.Kind1
                                newPath.flow = New FlowRate(New UnitFlowPCU(path.Path.BusFlows.FixedFlow.Value.hour, Kind.Hours), newPath.flow.PcuFactor)
                            Case VehicleType.Kind2
                                newPath.flow = New FlowRate(New UnitFlowPCU(path.Path.TramFlows.FixedFlow.Value.hour, Kind.Hours), newPath.flow.PcuFactor)
                        End Select
                    End If
                    pathsByType(vehType).Add(newPath)
                    ' Keyed by the UEPath itself, so CollectResults finds the source path only for
                    ' UEPaths recorded here.
                    Me.originalPaths.Add(newPath, path)
                Next
            Next
            Return pathsByType
        End Function

        ''' <summary>
        ''' Builds demand as origin to destination to vehicle type, holding each stream vehicle
        ''' type's flow for each matrix entry. Each OD pair must appear once in the matrix, because
        ''' a repeated destination under the same origin makes the inner Add throw.
        ''' </summary>
        Private Function BuildDemand(ByVal wideAreaMatrix As RouteAssignment) As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate)))
            If (wideAreaMatrix Is Nothing) Then
                Throw New ArgumentNullException("WideAreaMatrix")
            End If
            Dim demand As IDictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate))) = New Dictionary(Of WideAreaLocation, IDictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate)))()
            Dim types As List(Of VehicleType) = VehicleTypeHelper.StreamVehicleTypes()
            For Each entry As OdFlowEntry In wideAreaMatrix.FlowMatrix
                If Not demand.ContainsKey(entry.Origin) Then
                    demand.Add(entry.Origin, New Dictionary(Of WideAreaLocation, Dictionary(Of VehicleType, FlowRate))())
                End If
                demand(entry.Origin).Add(entry.Destination, New Dictionary(Of VehicleType, FlowRate))
                For Each vehType In types
                    demand(entry.Origin)(entry.Destination).Add(vehType, entry.Flows(vehType))
                Next
            Next
            Return demand
        End Function

        ''' <summary>
        ''' Rejects missing settings because every UELink built later is given this object.
        ''' </summary>
        Public Sub New(costCalculatorIn As AllocationSettings)
            If costCalculatorIn Is Nothing Then
                Throw New ArgumentNullException("costCalculatorIn")
            End If
            settings = costCalculatorIn
        End Sub

        ''' <summary>
        ''' Restricts each assigned path to the given vehicle types first, then gives each path its
        ''' grouped flows for the period. Every assigned path in the matrix must have a result,
        ''' which holds when the lists were built by CreatePaths for this same matrix.
        ''' </summary>
        Private Sub LoadFlows(ByVal wideAreaMatrix As RouteAssignment, ByVal pathsByType As Dictionary(Of VehicleType, List(Of UEPath)), ByVal periodIndex As Integer, ByVal vehicleTypes As List(Of VehicleType))
            For Each path In wideAreaMatrix.Paths
                path.RestrictVehicleTypes(vehicleTypes)
            Next
            Dim results As Dictionary(Of AssignedPath, PathCostResult) = CollectResults(pathsByType)
            For Each path In wideAreaMatrix.Paths
                Dim flows As FlowSet = results(path).VehicleFlows
                path.AllocateFlows(flows, periodIndex, vehicleTypes)
            Next
        End Sub

        ''' <summary>
        ''' Groups UEPath flows and costs by the assigned path they came from, giving one entry per
        ''' vehicle type. Each UEPath must be one recorded by the latest CreatePaths, or the lookup
        ''' throws. A second UEPath of the same type for the same assigned path makes the inner Add
        ''' throw.
        ''' </summary>
        Private Function CollectResults(ByVal pathsByType As Dictionary(Of VehicleType, List(Of UEPath))) As Dictionary(Of AssignedPath, PathCostResult)
            If (pathsByType Is Nothing) Then
                Throw New ArgumentNullException("UEPaths")
            End If
            Dim flows As New Dictionary(Of AssignedPath, Dictionary(Of VehicleType, FlowRate))()
            Dim costs As New Dictionary(Of AssignedPath, Dictionary(Of VehicleType, Double))()
            For Each vehType In pathsByType.Keys
                For Each solvedPath In pathsByType(vehType)
                    Dim path As AssignedPath = Me.originalPaths(solvedPath)
                    If Not flows.ContainsKey(path) Then
                        flows.Add(path, New Dictionary(Of VehicleType, FlowRate)())
                    End If
                    If Not costs.ContainsKey(path) Then
                        costs.Add(path, New Dictionary(Of VehicleType, Double)())
                    End If
                    flows(path).Add(vehType, solvedPath.flow)
                    ' The cost is read when the results are collected, which in both callers is
                    ' after the solver has run.
                    costs(path).Add(vehType, solvedPath.GetCost())
                Next
            Next
            Dim results As New Dictionary(Of AssignedPath, PathCostResult)()
            For Each path In flows.Keys
                results.Add(path, New PathCostResult(flows(path), costs(path)))
            Next
            Return results
        End Function

        ''' <summary>
        ''' Empties the in and out flow collections at both ends of every path item, whole and not
        ''' per period, so nodes shared by several paths are cleared more than once. Items without
        ''' an origin or destination are skipped.
        ''' </summary>
        Private Sub ClearFlows(ByVal wideAreaMatrix As RouteAssignment, ByVal periodIndex As Integer)
            If (wideAreaMatrix Is Nothing) Then
                Throw New ArgumentNullException("WideAreaMatrix")
            End If
            For Each path In wideAreaMatrix.Paths
                For Each item In path.PathItems
                    If item.Origin IsNot Nothing Then
                        item.Origin.InFlows.Clear()
                        item.Origin.OutFlows.Clear()
                    End If

                    If item.Destination IsNot Nothing Then
                        item.Destination.InFlows.Clear()
                        item.Destination.OutFlows.Clear()
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Holds one assigned path's result per vehicle type. The costs dictionary is kept as
        ''' passed, while the flows are copied entry by entry into a new FlowSet that LoadFlows
        ''' hands to the path.
        ''' </summary>
        Public Class PathCostResult
            Public ReadOnly Costs As Dictionary(Of VehicleType, Double)
            Public ReadOnly VehicleFlows As FlowSet
            Public Sub New(flowsIn As Dictionary(Of VehicleType, FlowRate), costsIn As Dictionary(Of VehicleType, Double))
                Costs = costsIn

                VehicleFlows = New FlowSet()
                For Each vt As VehicleType In flowsIn.Keys
                    VehicleFlows(vt) = flowsIn(vt)
                Next
            End Sub
        End Class
    End Class
End Namespace
