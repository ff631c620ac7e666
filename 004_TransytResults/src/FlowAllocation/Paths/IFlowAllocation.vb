' Holds one FlowSet that can be set or cleared, plus an index setter.
Namespace FlowAllocation.Paths
    Public Interface IFlowAllocation
        Sub SetFlow(ByVal flow As FlowSet)
        Sub Clear()
        ReadOnly Property Flow As FlowSet
        Sub SetIndex(ByVal index As Integer)
    End Interface
End Namespace
