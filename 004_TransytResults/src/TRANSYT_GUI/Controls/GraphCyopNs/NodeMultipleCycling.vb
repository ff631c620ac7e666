' Carries the multiple cycling values shown for one node. These are the node and its name, its
' cycle time, whether to plot it, the current, proposed and recommended multiple cycling, and
' whether the recommendation is oversaturated. Node, name and cycle time are fixed at
' construction, while the remaining values can be changed afterwards.
Namespace TRANSYT_GUI.Controls.GraphCyopNs
Public Class NodeMultipleCycling

    Public ReadOnly Property Node As ActiveDataNavigation.ActiveElement

    Public ReadOnly Property NodeName As String

    Public ReadOnly Property CycleTime As Integer

    Public ReadOnly Property DisplayCurrentCycling As String
        Get
            ' Translated on every read, so it follows later changes to CurrentMultipleCycling.
            Return Localisation.Translator.Translate(CurrentMultipleCycling)
        End Get
    End Property

    Public Property PlotGraph As Boolean

    Public Property CurrentMultipleCycling As String

    Public Property ProposedMultipleCycling As String

    Public Property RecommendedMultipleCycling As String

    Public Property RecommendedOversaturated As Boolean

    Public Sub New(ByVal NodeIn As ActiveDataNavigation.ActiveElement, _
                      ByVal NodeNameIn As String, _
                      ByVal cycletimeIn As Integer, _
                       ByVal PlotGraphIn As Boolean, _
                       ByVal CurrentMultipleCyclingIn As String, _
                       ByVal ProposedMultipleCyclingIn As String, _
                       ByVal RecommendedMultipleCyclingIn As String, _
                       ByVal RecommendedOversaturatedIn As Boolean)
        Node = NodeIn
        CurrentMultipleCycling = CurrentMultipleCyclingIn
        ProposedMultipleCycling = ProposedMultipleCyclingIn
        RecommendedMultipleCycling = RecommendedMultipleCyclingIn
        RecommendedOversaturated = RecommendedOversaturatedIn
        PlotGraph = PlotGraphIn
        NodeName = NodeNameIn
        Me.CycleTime = cycletimeIn
    End Sub

End Class
End Namespace
