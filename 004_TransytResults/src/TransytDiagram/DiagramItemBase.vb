' Abstract base for connection items; adds a parameterless constructor.
Imports DiagramNodes

Namespace TransytDiagram

    Public MustInherit Class DiagramItemBase
        Inherits DiagramNode

        Public Sub New()
        End Sub

    End Class

End Namespace
