Namespace TddPlotting
''' <summary>
''' One row of the time-distance diagram: the item plotted, the model approaches that carry its
''' traffic and the model network they belong to.
''' </summary>
Class LinkGroup

    Public ReadOnly tddItem As ControlItem
    Public ReadOnly links As List(Of NetworkModel.Approach)
    Public ReadOnly network As NetworkModel.SignalizedNetwork

    Public Sub New(ByVal itemIn As ControlItem, ByVal linksIn As List(Of NetworkModel.Approach), ByVal networkIn As NetworkModel.SignalizedNetwork)
        tddItem = itemIn
        links = linksIn
        network = networkIn
    End Sub

End Class
End Namespace
