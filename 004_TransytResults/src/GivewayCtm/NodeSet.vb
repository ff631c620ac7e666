' A flow state built from resettable model data that also holds a public cell-occupancy array,
' unset at construction.
Namespace GivewayCtm
    Public Class NodeSet
        Inherits Cpdm.Stoplines.FlowStateBase

        Public Sub New(ByVal inputDataIn As NetworkModel.ResettableFlowState)
            MyBase.New(inputDataIn)
        End Sub

        Public Nodes() As App.CellTransmission.CellOccupancy
    End Class
End Namespace
