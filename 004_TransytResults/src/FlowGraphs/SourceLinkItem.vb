' Draws one labelled row of a flow graph: a per-timestep signal bar for a source link's stopline,
' with the source's name, flow and cruise time as text. The constructor builds a StoplineBar from
' the same start point, end point, width, height and offset, and DrawStopline hands drawing to it.
' DrawLabels positions its text from the row's start point, width and height. Both draw methods
' only read state fixed in the constructor, so they can be called in either order and more than
' once.
Imports Framework.GenericClasses
Namespace FlowGraphs
Class SourceLinkItem
    Private _stoplineBar As StoplineBar
    Private _startPoint As New Framework.GenericClasses.Geometry.Vector3D
    Private _endPoint As New Framework.GenericClasses.Geometry.Vector3D

    Public ReadOnly Property StartPoint() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _startPoint
        End Get
    End Property
    Public ReadOnly Property EndPoint() As Framework.GenericClasses.Geometry.Vector3D
        Get
            Return _endPoint
        End Get
    End Property
    Public ReadOnly Property SignalStateWidth() As Double
        Get
            Return _signalStateWidth
        End Get
    End Property
    Public ReadOnly Property Width() As Double
        Get
            Return _width
        End Get
    End Property
    Public ReadOnly Property Height() As Double
        Get
            Return _height
        End Get
    End Property
    ''' <summary>
    ''' _stopline and _width are assigned before the StoplineBar and SignalStateWidth lines below
    ''' because both of those read them.
    ''' </summary>
    Public Sub New(ByVal sourceLink As NetworkModel.Approach, ByVal sourceStoplineIn As NetworkModel.CtmLink, ByVal sourceFlowIn As Cpdm.Units.FlowRate, ByVal StartPointIn As Framework.GenericClasses.Geometry.Vector3D, ByVal EndPointIn As Framework.GenericClasses.Geometry.Vector3D, ByVal WidthIn As Double, ByVal HeightIn As Double, ByVal OffsetAmountIn As Integer, Optional ByVal CruiseTimeIn As Integer = 0)
        _sourceLink = sourceLink
        _stopline = sourceStoplineIn
        _sourceFlow = sourceFlowIn

        _stoplineBar = New StoplineBar(_stopline, StartPointIn, EndPointIn, WidthIn, HeightIn, OffsetAmountIn)
        _startPoint = New Geometry.Vector3D(StartPointIn)
        _endPoint = New Geometry.Vector3D(EndPointIn)
        _width = WidthIn
        _height = HeightIn
        ' Computed once here from the network's TimeSteps, e.g. a width of 600 over 60 timesteps
        ' gives 10 px per timestep.
        _signalStateWidth = Width / _stopline._network.TimeSteps
        _cruiseTime = CruiseTimeIn
    End Sub
    Private _signalStateWidth As Double
    Private _height As Double
    Private _width As Double
    Private _cruiseTime As Integer
    Private _sourceLink As NetworkModel.Approach
    Private _stopline As NetworkModel.CtmLink
    Private _sourceFlow As Cpdm.Units.FlowRate
    Public Sub DrawStopline(ByVal gfx As Graphics, ByVal effectiveGreens As Boolean)
        _stoplineBar.DrawTimesteps(gfx, effectiveGreens)
    End Sub
    Public Sub DrawLabels(ByVal gfx As Graphics)
        'Place the link name in the startpoint 
        Dim point_temp As New Framework.GenericClasses.Geometry.Vector3D(_startPoint)
        Dim sf As New StringFormat
        Dim text_rectangle As New RectangleF()
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        ' The name box is pinned 5 px from the surface's left edge, not at the bar's start x. It
        ' spans the bar's height from its top, so centred alignment centres the text vertically on
        ' the bar.
        point_temp.x = 5
        text_rectangle.Width = 40
        text_rectangle.X = point_temp.x
        text_rectangle.Height = Height
        text_rectangle.Y = point_temp.y


        sf.FormatFlags = StringFormatFlags.NoClip
        Dim f As Font = New Font("Tahoma", 7, FontStyle.Regular)

        ' Rows built per stopline are given no Approach, so they show the stopline's own id.
        If _sourceLink IsNot Nothing Then
            gfx.DrawString(_sourceLink.Id, f, Brushes.Black, text_rectangle, sf)
        Else
            gfx.DrawString(_stopline._id, f, Brushes.Black, text_rectangle, sf)
        End If

        text_rectangle.X += 35
        ' Flow is printed in pcu per hour with no decimals, e.g. 412.6 prints "413".
        gfx.DrawString(Format(_sourceFlow.pcu.hour, "0"), f, Brushes.Black, text_rectangle, sf)

        text_rectangle.X += 35
        text_rectangle.X = StartPoint.x + Width
        ' The cruise time, e.g. "(+12 s)", is centred in a 40 px box that starts at the bar's
        ' right end. NoClip lets it spill past the box.
        gfx.DrawString(String.Format("(+{0} s)", _cruiseTime), f, Brushes.Black, text_rectangle, sf)


        f.Dispose()
        sf.Dispose()

    End Sub

    Private Function GetLinkId(ByVal link As NetworkModel.Approach) As String
        Return link.Id
    End Function
End Class
End Namespace
