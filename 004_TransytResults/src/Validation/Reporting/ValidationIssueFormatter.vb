' Joins the issues into one string with a "Severity: Problem" line each; an empty list gives "".
Imports Framework.FileValidation

Namespace Validation.Reporting
Class ValidationIssueFormatter

    Public Shared Function FormatIssues(ByVal ilist As IList(Of FileValidatorIssue)) As String
        Dim s As String = ""

        For Each fvi In ilist
            s = s & String.Format("{0}: {1}{2}", fvi.Severity, fvi.Problem, vbNewLine)
        Next

        Return s
    End Function

End Class
End Namespace
