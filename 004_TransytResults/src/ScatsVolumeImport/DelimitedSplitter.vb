' Splits delimited text, treating any run of the delimiter as a single separator.
Namespace ScatsVolumeImport
    Friend Class DelimitedSplitter

        Public Shared Function SplitCollapsingRepeats(text As String, delimiter As Char) As String()
            Dim result As String = text
            ' Replace is non-overlapping, so repeat until no pair remains: "a,,,b" becomes "a,,b",
            ' then "a,b".
            Do While result.Contains(CStr(delimiter) & CStr(delimiter))
                result = result.Replace(CStr(delimiter) & CStr(delimiter), CStr(delimiter))
            Loop
            Return result.Split(New Char() {delimiter})
        End Function

    End Class
End Namespace
