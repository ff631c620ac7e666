' Holds one import problem together with its line number. Both values are fixed at construction
' and labelled with localised display names.
Imports Annotations

Namespace TransytImport
Friend Class ValidationIssue

    <LocalisedDisplayName("Problem")>
    Public ReadOnly Property Problem As String
    <LocalisedDisplayName("Line Number")>
    Public ReadOnly Property LineNumber As Integer

    Sub New(problem As String, lineNumber As Integer)
        MyBase.New()
        _Problem = problem
        _LineNumber = lineNumber
    End Sub

End Class
End Namespace
