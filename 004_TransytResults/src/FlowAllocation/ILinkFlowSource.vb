' Link flow data: observed-flow path items with rows of flow values, and flows, ratios and
' proportions keyed by link names.
Namespace FlowAllocation
    Friend Interface ILinkFlowSource
        ReadOnly Property PathItemsWithObservedFlows As List(Of String)
        ReadOnly Property FlowValues As List(Of List(Of Single))
        ''' <summary>
        ''' The default property, indexed by a from-link name and a to-link name, gives a
        ''' string-keyed map of proportions.
        ''' </summary>
        Default ReadOnly Property LinkFlowProportions(ByVal fromLink As String, ByVal toLink As String) As Dictionary(Of String, Single)
        ReadOnly Property LinkFlowRatios As Dictionary(Of String, Single)
        ReadOnly Property LinkFlows As Dictionary(Of String, FrameworkModelUnits.Flow.UnitFlowPCU)
        Sub SetFlowValues(ByVal values As List(Of List(Of Single)))
        Sub Recalculate()
    End Interface
End Namespace
