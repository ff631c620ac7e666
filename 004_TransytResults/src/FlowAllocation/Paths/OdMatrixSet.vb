' Pairs the path items and origin-destination matrices of one allocation. The properties cannot be
' reassigned, but they return the caller's own list instances, so additions made through either
' side are seen by both.
Imports TransytFlowAllocation.AllocationNetwork

Namespace FlowAllocation.Paths
    Public Class OdMatrixSet

        Private pathItemList As List(Of ODMatrixPathItem)
        Private odMatrixList As List(Of ODMatrix)

        ' Properties
        Public ReadOnly Property PathItems As ICollection(Of ODMatrixPathItem)
            Get
                Return pathItemList
            End Get
        End Property

        Public ReadOnly Property ODMatrices As ICollection(Of ODMatrix)
            Get
                Return odMatrixList
            End Get
        End Property

        ' Constructors
        Public Sub New(pathItemsIn As List(Of ODMatrixPathItem), odMatricesIn As List(Of ODMatrix))

            ' Both lists are required, but empty lists are accepted.
            If (pathItemsIn Is Nothing) Then Throw New ArgumentNullException("pathItemsIn")
            If (odMatricesIn Is Nothing) Then Throw New ArgumentNullException("odMatricesIn")

            pathItemList = pathItemsIn
            odMatrixList = odMatricesIn

        End Sub

    End Class
End Namespace
