' A graph control for flow results in a signalised network. SetSource supplies the network, the
' object being graphed (an Approach or a CtmLink) and its upstream link sources. PlotSeries and
' RenderToImage draw onto a bitmap through DrawGraph, which shrinks _clientRect and stacks a
' StoplineBar row per source at the top. It then places the plot below those rows and draws the
' key, info box, axes, title and bars. DrawXAxis adds the graphed object's own stopline bar under
' the plot. DrawGraph stores its arguments so RenderToGraphics can replay them, and SetSource must
' run before any drawing because several sizes divide by the network's TimeSteps.
Namespace FlowGraphs
Partial Friend Class ctrGraphSpecialised
    Inherits Graphing.ctrGraphBase

    ''' <summary>
    ''' InitializeComponent must run here; the designer file says it is not to be overridden and
    ''' must be called from New.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' True colours timesteps by _isEnabled and false by _isLocked, both for the source rows and
    ''' for the bar under the axis.
    ''' </summary>
    Public Property UseEffectiveGreens() As Boolean

    Public Overrides Property GraphRectangle() As Rectangle
        Get
            Return _graphRectangle
        End Get
        Set(ByVal value As Rectangle)
            _graphRectangle = value
        End Set
    End Property

    ''' <summary>
    ''' Replaced by BuildSourceLinks on each draw when DrawSourceLinks is on. How many items it
    ''' holds decides where the plot starts.
    ''' </summary>
    Private _flowSeries As New FlowSeries(_clientRect)
    ''' <summary>
    ''' When False, CreateAxisScale rounds the y range outward to whole numbers; when True the base
    ''' class's range is kept.
    ''' </summary>
    Public Property AutomaticYScale As Boolean = True
#Region "Graph List"
    ''' <summary>
    ''' The first series in the stored collection, or Nothing when no collection is stored or it is
    ''' empty.
    ''' </summary>
    Public ReadOnly Property GraphList() As Graphing.GraphSeries
        Get
            If _graphListCollection IsNot Nothing AndAlso _graphListCollection.Items.Count <> 0 Then
                Return _graphListCollection(0)
            End If
            Return Nothing
        End Get
    End Property
#End Region
#Region "Sizes and Positions"
    ''' <summary>
    ''' Every stopline bar is 8 px tall. Source rows are spaced 1.25 times this (10 px), and tick
    ''' labels are pushed down by it to clear the bar under the axis.
    ''' </summary>
    Public ReadOnly Property SignalStateBarHeight() As Double
        Get
            Return 8
        End Get
    End Property
    ''' <summary>
    ''' The x-axis title sits 20 px below the bar drawn under the plot.
    ''' </summary>
    Public ReadOnly Property XLabelYPosition() As Double
        Get
            Return ClientRect.Bottom + SignalStateBarHeight + 20
        End Get
    End Property
    ''' <summary>
    ''' Needs SetSource first. Half of this value becomes _screenOffset so that ticks sit at cell
    ''' centres.
    ''' </summary>
    Public ReadOnly Property SignalStateWidth() As Double
        Get
            Return ClientRect.Width / _network.TimeSteps
        End Get
    End Property
    Public ReadOnly Property GetNumberTimesteps() As Integer
        Get
            Return _network.TimeSteps
        End Get
    End Property
