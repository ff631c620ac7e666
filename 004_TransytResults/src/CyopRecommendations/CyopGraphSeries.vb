' Draws the cycle time results as a bar series and writes its four-colour legend key. Draw hands
' the axis origin, scale, offset and maximum scale to a new CyopPointRenderer. It then gives the
' renderer this whole series and a bar width. That width is narrowed from the caller's width to
' 60% of the screen gap between sorted cycle times, so that neighbouring bars do not touch.
Imports Framework.GenericClasses.Geometry
Imports Graphing
Imports Legends
Imports App.Utilities

Namespace CyopRecommendations
''' <summary>
''' The cycle time optimisation's bars: one SaturationPoint per cycle time, drawn by
''' CyopPointRenderer in the under- and oversaturated colours, with the lowest performance index and
''' the lowest one with no stream oversaturated picked out.
''' </summary>
Friend Class CyopGraphSeries
    Inherits GraphSeries

    ''' <summary>
    ''' Write names these four colours in the legend, so changing a colour here also changes the
    ''' key.
    ''' </summary>
    Public Property UnderSaturatedColour As Color = Color.SteelBlue
    Public Property OverSaturatedColour As Color = Color.IndianRed
    Public Property MinPracticalPIColour As Color = Color.Green
    Public Property LowestNetworkPIColour As Color = Color.Orange
    ''' <summary>
    ''' Nothing in this class sets or reads these points; the renderer is handed the whole series
    ''' through Me.
    ''' </summary>
    Public Property MinPracticalGraphPoint As SaturationPoint
    Public Property LowestNetworkPIGraphPoint As SaturationPoint

    Public Sub New(ByVal seriesNameIn As String)
        MyBase.New(Choice.Bar, seriesNameIn)
    End Sub

    ''' <summary>
    ''' Each label is translated before it is added, and requireUniqueNames is passed to every entry
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub Write(ByVal legendIn As Legend, Optional ByVal requireUniqueNames As Boolean = True)
        legendIn.Add(Localisation.Translator.Translate("Undersaturated streams"), New Colour(UnderSaturatedColour), requireUniqueNames)
        legendIn.Add(Localisation.Translator.Translate("Oversaturated streams"), New Colour(OverSaturatedColour), requireUniqueNames)
        legendIn.Add(Localisation.Translator.Translate("Lowest PI, no stream oversaturated"), New Colour(MinPracticalPIColour), requireUniqueNames)
        legendIn.Add(Localisation.Translator.Translate("Lowest PI"), New Colour(LowestNetworkPIColour), requireUniqueNames)
    End Sub

    Public Overrides Sub Draw(ByVal graphicsIn As Graphics, ByVal originIn As Vector3D, ByVal scaleIn As Vector3D, ByVal offsetIn As Vector3D, ByVal locationIn As Vector3D, ByVal barWidthIn As Double, Optional ByVal maxScaleIn As Vector3D = Nothing)
        ' A new renderer is made on each call, so no drawing state carries over between draws.
        Dim renderer As New CyopPointRenderer
        renderer.Origin = originIn
        renderer.Scale = scaleIn
        renderer.Offset = offsetIn
        renderer.MaxScale = maxScaleIn
        ' Bars take most of the gap between neighbouring cycle times.
        Dim xs As List(Of Double) = Items.Select(Function(point) point.X1).OrderBy(Function(x) x).ToList()
        Dim barWidth As Double = barWidthIn
        ' With cycle times 60, 70 and 90 and scaleIn.x of 2, the gaps are 12 and 24, so the bars
        ' are 12 wide. A repeated cycle time gives a zero gap and is skipped. With fewer than two
        ' points, barWidthIn is kept.
        For index As Integer = 1 To xs.Count - 1
            Dim gap As Double = (xs(index) - xs(index - 1)) * scaleIn.x * 0.6
            If gap > 0 AndAlso (barWidth = barWidthIn OrElse gap < barWidth) Then barWidth = gap
        Next
        renderer.Draw(graphicsIn, Me, locationIn, barWidth)
    End Sub

End Class
End Namespace
