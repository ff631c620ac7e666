' Turns a tree of stopline input nodes into a flare tree. The root becomes a StoplineFlare and
' each node below it a VbFlareInternal, each wrapping the simulation stopline found for its input
' link in the given dictionary. Children are built depth first by recursion and handed to their
' parent's RankDownstreams as one list.
Namespace Transyt.Network.Builders
Friend Class FlareTreeBuilder
    Public Shared Function BuildFlareTree(ByVal idictstoplineobject As System.Collections.Generic.Dictionary(Of NetworkModel.CtmLink, Cpdm.Stoplines.Approach), ByVal istoplineinputdat As NetworkModel.StoplineNode) As App.NetworkSimulation.StoplineFlare
        ' Item throws KeyNotFoundException if a node's link has no stopline in the dictionary;
        ' this holds at every level.
        Dim objParent As Cpdm.Stoplines.Approach = idictstoplineobject.Item(istoplineinputdat.stopline)
        Dim flare As New App.NetworkSimulation.StoplineFlare(objParent)
        Dim list As New System.Collections.Generic.List(Of TransytModel.TrafficModel.TRANSYT.VbFlareInternal)()
        For Each downstream As NetworkModel.StoplineNode In istoplineinputdat.downstreams
            list.Add(Transyt.Network.Builders.FlareTreeBuilder.BuildFlareNode(idictstoplineobject, downstream))
        Next
        flare.RankDownstreams(list)
        Return flare
    End Function
    Private Shared Function BuildFlareNode(ByVal idictstoplineobject As System.Collections.Generic.Dictionary(Of NetworkModel.CtmLink, Cpdm.Stoplines.Approach), ByVal istoplineinputdat As NetworkModel.StoplineNode) As TransytModel.TrafficModel.TRANSYT.VbFlareInternal
        Dim objParent As Cpdm.Stoplines.Approach = idictstoplineobject.Item(istoplineinputdat.stopline)
        ' Below the root, the stopline must be a StoplineModel, and any other Approach throws
        ' InvalidCastException here. The root itself may be any Approach.
        Dim flare As New TransytModel.TrafficModel.TRANSYT.VbFlareInternal(CType(objParent, Cpdm.Control.StoplineModel))
        Dim list As New System.Collections.Generic.List(Of TransytModel.TrafficModel.TRANSYT.VbFlareInternal)()
        ' There is no visited set, so the input nodes must form a tree; a cycle in downstreams
        ' recurses until the stack overflows.
        For Each downstream As NetworkModel.StoplineNode In istoplineinputdat.downstreams
            list.Add(Transyt.Network.Builders.FlareTreeBuilder.BuildFlareNode(idictstoplineobject, downstream))
        Next
        flare.RankDownstreams(list)
        Return flare
    End Function
End Class
End Namespace
