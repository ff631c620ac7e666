' Gives each distinct string an index in order of first appearance; a repeated string reuses its
' index, and Reset clears the table.
Namespace ReportOutput
Public Class StringIndexTable

  Private _values As New List(Of String)

  Function GetOrAddIndex(value As String) As Integer
    If Not _values.Contains(value) Then _values.Add(value)
    Return _values.IndexOf(value)
  End Function

  Function GetValue(index As Integer) As String
    Return _values(index)
  End Function

  Sub Reset()
    _values.Clear()
  End Sub

End Class
End Namespace
