' Immutable grid column: an XPath naming the column's data and a title, which the one-argument
' constructor leaves empty.
Namespace FrameworkGui.Controls.DataGridFileBound
Public Class DataGridXmlField
    Public ReadOnly XPath As String
    Public ReadOnly Title As String

    Public Sub New(ByVal xpathIn As String)
        Me.XPath = xpathIn
        Me.Title = ""
    End Sub

    Public Sub New(ByVal xpathIn As String, ByVal titleIn As String)
        Me.XPath = xpathIn
        Me.Title = titleIn
    End Sub
End Class
End Namespace
