Namespace App.Views
''' <summary>
''' View of one priority junction of this kind.
''' </summary>
Public Class PriorityCrossroad
    Inherits PriorityElementView

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal junctionIn As TransytDiagram.CrossRoadNode)
        MyBase.New(netconDataIn, parentIn, junctionIn)
    End Sub

End Class
End Namespace
