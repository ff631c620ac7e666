' Holds an immutable pairing of an old XPath with its new XPath and their must-include strings,
' all set once through constructors that chain down to the four-argument one.
Namespace TransytImport
Public Class XpathChange
    Public ReadOnly OldXpath As String
    Public ReadOnly NewXpath As String
    Public ReadOnly NewMustInclude As String
    Public ReadOnly OldMustInclude As String
    Public Sub New(TOldXpathIn As String, TNewXpathIn As String)
        ' Both must-include fields end up empty.
        Me.New(TOldXpathIn, TNewXpathIn, "")
    End Sub
    Public Sub New(TOldXpathIn As String, TNewXpathIn As String, MustIncludeIn As String)
        ' One must-include value serves both the new and the old path.
        Me.New(TOldXpathIn, TNewXpathIn, MustIncludeIn, MustIncludeIn)
    End Sub
    Public Sub New(TOldXpathIn As String, TNewXpathIn As String, NewMustIncludeIn As String, OldMustIncludeIn As String)
        OldXpath = TOldXpathIn
        NewXpath = TNewXpathIn
        NewMustInclude = NewMustIncludeIn
        OldMustInclude = OldMustIncludeIn
    End Sub
End Class
End Namespace
