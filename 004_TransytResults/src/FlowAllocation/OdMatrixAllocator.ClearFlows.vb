Namespace FlowAllocation
Partial Friend Class OdMatrixAllocator

    ''' <summary>
    ''' Zeroes the flows of every OD matrix of the file at the profile index, as
    ''' AllocateOdMatrixFlows does for one matrix; exceptMatrix, when given, keeps its flows.
    ''' </summary>
    Private Shared Sub ClearAllMatrixFlows( _
            ByVal transytData As TRANSYTDataModel.TRANSYTData.TRANSYTDATA, _
            ByVal earliestProfileIndex As Integer, _
            ByVal exceptMatrix As TRANSYTDataModel.TRANSYTData.ODMatrix)

        For Each odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix In transytData.Network.ODMatrices.ODMatrixs
            If odmatrix Is exceptMatrix Then Continue For
            AllocateOdMatrixFlows(odmatrix, earliestProfileIndex)
        Next
    End Sub

    ''' <summary>
    ''' Zeroes the in and out flows recorded at each location of the matrix at the profile index.
    ''' </summary>
    Private Shared Sub ClearLocationFlows( _
            ByVal odmatrix As TRANSYTDataModel.TRANSYTData.ODMatrix, _
            ByVal earliestProfileIndex As Integer)

        For Each location As TRANSYTDataModel.TRANSYTData.ODMatrixLocationsLocation In odmatrix.Locations.Locations
            Dim inFlows As New FlowAllocation.Paths.LocationInFlows(location)
            inFlows.Clear()
            inFlows.SetIndex(earliestProfileIndex)

            Dim outFlows As New FlowAllocation.Paths.LocationOutFlows(location)
            outFlows.Clear()
            outFlows.SetIndex(earliestProfileIndex)
        Next
    End Sub

End Class
End Namespace
