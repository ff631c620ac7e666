Imports System.Collections.Generic
Imports FlowAllocation.Paths

Namespace TransytFlowAllocation.AllocationNetwork.Factories

    Partial Public Class NetworkFactory

        ''' <summary>
        ''' Converts one data-file OD matrix into its allocation form: a location for each matrix
        ''' location, whose entry and exit item ids go into the two caches; the matrix paths with
        ''' the path items they name; and an OD flow for each flow element of the assignment period
        ''' whose two locations exist. Items on the paths that are constrained entries take a
        ''' controlled uniform inflow.
        ''' </summary>
        Protected Shared Function CreateODMatrix(odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix,
                                                 AssignmentPeriodId As Integer,
                                                 cache_location_entry_ids As Dictionary(Of Location, List(Of String)),
                                                 cache_location_exit_ids As Dictionary(Of Location, List(Of String)),
                                                 pathItems As List(Of ODMatrixPathItem)) As ODMatrix

            Dim locations As New List(Of Location)
            Dim locationsById As New Dictionary(Of String, Location)
            For Each dataLocation As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation In odmatrix.Locations.Locations
                Dim converted As New Location(dataLocation.UniqueID.Value, New LocationInFlows(dataLocation), New LocationOutFlows(dataLocation))
                cache_location_entry_ids.Add(converted, dataLocation.Entries.ValueCsv)
                cache_location_exit_ids.Add(converted, dataLocation.Exits.ValueCsv)
                locations.Add(converted)
                locationsById(converted.Id) = converted
            Next

            ' The path item ids each path names are resolved against the items built for the
            ' network; ids with no item are left out of the path.
            Dim pathItemIdCache As New Dictionary(Of AllocationPath, List(Of String))
            Dim paths As List(Of IPathAllocation) = NetworkFactory.CreatePaths(odmatrix, pathItemIdCache, AssignmentPeriodId)
            Dim itemsById As New Dictionary(Of String, ODMatrixPathItem)
            For Each item In pathItems
                If Not itemsById.ContainsKey(item.Id) Then itemsById.Add(item.Id, item)
            Next
            Dim controlledItems As New List(Of ODMatrixPathItem)
            For Each pathEntry In pathItemIdCache
                For Each itemId As String In pathEntry.Value
                    If Not itemsById.ContainsKey(itemId) Then Continue For
                    Dim item As ODMatrixPathItem = itemsById(itemId)
                    pathEntry.Key.PathItems.Add(item)
                    If item.IsConstrainedEntry AndAlso Not controlledItems.Contains(item) Then controlledItems.Add(item)
                Next
            Next

            Dim flowMatrix As New OdFlowMatrix()
            For Each element As TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement In odmatrix.FlowMatrix.Flowelements
                If Not locationsById.ContainsKey(element.FromLocation.Value) OrElse Not locationsById.ContainsKey(element.ToLocation.Value) Then Continue For
                flowMatrix.AddFlow(New OdFlow(element.GetFlowsAndResult(AssignmentPeriodId), locationsById(element.FromLocation.Value), locationsById(element.ToLocation.Value)))
            Next

            Return New ODMatrix(DirectCast(odmatrix, Core.IUniquelyIdentified).UniqueID.Value, locations, paths, controlledItems, flowMatrix, odmatrix.AutoCalculate.Value, odmatrix.AllocationMode.Value)

        End Function

    End Class

End Namespace
