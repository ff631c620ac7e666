' Series list for grouped bar and line graphs that accepts only GroupedSeries. It can list every
' distinct GraphGroup used by its points, sorted by GraphGroup's own ordering.
Namespace Graphing
Friend Class GraphSeriesList
    Inherits GraphListBase

    Public Sub Add(ByVal series As GroupedSeries)
        Me._seriesList.Add(series)
    End Sub

    Public Function GetGroups() As List(Of GraphGroup)
        Dim groups As New List(Of GraphGroup)
        Dim series As GroupedSeries
        For Each series In Me._seriesList
            For Each point As GroupedPoint In series.Items
                If Not groups.Contains(point.GraphGroup) Then
                    groups.Add(point.GraphGroup)
                End If
            Next
        Next
        groups.Sort()
        Return groups
    End Function

End Class
End Namespace
