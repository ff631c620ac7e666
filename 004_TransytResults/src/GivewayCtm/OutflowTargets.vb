' Immutable pairing of per-stopline target outflows with a total outflow, both fixed at
' construction.
Namespace GivewayCtm
    Public Class OutflowTargets
        Public ReadOnly TargetFlows As Dictionary(Of App.Stoplines.StoplineBase, Double)
        Public ReadOnly TotalOutflow As Double
        Public Sub New(targetFlowsIn As Dictionary(Of App.Stoplines.StoplineBase, Double), totalOutflowIn As Double)
            Me.TargetFlows = targetFlowsIn
            Me.TotalOutflow = totalOutflowIn
        End Sub
    End Class
End Namespace
