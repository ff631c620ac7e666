Namespace FlowAllocation3
    ''' <summary>
    ''' Declares the FlowAllocation3 namespace that AssignedPath imports, and gives the column
    ''' headings of the flow matrices.
    ''' </summary>
    Friend Class ReservedPlaceholder

        ''' <summary>
        ''' The location IDs of a local OD matrix, in its order: the rows and columns of its flows.
        ''' </summary>
        Public Shared Function GetMatrixFlowHeaders(ByVal matrix As TRANSYTDataModel.TRANSYTData.ODMatrix) As List(Of String)
            Return (From location In matrix.Locations.Locations Select CType(location, Core.IUniquelyIdentified).UniqueID.Value).ToList()
        End Function

        ''' <summary>
        ''' The location IDs of an assignment matrix, in its order.
        ''' </summary>
        Public Shared Function GetFlowHeaders(ByVal matrix As TRANSYTDataModel.TRANSYTData.AssignmentMatrix) As List(Of String)
            Return (From location In matrix.Locations.Locations Select CType(location, Core.IUniquelyIdentified).UniqueID.Value).ToList()
        End Function

    End Class
End Namespace
