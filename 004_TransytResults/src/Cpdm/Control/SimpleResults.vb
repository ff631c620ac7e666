' Thin per-timestep result type that passes construction and Reset straight through to
' SimulationResults.
Namespace Cpdm.Control
    Public Class SimpleResults
        Inherits Cpdm.Cycles.SimulationResults

        Public Sub New(inputDataIn As NetworkModel.ResettableFlowState)
            MyBase.New(inputDataIn)
        End Sub

        Public Overrides Sub Reset()
            MyBase.Reset()
        End Sub

    End Class
End Namespace
