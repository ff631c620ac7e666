Imports Framework.GenericClasses.Geometry
Imports App.Utilities

Namespace Graphing
''' <summary>
''' Base of the graph controls. A subclass draws the graph into _drawnImage (_clientRect is the plot
''' area, shrunk in place for margins and the key), then hands it to BuildDisplayImage, which builds the
''' _displayedImage through the overridable hooks. The scale set by DrawBars maps graph values to
''' pixels: screen = _origin + _screenOffset + value * _scale, with y flipped.
''' </summary>
Friend MustInherit Class ctrGraphBase
    Inherits UserControl

    ''' <summary>
    ''' The two axes of the graph: Horizontal is the x axis, Vertical the y axis.
    ''' </summary>
    Public Enum AxisKind
        Horizontal
        Vertical
    End Enum

    ''' <summary>
    ''' The side of the plot the key is drawn on.
    ''' </summary>
    Public Enum LegendPosition
        Left
        Right
        Top
        Bottom
    End Enum

    ''' <summary>
    ''' Clipboard copy formats: a metafile or a bitmap.
    ''' </summary>
    Public Enum ClipboardImageFormat
        Metafile
        Bitmap
    End Enum

    Protected WithEvents picGraph As PictureBox
    Protected _contextMenu As ContextMenuStrip
    Private _toolTip As New ToolTip()

    ''' <summary>The plot area; drawing shrinks it in place for margins and key.</summary>
    Protected _clientRect As Rectangle
    ''' <summary>A separate plot rectangle for subclasses that keep one apart from _clientRect.</summary>
    Protected _graphRectangle As Rectangle
    ''' <summary>The drawn graph.</summary>
    Protected _drawnImage As Image
    ''' <summary>The displayed image.</summary>
    Protected _displayedImage As Image
    Protected _title As String
    Protected _xLabel As String
    Protected _yLabel As String
    Protected _graphListCollection As GraphListBase
    ''' <summary>Background colour of the whole control.</summary>
    Protected _backColour As New Colour(Color.White)
    ''' <summary>Background colour of the plot area.</summary>
    Protected _plotAreaColour As New Colour(Color.FromArgb(240, 240, 240))
    Protected _fontFamily As FontFamily = SystemFonts.DefaultFont.FontFamily
    Protected _keyPosition As LegendPosition = LegendPosition.Right
    ''' <summary>Axis intervals (x and y).</summary>
    Protected _axisInterval As New Vector3D(1, 1)
    ''' <summary>Screen position of the graph origin.</summary>
    Protected _origin As New Vector3D(0, 0)
    ''' <summary>Pixels per graph unit (x and y); zero until the first draw.</summary>
    Protected _scale As New Vector3D(0, 0)
    ''' <summary>Screen offset added to every point.</summary>
    Protected _screenOffset As New Vector3D(0, 0)
    ''' <summary>Minor ticks are drawn between labelled ticks.</summary>
    Protected _showMinorTicks As Boolean = True
    ''' <summary>Values grow up the screen (the origin is the bottom of the plot area).</summary>
    Protected _yAxisUpward As Boolean = True
    ''' <summary>The point nearest the mouse.</summary>
    Protected _nearestPoint As GraphPoint
    ''' <summary>Length of one timestep, in the units of the x axis.</summary>
    Protected _timeStepLength As Double = 1

    Private _minAxisScale As New Vector3D(0, 0)
    Private _maxAxisScale As New Vector3D(10, 10)

    Public Sub New()
        MyBase.New()
        picGraph = New PictureBox()
        picGraph.Dock = DockStyle.Fill
        picGraph.BackColor = Color.White
        Controls.Add(picGraph)
        _contextMenu = New ContextMenuStrip()
        _contextMenu.Items.Add(Localisation.Translator.Translate("Copy"), Nothing, Sub(sender, e) CopyToClipboard(ClipboardImageFormat.Bitmap))
    End Sub

#Region "Properties"

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
        End Set
    End Property

    Public Property XLabel As String
        Get
            Return _xLabel
        End Get
        Set(value As String)
            _xLabel = value
        End Set
    End Property

    Public Property YLabel As String
        Get
            Return _yLabel
        End Get
        Set(value As String)
            _yLabel = value
        End Set
    End Property

    ''' <summary>A caption drawn above the title.</summary>
    Public Property GraphTitle As String
    ''' <summary>A message drawn over the plot area, e.g. why there is nothing to show.</summary>
    Public Property DisplayMessage As String
    ''' <summary>Text drawn in the bottom left corner.</summary>
    Public Property Footnote As String = ""
    Public Property Offset As Integer
    Public Property OffsetXAxisLabel As Double
    Public Property OffsetYAxisLabel As Double
    ''' <summary>When set, the horizontal axis uses this range instead of one fitted to the data.</summary>
    Public Property PreDefinedHorizontalScale As AxisRange
    Public Property PreDefinedVerticalScale As AxisRange
    Public Property ShowHorizontalAxisLabel As Boolean = True
    Public Property ShowHorizontalAxisScale As Boolean = True
    Public Property ShowHorizontalGridLines As Boolean = True
    Public Property ShowKey As Boolean = True
    Public Property ShowMousePositionVerticalLine As Boolean = True
    Public Property ShowToolTip As Boolean = True
    Public Property ShowVerticalAxisLabel As Boolean = True
    Public Property ShowVerticalAxisScale As Boolean = True
    Public Property ShowVerticalGridLines As Boolean = True
    Public Property XAxisNumberFormat As String
    Public Property YAxisNumberFormat As String

    Public Property KeyPosition As LegendPosition
        Get
            Return _keyPosition
        End Get
        Set(value As LegendPosition)
            _keyPosition = value
        End Set
    End Property

    Public Property ClientRect As Rectangle
        Get
            Return _clientRect
        End Get
        Set(value As Rectangle)
            _clientRect = value
        End Set
    End Property

    ''' <summary>
    ''' The rectangle the data is plotted in.
    ''' </summary>
    Public Overridable Property GraphRectangle As Rectangle
        Get
            Return _clientRect
        End Get
        Set(value As Rectangle)
            _clientRect = value
        End Set
    End Property

    Public ReadOnly Property GraphListCollection As GraphListBase
        Get
            Return _graphListCollection
        End Get
    End Property

    Public ReadOnly Property MinAxisScale As Vector3D
        Get
            Return _minAxisScale
        End Get
    End Property

    Public ReadOnly Property MaxAxisScale As Vector3D
        Get
            Return _maxAxisScale
        End Get
    End Property

#End Region

#Region "Hooks"

    ''' <summary>
    ''' Draws the whole graph into gfx, within area or the picture box when no area is given.
    ''' </summary>
    Protected MustOverride Sub RenderToGraphics(ByVal gfx As Graphics, Optional ByVal area As Nullable(Of Rectangle) = Nothing)

    ''' <summary>
    ''' Shrinks _clientRect to leave room for axis labels and, when shown, the key.
    ''' </summary>
    Protected Overridable Sub ApplyLegendLayout(ByVal gfx As Graphics, ByVal showLegend As Boolean)
        _clientRect.Inflate(-55, -45)
        _clientRect.Offset(0, -10)
        If showLegend AndAlso _graphListCollection IsNot Nothing AndAlso _graphListCollection.Key.Items.Count > 0 Then
            Select Case _keyPosition
                Case LegendPosition.Left
                    Dim width As Integer = CInt(_graphListCollection.Key.MeasureWidth(gfx, _fontFamily)) + 10
                    _clientRect.Width -= width
                    _clientRect.X += width
                Case LegendPosition.Right
                    _clientRect.Width -= CInt(_graphListCollection.Key.MeasureWidth(gfx, _fontFamily)) + 10
                Case LegendPosition.Top
                    Dim height As Integer = CInt(_graphListCollection.Key.MeasureHeight(gfx, _fontFamily)) + 5
                    _clientRect.Height -= height
                    _clientRect.Y += height
                Case LegendPosition.Bottom
                    _clientRect.Height -= CInt(_graphListCollection.Key.MeasureHeight(gfx, _fontFamily)) + 5
            End Select
        End If
        If _clientRect.Width < 0 Then _clientRect.Width = 0
        If _clientRect.Height < 0 Then _clientRect.Height = 0
    End Sub

    ''' <summary>
    ''' A range covering minValue to maxValue in round steps (1, 2 or 5 times a power of ten, about
    ''' ten of them). A predefined scale for the axis is used as it is.
    ''' </summary>
    Protected Overridable Function CreateAxisScale(ByVal axis As AxisKind, ByVal minValue As Double, ByVal maxValue As Double) As AxisRange
        Dim preDefined As AxisRange = If(axis = AxisKind.Horizontal, PreDefinedHorizontalScale, PreDefinedVerticalScale)
        If preDefined IsNot Nothing Then Return New AxisRange(preDefined.Min, preDefined.Max, preDefined.Interval)
        If maxValue < minValue Then
            Dim swap As Double = maxValue
            maxValue = minValue
            minValue = swap
        End If
        If maxValue = minValue Then
            maxValue = minValue + 1
            If minValue > 0 Then minValue = 0
        End If
        Dim rawStep As Double = (maxValue - minValue) / 10
        Dim magnitude As Double = Math.Pow(10, Math.Floor(Math.Log10(rawStep)))
        Dim interval As Double = magnitude
        For Each factor As Double In New Double() {1, 2, 5, 10}
            interval = factor * magnitude
            If interval >= rawStep Then Exit For
        Next
        Return New AxisRange(Math.Floor(minValue / interval) * interval, Math.Ceiling(maxValue / interval) * interval, interval)
    End Function

    ''' <summary>
    ''' Ticks, grid lines and labels along the bottom of the plot area.
    ''' </summary>
    Protected Overridable Sub DrawXAxis(ByVal gfx As Graphics, ByVal minScale As Vector3D, ByVal maxScale As Vector3D, ByVal scaleStep As Vector3D, Optional ByVal showGrid As Boolean = True, Optional ByVal showTicks As Boolean = True, Optional ByVal showLabels As Boolean = True, Optional ByVal showLine As Boolean = True)
        Dim plot As Rectangle = GraphRectangle
        If scaleStep.x <= 0 OrElse maxScale.x <= minScale.x Then Return
        Dim pixelsPerUnit As Double = GetXPixelsPerUnit(minScale.x, maxScale.x)
        Dim format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
        Dim labelFont As New Font(_fontFamily, 8)
        Dim count As Integer = CInt(Math.Round((maxScale.x - minScale.x) / scaleStep.x))
        For i As Integer = 0 To count
            Dim value As Double = minScale.x + i * scaleStep.x
            Dim x As Single = CSng(plot.Left + (value - minScale.x) * pixelsPerUnit)
            If showGrid AndAlso ShowVerticalGridLines AndAlso i <> 0 Then gfx.DrawLine(Pens.Silver, x, plot.Top, x, plot.Bottom)
            If showTicks Then gfx.DrawLine(Pens.Black, x, plot.Bottom, x, plot.Bottom - 5)
            If showLabels AndAlso ShowHorizontalAxisScale Then gfx.DrawString(value.ToString(If(String.IsNullOrEmpty(XAxisNumberFormat), "0.##", XAxisNumberFormat)), labelFont, Brushes.Black, x, plot.Bottom + 3, format)
        Next
        If showLine Then gfx.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
    End Sub

    ''' <summary>
    ''' Draws the data. Flow profiles are drawn as one column per point; points with a second end
    ''' as coloured segments one x step wide; every other series draws itself.
    ''' </summary>
    Protected Overridable Sub DrawBars(ByVal gfx As Graphics, ByVal minScale As Vector3D, ByVal maxScale As Vector3D, ByVal origin As Vector3D)
        Dim plot As Rectangle = GraphRectangle
        Dim spanX As Double = maxScale.x - minScale.x
        Dim spanY As Double = maxScale.y - minScale.y
        If spanX = 0 Then spanX = 10
        If spanY = 0 Then spanY = 10
        _scale = New Vector3D(plot.Width / spanX, plot.Height / spanY)
        If _yAxisUpward Then
            _origin = New Vector3D(plot.Left - minScale.x * _scale.x, plot.Bottom + minScale.y * _scale.y)
        Else
            _origin = New Vector3D(plot.Left - minScale.x * _scale.x, plot.Top + minScale.y * _scale.y)
        End If
        If _graphListCollection Is Nothing Then Return

        gfx.SetClip(plot)
        For Each series As GraphSeries In _graphListCollection.Items
            Dim points As List(Of GraphPoint) = series.Items.ToList()
            If points.Count = 0 Then Continue For
            Dim columnWidth As Single = CSng(Math.Max(1.0, GetStepWidth(points) * _scale.x))
            If series.GraphType = Choice.InOutProfile AndAlso points.All(Function(p) p.Point2 Is Nothing) Then
                Dim baseLine As Double = _origin.y - _screenOffset.y - Math.Max(0, minScale.y) * _scale.y
                For Each point As GraphPoint In points
                    If Not point.ValidPoint Then Continue For
                    point.ComputeScreen1(_origin, _scale, _screenOffset)
                    Dim top As Double = Math.Min(point.Y1Screen, baseLine)
                    Using brush As New SolidBrush(PointColour(series, point))
                        gfx.FillRectangle(brush, CSng(point.X1Screen - columnWidth / 2), CSng(top), columnWidth, CSng(Math.Abs(baseLine - point.Y1Screen)))
                    End Using
                Next
            ElseIf points.All(Function(p) p.Point2 IsNot Nothing) Then
                For Each point As GraphPoint In points
                    If Not point.ValidPoint Then Continue For
                    point.ComputeScreen1(_origin, _scale, _screenOffset)
                    point.ComputeScreen2(_origin, _scale, _screenOffset)
                    Dim top As Double = Math.Min(point.Y1Screen, point.Y2Screen)
                    Using brush As New SolidBrush(PointColour(series, point))
                        gfx.FillRectangle(brush, CSng(Math.Min(point.X1Screen, point.X2Screen) - columnWidth / 2), CSng(top), CSng(Math.Abs(point.X2Screen - point.X1Screen) + columnWidth), CSng(Math.Max(1, Math.Abs(point.Y2Screen - point.Y1Screen))))
                    End Using
                Next
            Else
                series.Draw(gfx, _origin, _scale, _screenOffset, minScale, 1, maxScale)
            End If
        Next
        gfx.ResetClip()
    End Sub

    ''' <summary>
    ''' Builds the displayed image from the drawn one: _displayedImage gets a copy of _drawnImage, then the
    ''' background, overlay and foreground hooks draw on it.
    ''' </summary>
    Public Overridable Sub BuildDisplayImage(ByVal drawnImage As Image)
        CommitImage()
        If _displayedImage Is Nothing Then Return
        Using gfx As Graphics = Graphics.FromImage(_displayedImage)
            If _displayedImage IsNot drawnImage Then DrawCachedImage(gfx, drawnImage)
            DrawBackground(gfx)
            DrawOverlay(gfx)
            DrawForeground(gfx)
        End Using
    End Sub

    ''' <summary>
    ''' Makes _displayedImage a new image the size of _drawnImage, ready for BuildDisplayImage to draw on.
    ''' </summary>
    Public Overridable Sub CommitImage()
        If _drawnImage Is Nothing Then Return
        _displayedImage = New Bitmap(_drawnImage.Width, _drawnImage.Height)
    End Sub

    Public Overridable Sub DrawCachedImage(ByVal gfx As Graphics, ByVal cachedImage As Image)
        gfx.DrawImage(cachedImage, 0, 0)
    End Sub

    Public Overridable Sub DrawBackground(ByVal gfx As Graphics)
    End Sub

    Protected Overridable Sub DrawOverlay(ByVal gfx As Graphics)
    End Sub

    Protected Overridable Sub DrawForeground(ByVal gfx As Graphics)
    End Sub

    ''' <summary>
    ''' Right button: the context menu. Otherwise a vertical line follows the mouse over the plot
    ''' and the nearest point's values show as a tooltip.
    ''' </summary>
    Protected Overridable Sub OnGraphMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            _contextMenu.Show(picGraph, e.Location)
            Return
        End If
        If _displayedImage Is Nothing OrElse _scale.x = 0 OrElse _scale.y = 0 Then Return
        Dim pointType As Choice
        _nearestPoint = FindNearestPoint(New Vector3D(e.X, e.Y), pointType)
        If ShowMousePositionVerticalLine Then
            Dim frame As New Bitmap(_displayedImage.Width, _displayedImage.Height)
            Using gfx As Graphics = Graphics.FromImage(frame)
                DrawCachedImage(gfx, _displayedImage)
                If GraphRectangle.Contains(e.Location) Then gfx.DrawLine(Pens.DarkBlue, e.X, GraphRectangle.Top, e.X, GraphRectangle.Bottom)
            End Using
            picGraph.Image = frame
        End If
        If ShowToolTip Then
            If _nearestPoint IsNot Nothing Then
                _toolTip.Show(String.Format("{0}, {1}", _nearestPoint.DisplayX, _nearestPoint.DisplayY), picGraph, e.X + 12, e.Y + 12)
            Else
                _toolTip.Hide(picGraph)
            End If
        End If
    End Sub

#End Region

#Region "Drawing helpers"

    ''' <summary>
    ''' Sets the axis range that later drawing uses.
    ''' </summary>
    Protected Sub SetAxisRange(ByVal axis As AxisKind, ByVal range As AxisRange)
        If axis = AxisKind.Horizontal Then
            _minAxisScale.x = range.Min
            _maxAxisScale.x = range.Max
            _axisInterval.x = range.Interval
        Else
            _minAxisScale.y = range.Min
            _maxAxisScale.y = range.Max
            _axisInterval.y = range.Interval
        End If
    End Sub

    ''' <summary>
    ''' Ticks, grid lines and labels up the left side of the plot area.
    ''' </summary>
    Protected Sub DrawYAxis(ByVal gfx As Graphics, ByVal minScale As Vector3D, ByVal maxScale As Vector3D, ByVal scaleStep As Vector3D, ByVal showGrid As Boolean, ByVal showTicks As Boolean, ByVal showLabels As Boolean, ByVal showLine As Boolean)
        Dim plot As Rectangle = GraphRectangle
        If showLine Then gfx.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
        If scaleStep.y <= 0 OrElse maxScale.y <= minScale.y OrElse plot.Height = 0 Then Return
        Dim pixelsPerUnit As Double = plot.Height / (maxScale.y - minScale.y)
        Dim format As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
        Dim labelFont As New Font(_fontFamily, 8)
        Dim count As Integer = CInt(Math.Round((maxScale.y - minScale.y) / scaleStep.y))
        For i As Integer = 0 To count
            Dim value As Double = minScale.y + i * scaleStep.y
            Dim y As Single = CSng(If(_yAxisUpward, plot.Bottom - (value - minScale.y) * pixelsPerUnit, plot.Top + (value - minScale.y) * pixelsPerUnit))
            If showGrid AndAlso ShowHorizontalGridLines AndAlso i <> 0 Then gfx.DrawLine(Pens.Silver, plot.Left, y, plot.Right, y)
            If showTicks Then gfx.DrawLine(Pens.Black, plot.Left, y, plot.Left + 5, y)
            If showLabels AndAlso ShowVerticalAxisScale Then gfx.DrawString(value.ToString(If(String.IsNullOrEmpty(YAxisNumberFormat), "0.##", YAxisNumberFormat)), labelFont, Brushes.Black, plot.Left - 3, y, format)
        Next
    End Sub

    ''' <summary>
    ''' The graph title, with GraphTitle above it when set, centred over the plot area.
    ''' </summary>
    Protected Sub DrawTitle(ByVal gfx As Graphics)
        Dim format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Far}
        Dim centre As Single = CSng(GraphRectangle.Left + GraphRectangle.Width / 2)
        Dim text As String = Title
        If Not String.IsNullOrEmpty(GraphTitle) Then text = If(String.IsNullOrEmpty(text), GraphTitle, GraphTitle & vbNewLine & text)
        If Not String.IsNullOrEmpty(text) Then gfx.DrawString(text, New Font(_fontFamily, 10, FontStyle.Bold), Brushes.Black, centre, GraphRectangle.Top - 5, format)
        If Not String.IsNullOrEmpty(DisplayMessage) Then
            Dim middle As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            gfx.DrawString(DisplayMessage, New Font(_fontFamily, 9), Brushes.DarkRed, GraphRectangle, middle)
        End If
    End Sub

    ''' <summary>
    ''' The x axis label, below the axis labels.
    ''' </summary>
    Protected Sub DrawXAxisLabel(ByVal gfx As Graphics)
        If Not ShowHorizontalAxisLabel OrElse String.IsNullOrEmpty(XLabel) Then Return
        Dim format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Near}
        gfx.DrawString(XLabel, New Font(_fontFamily, 9, FontStyle.Bold), Brushes.Black, CSng(GraphRectangle.Left + GraphRectangle.Width / 2), CSng(GraphRectangle.Bottom + 18 + OffsetXAxisLabel), format)
    End Sub

    ''' <summary>
    ''' The footnote, in the bottom left corner of the control.
    ''' </summary>
    Protected Sub DrawFootnote(ByVal gfx As Graphics)
        If String.IsNullOrEmpty(Footnote) Then Return
        gfx.DrawString(Footnote, New Font(_fontFamily, 7), Brushes.Gray, 2, CSng(picGraph.Height - 14))
    End Sub

    ''' <summary>
    ''' The y axis label, turned to read upwards, left of the axis labels.
    ''' </summary>
    Protected Sub DrawYAxisLabel(ByVal gfx As Graphics)
        If Not ShowVerticalAxisLabel OrElse String.IsNullOrEmpty(YLabel) Then Return
        Dim state = gfx.Save()
        gfx.TranslateTransform(CSng(GraphRectangle.Left - 45 - OffsetYAxisLabel), CSng(GraphRectangle.Top + GraphRectangle.Height / 2))
        gfx.RotateTransform(-90)
        Dim format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        gfx.DrawString(YLabel, New Font(_fontFamily, 9, FontStyle.Bold), Brushes.Black, 0, 0, format)
        gfx.Restore(state)
    End Sub

    ''' <summary>
    ''' The key, on the side KeyPosition names.
    ''' </summary>
    Protected Sub DrawKey(ByVal gfx As Graphics)
        If _graphListCollection Is Nothing Then Return
        Dim key = _graphListCollection.Key
        If key.Items.Count = 0 Then Return
        Dim width As Double = key.MeasureWidth(gfx, _fontFamily)
        Dim height As Double = key.MeasureHeight(gfx, _fontFamily)
        Select Case _keyPosition
            Case LegendPosition.Left
                key.Draw(2, _clientRect.Top + (_clientRect.Height - height) / 2, gfx, _fontFamily)
            Case LegendPosition.Right
                key.Draw(_clientRect.Right + 10, _clientRect.Top + (_clientRect.Height - height) / 2, gfx, _fontFamily)
            Case LegendPosition.Top
                key.Draw(_clientRect.Left + (_clientRect.Width - width) / 2, _clientRect.Top - height - 2, gfx, _fontFamily)
            Case LegendPosition.Bottom
                key.Draw(_clientRect.Left + (_clientRect.Width - width) / 2, picGraph.Height - height - 2, gfx, _fontFamily)
        End Select
    End Sub

    ''' <summary>
    ''' Pixels per unit along the x axis of the plot area.
    ''' </summary>
    Protected Function GetXPixelsPerUnit(ByVal minValue As Double, ByVal maxValue As Double) As Double
        If maxValue = minValue Then Return 0
        Return GraphRectangle.Width / (maxValue - minValue)
    End Function

    ''' <summary>
    ''' The graph value under a screen position.
    ''' </summary>
    Protected Function ScreenToGraph(ByVal screenPoint As Vector3D) As Vector3D
        If _scale.x = 0 OrElse _scale.y = 0 Then Return New Vector3D(0, 0)
        Return New Vector3D((screenPoint.x - _origin.x - _screenOffset.x) / _scale.x, (_origin.y - _screenOffset.y - screenPoint.y) / _scale.y)
    End Function

    ''' <summary>
    ''' The drawn point nearest the screen position along x, within 5 pixels, and the type of its
    ''' series; Nothing when none is that close.
    ''' </summary>
    Protected Function FindNearestPoint(ByVal screenPoint As Vector3D, ByRef pointType As Choice) As GraphPoint
        Dim nearest As GraphPoint = Nothing
        Dim nearestDistance As Double = 5
        If _graphListCollection Is Nothing Then Return Nothing
        For Each series As GraphSeries In _graphListCollection.Items
            For Each point As GraphPoint In series.Items
                If point.Screen1 Is Nothing Then Continue For
                Dim distance As Double = Math.Abs(point.X1Screen - screenPoint.x)
                If distance <= nearestDistance Then
                    nearestDistance = distance
                    nearest = point
                    pointType = series.GraphType
                End If
            Next
        Next
        Return nearest
    End Function

    ''' <summary>
    ''' Draws the graph into gfx within area, as for printing.
    ''' </summary>
    Public Sub RenderToArea(ByVal gfx As Graphics, ByVal area As Rectangle)
        RenderToGraphics(gfx, area)
    End Sub

    ''' <summary>
    ''' Copies the graph to the clipboard as a picture the size of the control.
    ''' </summary>
    Public Overridable Sub CopyToClipboard(ByVal format As ClipboardImageFormat)
        If picGraph.Width = 0 OrElse picGraph.Height = 0 Then Return
        Dim copy As New Bitmap(picGraph.Width, picGraph.Height)
        Using gfx As Graphics = Graphics.FromImage(copy)
            gfx.Clear(Color.White)
            RenderToGraphics(gfx, New Rectangle(0, 0, copy.Width, copy.Height))
        End Using
        Clipboard.SetImage(copy)
    End Sub

    ''' <summary>
    ''' Saves the graph drawn at size to fileName in the given format.
    ''' </summary>
    Public Sub SaveImage(ByVal format As Imaging.ImageFormat, ByVal fileName As String, ByVal size As Size)
        Dim oldSize As Size = Me.Size
        Me.Size = size
        Dim picture As New Bitmap(Math.Max(1, picGraph.Width), Math.Max(1, picGraph.Height))
        Using gfx As Graphics = Graphics.FromImage(picture)
            gfx.Clear(Color.White)
            RenderToGraphics(gfx, New Rectangle(0, 0, picture.Width, picture.Height))
        End Using
        picture.Save(fileName, If(format Is Imaging.ImageFormat.Emf, Imaging.ImageFormat.Png, format))
        Me.Size = oldSize
    End Sub

    ''' <summary>
    ''' The smallest gap between the x values of the points, or 1 when there is none.
    ''' </summary>
    Private Shared Function GetStepWidth(ByVal points As List(Of GraphPoint)) As Double
        Dim values As List(Of Double) = points.Select(Function(p) p.X1).Distinct().OrderBy(Function(x) x).ToList()
        Dim smallest As Double = Double.MaxValue
        For i As Integer = 1 To values.Count - 1
            smallest = Math.Min(smallest, values(i) - values(i - 1))
        Next
        If smallest = Double.MaxValue OrElse smallest <= 0 Then Return 1
        Return smallest
    End Function

    Private Shared Function PointColour(ByVal series As GraphSeries, ByVal point As GraphPoint) As Color
        If point.Colour IsNot Nothing Then Return point.Colour.GetColor
        If TypeOf series Is ScatterSeries Then Return DirectCast(series, ScatterSeries).PointColour
        Return Color.SteelBlue
    End Function

#End Region

    Private Sub picGraph_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles picGraph.MouseMove
        OnGraphMouseMove(sender, e)
    End Sub

    Private Sub picGraph_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles picGraph.MouseLeave
        _toolTip.Hide(picGraph)
        If _displayedImage IsNot Nothing Then picGraph.Image = _displayedImage
    End Sub

    ''' <summary>
    ''' Redraws the graph at the new size once there is something to draw.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If _graphListCollection Is Nothing OrElse picGraph Is Nothing OrElse picGraph.Width <= 0 OrElse picGraph.Height <= 0 Then Return
        _drawnImage = New Bitmap(picGraph.Width, picGraph.Height)
        Using gfx As Graphics = Graphics.FromImage(_drawnImage)
            RenderToGraphics(gfx)
        End Using
        BuildDisplayImage(_drawnImage)
        picGraph.Image = _displayedImage
    End Sub

End Class
End Namespace