#End Region
    Private _startTime As Integer 'Start time included in this graph
    ''' <summary>
    ''' _endTime is the rotation offset passed to every StoplineBar. _startTime shifts both the x
    ''' range and the label numbering.
    ''' </summary>
    Private _endTime As Integer 'End time included in this graph

    ''' <summary>
    ''' When on, each source row is rotated back by its cruise time in timesteps and labelled with
    ''' that time; otherwise cruise time is 0.
    ''' </summary>
    Public Property OffsetSourceLinksByCruiseTime As Boolean


    ''' <summary>
    ''' Controls both the stacked source rows and the stopline bar drawn under the x axis.
    ''' </summary>
    Public Property DrawSourceLinks As Boolean = True

    ''' <summary>
    ''' Wraps a single series in a list; a Nothing series raises ArgumentException.
    ''' </summary>
    Public Sub PlotSeries(ByVal titleText As String, ByVal xAxisLabel As String, ByVal yAxisLabel As String, ByVal series As Graphing.GraphSeries, ByVal startTime As Integer, ByVal endTime As Integer, ByVal infoBoxIn As Graphing.InfoBox, ByVal timeStepLength As Double)
        Dim collection As New Graphing.XYGraphSeriesList
        If series Is Nothing Then
            Throw New ArgumentException("The graph list cannot be nothing")
        End If
        collection.Add(series)
        RenderToImage(titleText, xAxisLabel, yAxisLabel, collection, startTime, endTime, infoBoxIn, timeStepLength)

    End Sub

    Private _infoBox As Graphing.InfoBox
    Public Sub RenderToImage(ByVal titleText As String, ByVal xAxisLabel As String, ByVal yAxisLabel As String, ByVal graphLists As Graphing.XYGraphSeriesList, ByVal startTime As Integer, ByVal endTime As Integer, ByVal infoBoxIn As Graphing.InfoBox, ByVal timeStepLength As Double)
        ' A new bitmap sized to picGraph is made on every call, and the graphics object is
        ' disposed before BuildDisplayImage uses it.
        _drawnImage = New Bitmap(picGraph.Width, picGraph.Height, Imaging.PixelFormat.Format32bppPArgb)
        Dim gfx As Graphics = Graphics.FromImage(_drawnImage)
        ' _clientRect is reset to the full picture box before each draw because DrawGraph shrinks
        ' it in place. Without the reset, repeated renders would keep shrinking the plot.
        _clientRect = picGraph.ClientRectangle
        DrawGraph(titleText, xAxisLabel, yAxisLabel, graphLists, startTime, endTime, infoBoxIn, gfx, timeStepLength)
        gfx.Dispose()

        BuildDisplayImage(_drawnImage)
        ' picGraph shows _displayedImage, which CommitImage in this class points at the same bitmap as
        ' _drawnImage.
        picGraph.Image = _displayedImage
    End Sub

    Public Sub DrawGraph(ByVal titleText As String, ByVal xAxisLabel As String, ByVal yAxisLabel As String, ByVal graphLists As Graphing.XYGraphSeriesList, ByVal startTime As Integer, ByVal endTime As Integer, ByVal infoBoxIn As Graphing.InfoBox, ByVal gfx As Graphics, ByVal timeStepLength As Double)
        Me.Enabled = True
        ' With no series it returns before storing anything, so the previous call's values stay in
        ' place for RenderToGraphics.
        If graphLists Is Nothing OrElse graphLists.Items.Count = 0 Then Exit Sub
        _timeStepLength = timeStepLength
        _title = titleText
        _xLabel = xAxisLabel
        _yLabel = yAxisLabel
        _graphListCollection = graphLists
        _startTime = startTime
        _endTime = endTime
        ' These stored values are what RenderToGraphics replays.
        _infoBox = infoBoxIn
        gfx.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        gfx.Clear(Color.White)

        'Remove histogram area of rectangle
        If _infoBox.Items.Count = 0 Then
            ' Shrinks the box by 88 px on each side and 55 px top and bottom, then moves it 40 px
            ' right. A 600x400 box becomes X 128, Y 55, 424 wide and 290 high.
            _clientRect.Inflate(-88, -55)
            _clientRect.Offset(40, 0)
        Else
            _clientRect.Inflate(-88, -55)
            _clientRect.Offset(40, 0)
        End If

        Dim graphTop As Double
        If DrawSourceLinks Then
            ' Source rows are built and drawn before the plot rectangle because the plot's top
            ' depends on where the last row ends.
            BuildSourceLinks(gfx)
            _flowSeries.DrawItems(gfx, UseEffectiveGreens)
            _flowSeries.DrawFlowLabels(gfx)
            _flowSeries.DrawItemLabels(gfx)
        End If


        If _flowSeries.Items.Count > 0 Then
            ' The plot starts one bar height below the last source bar. Its height is reduced by
            ' the same amount, so its bottom stays at _clientRect.Top + ClientRect.Height.
            graphTop = _flowSeries.EndPoint.y + SignalStateBarHeight
            ' Example: with Top 55, Height 290 and the last row ending at y 75, the plot starts at
            ' 83 with height 290 + 55 - 8 - 75 = 262.
            GraphRectangle = New Rectangle(ClientRect.X, CInt(graphTop), ClientRect.Width, ClientRect.Height + _clientRect.Top - CInt(SignalStateBarHeight) - CInt(_flowSeries.EndPoint.y))
        Else
            graphTop = _clientRect.Top
            GraphRectangle = New Rectangle(ClientRect.Location, ClientRect.Size)
        End If

        ' The key is drawn at the control's left from graphTop, and graphTop then moves below it
        ' so the info box starts underneath.
        If ShowKey Then
            _graphListCollection.Key.Draw(Me.ClientRectangle.Left + 2, graphTop, gfx, _fontFamily)
            graphTop = CInt(_graphListCollection.Key.Y + _graphListCollection.Key.Height)
        End If

        If _infoBox.Items.Count > 0 Then
            Call _infoBox.DrawEntries(Me.ClientRectangle.Left + 2, graphTop, gfx)
        End If

        ' A zero-size plot area stops drawing after the rows, key and info box are drawn, but
        ' before the background and axes.
        If _clientRect.Height = 0 Or _clientRect.Width = 0 Then Return

        Using backBrush As New SolidBrush(Color.FromArgb(240, 240, 240))
            gfx.FillRectangle(backBrush, GraphRectangle)
        End Using
        ' Half a timestep cell, used to centre ticks on cells and to shift boundary lines back
        ' onto cell edges.
        _screenOffset = New Framework.GenericClasses.Geometry.Vector3D(SignalStateWidth / 2, 0, 0)
        Dim xRange As Graphing.AxisRange
        xRange = CreateAxisScale(Graphing.ctrGraphBase.AxisKind.Horizontal, graphLists.Min.x, graphLists.Max.x)
        Dim yRange As Graphing.AxisRange
        ' When _defaultX and _defaultY differ, they serve as the y range's bounds; when equal, the
        ' data's y extent is used.
        If Not graphLists._defaultX = graphLists._defaultY Then
            yRange = CreateAxisScale(Graphing.ctrGraphBase.AxisKind.Vertical, graphLists._defaultX, graphLists._defaultY)
        Else
            yRange = CreateAxisScale(Graphing.ctrGraphBase.AxisKind.Vertical, graphLists.Min.y, graphLists.Max.y)
        End If
        ' Ranges are set before the axes are drawn, and bars are drawn last so they lie over the
        ' grid.
        SetAxisRange(Graphing.ctrGraphBase.AxisKind.Horizontal, xRange)
        SetAxisRange(Graphing.ctrGraphBase.AxisKind.Vertical, yRange)
        Call DrawXAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval, True, True, True, True)
        Call DrawYAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval, True, True, True, True)
        DrawYAxisLabel(gfx)
        Call DrawTitle(gfx)
        DrawBars(gfx, MinAxisScale, MaxAxisScale, _axisInterval)

    End Sub


    ''' <summary>
    ''' The x range is snapped to whole timesteps and its maximum is extended by _startTime /
    ''' TimeSteps. For example, a max of 59.2 with _startTime 30 and 60 timesteps gives
    ''' Ceiling(59.7) = 60. The x scale step is one timestep (_timeStepLength), so labels fall every ten
    ''' timesteps. The y range is only rounded when AutomaticYScale is off.
    ''' </summary>
    Protected Overrides Function CreateAxisScale(ByVal axis As Graphing.ctrGraphBase.AxisKind, ByVal minValue As Double, ByVal maxValue As Double) As Graphing.AxisRange
        ' The base class computes the range first; this override then replaces the fields shown.
        ' It needs SetSource to have run, since it reads TimeSteps.
        Dim range As Graphing.AxisRange = MyBase.CreateAxisScale(axis, minValue, maxValue)

        If axis = Graphing.ctrGraphBase.AxisKind.Horizontal Then
            range.Min = Math.Floor(minValue)
            range.Max = Math.Ceiling(maxValue + _startTime / _network.TimeSteps)
            range.Interval = _timeStepLength
        ElseIf axis = Graphing.ctrGraphBase.AxisKind.Vertical Then
            If Not AutomaticYScale Then
                range.Min = Math.Floor(minValue)
                range.Max = Math.Ceiling(maxValue)
            End If
        End If
        Return range
    End Function

    Protected Overrides Sub DrawXAxis(ByVal gfx As Graphics, ByVal minScale As Framework.GenericClasses.Geometry.Vector3D, ByVal maxScale As Framework.GenericClasses.Geometry.Vector3D, ByVal scaleStep As Framework.GenericClasses.Geometry.Vector3D, Optional ByVal showGrid As Boolean = True, Optional ByVal showTicks As Boolean = True, Optional ByVal showLabels As Boolean = True, Optional ByVal showLine As Boolean = True)
        Dim sf As New StringFormat
        Dim labelPoint As New Point
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Near
        sf.FormatFlags = StringFormatFlags.NoClip
        ' The x-axis title is centred horizontally on the plot.
        labelPoint.X = CInt(GraphRectangle.Left + GraphRectangle.Width / 2)
        labelPoint.Y = GraphRectangle.Top + GraphRectangle.Height

        Dim stepValue As Double
        Dim labelInterval As Double
        Dim tickLength As Integer
        Dim pixelsPerUnit As Double
        Dim numberFormat As String
        Dim minX As Double = minScale.x
        Dim maxX As Double = maxScale.x
        pixelsPerUnit = GetXPixelsPerUnit(minX, maxX)
        stepValue = scaleStep.x
        ' Labels fall every ten scale steps. Steps under 0.1 use XAxisNumberFormat, and larger
        ' ones print whole numbers.
        labelInterval = stepValue * 10
        If labelInterval < 1 Then
            numberFormat = XAxisNumberFormat
        Else
            numberFormat = "0"
        End If
        ' Ticks always advance one x unit, whatever scaleStep holds.
        stepValue = 1
        Dim rightEdge As PointF
        For i As Integer = 0 To CInt((maxX - minX) / stepValue)
            Dim tickPoint As New PointF(CSng(GraphRectangle.Left + _screenOffset.x), CSng(GraphRectangle.Top + GraphRectangle.Height))
            tickPoint.X += CInt(i * stepValue * pixelsPerUnit)
            ' Stops once a tick would pass the client area's right edge.
            If tickPoint.X > ClientRect.Left + ClientRect.Width Then Exit For

            ' The 0.0001 tolerance absorbs floating-point error in Mod. Values up to _startTime
            ' are labelled as themselves, and their major tick is drawn without checking
            ' showTicks.
            If (minX + stepValue * i) Mod labelInterval < 0.0001 And minX + stepValue * i <= _startTime Then
                tickLength = 7
                gfx.DrawString(Format(minX + stepValue * i, numberFormat), Me.Font, Brushes.Black, tickPoint + New Size(0, CInt(SignalStateBarHeight)), sf)
                If i <> 0 Then
                    gfx.DrawLine(Pens.Silver, tickPoint, tickPoint + New Size(0, -GraphRectangle.Height))
                End If
                gfx.DrawLine(Pens.Black, tickPoint, tickPoint + New Size(0, -tickLength))
            ElseIf (minX - _startTime + stepValue * i) Mod labelInterval < 0.0001 And minX + stepValue * i > _startTime Then
                tickLength = 7
                gfx.DrawString(Format(minX - _startTime + stepValue * i, numberFormat), Me.Font, Brushes.Black, tickPoint + New Size(0, CInt(SignalStateBarHeight)), sf)
                If i <> 0 Then
                    gfx.DrawLine(Pens.Silver, tickPoint, tickPoint + New Size(0, -GraphRectangle.Height))
                End If
                If _showMinorTicks Then
                    If showTicks Then
                        gfx.DrawLine(Pens.Black, tickPoint, tickPoint + New Size(0, -tickLength))
                    End If
                End If
            ElseIf _showMinorTicks Then
                If showTicks Then
                    tickLength = 2
                    gfx.DrawLine(Pens.Black, tickPoint, tickPoint + New Size(0, -2))
                End If
            End If

            If i = 0 Then
                ' Drawn half a cell left of the first tick, which is the plot's left edge.
                gfx.DrawLine(Pens.Black, (New Framework.GenericClasses.Geometry.Vector3D(tickPoint) - _screenOffset).getPoint, (New Framework.GenericClasses.Geometry.Vector3D(tickPoint) - _screenOffset).getPoint + New Size(0, -GraphRectangle.Height))
            End If
            If minX + stepValue * i = maxX Then
                gfx.DrawLine(Pens.Silver, (New Framework.GenericClasses.Geometry.Vector3D(tickPoint) - _screenOffset).getPoint, (New Framework.GenericClasses.Geometry.Vector3D(tickPoint) - _screenOffset).getPoint + New Size(0, -GraphRectangle.Height))
            End If
        Next

        ' Adding and then subtracting _screenOffset puts the closing line exactly on the plot's right
        ' edge.
        rightEdge = New PointF(CSng(GraphRectangle.Left + GraphRectangle.Width + _screenOffset.x), CSng(GraphRectangle.Top + GraphRectangle.Height))
        gfx.DrawLine(Pens.Silver, (New Framework.GenericClasses.Geometry.Vector3D(rightEdge) - _screenOffset).getPoint, (New Framework.GenericClasses.Geometry.Vector3D(rightEdge) - _screenOffset).getPoint + New Size(0, -GraphRectangle.Height))

        If DrawSourceLinks Then
            ' Drawn after the ticks so the bar lies over the bottom of the plot.
            DrawStoplineBar(gfx, pixelsPerUnit, UseEffectiveGreens)
        End If

        Using labelFont As New Font("Tahoma", 9, FontStyle.Bold)
            gfx.DrawString(XLabel, labelFont, Brushes.Black, labelPoint.X, CSng(XLabelYPosition), sf)
        End Using
    End Sub

    ''' <summary>
    ''' For an Approach the bar shows its stopline; for a CtmLink the link itself is shown. Any
    ''' other object draws no bar. The bar sits along the bottom of _clientRect and is rotated by
    ''' _endTime.
    ''' </summary>
    Private Sub DrawStoplineBar(ByVal gfx As Graphics, ByVal pixelsPerUnit As Double, ByVal effectiveGreens As Boolean)
        ' The bar starts at the bottom-left of _clientRect, which DrawGraph makes the plot's
        ' bottom, so it sits directly under the plot.
        Dim barStart As New Framework.GenericClasses.Geometry.Vector3D(_clientRect.Left, _clientRect.Top + _clientRect.Height)
        If TypeOf toGraphObject Is NetworkModel.Approach Then
            Dim stoplineIn As NetworkModel.CtmLink = DirectCast(toGraphObject, NetworkModel.Approach).Stopline
            Dim stoplineBar As New StoplineBar(stoplineIn, barStart, New Framework.GenericClasses.Geometry.Vector3D(barStart.getPoint + New SizeF(0, SignalStateBarHeight)), ClientRect.Width, SignalStateBarHeight, _endTime)
            stoplineBar.DrawTimesteps(gfx, effectiveGreens)
        End If
        If TypeOf toGraphObject Is NetworkModel.CtmLink Then
            Dim stoplineIn As NetworkModel.CtmLink = DirectCast(toGraphObject, NetworkModel.CtmLink)
            Dim stoplineBar As New StoplineBar(stoplineIn, barStart, New Framework.GenericClasses.Geometry.Vector3D(barStart.getPoint + New SizeF(0, SignalStateBarHeight)), ClientRect.Width, SignalStateBarHeight, _endTime)
            stoplineBar.DrawTimesteps(gfx, effectiveGreens)

        End If
    End Sub

    Private Sub BuildSourceLinks(ByVal gfx As Graphics)
        'First Sort out source links
        Dim origin As New Framework.GenericClasses.Geometry.Vector3D(_clientRect.Left, _clientRect.Top)
        Dim position As New Framework.GenericClasses.Geometry.Vector3D(origin)
        _flowSeries = New FlowSeries(_clientRect)
        ' For a CtmLink, sources sharing an upstream stopline are merged into one row. Their flows
        ' are summed (300 and 200 give 500), and the cruise time kept is that of the last source
        ' read.
        If TypeOf toGraphObject Is NetworkModel.CtmLink Then
            Dim stoplineFlows As New Dictionary(Of NetworkModel.CtmLink, FlowEntry)
            For Each source As NetworkModel.LinkSource In _sourceLinks
                If stoplineFlows.ContainsKey(source._upstreamLink.Stopline) = False Then
                    stoplineFlows.Add(source._upstreamLink.Stopline, New FlowEntry With {.Flow = New Cpdm.Units.FlowRate(Cpdm.Units.VehicleFlowRate.Zero, 1)})
                End If
                stoplineFlows(source._upstreamLink.Stopline).Flow += New Cpdm.Units.FlowRate(source.AverageFlow, 1)
                stoplineFlows(source._upstreamLink.Stopline).CruiseTime = source._cruiseTime
            Next
            For Each kvp As KeyValuePair(Of NetworkModel.CtmLink, FlowEntry) In stoplineFlows
                ' Starting from _endTime keeps source rows aligned with the bar under the axis
                ' when there is no cruise-time shift.
                Dim offset As Integer = _endTime
                Dim cruiseTime As Integer = 0


                If OffsetSourceLinksByCruiseTime Then
                    cruiseTime = kvp.Value.CruiseTime.second
                    ' _timeStepLength holds the timestep length stored by DrawGraph, which converts
                    ' seconds into timesteps. For example, 12 s at 2 s per step shifts the bar
                    ' back 6 steps. CInt rounds halves to even, so 13 s gives 6.
                    offset -= CInt(cruiseTime / _timeStepLength)
                End If

                ' No Approach is passed, so the row is labelled with the stopline id.
                Dim StoplineSignal1 As New SourceLinkItem(Nothing, kvp.Key, kvp.Value.Flow, position, New Framework.GenericClasses.Geometry.Vector3D(position.getPoint + New SizeF(0, SignalStateBarHeight)), ClientRect.Width, SignalStateBarHeight, offset, cruiseTime)
                _flowSeries.Add(StoplineSignal1)
                position.x = origin.x
                ' The next row goes 10 px lower, leaving a 2 px gap below each 8 px bar.
                position.y += SignalStateBarHeight * 1.25
            Next

        ElseIf TypeOf toGraphObject Is NetworkModel.Approach Then
            ' For an Approach, each source gets its own row labelled with its upstream link's id.
            For Each source As NetworkModel.LinkSource In _sourceLinks
                Dim offset As Integer = _endTime
                Dim cruiseTime As Integer = 0

                If OffsetSourceLinksByCruiseTime Then
                    cruiseTime = source._cruiseTime.second
                    ' A shift larger than _endTime goes negative, which StoplineBar wraps:
                    ' _endTime 2 minus 6 steps shows timestep TimeSteps - 4 first.
                    offset -= CInt(cruiseTime / _timeStepLength)
                End If

                Dim StoplineSignal1 As New SourceLinkItem(source._upstreamLink, source._upstreamLink.Stopline, New Cpdm.Units.FlowRate(source.AverageFlow, 1), position, New Framework.GenericClasses.Geometry.Vector3D(position.getPoint + New SizeF(0, SignalStateBarHeight)), ClientRect.Width, SignalStateBarHeight, offset, cruiseTime)
                _flowSeries.Add(StoplineSignal1)
                position.x = origin.x
                position.y = position.y + (SignalStateBarHeight * 1.25)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Draws the info box as a framed table with names on top and values below, each cell 52 px
    ''' wide and 21 px high. The table starts 45 px below the client area.
    ''' </summary>
    Private Sub DrawHistogram(ByVal gfx As Graphics)
        Dim sf As New Drawing.StringFormat
        Dim rectD As New RectangleF
        Dim rectHist As New Rectangle

        sf.Alignment = Drawing.StringAlignment.Center
        sf.LineAlignment = Drawing.StringAlignment.Center

        rectD.Height = 21
        rectD.Width = 55

        rectHist.X = _clientRect.Left
        rectHist.Y = _clientRect.Bottom + 45
        rectHist.Width = _infoBox.Items.Count * rectD.Width

        rectD.X = rectHist.X
        rectD.Y = rectHist.Y + 5
        rectD.Width = 52

        Dim f As Font = New Font("Tahoma", 7, FontStyle.Regular)

        Dim rectV As New RectangleF
        rectV.Width = rectD.Width
        rectV.Height = rectD.Height
        rectV.X = rectD.X
        rectV.Y = rectD.Y + rectD.Height + 5

        ' The frame is 21 + 10 + 21 = 52 px high.
        rectHist.Height = rectV.Height + 10 + rectV.Height
        For Each item As Graphing.DataInfoItem In _infoBox.Items
            gfx.DrawString(item.Name, f, Brushes.Black, rectD, sf)
            gfx.DrawString(item.Value, f, Brushes.Black, rectV, sf)
            rectD.X += rectD.Width
            rectV.X = rectD.X
        Next
        gfx.DrawRectangle(Pens.Black, rectHist)

        ' The dividing line runs along the top of the value row.
        gfx.DrawLine(Pens.Black, rectHist.X, rectV.Y, rectHist.X + rectHist.Width, rectV.Y)
    End Sub

    ''' <summary>
    ''' _displayedImage becomes the same bitmap as _drawnImage, so no second buffer is kept.
    ''' </summary>
    Public Overrides Sub CommitImage()
        'Effectively diables double buffering.
        _displayedImage = _drawnImage
    End Sub

    ''' <summary>
    ''' The cached image is drawn unscaled at the origin instead of the base class's drawing.
    ''' </summary>
    Public Overrides Sub DrawCachedImage(ByVal gfx As Graphics, ByVal cachedImage As Image)
        'Replaces the basegraph
        gfx.DrawImage(cachedImage, 0, 0)
    End Sub
    Protected Overrides Sub DrawOverlay(ByVal gfx As Graphics)
        'Hide baseclass distributions
    End Sub
    Protected Overrides Sub DrawForeground(ByVal gfx As Graphics)
        'hides baseclass Histograms
    End Sub

    Public Overrides Sub DrawBackground(ByVal gfx As Graphics)
        'Hides base class key
    End Sub
    Protected Overrides Sub RenderToGraphics(ByVal gfx As Graphics, Optional ByVal area As Rectangle? = Nothing)
        If Not area.HasValue Then
            ' _clientRect is reset here because DrawGraph shrinks it. The values replayed are
            ' those stored by the last DrawGraph call.
            _clientRect = picGraph.ClientRectangle
        Else
            ' With an explicit area, DrawGraph shrinks that area rather than the picture box's
            ' rectangle.
            _clientRect = area.Value
        End If
        DrawGraph(Title, XLabel, YLabel, GraphListCollection, _startTime, _endTime, _infoBox, gfx, _timeStepLength)
    End Sub

    ''' <summary>
    ''' Provides TimeSteps for all cell widths, offsets and x ranges.
    ''' </summary>
    Private _network As NetworkModel.SignalizedNetwork = Nothing
    ''' <summary>
    ''' Its type decides whether source rows are merged per stopline (CtmLink) or kept one per
    ''' source (Approach).
    ''' </summary>
    Private _graphObject As Object = Nothing
    Private _sourceLinks As List(Of NetworkModel.LinkSource) = Nothing
    Private _timeSegment As Integer = -1 'The timestep which this graph represents

    Public ReadOnly Property network As NetworkModel.SignalizedNetwork
        Get
            Return _network
        End Get
    End Property

    Public ReadOnly Property toGraphObject As Object
        Get
            Return _graphObject
        End Get
    End Property

    Public ReadOnly Property timesegment As Integer
        Get
            Return _timeSegment
        End Get
    End Property

    ''' <summary>
    ''' Only stores references; no redraw happens until a render method runs.
    ''' </summary>
    Public Sub SetSource(ByVal networkIn As NetworkModel.SignalizedNetwork, ByVal graphObject As Object, ByVal sources As List(Of NetworkModel.LinkSource), ByVal timeSegmentIn As Integer)
        _network = networkIn
        _graphObject = graphObject
        _sourceLinks = sources
        _timeSegment = timeSegmentIn
    End Sub
    Public Sub ClearSource()
        _network = Nothing
        _graphObject = Nothing
        _sourceLinks = Nothing
        ' Returns the segment to -1, its initial value.
        _timeSegment = -1
    End Sub


    ''' <summary>
    ''' Accumulates the summed flow and the last cruise time for each stopline in BuildSourceLinks.
    ''' </summary>
    Private Class FlowEntry
        Public Flow As Cpdm.Units.FlowRate
        Public CruiseTime As Cpdm.Units.Duration
    End Class

End Class
End Namespace
