' Draws a graph of Y values against a numeric X axis. RenderGraph paints it onto a new bitmap the
' size of picGraph and shows the result there. DrawGraph keeps the titles and series in shared
' fields, so RenderToGraphics can later redraw the same graph onto any Graphics and area. Within
' DrawGraph, the key is laid out before the plot area is filled, and both axis ranges are set
' before the axes and bars are drawn.
Namespace Graphing
''' <summary>
''' A graph of Y values against a numeric X axis, one series per Y parameter, drawn as lines or bars
''' with a key.
''' </summary>
Friend Class ctrGraphXY
    Inherits ctrGraphBase

    Public Sub RenderGraph(ByVal graphTitle As String, ByVal xAxisTitle As String, ByVal yAxisTitle As String, ByVal seriesList As XYGraphSeriesList)
        ' A zero-sized Bitmap cannot be created, so the graph is only drawn when the picture box
        ' has both width and height.
        If picGraph.Width = 0 Or picGraph.Height = 0 Then Exit Sub
        _drawnImage = New Bitmap(picGraph.Width, picGraph.Height)
        Using gfx As Graphics = Graphics.FromImage(_drawnImage)
            ' DrawGraph paints into _clientRect, so it must be set before the call.
            _clientRect = picGraph.ClientRectangle
            DrawGraph(graphTitle, xAxisTitle, yAxisTitle, seriesList, gfx)
        End Using
        BuildDisplayImage(_drawnImage)
        picGraph.Image = _displayedImage
    End Sub

    Public Sub DrawGraph(ByVal graphTitle As String, ByVal xAxisTitle As String, ByVal yAxisTitle As String, ByVal seriesList As GraphListBase, ByVal gfx As Graphics)
        If seriesList Is Nothing Then Exit Sub
        _title = graphTitle
        _xLabel = xAxisTitle
        _yLabel = yAxisTitle
        _graphListCollection = seriesList
        gfx.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        gfx.Clear(_backColour.GetColor)
        ApplyLegendLayout(gfx, ShowKey)
        If ShowKey Then DrawKey(gfx)
        ' This check comes after the key is drawn, so the key still shows when no plot area is
        ' left.
        If _clientRect.Height = 0 Or _clientRect.Width = 0 Then Exit Sub
        gfx.FillRectangle(New SolidBrush(_plotAreaColour.GetColor), _clientRect)
        ' With no series holding a counted point, Min and Max are Nothing and the axes run from 0.
        Dim minimum As Framework.GenericClasses.Geometry.Vector3D = If(seriesList.Min, New Framework.GenericClasses.Geometry.Vector3D(0, 0))
        Dim maximum As Framework.GenericClasses.Geometry.Vector3D = If(seriesList.Max, New Framework.GenericClasses.Geometry.Vector3D(10, 10))
        SetAxisRange(AxisKind.Horizontal, CreateAxisScale(AxisKind.Horizontal, minimum.x, maximum.x))
        ' The Y axis always includes zero. For example, Y values from 5 to 40 give an axis from 0
        ' to 40, while a minimum of -3 starts the axis at -3.
        SetAxisRange(AxisKind.Vertical, CreateAxisScale(AxisKind.Vertical, Math.Min(0, minimum.y), maximum.y))
        DrawXAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval)
        DrawYAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval, True, True, True, True)
        DrawTitle(gfx)
        DrawXAxisLabel(gfx)
        DrawYAxisLabel(gfx)
        DrawFootnote(gfx)
        DrawBars(gfx, MinAxisScale, MaxAxisScale, _axisInterval)
    End Sub

    Protected Overrides Sub RenderToGraphics(ByVal gfx As Graphics, Optional ByVal area As Nullable(Of Rectangle) = Nothing)
        _clientRect = If(area.HasValue, area.Value, picGraph.ClientRectangle)
        ' The graph is redrawn from the values the last DrawGraph stored. If nothing has been
        ' drawn yet, the series list is Nothing and DrawGraph exits at once.
        DrawGraph(Title, XLabel, YLabel, _graphListCollection, gfx)
    End Sub

End Class
End Namespace
