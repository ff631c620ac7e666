' Draws a stopline's per-timestep signal states as a bar of coloured cells, rotated so that the
' timestep given as the offset sits at the left edge. The constructor normalises the offset into 0
' to TimeSteps - 1. DrawTimesteps then walks from that timestep to the last, wraps round to
' timestep 0, and fills each cell from the stopline's flow state. Finally it draws the bar's
' outline.
Imports Framework.GenericClasses

Namespace FlowGraphs
Class StoplineBar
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
    ''' <summary>
    ''' Recomputed on every read from the network's current TimeSteps.
    ''' </summary>
    Public ReadOnly Property SignalStateWidth() As Double
        Get
            Return Width / _stopline._network.TimeSteps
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
    ''' Needs a positive TimeSteps on the stopline's network, because both the loop and the Mod
    ''' below depend on it.
    ''' </summary>
    Public Sub New(ByVal stoplineIn As NetworkModel.CtmLink, ByVal StartPointIn As Framework.GenericClasses.Geometry.Vector3D, ByVal EndPointIn As Framework.GenericClasses.Geometry.Vector3D, ByVal WidthIn As Double, ByVal HeightIn As Double, ByVal OffsetAmountIn As Integer)
        _stopline = stoplineIn
        _startPoint = New Framework.GenericClasses.Geometry.Vector3D(StartPointIn)
        _endPoint = New Framework.GenericClasses.Geometry.Vector3D(EndPointIn)
        _width = WidthIn
        _height = HeightIn
        _offset = OffsetAmountIn
        ' Negative offsets are raised by whole cycles and large ones reduced by Mod. For example,
        ' with 60 timesteps -3 becomes 57 and 130 becomes 10.
        Do While _offset < 0
            _offset += _stopline._network.TimeSteps
        Loop
        _offset = _offset Mod _stopline._network.TimeSteps
    End Sub
    Private _height As Double
    Private _width As Double
    Private _stopline As NetworkModel.CtmLink
    Private _offset As Integer

    ''' <summary>
    ''' effectiveGreens chooses both the flag and the colour. True tests _isEnabled and fills with
    ''' DefaultColorTwo, while False tests _isLocked and fills with DefaultColorOne. Cells that fail
    ''' the test use DefaultColorThree.
    ''' </summary>
    Public Sub DrawTimesteps(ByVal gfx As Graphics, ByVal effectiveGreens As Boolean)


        Dim brushGreen As SolidBrush
        If effectiveGreens Then
            brushGreen = New SolidBrush(AppGlobals.GlobalSettings.DefaultColorTwo.GetColor)
        Else
            brushGreen = New SolidBrush(AppGlobals.GlobalSettings.DefaultColorOne.GetColor)
        End If

        Dim brushRed As New SolidBrush(AppGlobals.GlobalSettings.DefaultColorThree.GetColor)


        Dim point_temp As New Framework.GenericClasses.Geometry.Vector3D(_startPoint)

        ' The first pass places timesteps offset to TimeSteps - 1 from slot 0. With 60 timesteps
        ' and offset 10, timestep 10 is at the left edge and timestep 59 lands in slot 49.
        For i As Integer = _offset To _stopline._network.TimeSteps - 1
            point_temp.x = _startPoint.x + SignalStateWidth * (i - _offset)
            Dim state As NetworkModel.ResettableFlowState = _stopline.Timesteps(i)
            If If(effectiveGreens, state._isEnabled, state._isLocked) Then
                gfx.FillRectangle(brushGreen, CSng(point_temp.x), CSng(point_temp.y), CSng(SignalStateWidth), CSng(Height))
            Else
                gfx.FillRectangle(brushRed, CSng(point_temp.x), CSng(point_temp.y), CSng(SignalStateWidth), CSng(Height))
            End If
            ' Every cell gets a black divider on its left edge.
            gfx.DrawLine(Pens.Black, point_temp.getPoint, point_temp.getPoint + New SizeF(0, Height))
        Next

        ' The second pass fills the remaining right-hand slots with timesteps 0 to offset - 1. In
        ' the example, timestep 0 lands in slot 50 and timestep 9 in slot 59.
        For i As Integer = 0 To _offset - 1
            point_temp.x = _startPoint.x + SignalStateWidth * (_stopline._network.TimeSteps - _offset + i)

            Dim state As NetworkModel.ResettableFlowState = _stopline.Timesteps(i)
            If If(effectiveGreens, state._isEnabled, state._isLocked) Then
                gfx.FillRectangle(brushGreen, CSng(point_temp.x), CSng(point_temp.y), CSng(SignalStateWidth), CSng(Height))
            Else
                gfx.FillRectangle(brushRed, CSng(point_temp.x), CSng(point_temp.y), CSng(SignalStateWidth), CSng(Height))
            End If
            gfx.DrawLine(Pens.Black, point_temp.getPoint, point_temp.getPoint + New SizeF(0, Height))
        Next

        ' Outline: horizontal lines at the start and end points, then the left and right edges.
        ' Callers pass an end point one bar height below the start.
        gfx.DrawLine(Pens.Black, _startPoint.getPoint, _startPoint.getPoint + New SizeF(Width, 0))
        gfx.DrawLine(Pens.Black, _endPoint.getPoint, _endPoint.getPoint + New SizeF(Width, 0))
        gfx.DrawLine(Pens.Black, _startPoint.getPoint, _startPoint.getPoint + New SizeF(0, Height))
        gfx.DrawLine(Pens.Black, _startPoint.getPoint + New SizeF(Width, 0), _startPoint.getPoint + New SizeF(Width, Height))
        brushGreen.Dispose()
        brushRed.Dispose()
    End Sub
End Class
End Namespace
