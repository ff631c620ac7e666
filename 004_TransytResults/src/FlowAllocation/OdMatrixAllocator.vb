' Resets and redistributes origin-destination matrix flows for one link profile index of the
' network. DispatchAllocation sends a matrix to path equalisation or lane balancing, depending on
' its allocation mode. RunPathAllocation first zeroes matrix and pedestrian crossing flows, then
' hands the prescribed path flows to the writer. AllocateOdMatrixFlows works on the data model
' matrix: it indexes links and traffic streams by id, then walks each path's id list to collect
' the entities and the connecting sources along it. It zeroes their flows, tracking what was
' cleared in a separate list per vehicle kind. The clearing steps shown here write only at the
' single profile index passed in.
Imports App.WideAreaAllocation, ProgressReporting, FlowAllocation, FlowAllocation.Output, FlowAllocation.Compute, PathFlowBalancing

Namespace FlowAllocation
Partial Friend Class OdMatrixAllocator 'ODMATRIX ALLOCATIONS

    ' ******************************************************************************************************************************
    ' ******************************************************************************************************************************
    ' ******************************************************************************************************************************
    Public Shared Sub DispatchAllocation( _
            ByVal odMatrix As TransytFlowAllocation.AllocationNetwork.ODMatrix, ByVal earliestLinkProfileIndex As Integer)
        ' A missing matrix is rejected before its AllocationMode is read, so neither allocator is
        ' ever handed Nothing.
        If odMatrix Is Nothing Then Throw New ArgumentNullException("odMatrix")

        ' The allocation mode alone picks the algorithm, and both active branches receive the same
        ' matrix and profile index.
        Select Case odMatrix.AllocationMode
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.PathEqualisation
                FlowAllocator.AllocateFlows(odMatrix, earliestLinkProfileIndex)

            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.LaneBalancing
                OdMatrixBalancer.BalanceFlows(odMatrix, earliestLinkProfileIndex)

            ' User equilibrium matrices get no allocation from this dispatcher, and the call
            ' returns without touching them.
            Case TRANSYTDataModel.TRANSYTData.MetaEnumerationODMatrixallocationmode.MetaEnumODMatrixallocationmode.UserEquilibrium
                ' do nothing

            Case Else
                ' An enum value with no branch here fails at once instead of being skipped
                ' silently.
                Throw New NotImplementedException("Unrecognised value of MetaEnum_ODMatrix_allocation_mode.")
        End Select
    End Sub

    ''' <summary>
    ''' Only transytData is used for clearing; every other argument is passed straight through to
    ''' the writer.
    ''' </summary>
    Public Shared Sub RunPathAllocation( _
            ByVal transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, _
            ByVal debugLoggerGen As RouteAssignment, _
            ByVal netSpec As IWorkerBase, _
            ByVal odMatrix As TransytFlowAllocation.AllocationNetwork.ODMatrix, _
            ByVal earliestLinkProfileIndex As Integer, _
            ByVal linksLaneAllocationHelper As AllocationSettings, _
            ByVal mapIdsToPaths As Dictionary(Of String, TransytFlowAllocation.AllocationNetwork.ODMatrixPathItem))

        ' NOTE:
        ' EARLIEST PROFILE IS ASSUMED TO BE 'NORMAL' VEHICLE TYPE ONLY AND IS ASSUMED IN FLOW INJECTION LOCATIONS

        ' As flows moves down the path, zero out the actual flows

        ClearAllMatrixFlows(transytData, earliestLinkProfileIndex, Nothing)
        ' Both clearing calls must run before Allocate, because the writer transfers prescribed
        ' flows back onto these same links and crossing sides, and values left from earlier would
        ' remain next to the new ones.
        ClearPedestrianCrossingFlows(transytData, earliestLinkProfileIndex)

        ' Transfer prescribed flows to path allocations
        FlowAllocationWriter.Allocate(odMatrix, debugLoggerGen, earliestLinkProfileIndex, mapIdsToPaths, linksLaneAllocationHelper, netSpec)
    End Sub

    ' ******************************************************************************************************************************
    ' ******************************************************************************************************************************
    ' ******************************************************************************************************************************

    Private Shared Function BuildSourceDictionary( _
      ByVal network As TRANSYTDataModel.TRANSYTData.Network) As IDictionary(Of String, Core.IModelObject)

        ' Links and traffic streams share one key space. Dictionary.Add throws ArgumentException
        ' on any repeated key, so ids must be unique across both kinds.
        Dim sourceEnts As New Dictionary(Of String, Core.IModelObject)

        For Each link As TRANSYTDataModel.TRANSYTData.Link In network.Links.Links
            Dim linkId As String = link.UniqueID.Value
            sourceEnts.Add(linkId, link)
        Next

        For Each trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In _
            TRANSYTDataModel.ReportPartialHelpers.GetTrafficStreams(network)
            ' Keys must take the same form in which path items name traffic streams, or
            ' GetPathAllocations will never match them.
            Dim tsId As String = App.TransytHelpers.ArmTrafficStreamId.BuildTrafficStreamId(trafficStream, False)
            sourceEnts.Add(tsId, trafficStream)
        Next

        Return sourceEnts
    End Function

    ''' <summary>
    ''' From path enumerate all Links and TrafficStream allocations.
    ''' </summary>
    Private Shared Function GetPathAllocations( _
      ByVal dictLinksTrafficStreamIds As IDictionary(Of String, Core.IModelObject), _
      ByVal odmatrixPath As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath) As List(Of Core.IModelObject)
        ' note that we make no effort to sort into down path order.

        Dim allocations As New List(Of Core.IModelObject)

        ' An empty string means no earlier entity has been matched yet, so the first matched path
        ' item gets no connecting source.
        Dim prevEntId As String = ""
        For Each pathSourceId In odmatrixPath.PathItems.ValueCsv
            ' Ids missing from the dictionary are skipped without updating prevEntId, so the next
            ' matched item is connected to the last matched one across the gap.
            If dictLinksTrafficStreamIds.ContainsKey(pathSourceId) Then
                Dim pathSource As Core.IModelObject = dictLinksTrafficStreamIds(pathSourceId)
                If Not pathSource Is Nothing Then

                    allocations.Add(pathSource)
                    If Not prevEntId = "" Then
                        ' The connecting source is looked up on the current entity using the
                        ' previous entity's id. For the path "L1,L2" the result is [L1, L2, L2's
                        ' source keyed "L1"].
                        Dim ent As Core.IModelObject = GetConnectedSource(pathSource, prevEntId)
                        If Not ent Is Nothing Then
                            allocations.Add(ent)
                        End If
                    End If

                    prevEntId = pathSourceId
                End If
            End If
        Next

        Return allocations
    End Function

    ''' <summary>
    ''' Only links and traffic streams hold Sources collections here. Any other entity yields
    ''' Nothing, which GetPathAllocations then ignores.
    ''' </summary>
    Private Shared Function GetConnectedSource( _
            ByVal pathSource As Core.IModelObject, _
            ByVal conEntId As String) As Core.IModelObject

        Dim pathConEnt As Core.IModelObject
        If TypeOf (pathSource) Is TRANSYTDataModel.TRANSYTData.Link Then
            pathConEnt = DirectCast(pathSource, TRANSYTDataModel.TRANSYTData.Link).Sources(conEntId)
        ElseIf TypeOf (pathSource) Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
            pathConEnt = DirectCast(pathSource, TRANSYTDataModel.TRANSYTData.TrafficStream).Sources(conEntId)
        Else
            pathConEnt = Nothing
        End If

        Return pathConEnt
    End Function

    Private Shared Sub ClearPathFlows( _
      ByVal sourceEnts As IDictionary(Of String, Core.IModelObject), _
      ByVal odmatrixPath As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath, _
      ByVal enumVehicleType As TRANSYTDataModel.Utilities.VehicleType, _
      ByVal allocations As List(Of Core.IModelObject), _
      ByVal earliestLinkProfileIndex As Integer)

        ' The allocation type is read for the given vehicle kind only, so a path disabled for one
        ' kind is still cleared for the others.
        Dim allocationType As TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType = odmatrixPath.GetFlows(enumVehicleType).AllocationType.Value
        If allocationType = TRANSYTDataModel.TRANSYTData.MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then Return

        ' The entity list is rebuilt on every call, which means once per path and vehicle kind.
        Dim iListAllocations As List(Of Core.IModelObject) = GetPathAllocations(sourceEnts, odmatrixPath)

        For Each pathSource In iListAllocations
            ' The allocations list is shared across all paths of one vehicle kind, so an entity
            ' common to several paths is cleared only once per kind. Contains is a linear search
            ' over everything cleared so far.
            If allocations.Contains(pathSource) Then Continue For

            If TypeOf (pathSource) Is TRANSYTDataModel.TRANSYTData.Link Then
                Dim pathLink As TRANSYTDataModel.TRANSYTData.Link = DirectCast(pathSource, TRANSYTDataModel.TRANSYTData.Link)

                ' RE: TS-3205.
                ' Clear allocations back to Sides to ensure the link has no prescribed flow.

                For Each source In New List(Of TRANSYTDataModel.TRANSYTData.LinkSourcesSource)(pathLink.Sources.Sources)
                    ' The loop runs over a copy of Sources, so Remove does not change the
                    ' collection being enumerated. Uniform sources are deleted and every other
                    ' source kind is kept.
                    If source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Uniform Then
                        pathLink.Sources.Sources.Remove(source)
                    End If
                Next

                ' On a link only the PCU and vehicle totals are zeroed, and only at this profile
                ' index; other indices keep their values.
                pathLink.Flows.getFlowsObj(earliestLinkProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                pathLink.Flows.getFlowsObj(earliestLinkProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero

            ElseIf TypeOf (pathSource) Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
                Dim pathTs As TRANSYTDataModel.TRANSYTData.TrafficStream = DirectCast(pathSource, TRANSYTDataModel.TRANSYTData.TrafficStream)

                ' Traffic streams carry per-type flows, so the normal, bus and tram pairs are
                ' zeroed as well as the totals.
                pathTs.GetFlowAt(earliestLinkProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).NormalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).NormalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).BusFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).BusFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).TramFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                pathTs.GetFlowAt(earliestLinkProfileIndex).TramFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero

            ElseIf TypeOf (pathSource) Is TRANSYTDataModel.TRANSYTData.LinkSourcesSource Then
                Dim pathConEnt As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = DirectCast(pathSource, TRANSYTDataModel.TRANSYTData.LinkSourcesSource)

                ' A link's connecting source has only its totals cleared, the same as the link
                ' itself.
                pathConEnt(earliestLinkProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                pathConEnt(earliestLinkProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero

            ElseIf TypeOf (pathSource) Is TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource Then
                Dim tsSource As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource = _
                    DirectCast(pathSource, TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)

                ' A traffic stream's connecting source is cleared like the stream itself: totals
                ' plus the normal, bus and tram pairs.
                tsSource.GetFlowAt(earliestLinkProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).NormalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).NormalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).BusFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).BusFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).TramFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                tsSource.GetFlowAt(earliestLinkProfileIndex).TramFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero

            Else
                ' Any other entity type stops the whole clearing pass with NotSupportedException,
                ' rather than being left with stale flows.
                Throw New NotSupportedException
            End If

            ' The entity is recorded only after it has been cleared, so later paths of the same
            ' vehicle kind skip it.
            allocations.Add(pathSource)
        Next
    End Sub

    Private Shared Sub ClearPedestrianCrossingFlows( _
            ByVal transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, _
            ByVal earliestProfileIndex As Integer)

        ' for pedestrian crossings, flows are stored in PedestrianFlow objects (inflow and outflow) 
        '  which are not converted to path items in this allocation system,
        ' instead we zero these flows back so that the prescribed flows can be transferred back to them.

        For Each pedCrossing In transytData.Network.PedestrianCrossings.PedestrianCrossings
            ' Every side of every crossing is zeroed, whether or not any matrix path passes
            ' through it.
            For Each side In pedCrossing.Sides
                Dim entryLink As TRANSYTDataModel.TRANSYTData.EntryLink = side.EntryLink
                Dim exitLink As TRANSYTDataModel.TRANSYTData.ExitLink = side.ExitLink

                ' Here TotalFlow is zeroed together with the PCU and vehicle totals, while path
                ' links have only the latter two cleared.
                entryLink.GetFlow(earliestProfileIndex).TotalFlow.Value = Cpdm.Units.FlowValue.Zero
                entryLink.GetFlow(earliestProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                entryLink.GetFlow(earliestProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                ' The sources are enumerated directly because only their values change and nothing
                ' is removed.
                For Each source In entryLink.Sources.Sources
                    source(earliestProfileIndex).TotalFlow.Value = Cpdm.Units.FlowValue.Zero
                    source(earliestProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                    source(earliestProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                Next
                exitLink.GetFlow(earliestProfileIndex).TotalFlow.Value = Cpdm.Units.FlowValue.Zero
                exitLink.GetFlow(earliestProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                exitLink.GetFlow(earliestProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                For Each source In exitLink.Sources.Sources
                    source(earliestProfileIndex).TotalFlow.Value = Cpdm.Units.FlowValue.Zero
                    source(earliestProfileIndex).TotalFlowPCU.Value = FrameworkModelUnits.Flow.UnitFlowPCU.Zero
                    source(earliestProfileIndex).TotalFlowVeh.Value = Cpdm.Units.VehicleFlowRate.Zero
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Zeroes, at one profile index, the flows of every link, traffic stream and connecting source
    ''' named by the matrix paths, after clearing the matrix location flows.
    ''' </summary>
    Public Shared Sub AllocateOdMatrixFlows( _
            ByVal odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix, _
            ByVal earliestProfileIndex As Integer)
        ' Set all link section flows to zero that are involved in the matrix.

        ' load all the path sources
        Dim dictLinksTrafficStreamIds As IDictionary(Of String, Core.IModelObject) = BuildSourceDictionary(odmatrix.Parent.Parent)
        ' Location flows are cleared once per matrix, before any path is processed.
        ClearLocationFlows(odmatrix, earliestProfileIndex)

        ' There is one list per vehicle kind, so the skip test in ClearPathFlows only stops
        ' repeats within the same kind.
        Dim listNormalAllocations As New List(Of Core.IModelObject)
        Dim listBusAllocations As New List(Of Core.IModelObject)
        Dim listTramAllocations As New List(Of Core.IModelObject)

        For Each odmatrixPath As TRANSYTDataModel.TRANSYTData.ODMatrixPathsPath In _
            odmatrix.Paths.Paths

            ' Each path is wrapped at the same profile index and instantiated before its flows are
            ' cleared.
            Dim oddata As New FlowAllocation.Paths.AllocationPath(odmatrixPath, earliestProfileIndex)
            oddata.Instantiate()

            ' The vehicle kind only changes which allocation type is checked, and the fields
            ' zeroed are the same. A path enabled for all three kinds therefore has its entities
            ' zeroed up to three times.
            ClearPathFlows(dictLinksTrafficStreamIds, odmatrixPath, TRANSYTDataModel.Utilities.VehicleType.Kind0, listNormalAllocations, earliestProfileIndex)
            ClearPathFlows(dictLinksTrafficStreamIds, odmatrixPath, TRANSYTDataModel.Utilities.VehicleType.Kind1, listBusAllocations, earliestProfileIndex)
            ClearPathFlows(dictLinksTrafficStreamIds, odmatrixPath, TRANSYTDataModel.Utilities.VehicleType.Kind2, listTramAllocations, earliestProfileIndex)
        Next


    End Sub

End Class
End Namespace
