' Holds one HTML string given at construction, which Html reads and Clear empties.
Namespace ReportOutput
Public Class HtmlBuffer

  Private _html As String

  Public ReadOnly Property Html As String
    Get
      Return _html
    End Get
  End Property

  Public Sub New(htmlIn As String)
    _html = htmlIn
  End Sub

  Public Sub Clear()
    _html = ""
  End Sub


End Class
End Namespace
