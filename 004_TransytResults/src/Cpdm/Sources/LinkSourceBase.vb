' Base for a link source that ties its input data to an upstream and a downstream stopline and to
' the simulator it runs in. The data and both links are fixed at construction, while the network
' field stays writable for subclasses.
Namespace Cpdm.Sources
Public MustInherit Class LinkSourceBase
    Public ReadOnly InputData As NetworkModel.LinkSource
    Public ReadOnly UpstreamLink As App.Stoplines.StoplineBase
    Public ReadOnly DownstreamLink As App.Stoplines.StoplineBase
    Protected Network As App.NetworkSimulation.NetworkSimulator
    Public Sub New(ByVal networkIn As App.NetworkSimulation.NetworkSimulator, ByVal inputDataIn As NetworkModel.LinkSource, ByVal upstreamLinkIn As App.Stoplines.StoplineBase, ByVal downstreamLinkIn As App.Stoplines.StoplineBase)
        Network = networkIn
        InputData = inputDataIn
        UpstreamLink = upstreamLinkIn
        DownstreamLink = downstreamLinkIn
    End Sub
    Public Sub Dispose()
    End Sub
End Class
End Namespace
