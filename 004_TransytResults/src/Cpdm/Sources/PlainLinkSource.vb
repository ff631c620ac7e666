' Adds nothing to the base class: it only passes the network, its input data and its two end
' stoplines to the base constructor.
Namespace Cpdm.Sources
Friend Class PlainLinkSource
    Inherits Cpdm.Sources.LinkSourceBase
    Public Sub New(ByVal networkIn As App.NetworkSimulation.NetworkSimulator, ByVal sourceIn As NetworkModel.LinkSource, ByVal upstreamLinkIn As App.Stoplines.StoplineBase, ByVal downstreamLinkIn As App.Stoplines.StoplineBase)
        MyBase.New(networkIn, sourceIn, upstreamLinkIn, downstreamLinkIn)
    End Sub
End Class
End Namespace
