' Runs a network model simulation; ComputeValue takes a threshold and whether to update results.
Namespace ModelNetworks
    Public Interface ISimulationRunner
        ReadOnly Property InputData As NetworkModel.INetworkModel
        Function ComputeValue(ByVal threshold As Double, ByVal updateResults As Boolean) As Double
        Sub Execute()
        Sub Dispose()
    End Interface
End Namespace
