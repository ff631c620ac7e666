' A tab control whose pages can be hidden and shown again through its default indexer. Shown pages
' return to their original relative order.
Namespace FrameworkGui.Controls
Friend Class HideableTabControl
    ''' <summary>
    ''' Snapshot of the pages present at the first indexer use. It defines that order and is never
    ''' refreshed afterwards.
    ''' </summary>
    Private allPages As List(Of TabPage) = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Default Public Property TabVisible(ByVal page As TabPage) As Boolean
        Get
            If allPages Is Nothing Then
                RecordPages()
            End If
            Return TabPages.Contains(page)
        End Get
        Set(value As Boolean)
            If allPages Is Nothing Then
                RecordPages()
            End If
            If value Then
                If Not TabPages.Contains(page) Then
                    ' Insert the page before the first visible page that originally followed it
                    For i As Integer = 0 To TabPages.Count - 1
                        If allPages.IndexOf(TabPages(i)) > allPages.IndexOf(page) Then
                            TabPages.Insert(i, page)
                            Return
                        End If
                    Next
                    TabPages.Insert(TabPages.Count, page)
                End If
            ElseIf TabPages.Contains(page) Then
                TabPages.Remove(page)
            End If
        End Set
    End Property

    Private Sub RecordPages()
        allPages = New List(Of TabPage)()
        For Each page As TabPage In TabPages
            allPages.Add(page)
        Next
    End Sub
End Class
End Namespace
