' Groups items into a two-level dictionary keyed by the string pair that keySelector returns, with
' valueSelector supplying each leaf value.
Namespace Utilities
Friend Class GroupedDictionaryBuilder(Of T, U)

    Public Function BuildNestedDictionary(ByVal items As ICollection(Of T), ByVal keySelector As KeySelector, ByVal valueSelector As ValueSelector) As Dictionary(Of String, Dictionary(Of String, U))
        Dim dictionary As New Dictionary(Of String, Dictionary(Of String, U))
        For Each tagger As T In items
            Dim tuple As Tuple(Of String, String) = keySelector(tagger)
            Dim key As String = tuple.Item1
            Dim item As String = tuple.Item2
            Dim tagger2 As U = valueSelector(tagger)
            If Not dictionary.ContainsKey(key) Then
                dictionary.Add(key, New Dictionary(Of String, U))
            End If
            ' The first item for a given key pair wins and later duplicates are dropped, although
            ' valueSelector still runs for them.
            If Not dictionary(key).ContainsKey(item) Then
                dictionary(key).Add(item, tagger2)
            End If
        Next
        Return dictionary
    End Function

    Public Delegate Function ValueSelector(ByVal item As T) As U

    Public Delegate Function KeySelector(ByVal item As T) As Tuple(Of String, String)
End Class
End Namespace
