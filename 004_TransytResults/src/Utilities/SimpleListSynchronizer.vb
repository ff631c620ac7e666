' Makes a collection of model items match a list of strings one to one. Items whose key is still
' wanted are kept, the others are removed and disposed, and items for the missing values are
' created through the factory.
Namespace Utilities
Friend Class SimpleListSynchronizer(Of T As Core.IModelObject, U As Core.IModelObject)

    Public Shared Sub SynchronizeStrings(ByVal values As List(Of String), ByVal parent As T, ByVal items As ICollection(Of U), ByVal factory As ValueFactory, ByVal keySelector As ValueKeySelector)
        ' Duplicates in values are collapsed with their order kept. Example: values A, B, A and
        ' item keys B, C leave A, B unmatched. B is then consumed, C is removed and disposed, and
        ' one item for A is added.
        Dim unmatchedValues As New List(Of String)
        For Each value As String In values
            If Not unmatchedValues.Contains(value) Then
                unmatchedValues.Add(value)
            End If
        Next
        Dim itemsToRemove As New List(Of U)
        For Each tagger As U In items
            Dim item As String = keySelector(tagger)
            If Not unmatchedValues.Contains(item) Then
                itemsToRemove.Add(tagger)
            Else
                ' Each match consumes its value, so a second existing item with the same key no
                ' longer matches and is removed.
                unmatchedValues.Remove(item)
            End If
        Next
        For Each tagger As U In itemsToRemove
            items.Remove(tagger)
            tagger.Dispose()
        Next
        For Each value As String In unmatchedValues
            items.Add(factory(parent, value))
        Next
    End Sub

    Public Delegate Function ValueFactory(ByVal parent As T, ByVal toValue As String) As U

    Public Delegate Function ValueKeySelector(ByVal item As U) As String
End Class
End Namespace
