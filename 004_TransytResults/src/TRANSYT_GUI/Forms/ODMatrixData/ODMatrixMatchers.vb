Imports Core

Namespace TRANSYT_GUI.Forms.ODMatrixData
    ''' <summary>
    ''' Picks the allocation-network matrix built from Matrix.
    ''' </summary>
    Friend Class ODMatrixContext
        Public Matrix As TRANSYTDataModel.TRANSYTData.ODMatrix

        Public Function CheckId(ByVal allocationMatrix As TransytFlowAllocation.AllocationNetwork.ODMatrix) As Boolean
            Return allocationMatrix.Id = CType(Matrix, IUniquelyIdentified).UniqueID.Value
        End Function
    End Class

    ''' <summary>
    ''' Picks the allocation-network location named LocationName.
    ''' </summary>
    Friend Class LocationIdHolder
        Public LocationName As String

        Public Function MatchesLocationName(ByVal location As TransytFlowAllocation.AllocationNetwork.Location) As Boolean
            Return location.Id = LocationName
        End Function
    End Class
End Namespace
