' Supplies a collection of diagram elements built from a network view model.
Namespace App.NetconUpdates
    Public Interface IItemProvider
        Function GetItems(ByVal model As App.Views.NetworkViewModel) As ICollection(Of DiagramRendering.DiagramElement)
    End Interface
End Namespace
