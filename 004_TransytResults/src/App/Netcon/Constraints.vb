' Three pointer-driven tools for the network diagram, each built on InteractionBase and fed
' PickInput events. RectSelectionTool and RectZoomTool each register a button mode when
' constructed and record a drag rectangle only while their mode is current. They draw that
' rectangle in OnActivated, and on drop they either select the enclosed elements or fit the camera
' to the rectangle, then leave the mode. TooltipTool tracks the latest pointer input and finds the
' element under it through the octree. It draws a tooltip box whose opacity comes from the
' tooltip's Alpha. All three hold the shared NetconDataBase until Dispose clears it.
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports ArrowStyling
Imports App.Utilities
Imports App.Modes

Namespace App.Netcon

    ''' <summary>
    ''' Rectangle selection: a drag in RECT_SELECTION mode records start and end points, and the
    ''' drop selects the diagram elements inside the box and then switches to SELECTION mode.
    ''' </summary>
    Public Class RectSelectionTool
        Inherits InteractionBase

        Private _netconData As NetconDataBase = Nothing

        Private _startPoint As New Vector3D
        Private _endPoint As New Vector3D

        ''' <summary>
        ''' Goes from None to Dragging in OnDragStart and back to None in OnDrop. A drag start while
        ''' already Dragging is ignored.
        ''' </summary>
        Private _state As SelectionState = SelectionState.None

        Private _mode As ButtonMode

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        Public Sub New(netconDataIn As NetconDataBase)

            MyBase.New
            _netconData = netconDataIn
            ' The mode is tied to the cmdSelectRect button through the control's name, works at
            ' Segment level and shows a crosshair cursor. Every handler below acts only when
            ' NetconModes reports this mode's EnumName as current.
            _mode = New ButtonMode(
                "RECT_SELECTION",
                New List(Of String)(New String() {NetconData.OwnerForm.cmdSelectRect.Name}),
                Level.Segment,
                Cursors.Cross
            )
            netconDataIn.NetconModes.RegisterMode(_mode)

        End Sub

        Public Overrides Sub Dispose()

            MyBase.Dispose

            _netconData = Nothing

        End Sub

        Public Overrides Sub OnDragLeave(previous As PickInput, current As PickInput)
        End Sub

        Public Overrides Sub OnDragEnd(previous As PickInput, current As PickInput)
        End Sub

        Public Overrides Sub OnDragStart(previous As PickInput, current As PickInput)

            ' Both the mode and the state are checked, so neither a drag started in another mode
            ' nor a second start during a drag moves the points. The end point starts equal to the
            ' start, so a click without movement gives a zero-size box.
            If NetconData.NetconModes.CurrentMode.EnumName = _mode.EnumName AndAlso _state = SelectionState.None Then

                _startPoint = current.IntersectPoint
                _endPoint = _startPoint
                _state = SelectionState.Dragging

            End If

        End Sub

        Public Overrides Sub OnMove(previous As PickInput, current As PickInput)

            ' Only moves with the left button held update the end point; other buttons leave the
            ' rectangle as it was.
            If NetconData.NetconModes.CurrentMode.EnumName = _mode.EnumName AndAlso (_state = SelectionState.Dragging And current.Button = MouseButtons.Left) Then

                _endPoint = current.IntersectPoint

            End If

        End Sub

        Public Overrides Sub OnDrop(previous As PickInput, current As PickInput)

            If NetconData.NetconModes.CurrentMode.EnumName = _mode.EnumName AndAlso _state = SelectionState.Dragging Then

                ' The box is centred between the two corners, with half-extents taken from
                ' absolute differences, so the drag direction does not matter. Example: start
                ' (10,40) and end (30,20) give delta (20,-20), centre (20,30) and half-size
                ' (10,10). The depth half-size is fixed at 10 around the centre's z.
                Dim delta = _endPoint - _startPoint
                Dim center = (_endPoint - _startPoint) / 2 + _startPoint
                Dim halfSize = New Vector3D(Math.Abs(delta.x / 2), Math.Abs(delta.y / 2), 10)
                Dim box = New BoundingBox(center, halfSize)
                ' The octree query can return any pickable in the box; those that are not diagram
                ' elements are skipped below.
                Dim hits As ICollection(Of IPickable) = SpatialQueries.QueryBox(NetconData.Octree, box)
                Dim elements = New List(Of DiagramElement)()

                For Each pickable As IPickable In hits

                    If TypeOf pickable Is DiagramElement Then

                        Dim element As DiagramElement = CType(pickable, DiagramElement)

                        ' Elements for which HasState(1) returns True are left out of the
                        ' selection.
                        If Not CType(pickable, DiagramElement).HasState(1) Then
                            elements.Add(element)
                        End If

                    End If

                Next pickable

                ' Select replaces the current selection and reports it to the data file. The tool
                ' then hands over to SELECTION mode and resets its state so that a later drag can
                ' start.
                NetconData.SelectionManager.Select(elements, True)
                NetconData.NetconModes.CurrentMode = NetconData.NetconModes.GetMode("SELECTION")
                _state = SelectionState.None

            End If

        End Sub

        Public Overrides Sub OnDragOver(previous As PickInput, current As PickInput)
        End Sub

        Protected Overrides Sub OnActivated()

            ' Draws only during a drag. cornerA takes the end's x with the start's y, and cornerB
            ' takes the start's x with the end's y. Example: start (0,0) and end (4,2) give
            ' cornerA (4,0) and cornerB (0,2).
            If _state = SelectionState.Dragging Then

                Dim delta = _endPoint - _startPoint
                Dim cornerA = _startPoint + New Vector3D(delta.x, 0, 0)
                Dim cornerB = _endPoint - New Vector3D(delta.x, 0, 0)
                ' A translucent black quad fills the box first, then an opaque red line loop
                ' outlines it on top.
                OpenGL.GL.GLColor4f(0, 0, 0, 0.1F)
                OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                OpenGL.GL.GLVertex3d(_startPoint.x, _startPoint.y, _startPoint.z)
                OpenGL.GL.GLVertex3d(cornerB.x, cornerB.y, cornerB.z)
                OpenGL.GL.GLVertex3d(_endPoint.x, _endPoint.y, _endPoint.z)

                OpenGL.GL.GLVertex3d(cornerA.x, cornerA.y, cornerA.z)
                OpenGL.GL.GLEnd()

                OpenGL.GL.GLColor4f(1, 0, 0, 1)
                OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
                OpenGL.GL.GLVertex3d(_startPoint.x, _startPoint.y, _startPoint.z)
                OpenGL.GL.GLVertex3d(cornerA.x, cornerA.y, cornerA.z)
                OpenGL.GL.GLVertex3d(_endPoint.x, _endPoint.y, _endPoint.z)
                OpenGL.GL.GLVertex3d(cornerB.x, cornerB.y, cornerB.z)
                OpenGL.GL.GLEnd()

            End If

        End Sub

        Private Enum SelectionState
            None = 0
            Dragging = 1
            Completed = 2
        End Enum

    End Class

    ''' <summary>
    ''' Rectangle zoom: the same drag-and-draw cycle as RectSelectionTool under RECT_ZOOM mode, but
    ''' the drop fits the camera to the two corners and returns to the default mode.
    ''' </summary>
    Public Class RectZoomTool
        Inherits InteractionBase

        Private _netconData As NetconDataBase = Nothing

        Private _startPoint As New Vector3D
        Private _endPoint As New Vector3D

        Private _state As ZoomState = ZoomState.Idle

        Private _mode As ButtonMode

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        Public Sub New(netconDataIn As NetconDataBase)

            MyBase.New
            _netconData = netconDataIn
            ' The cursor is built from the zoom-rectangle image resource rather than taken from a
            ' system cursor.
            _mode = New ButtonMode(
                "RECT_ZOOM",
                New List(Of String)(New String() {NetconData.OwnerForm.cmdZoomRect.Name}),
                Level.Segment,
                ButtonMode.CursorFromImage(FrameworkNetcon.Resources.pic_zoomrect)
            )
            netconDataIn.NetconModes.RegisterMode(_mode)

        End Sub

        Public Overrides Sub Dispose()

            MyBase.Dispose

            _netconData = Nothing

        End Sub

        Public Overrides Sub OnDragLeave(previous As PickInput, current As PickInput)
        End Sub

        Public Overrides Sub OnDragEnd(previous As PickInput, current As PickInput)
        End Sub

        Public Overrides Sub OnDragOver(previous As PickInput, current As PickInput)
        End Sub

        Public Overrides Sub OnDragStart(previous As PickInput, current As PickInput)

            ' The guard matches the selection tool's: it acts only in RECT_ZOOM mode and only from
            ' Idle.
            If NetconData.NetconModes.CurrentMode.EnumName = _mode.EnumName AndAlso _state = ZoomState.Idle Then

                _startPoint = current.IntersectPoint
                _endPoint = current.IntersectPoint
                _state = ZoomState.Dragging

            End If

        End Sub

        Public Overrides Sub OnMove(previous As PickInput, current As PickInput)

            If NetconData.NetconModes.CurrentMode.EnumName = _mode.EnumName AndAlso (_state = ZoomState.Dragging And current.Button = MouseButtons.Left) Then

                _endPoint = current.IntersectPoint

            End If

        End Sub

        Public Overrides Sub OnDrop(previous As PickInput, current As PickInput)

            If NetconData.NetconModes.CurrentMode.EnumName = _mode.EnumName AndAlso _state = ZoomState.Dragging Then
                ' FitToBounds receives the raw start and end corners with 1 as its last argument;
                ' SelectionController passes 4 there when framing a single element. The state
                ' returns to Idle before the mode changes, so a new drag can begin.
                NetconData.Camera.FitToBounds(_startPoint, _endPoint, 1)
                _state = ZoomState.Idle
                NetconData.NetconModes.ApplyDefaultMode()
            End If

        End Sub

        Protected Overrides Sub OnActivated()

            ' Draws the same overlay as RectSelectionTool: a translucent fill, then a red outline
            ' through the four corners.
            If _state = ZoomState.Dragging Then

                Dim delta = _endPoint - _startPoint
                Dim cornerA = _startPoint + New Vector3D(delta.x, 0, 0)
                Dim cornerB = _endPoint - New Vector3D(delta.x, 0, 0)
                OpenGL.GL.GLColor4f(0, 0, 0, 0.1F)
                OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                OpenGL.GL.GLVertex3d(_startPoint.x, _startPoint.y, _startPoint.z)
                OpenGL.GL.GLVertex3d(cornerB.x, cornerB.y, cornerB.z)
                OpenGL.GL.GLVertex3d(_endPoint.x, _endPoint.y, _endPoint.z)

                OpenGL.GL.GLVertex3d(cornerA.x, cornerA.y, cornerA.z)
                OpenGL.GL.GLEnd()

                OpenGL.GL.GLColor4f(1, 0, 0, 1)
                OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
                OpenGL.GL.GLVertex3d(_startPoint.x, _startPoint.y, _startPoint.z)
                OpenGL.GL.GLVertex3d(cornerA.x, cornerA.y, cornerA.z)
                OpenGL.GL.GLVertex3d(_endPoint.x, _endPoint.y, _endPoint.z)
                OpenGL.GL.GLVertex3d(cornerB.x, cornerB.y, cornerB.z)
                OpenGL.GL.GLEnd()

            End If

        End Sub

        Private Enum ZoomState
            Idle = 0
            Dragging = 1
            Completed = 2
        End Enum

    End Class

    ''' <summary>
    ''' Hover tooltips. Pointer events only record the latest input. OnMove drops the tooltip once
    ''' the pointer leaves its element. OnActivated creates a tooltip for the element under the
    ''' pointer and draws it in screen space.
    ''' </summary>
    Public Class TooltipTool
        Inherits InteractionBase

        Private _netconData As NetconDataBase = Nothing

        ''' <summary>
        ''' _infoColour fills the inner box, and _infoTextColour is used for both the outer border
        ''' quad and the text.
        ''' </summary>
        Private _infoColour As Colour
        Private _infoTextColour As Colour

        ''' <summary>
        ''' A Nothing _hoverTooltip means no tooltip is shown. _lastInput is the position used for
        ''' the octree lookup and for placing the box.
        ''' </summary>
        Private _hoverTooltip As HoverTooltip = Nothing
        Private _lastInput As PickInput

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        Public Sub New(netconDataIn As NetconDataBase)

            MyBase.New
            _netconData = netconDataIn
            _infoColour = New Colour(SystemColors.Info)
            _infoTextColour = New Colour(SystemColors.InfoText)

        End Sub

        Public Overrides Sub Dispose()

            MyBase.Dispose

            _netconData = Nothing

        End Sub

        ''' <summary>
        ''' With both fields cleared, OnActivated looks nothing up until another input arrives.
        ''' </summary>
        Public Sub ClearHover()

            _lastInput = Nothing
            _hoverTooltip = Nothing

        End Sub

        ''' <summary>
        ''' Shows the given text at a screen position. Negative coordinates are clamped to 0, and an
        ''' input with no button is stored so that OnActivated draws at that spot.
        ''' </summary>
        Public Sub SetHoverTooltip(tooltipText As String, x As Integer, y As Integer)

            If x < 0 Then
                x = 0
            End If

            If y < 0 Then
                y = 0
            End If

            _lastInput = New PickInput(New Point(x, y), MouseButtons.None, NetconData.OpenGLView.OpenGLSurface.GLHeight)

            ' The tooltip is replaced only when none exists or its text differs, so repeated calls
            ' with the same text keep the existing object.
            If _hoverTooltip Is Nothing Or (_hoverTooltip IsNot Nothing AndAlso tooltipText <> _hoverTooltip.Tooltip) Then
                _hoverTooltip = New HoverTooltip(tooltipText)
            End If

        End Sub

        Public Overrides Sub OnDragLeave(previous As PickInput, current As PickInput)

            _lastInput = current

        End Sub

        Public Overrides Sub OnDragEnd(previous As PickInput, current As PickInput)

            _lastInput = current

        End Sub

        Public Overrides Sub OnDragStart(previous As PickInput, current As PickInput)

            _lastInput = current

        End Sub

        Public Overrides Sub OnMove(previous As PickInput, current As PickInput)

            ' The tooltip is re-checked only when the intersect point has moved. The lookup uses
            ' the previous input rather than current, so it tests the element that was under the
            ' pointer before this move; _lastInput is updated to current at the end.
            If _lastInput IsNot Nothing And _hoverTooltip IsNot Nothing Then
                If (_lastInput.IntersectPoint - current.IntersectPoint).Length() > 0 Then

                    Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, _lastInput)
                    Dim element As DiagramElement = Nothing

                    If hit IsNot Nothing AndAlso TypeOf hit Is DiagramElement Then
                        element = CType(hit, DiagramElement)
                    End If

                    ' No element, or a different element, drops the tooltip; OnActivated then
                    ' looks up whatever is under the pointer on its next call.
                    If element Is Nothing OrElse Not _hoverTooltip.IsSameItem(element) Then
                        _hoverTooltip = Nothing
                    End If

                End If
            End If

            _lastInput = current

        End Sub

        Public Overrides Sub OnDrop(previous As PickInput, current As PickInput)

            _lastInput = current

        End Sub

        Protected Overrides Sub OnActivated()

            ' With tooltips switched off in the view settings, nothing is created, cleared or
            ' drawn, and _hoverTooltip keeps its current value.
            If NetconData.GraphicsOptions.TooltipsSetting.Value Then

                ' A pressed button hides the tooltip, so none shows during drags. A new tooltip is
                ' looked up only when none exists.
                If _lastInput IsNot Nothing AndAlso _lastInput.Button <> MouseButtons.None Then

                    _hoverTooltip = Nothing

                ElseIf _hoverTooltip Is Nothing And _lastInput IsNot Nothing Then

                    Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, _lastInput)

                    If hit IsNot Nothing AndAlso TypeOf hit Is DiagramElement Then
                        _hoverTooltip = New HoverTooltip(CType(hit, DiagramElement))
                    End If

                End If

                ' A tooltip that reports itself disposed is dropped and not drawn this time; with
                ' no button pressed, the next call looks one up again.
                If _hoverTooltip IsNot Nothing AndAlso _hoverTooltip.Disposed Then
                    _hoverTooltip = Nothing
                End If

                If _hoverTooltip IsNot Nothing Then

                    Dim text As String = _hoverTooltip.Tooltip
                    Dim alpha As Double = _hoverTooltip.Alpha

                    ' Alpha 0 or Nothing text skips all drawing, including the matrix push and the
                    ' BeginOrtho2D/EndOrtho2D pair.
                    If alpha <> 0 AndAlso text IsNot Nothing Then

                        Dim separators() As String = {vbCrLf}
                        ' Lines are split on CR LF only, so a bare LF stays inside a single line.
                        Dim lines = text.Split(separators, StringSplitOptions.None)

                        ' Text size and scaling factor
                        Dim scale As Double = 15
                        ' Spacing between lines in units
                        Dim lineSpacing As Double = 0.1
                        Dim tooltipWidth As Double = 0
                        Dim tooltipHeight As Double = 0

                        For Each line In lines

                            Dim lineLength = NetconData.OpenGLView.FontNormal.ExtentX(line)
                            Dim lineHeight = NetconData.OpenGLView.FontNormal.ExtentY(line) + lineSpacing

                            If lineLength > tooltipWidth Then
                                tooltipWidth = lineLength
                            End If

                            tooltipHeight += lineHeight

                        Next

                        tooltipWidth = tooltipWidth * scale
                        tooltipHeight = tooltipHeight * scale

                        Dim viewWidth = NetconData.OpenGLView.OpenGLSurface.GLWidth
                        Dim viewHeight = NetconData.OpenGLView.OpenGLSurface.GLHeight

                        ' Paired with EndOrtho2D after the drawing; keep both outside the push/pop.
                        NetconData.OpenGLView.OpenGLSurface.BeginOrtho2D()

                        ' Everything up to GLPopMatrix is relative to the pointer position, and
                        ' the translations below add up on top of it.
                        OpenGL.GL.GLPushMatrix()

                        ' Flip the Y for popups (y points up)
                        OpenGL.GL.GLTranslated(_lastInput.ScreenPosition.x, viewHeight - _lastInput.ScreenPosition.y, 0)

                        Dim tooltipDesiredOffsetX As Double = 20
                        Dim tooltipDesiredOffsetY As Double = 20

                        ' Margin around the tooltip in screen coordinates
                        Dim tooltipMarginX As Double = 5

                        ' By default the box sits 20 right of and 20 below the pointer. If it
                        ' would cross the view edge minus a 20 margin, the offset is recomputed
                        ' and can turn negative, which moves the box to the other side. Example:
                        ' view 800 wide, pointer x 700, width 90: 700+90+20 = 810 > 780, so the
                        ' offset becomes 800-700-90-20 = -10.
                        If _lastInput.ScreenPosition.x + tooltipWidth + tooltipDesiredOffsetX > viewWidth - tooltipDesiredOffsetX Then
                            tooltipDesiredOffsetX = viewWidth - _lastInput.ScreenPosition.x - tooltipWidth - tooltipDesiredOffsetX
                        End If

                        If _lastInput.ScreenPosition.y + tooltipHeight + tooltipDesiredOffsetY > viewHeight - tooltipDesiredOffsetY Then
                            tooltipDesiredOffsetY = viewHeight - _lastInput.ScreenPosition.y - tooltipHeight - tooltipDesiredOffsetY
                        End If

                        OpenGL.GL.GLColor4d(0, 0, 0, alpha)

                        ' A leader line runs from the pointer to the box's top-left corner at the
                        ' chosen offset.
                        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
                        OpenGL.GL.GLVertex3d(0, 0, 0)
                        OpenGL.GL.GLVertex3d(tooltipDesiredOffsetX, -tooltipDesiredOffsetY, 0)
                        OpenGL.GL.GLEnd()

                        ' The origin moves to the box's bottom-left, height plus offset below the
                        ' pointer, so the quads can run from 0 up to tooltipHeight.
                        OpenGL.GL.GLTranslated(tooltipDesiredOffsetX, -(tooltipHeight + tooltipDesiredOffsetY), 0)

                        _infoTextColour.ApplyGlColorWithAlpha(alpha)

                        ' Draw the popup table background
                        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                        ' This outer quad extends 5 units beyond the text area in the text colour
                        ' and forms the border. The inner quad, with a margin of 4, in the info
                        ' colour covers all of it except a 1-unit rim.
                        OpenGL.GL.GLVertex3d(-tooltipMarginX, -tooltipMarginX, 0)
                        OpenGL.GL.GLVertex3d(tooltipWidth + tooltipMarginX, -tooltipMarginX, 0)
                        OpenGL.GL.GLVertex3d(tooltipWidth + tooltipMarginX, tooltipHeight + tooltipMarginX, 0)
                        OpenGL.GL.GLVertex3d(-tooltipMarginX, tooltipHeight + tooltipMarginX, 0)
                        OpenGL.GL.GLEnd()

                        _infoColour.ApplyGlColorWithAlpha(alpha)

                        ' Reduce the margin
                        tooltipMarginX = tooltipMarginX - 1

                        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                        OpenGL.GL.GLVertex3d(-tooltipMarginX, -tooltipMarginX, 0)
                        OpenGL.GL.GLVertex3d(tooltipWidth + tooltipMarginX, -tooltipMarginX, 0)
                        OpenGL.GL.GLVertex3d(tooltipWidth + tooltipMarginX, tooltipHeight + tooltipMarginX, 0)
                        OpenGL.GL.GLVertex3d(-tooltipMarginX, tooltipHeight + tooltipMarginX, 0)
                        OpenGL.GL.GLEnd()

                        ' The first line starts one scale step (15) below the top of the box.
                        OpenGL.GL.GLTranslated(0, tooltipHeight - scale, 0)

                        ' With only one line, lower it a little to
                        ' look more centred
                        If lines.Length = 1 Then
                            OpenGL.GL.GLTranslated(0, -(lineSpacing * scale / 2), 0)
                        End If

                        ' Scale the table using the GL modelview matrix
                        OpenGL.GL.GLScaled(scale, scale, 1)

                        ' The colour is set again because the inner quad left the background
                        ' colour current.
                        _infoTextColour.ApplyGlColorWithAlpha(alpha)

                        ' After GLScaled, both the printing and the per-line step are in font
                        ' units. A line containing <b> anywhere is printed bold with every <b>
                        ' removed; the step uses the normal font's height either way.
                        For Each line In lines

                            Dim bLineBold As Boolean = False

                            If line.Contains("<b>") Then
                                bLineBold = True
                                line = line.Replace("<b>", "")
                            End If

                            ' Draw the tooltip text
                            If bLineBold Then
                                NetconData.OpenGLView.FontBold.Print(line, -1, -1)
                            Else
                                NetconData.OpenGLView.FontNormal.Print(line, -1, -1)
                            End If

                            Dim lineHeight = NetconData.OpenGLView.FontNormal.ExtentY(line) + lineSpacing
                            OpenGL.GL.GLTranslated(0, -lineHeight, 0)

                        Next

                        OpenGL.GL.GLPopMatrix()

                        NetconData.OpenGLView.OpenGLSurface.EndOrtho2D()

                    End If

                End If
            End If
        End Sub

    End Class

End Namespace
