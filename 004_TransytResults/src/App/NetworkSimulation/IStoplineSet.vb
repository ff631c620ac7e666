' Like IStopline but built on an Approach: it holds a stopline and summary results, with its own
' Run and Dispose.
Namespace App.NetworkSimulation
    Public Interface IStoplineSet
        ReadOnly Property InputData As NetworkModel.Approach
        ReadOnly Property Stopline As IStopline
        ReadOnly Property Results As App.Stopline.Timesteps.IStoplineResults
        Sub Run()
        Sub Dispose()
    End Interface
End Namespace
