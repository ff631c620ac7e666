Namespace FlowAllocation
    ''' <summary>
    ''' Declares the FlowAllocation namespace that AssignedPath imports, and gives the column
    ''' headings of the flow matrices and the locations the OD matrix screen lists.
    ''' </summary>
    Friend Class MatrixHeadings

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

        ''' <summary>
        ''' The locations the matrix holds entry flows from, in the order of its flow elements.
        ''' </summary>
        Public Shared Function ODMatrix_Display_GetInputFlowStreams(ByVal matrix As TRANSYTDataModel.TRANSYTData.ODMatrix) As List(Of String)
            Return (From element In matrix.FlowMatrix.Flowelements Select element.FromLocation.Value).Distinct().ToList()
        End Function

        ''' <summary>
        ''' A matrix is local when its flows are its own, not copied from another matrix.
        ''' </summary>
        Public Shared Function IsLocal(ByVal matrix As TRANSYTDataModel.TRANSYTData.ODMatrix) As Boolean
            Return Not matrix.CopyFlows.Value
        End Function

    End Class
End Namespace
