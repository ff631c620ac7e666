' Keeps a registry of live display lists, which each DisplayList's constructor adds to and its
' Dispose removes from.
Namespace App.DisplayLists
Public Class DisplayListManager
    Private _lists As List(Of DisplayList) = New List(Of DisplayList)

    Public Sub Register(ByVal item As DisplayList)
        Me._lists.Add(item)
    End Sub

    Public Sub Unregister(ByVal item As DisplayList)
        Me._lists.Remove(item)
    End Sub

    Public Sub InvalidateAll()
        For Each item As DisplayList In Me._lists
            item.Invalidate()
        Next
    End Sub

    Public Sub DisposeAll()
        Dim item As DisplayList
        ' Iterates over a copy because each Dispose calls Unregister, and removing from the list
        ' being enumerated would throw.
        For Each item In New List(Of DisplayList)(Me._lists)
            item.Dispose()
        Next
    End Sub

End Class
End Namespace
