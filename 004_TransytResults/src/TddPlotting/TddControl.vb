Imports Framework.GenericClasses.Geometry

Namespace TddPlotting
''' <summary>
''' The time-distance diagram: time across (one or more network cycles), distance along the chosen
''' links up, one row per item with its ID at the left. The bands come from PlotBuilder for the
''' chosen FlowMode and are repeated once per cycle shown.
''' </summary>
Friend Class TddControl
    Inherits Graphing.ctrGraphBase

    Private _dataFile As TRANSYT.DataFileNS.DataFileTransyt
    Private WithEvents _itemController As TddController
    Private _graphSize As New Vector3D(0, 0)
    Private _rowLabels As New List(Of KeyValuePair(Of Double, String))

    Public Property BitmapScale As Double = 1.0
    Public Property FlowMode As Weight = Weight.Normal
    Public Property FlowThreshold As Double
    Public Property HorizontalOffset As Integer
    Public Property VerticalOffset As Double
    Public Property LockedTimeSegmentNumber As Integer
    Public Property LockTimeSegment As Boolean
    Public Property numberOfCyclesToDisplay As Integer = 1
    Public Property Orientation As TddOrientation = TddOrientation.TopLeft
    Public Property ShowDispersion As Boolean
    Public Property ShowFlowThreshold As Boolean
    Public Property UseEffectiveGreens As Boolean

    Public Sub New()
        MyBase.New()
        picGraph.SizeMode = PictureBoxSizeMode.Zoom
        ShowKey = False
    End Sub

    Public ReadOnly Property ItemController As TddController
        Get
            Return _itemController
        End Get
    End Property

    ''' <summary>
    ''' Width and height in pixels of the whole diagram at the current vertical scale.
    ''' </summary>
    Public ReadOnly Property GraphSize As Vector3D
        Get
            Return _graphSize
        End Get
    End Property

    Public ReadOnly Property NetworkCycleTime As Integer
        Get
            If _dataFile Is Nothing Then Return 0
            Return CInt(_dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value)
        End Get
    End Property

    ''' <summary>
    ''' Model timesteps per cycle, or one per second of the cycle before the file has been run.
    ''' </summary>
    Public ReadOnly Property NumberOfSteps As Integer
        Get
            Dim network As App.NetworkSimulation.INetwork = If(_dataFile Is Nothing, Nothing, _dataFile(CurrentTimeSegment))
            If network IsNot Nothing AndAlso network.InputData.networks.Count > 0 Then Return network.InputData.networks.First().TimeSteps
            Return Math.Max(1, NetworkCycleTime)
        End Get
    End Property

    Private ReadOnly Property CurrentTimeSegment As Integer
        Get
            If LockTimeSegment Then Return LockedTimeSegmentNumber
            If _itemController IsNot Nothing Then Return _itemController.TimeSegment
            Return _dataFile.TimeSegmentManager.CurrentTimeSegment
        End Get
    End Property

    ''' <summary>
    ''' Sets the data file the diagram is drawn from.
    ''' </summary>
    Public Sub SetDataFile(ByVal dataFileIn As TRANSYT.DataFileNS.DataFileTransyt)
        _dataFile = dataFileIn
        _itemController = New TddController(dataFileIn)
    End Sub

    Private Sub OnItemsChanged() Handles _itemController.ItemsChanged
        RedrawDiagram()
    End Sub

    ''' <summary>
    ''' Rebuilds the diagram and shows it.
    ''' </summary>
    Public Sub RedrawDiagram()
        If _dataFile Is Nothing OrElse picGraph.Width <= 0 OrElse picGraph.Height <= 0 Then Return
        _drawnImage = New Bitmap(picGraph.Width, picGraph.Height)
        Using gfx As Graphics = Graphics.FromImage(_drawnImage)
            RenderToGraphics(gfx)
        End Using
        BuildDisplayImage(_drawnImage)
        picGraph.Image = _displayedImage
    End Sub

    ''' <summary>
    ''' Redraws after the scale changed, bringing the vertical offset back inside the diagram when
    ''' resetOffset is set.
    ''' </summary>
    Public Sub RedrawAfterScaleChange(ByVal resetOffset As Boolean)
        RedrawDiagram()
        If resetOffset AndAlso VerticalOffset > _graphSize.y Then
            VerticalOffset = 0
            RedrawDiagram()
        End If
    End Sub

    ''' <summary>
    ''' Redraws after an offset changed.
    ''' </summary>
    Public Overridable Sub RedrawAfterOffsetChange()
        RedrawDiagram()
    End Sub

    ''' <summary>
    ''' The displayed picture is the drawn one turned to the chosen orientation.
    ''' </summary>
    Public Overrides Sub BuildDisplayImage(ByVal drawnImage As Image)
        Dim turned As New Bitmap(drawnImage)
        Select Case Orientation
            Case TddOrientation.TopRight
                turned.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Case TddOrientation.BottomLeft
                turned.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Case TddOrientation.BottomRight
                turned.RotateFlip(RotateFlipType.Rotate270FlipNone)
        End Select
        _displayedImage = turned
    End Sub

    Protected Overrides Sub RenderToGraphics(ByVal gfx As Graphics, Optional ByVal area As Nullable(Of Rectangle) = Nothing)
        _clientRect = If(area.HasValue, area.Value, picGraph.ClientRectangle)
        gfx.Clear(_backColour.GetColor)
        If _dataFile Is Nothing Then Return
        DisplayMessage = Nothing
        _graphListCollection = Nothing
        _rowLabels.Clear()

        Dim timeSegment As Integer = CurrentTimeSegment
        Dim network As App.NetworkSimulation.INetwork = _dataFile(timeSegment)
        Dim cycle As Integer = Math.Max(1, NetworkCycleTime)
        Dim totalDistance As Double = 0
        If network Is Nothing Then
            DisplayMessage = Localisation.Translator.Translate("No results: run the file to see the time distance diagram.")
        ElseIf _itemController.Items.Count < 2 Then
            DisplayMessage = Localisation.Translator.Translate("Select two or more connected links, traffic streams or a path.")
        Else
            Dim groups As List(Of LinkGroup) = _itemController.BuildLinkGroups(network)
            Dim builder As New PlotBuilder(_dataFile, New GreenPeriodProvider(_dataFile, FlowMode, timeSegment), Me, _itemController)
            _graphListCollection = builder.BuildPlot(groups, FlowMode, Not UseEffectiveGreens)
            _rowLabels.Add(New KeyValuePair(Of Double, String)(0, groups(0).tddItem.ID))
            For Each group As LinkGroup In groups.Skip(1)
                totalDistance += group.tddItem(_dataFile)
                _rowLabels.Add(New KeyValuePair(Of Double, String)(totalDistance, group.tddItem.ID))
            Next
        End If

        ' Margins for the time labels below and the item IDs to the left.
        _clientRect.Inflate(-40, -30)
        _clientRect.Offset(20, -5)
        If _clientRect.Width <= 0 OrElse _clientRect.Height <= 0 Then Return
        gfx.FillRectangle(New SolidBrush(_plotAreaColour.GetColor), _clientRect)
        _graphSize = New Vector3D(_clientRect.Width, _clientRect.Height * Math.Max(1, BitmapScale))

        Dim cycles As Integer = Math.Max(1, numberOfCyclesToDisplay)
        SetAxisRange(AxisKind.Horizontal, New Graphing.AxisRange(0, cycles * cycle, cycle / 10.0))
        SetAxisRange(AxisKind.Vertical, New Graphing.AxisRange(0, Math.Max(1, totalDistance), Math.Max(1, totalDistance)))
        ' The band renderer adds distance times the scale to the origin, so the scale is negative to
        ' draw distance up the plot.
        _scale = New Vector3D(_clientRect.Width / (cycles * cycle), -_graphSize.y / Math.Max(1, totalDistance))
        _origin = New Vector3D(_clientRect.Left, _clientRect.Bottom + VerticalOffset)
        _screenOffset = New Vector3D(0, 0)

        DrawXAxis(gfx, MinAxisScale, MaxAxisScale, _axisInterval)
        gfx.DrawLine(Pens.Black, _clientRect.Left, _clientRect.Top, _clientRect.Left, _clientRect.Bottom)

        gfx.SetClip(_clientRect)
        If _graphListCollection IsNot Nothing Then
            For Each series As Graphing.GraphSeries In _graphListCollection.Items
                ' One copy per cycle shown, plus one so a negative offset still fills the right.
                For copy As Integer = 0 To cycles
                    Dim start As Double = copy * cycle + HorizontalOffset
                    series.Draw(gfx, _origin, _scale, New Vector3D(start * _scale.x, 0), New Vector3D(start, 0), 1, New Vector3D(start + cycle, 0))
                Next
            Next
        End If
        For Each row As KeyValuePair(Of Double, String) In _rowLabels
            Dim y As Single = CSng(_origin.y + row.Key * _scale.y)
            gfx.DrawLine(Pens.Silver, _clientRect.Left, y, _clientRect.Right, y)
        Next
        gfx.ResetClip()

        Dim labelFormat As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
        For Each row As KeyValuePair(Of Double, String) In _rowLabels
            Dim y As Single = CSng(_origin.y + row.Key * _scale.y)
            If y >= _clientRect.Top - 1 AndAlso y <= _clientRect.Bottom + 1 Then gfx.DrawString(row.Value, New Font(_fontFamily, 8), Brushes.Black, _clientRect.Left - 3, y, labelFormat)
        Next
        DrawTitle(gfx)
    End Sub

End Class
End Namespace
