Namespace App.NetworkSimulation
    ''' <summary>
    ''' A simulation runner that keeps one model per stopline and per approach, so its results can
    ''' be read back stopline by stopline.
    ''' </summary>
    Public Interface INetwork
        Inherits ModelNetworks.ISimulationRunner
        Default ReadOnly Property Links(ByVal link As NetworkModel.Approach) As IStoplineSet
        ReadOnly Property Stoplines(ByVal stopline As NetworkModel.CtmLink) As IStopline
    End Interface
End Namespace
