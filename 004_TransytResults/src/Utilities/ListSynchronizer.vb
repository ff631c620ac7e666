' Makes a collection of pair items match every ordered pair of the given strings. Matching items
' are reused, the rest are removed, and missing pairs are created through the factory with parent
' as the first argument.
Namespace Utilities
Friend Class ListSynchronizer(Of T, U)

    Public Shared Sub SynchronizeStringPairs(ByVal values As List(Of String), ByVal parent As T, ByVal items As ICollection(Of U), ByVal factory As PairFactory, ByVal keySelector As PairKeySelector)
        ' The wanted set is every distinct value paired with every distinct value, self pairs
        ' included. Values A, B give A-A, A-B, B-A and B-B.
        Dim dictionary As New Dictionary(Of String, List(Of String))
        For Each key As String In values
            For Each item As String In values
                If Not dictionary.ContainsKey(key) Then
                    dictionary.Add(key, New List(Of String))
                End If
                If Not dictionary(key).Contains(item) Then
                    dictionary(key).Add(item)
                End If
            Next
        Next
        Dim list As New List(Of U)
        For Each tagger As U In items
            Dim tuple As Tuple(Of String, String) = keySelector(tagger)
            Dim key As String = tuple.Item1
            Dim item As String = tuple.Item2
            If Not dictionary.ContainsKey(key) Then
                list.Add(tagger)
            ElseIf Not dictionary(key).Contains(item) Then
                list.Add(tagger)
            Else
                ' Each match consumes its pair and drops an emptied key, so a second existing item
                ' with the same pair falls into the removal list.
                dictionary(key).Remove(item)
                If (dictionary(key).Count = 0) Then
                    dictionary.Remove(key)
                End If
            End If
        Next
        For Each tagger2 As U In list
            ' Removed items are only taken out of the collection and are not disposed here.
            items.Remove(tagger2)
        Next
        For Each str As String In dictionary.Keys
            For Each item As String In dictionary(str)
                items.Add(factory(parent, str, item))
            Next
        Next
    End Sub

    Public Delegate Function PairFactory(ByVal parent As T, ByVal fromValue As String, ByVal toValue As String) As U

    Public Delegate Function PairKeySelector(ByVal item As U) As Tuple(Of String, String)
End Class
End Namespace
