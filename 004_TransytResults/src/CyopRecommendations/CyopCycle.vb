' Holds one cycle's input: its pi value and a DisplayMode for each named node.
Namespace CyopRecommendations

Friend Class CyopCycle
    Public ValuesByName As Dictionary(Of String, DisplayMode)
    Public Pi As Double
    Public Sub New()
        Me.ValuesByName = New Dictionary(Of String, DisplayMode)
    End Sub
End Class

End Namespace
