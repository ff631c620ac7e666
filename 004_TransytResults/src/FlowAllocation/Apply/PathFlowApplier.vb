Imports TransytFlowAllocation
Imports FlowAllocation.Paths
Imports TRANSYTDataModel.TRANSYTData

Namespace FlowAllocation.Apply
    ''' <summary>
    ''' Writes a set of path flows onto an OD matrix: its locations, its paths and the allocations
    ''' along each path.
    ''' </summary>
    Class PathFlowApplier

        ''' <summary>
        ''' Both callers run this before ApplyFlows, so flows from an earlier allocation do not
        ''' remain.
        ''' </summary>
        Public Shared Sub ResetFlows(odMatrix As AllocationNetwork.ODMatrix)

            ' Set all traffic to zero
            For Each location As AllocationNetwork.Location In odMatrix.Locations
                ' This sets the flows at legs (origin and destination locations) to zero
                location.InFlows.Clear()
                location.OutFlows.Clear()
            Next

            For Each pathAllocation As IPathAllocation In odMatrix.Paths
                pathAllocation.Clear()
            Next

            ' Reset the flows of each path for every vehicle type
            For Each routeItem As IPathAllocation In odMatrix.Paths
                ' The vehicle kind only decides whether to clear. All allocations of the path are
                ' cleared whenever any of the four kinds is not disabled.
                ResetSegmentFlows(routeItem, TRANSYTDataModel.Utilities.VehicleType.Kind0)
                ResetSegmentFlows(routeItem, TRANSYTDataModel.Utilities.VehicleType.Kind1)
                ResetSegmentFlows(routeItem, TRANSYTDataModel.Utilities.VehicleType.Kind2)
                ResetSegmentFlows(routeItem, TRANSYTDataModel.Utilities.VehicleType.Kind3)
            Next
        End Sub

        ''' <summary>
        ''' Clears the flow allocations of a path, unless the vehicle type is disabled on it
        ''' </summary>
        ''' <param name="path">The path to reset</param>
        ''' <param name="vehicleKind">The vehicle type</param>
        Public Shared Sub ResetSegmentFlows(path As IPathAllocation, vehicleKind As TRANSYTDataModel.Utilities.VehicleType)
            If path Is Nothing Then
                Throw New ArgumentNullException("path")
            End If
            If Not path.AllocationTypeFor(vehicleKind) = MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled Then
                For Each item As IFlowAllocation In path.GetAllocations()
                    item.Clear()
                Next
            End If
        End Sub


        ''' <summary>
        ''' Original flow allocation
        ''' </summary>
        Public Shared Sub ApplyFlows(odMatrix As AllocationNetwork.ODMatrix, flows As IDictionary(Of IPathAllocation, FlowSet), index As Integer)
            ' Validate
            If odMatrix Is Nothing Then
                Throw New ArgumentNullException("odmatrix")
            End If
            If flows Is Nothing Then
                Throw New ArgumentNullException("flows")
            End If
            ' Set the flows of the paths
            AssignPathFlows(odMatrix.Paths, flows)
            ' Add the flows at the origin and destination locations
            AddFlowsToLocations(odMatrix.Paths, flows)
            ' Add the flows to the allocations along each path
            AddFlowsToSegments(odMatrix.Paths, flows)
            ' Set the index on paths that carry a flow
            SetIndices(odMatrix, flows, index)
            ' Set the index of all paths
            FinaliseFlowUpdates(odMatrix.Paths, index)

        End Sub

        ''' <summary>
        ''' Only paths present in flows get the index, along with their end locations and
        ''' allocations. FinaliseFlowUpdates then covers every path.
        ''' </summary>
        Private Shared Sub SetIndices(odMatrix As AllocationNetwork.ODMatrix, flows As IDictionary(Of IPathAllocation, FlowSet), index As Integer)

            For Each item As IPathAllocation In odMatrix.Paths
                ' Has the path got a traffic?
                If flows.ContainsKey(item) Then
                    item.SetIndex(index)
                    ' Note: There can be many flow items referencing the same path item for loops
                    item.Origin.InFlows.SetIndex(index)
                    item.Destination.OutFlows.SetIndex(index)
                    ' Set for each allocation along the path also
                    For Each anInFlow As IFlowAllocation In item.GetAllocations()
                        anInFlow.SetIndex(index)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Final summation
        ''' </summary>
        Public Shared Sub ReportControlledFlows(odMatrix As AllocationNetwork.ODMatrix, index As Integer)
            ' Now, having OD-level flows set, calculate any controlled uniform inflows of odm path
            ' These are the inflows at path items caused by uniform arrivals of streams

            Dim flow As Cpdm.Units.FlowRate

            ' The uniform flow is the item's total minus the summed flows of its upstream
            ' connections, e.g. 500 - (300 + 150) = 50.
            For Each routeItem As AllocationNetwork.ODMatrixPathItem In odMatrix.ItemsWithControlledUniformFlow

                Dim sum As Cpdm.Units.FlowRate = Cpdm.Units.FlowRate.Zero
                Dim flow2 As Cpdm.Units.FlowRate = routeItem.Flow.TotalFlow

                For Each inFlow As PathConnection In routeItem.Upstreams
                    ' Upstream connections without a flow add nothing, so an item with no flowing
                    ' upstreams keeps its whole total.
                    If inFlow.Flow IsNot Nothing Then
                        sum = Cpdm.Units.FlowRate.Add(sum, inFlow.Flow.TotalFlow)
                    End If
                Next

                flow = Cpdm.Units.FlowRate.Subtract(flow2, sum)

                ' Only a remainder above 1 PCU per hour is recorded. Smaller and negative
                ' remainders are dropped.
                If flow.pcu.hour > 1 Then
                    ' The label names the OD matrix by its Id.
                    routeItem.SetUniformFlow(flow, index, String.Format(Localisation.Translator.Translate("Flows From OD Matrix {0}"), odMatrix.Id))
                End If
            Next
        End Sub

        Public Shared Sub AssignPathFlows(paths As IEnumerable(Of IPathAllocation), flows As IDictionary(Of IPathAllocation, FlowSet))
            If paths Is Nothing Then
                Throw New ArgumentNullException("paths")
            End If
            If flows Is Nothing Then
                Throw New ArgumentNullException("flows")
            End If
            For Each path As IPathAllocation In paths
                ' Paths missing from flows are left as ResetFlows cleared them.
                If flows.ContainsKey(path) Then
                    path.SetFlow(flows(path))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs on every path, including those that got no flow.
        ''' </summary>
        Public Shared Sub FinaliseFlowUpdates(paths As IEnumerable(Of IPathAllocation), index As Integer)
            For Each path As IPathAllocation In paths
                path.SetPathIndex(index)
            Next
        End Sub

        Public Shared Sub AddFlowsToLocations(paths As IEnumerable(Of IPathAllocation), flows As IDictionary(Of IPathAllocation, FlowSet))
            If paths Is Nothing Then
                Throw New ArgumentNullException("paths")
            End If
            If flows Is Nothing Then
                Throw New ArgumentNullException("flows")
            End If
            For Each path As IPathAllocation In paths
                If flows.ContainsKey(path) Then
                    ' The path's whole flow set goes to both its origin and its destination. A
                    ' location shared by several paths gets SetFlow once per path.
                    path.Origin.InFlows.SetFlow(flows(path))
                    path.Destination.OutFlows.SetFlow(flows(path))
                End If
            Next
        End Sub

        Public Shared Sub AddFlowsToSegments(paths As IEnumerable(Of IPathAllocation), flows As IDictionary(Of IPathAllocation, FlowSet))
            If paths Is Nothing Then
                Throw New ArgumentNullException("paths")
            End If
            If flows Is Nothing Then
                Throw New ArgumentNullException("flows")
            End If
            For Each path As IPathAllocation In paths
                If flows.ContainsKey(path) Then
                    ' Each allocation along the path gets the complete path flow, not a share of
                    ' it.
                    For Each allocation As IFlowAllocation In path.GetAllocations()
                        allocation.SetFlow(flows(path))
                    Next
                End If
            Next
        End Sub

    End Class
End Namespace
