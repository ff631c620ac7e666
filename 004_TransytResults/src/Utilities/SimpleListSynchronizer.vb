Namespace Utilities
Friend Class SimpleListSynchronizer(Of T As Core.IModelObject, U As Core.IModelObject)

    ''' <summary>
    ''' Duplicate values collapse. Items whose key is not among the values are removed and disposed,
    ''' including a second item with an already matched key. New items are created in the order of
    ''' values.
    ''' </summary>
    Public Shared Sub SynchronizeStrings(ByVal values As List(Of String), ByVal parent As T, ByVal items As ICollection(Of U), ByVal factory As ValueFactory, ByVal keySelector As ValueKeySelector)
        Dim list As New List(Of String)
        For Each str As String In values
            If Not list.Contains(str) Then
                list.Add(str)
            End If
        Next
        Dim list2 As New List(Of U)
        For Each tagger As U In items
            Dim item As String = keySelector(tagger)
            If Not list.Contains(item) Then
                list2.Add(tagger)
            Else
                list.Remove(item)
            End If
        Next
        ' Removal waits until enumeration ends, since changing items during the loop would throw.
        For Each tagger2 As U In list2
            items.Remove(tagger2)
            tagger2.Dispose()
        Next
        For Each str2 As String In list
            items.Add(factory(parent, str2))
        Next
    End Sub

    Public Delegate Function ValueFactory(ByVal parent As T, ByVal toValue As String) As U

    Public Delegate Function ValueKeySelector(ByVal item As U) As String
End Class
End Namespace
