' Series list that accepts any GraphSeries; GraphFactory uses it for XY graphs.
Namespace Graphing
Public Class XYGraphSeriesList
    Inherits GraphListBase

    Public _defaultX As Double
    Public _defaultY As Double

    Public Overridable Sub Add(ByVal series As GraphSeries)
        Me._seriesList.Add(series)
    End Sub

End Class
End Namespace
