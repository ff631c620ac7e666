Namespace App.FileLoading
Partial Friend Class Logger

    ''' <summary>
    ''' The text with its first letter in upper case, as a schema name is shown when it has no
    ''' display name. restToLower also puts the other letters in lower case; everyWord capitalises
    ''' the first letter of every word.
    ''' </summary>
    Public Shared Function MakeFirstLetterCapital(ByVal text As String, ByVal restToLower As Boolean, ByVal everyWord As Boolean) As String
        If String.IsNullOrEmpty(text) Then Return text
        Dim letters As Char() = If(restToLower, text.ToLowerInvariant(), text).ToCharArray()
        For index As Integer = 0 To letters.Length - 1
            If index = 0 OrElse (everyWord AndAlso Char.IsWhiteSpace(letters(index - 1))) Then
                letters(index) = Char.ToUpperInvariant(letters(index))
            End If
        Next
        Return New String(letters)
    End Function

End Class
End Namespace
