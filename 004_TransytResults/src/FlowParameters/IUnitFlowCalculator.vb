' Computes results for one model object of type T: entry and out flows in PCU, a Double and a
' Boolean.
Namespace FlowParameters
    Public Interface IUnitFlowCalculator(Of T As Core.IModelObject)
        Function CalculateEntryFlow(ByVal item As T) As FrameworkModelUnits.Flow.UnitFlowPCU
        Function CalculateOutFlow(ByVal item As T) As FrameworkModelUnits.Flow.UnitFlowPCU
        Function CalculateDouble(ByVal item As T) As Double
        Function CalculateFlag(ByVal item As T) As Boolean
    End Interface
End Namespace
