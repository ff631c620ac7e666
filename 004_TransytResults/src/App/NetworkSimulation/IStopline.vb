' Pairs a CtmLink input with its network and detailed results; Run executes it and Dispose
' releases it.
Namespace App.NetworkSimulation
    Public Interface IStopline
        ReadOnly Property InputData As NetworkModel.CtmLink
        ReadOnly Property Network As INetwork
        ReadOnly Property results As App.Stopline.Timesteps.IStoplineDetailedResults
        Sub Run()
        Sub Dispose()
    End Interface
End Namespace
