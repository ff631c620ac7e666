' A Windows Forms bar graph control built on ctrGraphBase that draws a GraphSeriesList as groups
' of bars, one horizontal slot per group, onto a bitmap shown in picGraph. RenderGraph resets
' _clientRect to the picture box's client area, and DrawGraph then shrinks it for margins and the
' legend. DrawGraph next fixes the axis ranges, draws the axes and titles, and calls DrawBars,
' which sets the _scale and _origin mapping that the mouse-move cursor later reuses. On each mouse
' move the whole graph is redrawn into _drawnImage through RenderToGraphics before a cursor line
' is added, so any earlier cursor is wiped.
Imports Framework.GenericClasses.Geometry
Namespace Graphing
Friend Class ctrGraphBar
    Inherits ctrGraphBase

    ''' <summary>
    ''' The share of each bar slot, from 0 to 100, that DrawBars uses both as the bar width passed
    ''' to Draw and as the pitch between series in a group; 50 means half of the slot.
    ''' </summary>
    Protected BlockWidthValue As Integer = 50

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Reads and writes _clientRect directly, so a value set here holds only until RenderGraph or
    ''' RenderToGraphics resets it, and DrawGraph shrinks it further for margins.
    ''' </summary>
    Public Overrides Property GraphRectangle As Rectangle
        Get
            Return _clientRect
        End Get
        Set(ByVal value As Rectangle)
            _clientRect = value
        End Set
    End Property

    Public Property BlockWidthPercentage As Integer
        Get
            Return BlockWidthValue
        End Get
        Set(ByVal value As Integer)
            ' Both 0 and 100 are accepted; 0 gives a zero pitch and a zero bar width in DrawBars.
            If value < 0 OrElse value > 100 Then Throw New Exception("The percentage value must lie between 0 and 100")
            BlockWidthValue = value
        End Set
    End Property

    Public Sub RedrawGraph()
        ' DirectCast throws InvalidCastException if the stored collection is some other kind of
        ' list; if it is Nothing, DrawGraph returns at once.
        RenderGraph(Title, XLabel, YLabel, DirectCast(GraphListCollection, GraphSeriesList))
    End Sub

    Public Sub RedrawWithItem(ByVal graphTitle As String, ByVal xAxisTitle As String, ByVal yAxisTitle As String, ByVal series As GroupedSeries)
        ' The single-series list replaces the stored series, because DrawGraph saves it into
        ' _graphListCollection for later redraws and mouse moves.
        Dim seriesList As New GraphSeriesList
        seriesList.Add(series)
        RenderGraph(graphTitle, xAxisTitle, yAxisTitle, seriesList)
    End Sub

    Public Overridable Sub RenderGraph(ByVal graphTitle As String, ByVal xAxisTitle As String, ByVal yAxisTitle As String, ByVal seriesList As GraphSeriesList)
        ' A Bitmap cannot be created with a zero width or height, so a collapsed picture box skips
        ' drawing and keeps the old image.
        If picGraph.Width = 0 Or picGraph.Height = 0 Then Exit Sub
        _drawnImage = New Bitmap(picGraph.Width, picGraph.Height)
        Using canvas As Graphics = Graphics.FromImage(_drawnImage)
            ' Reset before every draw, because ApplyLegendLayout shrinks _clientRect in place and
            ' the margins would otherwise build up.
            _clientRect = picGraph.ClientRectangle
            DrawGraph(graphTitle, xAxisTitle, yAxisTitle, seriesList, canvas)
        End Using
        BuildDisplayImage(_drawnImage)
        picGraph.Image = _displayedImage
    End Sub

    ''' <summary>
    ''' Unlike RenderGraph, this does not reset _clientRect, so the caller must set GraphRectangle
    ''' to the target area before each call.
    ''' </summary>
    Public Sub DrawWithItem(ByVal graphTitle As String, ByVal xAxisTitle As String, ByVal yAxisTitle As String, ByVal series As GroupedSeries, ByVal gfx As Graphics)
        Dim seriesList As New GraphSeriesList
        seriesList.Add(series)
        DrawGraph(graphTitle, xAxisTitle, yAxisTitle, seriesList, gfx)
    End Sub

    Public Overridable Sub DrawGraph(ByVal graphTitle As String, ByVal xAxisTitle As String, ByVal yAxisTitle As String, ByVal seriesList As GraphSeriesList, ByVal gfx As Graphics)
        ' Makes the rotated category label box in DrawXAxis 78 pixels deep (13 + 65).
        OffsetXAxisLabel = 65
        Me.Enabled = True
        ' With no series, the method returns before clearing the canvas or storing the titles, so
        ' the previous title and series stay in place.
        If seriesList Is Nothing OrElse seriesList.Items.Count = 0 Then
            Exit Sub
        End If
        _title = graphTitle
        _xLabel = xAxisTitle
        _yLabel = yAxisTitle
        _graphListCollection = seriesList
        gfx.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        gfx.Clear(_backColour.GetColor)
        ' This shrinks _clientRect in place, so _clientRect must be reset to the client area
        ' before each draw, as RenderGraph and RenderToGraphics do.
        ApplyLegendLayout(gfx, ShowKey)
        If ShowKey Then DrawKey(gfx)
        ' If the margins leave no plot area, only the background and the key have been drawn.
        If _clientRect.Height = 0 Or _clientRect.Width = 0 Then
            Exit Sub
        End If
        Using fillBrush As New SolidBrush(_plotAreaColour.GetColor)
            gfx.FillRectangle(fillBrush, _clientRect)
        End Using
        Dim minX As Double = 0
        Dim minY As Double = 0
        Dim maxX As Double = 0
        Dim maxY As Double = 0
        ' Without a Min or Max point, both ends of that axis stay at 0.
        If seriesList.Min IsNot Nothing Then minX = seriesList.Min.x
        If seriesList.Min IsNot Nothing Then minY = seriesList.Min.y
        If seriesList.Max IsNot Nothing Then maxX = seriesList.Max.x
        If seriesList.Max IsNot Nothing Then maxY = seriesList.Max.y
        ' For a bar graph, the horizontal range is overridden to run from 0 to the group count.
        Dim xRange As AxisRange = CreateAxisScale(ctrGraphBase.AxisKind.Horizontal, minX, maxX)
        Dim yRange As AxisRange = CreateAxisScale(ctrGraphBase.AxisKind.Vertical, minY, maxY)
        SetAxisRange(ctrGraphBase.AxisKind.Horizontal, xRange)
        SetAxisRange(ctrGraphBase.AxisKind.Vertical, yRange)
        DrawXAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval, True, True, True, True)
        DrawYAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval, True, False, True, False)
        DrawTitle(gfx)
        DrawXAxisLabel(gfx)
        DrawFootnote(gfx)
        DrawYAxisLabel(gfx)
        ' Bars are drawn after the grid, so they cover it, and the second DrawYAxis call then
        ' paints again over the bars.
        DrawBars(gfx, MinAxisScale, MaxAxisScale, _axisInterval)
        DrawYAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval, False, False, True, True)
    End Sub

    Protected Overrides Sub DrawXAxis(ByVal gfx As Graphics, ByVal minScale As Vector3D, ByVal maxScale As Vector3D, ByVal origin As Vector3D, Optional ByVal showGridLines As Boolean = True, Optional ByVal showTicks As Boolean = True, Optional ByVal showAxis As Boolean = True, Optional ByVal showLabels As Boolean = True)
        Dim labelFormat As New StringFormat
        Dim centre As New Point
        labelFormat.Alignment = StringAlignment.Center
        labelFormat.LineAlignment = StringAlignment.Center
        labelFormat.FormatFlags = StringFormatFlags.NoClip
        centre.X = CInt(GraphRectangle.Left + GraphRectangle.Width / 2)
        centre.Y = GraphRectangle.Top + GraphRectangle.Height
        ' One slot per group: a 400-pixel plot with 4 groups gives slots 100 pixels wide, and slot
        ' i starts at Left + i * 100, with the offset rounded by CInt.
        Dim nodes As List(Of GraphGroup) = DirectCast(_graphListCollection, GraphSeriesList).GetGroups
        Dim barwidth As Double = GraphRectangle.Width / nodes.Count
        Dim pitch As Double = barwidth
        Dim index As Integer = 0
        For Each node As GraphGroup In nodes
            Dim basePoint As New PointF(GraphRectangle.Left, GraphRectangle.Top + GraphRectangle.Height)
            basePoint.X += CInt(index * pitch)
            Dim tickLength As Integer = 7
            If showLabels Then
                Dim labelWidth As Double
                Using measureFont As New Font(_fontFamily, 8.5)
                    labelWidth = gfx.MeasureString(node.Name, measureFont).Width
                End Using
                Dim labelOrigin As New Vector3D(basePoint.X, basePoint.Y)
                ' After the -90 degree rotation, negative local X runs down the screen and local Y
                ' runs right, so labelRect spans the slot's width, hangs 78 pixels below the axis,
                ' and the text reads from bottom to top.
                gfx.TranslateTransform(CInt(labelOrigin.x), CInt(labelOrigin.y))
                gfx.RotateTransform(-90)
                Dim labelRect As New RectangleF
                labelRect.Width = CSng(13 + OffsetXAxisLabel)
                labelRect.X = -labelRect.Width
                labelRect.Y = 0
                labelRect.Height = CSng(barwidth)

                Using labelFont As New Font(_fontFamily, 8)
                    gfx.DrawString(node.Name, labelFont, Brushes.Black, labelRect, labelFormat)
                End Using
                gfx.DrawRectangle(Pens.Silver, labelRect.X, labelRect.Y, labelRect.Width, labelRect.Height)
                ' Returns drawing to screen coordinates for the grid lines, ticks and later steps.
                gfx.ResetTransform()
            End If
            ' The first slot gets no silver grid line, because the solid black left axis is drawn
            ' there instead.
            If showGridLines AndAlso index <> 0 Then
                gfx.DrawLine(Pens.Silver, basePoint, basePoint + New Size(0, 0 - GraphRectangle.Height))
            End If
            If showTicks Then
                ' Ticks rise 7 pixels from the axis into the plot.
                gfx.DrawLine(Pens.Black, basePoint, basePoint + New Size(0, 0 - tickLength))
            End If
            If index = 0 Then
                gfx.DrawLine(Pens.Black, basePoint, basePoint + New Size(0, 0 - GraphRectangle.Height))
            End If
            index += 1
        Next

        ' The loop draws only the left edge of each slot, so the right border of the last slot is
        ' drawn here.
        Dim rightEdge As New Vector3D(GraphRectangle.Left + GraphRectangle.Width, GraphRectangle.Top)
        gfx.DrawLine(Pens.Silver, rightEdge.getPoint, (rightEdge + New Vector3D(0, GraphRectangle.Height)).getPoint)
    End Sub

    Protected Overrides Sub DrawBars(ByVal gfx As Graphics, ByVal minScale As Vector3D, ByVal maxScale As Vector3D, ByVal origin As Vector3D)
        ' Limits all bar drawing to the plot area until ResetClip at the end.
        gfx.ExcludeClip(gfx.Clip)
        gfx.SetClip(_clientRect)

        ' The widest series sets the horizontal divisor; a zero item count or a flat y-range is
        ' replaced with 10 to avoid dividing by zero.
        Dim maxData As Integer = 0
        For Each dataseriesList As GraphSeries In GraphListCollection.Items
            maxData = Math.Max(dataseriesList.Items.Count, maxData)
        Next

        Dim maxX As Double = maxData
        If maxX = 0 Then maxX = 10
        Dim diffY As Double = maxScale.y - minScale.y
        If diffY = 0 Then diffY = 10

        ' For example, 400 pixels wide with 4 items gives 100 pixels per item, and 300 pixels tall
        ' over a y-range of 0 to 150 gives 2 pixels per unit.
        _scale = New Vector3D(GraphRectangle.Width / maxX, GraphRectangle.Height / diffY)
        _screenOffset = New Vector3D(0, 0)
        ' _origin is the screen position of graph point (0, 0). With an upward y axis, bottom 350,
        ' minimum y -50 and 1.5 pixels per unit, it lies at 275, so -50 maps to the bottom edge.
        If _yAxisUpward Then
            _origin = New Vector3D(GraphRectangle.Left - minScale.x * _scale.x, GraphRectangle.Top + GraphRectangle.Height + minScale.y * _scale.y)
        Else
            _origin = New Vector3D(GraphRectangle.Left - minScale.x * _scale.x, GraphRectangle.Top + minScale.y * _scale.y)
        End If

        Dim i As Integer = 0

        For Each dataseriesList As GraphSeries In GraphListCollection.Items
            Dim groupCount As Integer = Math.Max(1, DirectCast(GraphListCollection, GraphSeriesList).GetGroups.Count)
            Dim groupwidth As Double = GraphRectangle.Width / groupCount
            ' Slots are counted across all series: 400 pixels, 4 items and 2 series give 8 slots
            ' of 50, so at 50 percent each bar is 25 wide with a pitch of 25.
            Dim noOfBars As Integer = Math.Max(1, (maxData * GraphListCollection.Items.Count))
            Dim barwidth As Double = GraphRectangle.Width / noOfBars
            Dim pitch As Double

            If dataseriesList.GraphType = Choice.Bar Then
                pitch = (barwidth * (BlockWidthValue / 100))
            ElseIf dataseriesList.GraphType = Choice.Line Then
                pitch = 0
            Else
                ' Any other graph type throws, and series after it are not drawn.
                Throw New Exception("This graph type is not supported")
            End If
            ' Bars in a group sit side by side, pitch apart, starting half a group back. With
            ' groupwidth 100, pitch 10 and 3 series, the offsets are -65, -55 and -45. For Choice.Line
            ' the pitch is 0, so every series starts at the same x.
            Dim seriesOffset As New Vector3D(_screenOffset.x - groupwidth / 2 - pitch * GraphListCollection.Items.Count * 0.5 + pitch * i, _screenOffset.y)
            ' The same origin and scale go to every series; only the x offset and the bar width
            ' differ.
            dataseriesList.Draw(gfx, _origin, _scale, seriesOffset, minScale, barwidth * (BlockWidthValue / 100), maxScale)

            i += 1
        Next
        gfx.ResetClip()
    End Sub

    Protected Overrides Sub OnGraphMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

        'if the right mouse button is clicked - show the context menu strip 
        If e.Button = Windows.Forms.MouseButtons.Right Then
            _contextMenu.Show(Me.picGraph, New Point(e.X, e.Y))
            Exit Sub
        End If

        Dim screenPoint As New Vector3D(e.X, e.Y)
        Dim graphPoint As Vector3D = Me.ScreenToGraph(screenPoint)

        ' The scale is still zero until DrawBars has run once, so nothing can be mapped yet.
        If _scale.x = 0 Or _scale.y = 0 Then Exit Sub
        Dim canvas As Graphics = Graphics.FromImage(_drawnImage)

        Dim top As Double, bottom As Double

        ' The cursor spans from the screen position of the minimum y to that of the maximum y.
        ' With origin 275, scale 1.5 and a range of -50 to 150, that is from 350 to 50.
        If _yAxisUpward Then
            top = _origin.y - (MinAxisScale.y * _scale.y)
            bottom = (_origin.y - (MaxAxisScale.y * _scale.y))
        Else
            top = _origin.y - (MinAxisScale.y * _scale.y)
            bottom = (_origin.y + (MaxAxisScale.y * _scale.y))
        End If

        Dim pointType As Choice
        _nearestPoint = Me.FindNearestPoint(screenPoint, pointType)

        ' Redrawing the full graph onto _drawnImage erases the previous cursor before the new one
        ' is drawn.
        RenderToGraphics(canvas, Nothing)
        BuildDisplayImage(_drawnImage)

        ' The cursor is drawn on _drawnImage after BuildDisplayImage, so it appears in
        ' _displayedImage only while both refer to the same bitmap, as after CommitImage.
        If Not _nearestPoint Is Nothing Then

            If pointType = Choice.Line Then
                ' A Line point gets a 6-pixel dot centred on its graph position, mapped with the
                ' same origin and scale as DrawBars.
                canvas.FillEllipse(Brushes.Blue, CSng(_origin.x + _screenOffset.x + _nearestPoint.X1 * _scale.x - 3), CSng(_origin.y - _screenOffset.y - _nearestPoint.Y1 * _scale.y - 3), 6.0!, 6.0!)
            End If
            canvas.DrawLine(Pens.DarkBlue, CSng(_nearestPoint.X1Screen), CSng(top), CSng(_nearestPoint.X1Screen), CSng(bottom))
        ElseIf graphPoint.x > CInt(MinAxisScale.x) And graphPoint.x < CInt(MaxAxisScale.x) Then
            canvas.DrawLine(Pens.DarkBlue, CSng(e.X), CSng(top), CSng(e.X), CSng(bottom))
        End If
        canvas.Dispose()
        picGraph.Image = _displayedImage
    End Sub

    Protected Overrides Sub ApplyLegendLayout(ByVal gfx As Graphics, ByVal showLegend As Boolean)
        ' A negative Inflate trims each side. With a left key 100 pixels wide, each side loses 106
        ' and the shift of 50 gives margins of 156 left and 56 right. Vertically, 78 is trimmed
        ' and the area moves up 30, giving 48 on top and 108 below.
        If showLegend Then
            Select Case _keyPosition
                Case ctrGraphBase.LegendPosition.Left
                    _clientRect.Inflate(CInt(-56 - GraphListCollection.Key.MeasureWidth(gfx, _fontFamily) * 0.5), -78)
                    _clientRect.Offset(CInt(GraphListCollection.Key.MeasureWidth(gfx, _fontFamily) * 0.5), -30)
                Case ctrGraphBase.LegendPosition.Right
                    _clientRect.Inflate(CInt(-56 - GraphListCollection.Key.MeasureWidth(gfx, _fontFamily) * 0.5), -78)
                    _clientRect.Offset(CInt(-GraphListCollection.Key.MeasureWidth(gfx, _fontFamily) * 0.5), -30)
                Case ctrGraphBase.LegendPosition.Top
                    ' The extra trim is half the key height less one line. With a key 60 pixels
                    ' tall and 3 items, it is 10, giving margins of 68 above and 108 below for
                    ' Top, or 48 and 128 for Bottom.
                    Dim keyHeight As Double = CInt(GraphListCollection.Key.MeasureHeight(gfx, _fontFamily))
                    Dim lineHeight As Double = CInt(GraphListCollection.Key.MeasureHeight(gfx, _fontFamily)) / GraphListCollection.Key.Items.Count
                    Dim shift As Double = Math.Max(keyHeight * 0.5 - lineHeight, 0)
                    _clientRect.Inflate(-55, CInt(-78.1 - shift))
                    _clientRect.Offset(0, CInt(shift - 30))
                Case ctrGraphBase.LegendPosition.Bottom
                    Dim keyHeight As Double = CInt(GraphListCollection.Key.MeasureHeight(gfx, _fontFamily))
                    Dim lineHeight As Double = CInt(GraphListCollection.Key.MeasureHeight(gfx, _fontFamily)) / GraphListCollection.Key.Items.Count
                    Dim shift As Double = Math.Max(keyHeight * 0.5 - lineHeight, 0)
                    _clientRect.Inflate(-55, CInt(-78.1 - shift))
                    _clientRect.Offset(0, -CInt(shift + 30))
            End Select
        Else
            ' Without a key: 55 on each side, 47 on top and 107 below.
            _clientRect.Inflate(-55, -77)
            _clientRect.Offset(0, -30)
        End If
    End Sub

    Protected Overrides Function CreateAxisScale(ByVal axis As ctrGraphBase.AxisKind, ByVal minValue As Double, ByVal maxValue As Double) As AxisRange
        Dim obj As AxisRange = MyBase.CreateAxisScale(axis, minValue, maxValue)
        Select Case axis
            Case ctrGraphBase.AxisKind.Horizontal
                obj.Min = 0
                ' One axis unit per group, so 5 groups give the range 0 to 5, matching the slots
                ' in DrawXAxis.
                obj.Max = DirectCast(GraphListCollection, GraphSeriesList).GetGroups.Count
        End Select
        Return obj
    End Function

    Protected Overrides Sub RenderToGraphics(ByVal gfx As Graphics, Optional ByVal area As Nullable(Of Rectangle) = Nothing)
        ' The area argument is not used; the whole client area is reset and redrawn with the
        ' stored titles and series.
        _clientRect = picGraph.ClientRectangle
        Me.DrawGraph(Title, XLabel, YLabel, DirectCast(GraphListCollection, GraphSeriesList), gfx)
        picGraph.Refresh()
    End Sub

    Public Overrides Sub CommitImage()
        ' This shares the reference, so later drawing on _drawnImage shows in _displayedImage as well.
        _displayedImage = _drawnImage
    End Sub

    Public Overrides Sub DrawCachedImage(ByVal gfx As Graphics, ByVal newImage As Image)
        ' The Graphics argument is not used; the image is only stored for display.
        _displayedImage = newImage
    End Sub

    ''' <summary>
    ''' These empty overrides do no drawing at these steps.
    ''' </summary>
    Protected Overrides Sub DrawOverlay(ByVal gfx As Graphics)
    End Sub

    Protected Overrides Sub DrawForeground(ByVal gfx As Graphics)
    End Sub

    Public Overrides Sub DrawBackground(ByVal gfx As Graphics)
        'do nothing
    End Sub


End Class
End Namespace
