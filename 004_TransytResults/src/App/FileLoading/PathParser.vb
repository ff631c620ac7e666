Namespace App.FileLoading
    ''' <summary>
    ''' Reads the key conditions of a data path, such as [ID='3'][Name='A'] or ID='3' and Name='A'.
    ''' </summary>
    Friend Class PathParser

        ''' <summary>
        ''' One (name, value) pair per condition, in path order. The value keeps its single quotes,
        ''' e.g. [ID='3'] gives ("ID", "'3'"). Brackets and the word "and" between conditions are
        ''' separators unless they sit inside quotes.
        ''' </summary>
        Public Shared Function ParsePredicates(ByVal predicates As String) As List(Of Tuple(Of String, String))
            Dim result As New List(Of Tuple(Of String, String))
            Dim conditions As New List(Of String)
            Dim current As New System.Text.StringBuilder()
            Dim inQuote As Boolean = False
            Dim index As Integer = 0
            While index < predicates.Length
                Dim character As Char = predicates(index)
                If character = "'"c Then
                    inQuote = Not inQuote
                    current.Append(character)
                ElseIf Not inQuote AndAlso (character = "["c OrElse character = "]"c) Then
                    conditions.Add(current.ToString())
                    current.Clear()
                ElseIf Not inQuote AndAlso String.Compare(predicates, index, " and ", 0, 5, StringComparison.OrdinalIgnoreCase) = 0 Then
                    conditions.Add(current.ToString())
                    current.Clear()
                    index += 4
                Else
                    current.Append(character)
                End If
                index += 1
            End While
            conditions.Add(current.ToString())

            For Each condition As String In conditions
                Dim equalsAt As Integer = condition.IndexOf("="c)
                If equalsAt < 0 Then Continue For
                result.Add(New Tuple(Of String, String)(condition.Substring(0, equalsAt).Trim(), condition.Substring(equalsAt + 1).Trim()))
            Next
            Return result
        End Function

    End Class
End Namespace
