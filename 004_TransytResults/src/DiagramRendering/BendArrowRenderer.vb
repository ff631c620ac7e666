' Draws the interaction graphics of a bend and provides shared drawing helpers. The bend graphics
' are a control-point disc and a unit arrowhead, each recorded into its own display list. The
' helpers draw circles, discs, arcs, patterned bands, scaled dots, rings and thick mitred
' polylines. Activate rerecords a list only when the list reports that it needs calculation, or
' when MarkDirty has been called since the last activation, so geometry is rebuilt on change
' rather than every frame. The shared helpers issue immediate-mode OpenGL calls and can run inside
' a recording or directly, and several of them size their output by the camera's z position.
Namespace DiagramRendering
Public Class BendArrowRenderer
    Inherits InteractionBase
    ''' <summary>
    ''' Set once in the constructor and returned by the overridden NetconData property; Dispose
    ''' clears it.
    ''' </summary>
    Private _netconData As NetconDataBase = Nothing
    ''' <summary>
    ''' Starts True, so the first Activate records all three lists; MarkDirty sets it again and the
    ''' end of Activate clears it.
    ''' </summary>
    Protected _dirty As Boolean = True
    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property
    ''' <summary>
    ''' Each of the three lists is bound to the view's display list manager in the constructor and
    ''' filled by Activate: this one with the control-point disc, the other two with the filled and
    ''' outlined arrowhead.
    ''' </summary>
    Private _bendHandleList As App.DisplayLists.DisplayList
    Private _arrowBodyList As App.DisplayLists.DisplayList
    Private _arrowOutlineList As App.DisplayLists.DisplayList

    ''' <remarks>Centre of the top is at the origin</remarks>
    Public ReadOnly Property ArrowBodyDisplayList As App.DisplayLists.DisplayList
        Get
            Return _arrowBodyList
        End Get
    End Property

    ''' <summary>
    ''' Same triangle as the body list, drawn as a closed line loop, so the outline lines up with
    ''' the body when both are called.
    ''' </summary>
    Public ReadOnly Property ArrowOutlineDisplayList As App.DisplayLists.DisplayList
        Get
            Return _arrowOutlineList
        End Get
    End Property


    Public ReadOnly Property BendHandleDisplayList As App.DisplayLists.DisplayList
        Get
            Return _bendHandleList
        End Get
    End Property


    ''' <summary>
    ''' netconDataIn must already have an OpenGL view and surface, because all three lists are
    ''' created against that surface's display list manager here.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As NetconDataBase)
        _netconData = netconDataIn
        _bendHandleList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        _arrowBodyList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
        _arrowOutlineList = New App.DisplayLists.DisplayList(netconDataIn.OpenGLView.OpenGLSurface.DisplayListManager)
    End Sub

    ''' <summary>
    ''' Shadows rather than overrides the base Dispose, so it runs only when called through a
    ''' BendArrowRenderer reference; it releases the bend handle list.
    ''' </summary>
    Public Shadows Sub Dispose()
        _netconData = Nothing
        _bendHandleList.Dispose()
        _bendHandleList = Nothing
    End Sub

    Public Sub MarkDirty()
        _dirty = True
    End Sub

    Public Overrides Sub Activate()

        ' The flag is read before the base activation and cleared only after all three lists are
        ' handled, so one MarkDirty rerecords every list in this call.
        Dim wasDirty As Boolean = _dirty

        MyBase.Activate()

        If BendHandleDisplayList.RequiresCalculation Or wasDirty Then
            RecordBendHandle(BendHandleDisplayList)
        End If


        If ArrowBodyDisplayList.RequiresCalculation Or wasDirty Then
            RecordArrowBody(ArrowBodyDisplayList)
        End If

        If ArrowOutlineDisplayList.RequiresCalculation Or wasDirty Then
            RecordArrowOutline(ArrowOutlineDisplayList)
        End If


        _dirty = False
    End Sub

    Private Sub RecordBendHandle(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        OpenGL.GL.GLPushMatrix()
        Dim radius As Double = NetconData.GraphicsOptions.ControlPointRadius
        Dim segments As Integer

        ' Low quality gives a 5-sided handle, otherwise 15; showing hidden items forces 5 whatever
        ' the quality setting.
        If NetconData.GraphicsOptions.LowQuality = False Then
            segments = 15
        Else
            segments = 5
        End If

        If App.Common.AppState.ShowHiddenItems Then segments = 5
        ' The disc is recorded at the local origin, so whoever calls the list places the handle by
        ' transforming first.
        DrawDisc(radius, segments)

        OpenGL.GL.GLPopMatrix()
        displayList.EndRecording()
    End Sub

    Public Shared Sub DrawCircle(ByVal radius As Double, ByVal segments As Integer)
        DrawCircleLoop(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 0.0), radius, segments)
    End Sub

    ''' <summary>
    ''' Puts segments vertices at angles i × 2π / segments, measured clockwise from +y because x
    ''' uses Sin and y uses Cos; segments = 4 gives (0,r), (r,0), (0,−r), (−r,0) about the centre,
    ''' and the line loop joins the last to the first. z is always 0 whatever centre.z is, and with
    ''' zero segments the loop body never runs.
    ''' </summary>
    Public Shared Sub DrawCircleLoop(ByVal centre As Framework.GenericClasses.Geometry.Vector3D, ByVal radius As Double, ByVal segments As Integer)
        Dim stepAngle As Double = 6.2831853071795862 / segments
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
        Dim lastIndex As Integer = segments - 1
        For i As Integer = 0 To lastIndex
            Dim dx As Double = System.Math.Sin((i + 0.0) * stepAngle) * radius
            Dim dy As Double = System.Math.Cos((i + 0.0) * stepAngle) * radius
            OpenGL.GL.GLVertex3d(centre.x + dx, centre.y + dy, 0.0)
        Next
        OpenGL.GL.GLEnd()
    End Sub

    ''' <summary>
    ''' Same vertices as DrawCircleLoop, but GL_LINES joins them in separate pairs (0–1, 2–3, …), so
    ''' every other edge is drawn and the circle appears dashed; with an odd count the last vertex
    ''' has no partner and is dropped.
    ''' </summary>
    Public Shared Sub DrawCircleLines(ByVal centre As Framework.GenericClasses.Geometry.Vector3D, ByVal radius As Double, ByVal segments As Integer)
        Dim stepAngle As Double = 6.2831853071795862 / segments
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
        Dim lastIndex As Integer = segments - 1
        For i As Integer = 0 To lastIndex
            Dim dx As Double = System.Math.Sin((i + 0.0) * stepAngle) * radius
            Dim dy As Double = System.Math.Cos((i + 0.0) * stepAngle) * radius
            OpenGL.GL.GLVertex3d(centre.x + dx, centre.y + dy, 0.0)
        Next
        OpenGL.GL.GLEnd()
    End Sub

    Public Shared Sub DrawDisc(ByVal radius As Double, ByVal segments As Integer)
        DrawDiscWithOutline(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 0.0), radius, segments)
    End Sub

    Public Shared Sub DrawDiscWithOutline(ByVal centre As Framework.GenericClasses.Geometry.Vector3D, ByVal radius As Double, ByVal segments As Integer)
        Dim stepAngle As Double = 6.2831853071795862 / segments
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLE_FAN)
        OpenGL.GL.GLVertex3d(centre.x, centre.y, 0.0)
        Dim lastFanIndex As Integer = segments
        ' Runs to i = segments, one more than the loop versions, so the last rim vertex repeats
        ' the first and closes the fan. Rim y is centre.y − dy, so the fan starts at the bottom
        ' (0, −r) and runs anticlockwise.
        For i As Integer = 0 To lastFanIndex
            Dim dx As Double = System.Math.Sin((i + 0.0) * stepAngle) * radius
            Dim dy As Double = System.Math.Cos((i + 0.0) * stepAngle) * radius
            OpenGL.GL.GLVertex3d(centre.x + dx, centre.y - dy, 0.0)
        Next
        OpenGL.GL.GLEnd()
        ' The outline uses + dy, so it starts at the top and runs clockwise; it is left out while
        ' hidden items are shown.
        If App.Common.AppState.ShowHiddenItems = False Then
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
            Dim lastLoopIndex As Integer = segments - 1
            For j As Integer = 0 To lastLoopIndex
                Dim outlineDx As Double = System.Math.Sin((j + 0.0) * stepAngle) * radius
                Dim outlineDy As Double = System.Math.Cos((j + 0.0) * stepAngle) * radius
                OpenGL.GL.GLVertex3d(centre.x + outlineDx, centre.y + outlineDy, 0.0)
            Next
            OpenGL.GL.GLEnd()
        End If
    End Sub

    ''' <summary>
    ''' Fills the wedge from startAngle to endAngle (radians, clockwise from +y) in one colour. Each
    ''' step emits the far rim point, angle + stepAngle, then the near one, so consecutive fan
    ''' triangles overlap but together cover the wedge. Example: start 0, end π/2, step π/4 gives
    ''' lastAngle π/4, angles 0 and π/4, and rim points at π/4, 0, π/2, π/4. A negative stepAngle
    ''' walks downward through the else branch. The centre uses centre.z, the rim z = 0.
    ''' </summary>
    Public Shared Sub DrawArcFan(ByVal radius As Double, ByVal centre As Framework.GenericClasses.Geometry.Vector3D, ByVal colour As App.Utilities.Colour, ByVal startAngle As Double, ByVal endAngle As Double, ByVal stepAngle As Double)
        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLE_FAN)
        colour.ApplyGlColor()
        OpenGL.GL.GLVertex3d(centre.x, centre.y, centre.z)
        Dim firstAngle As Double = startAngle
        ' The walk stops one step short of endAngle because each step already reaches angle +
        ' stepAngle.
        Dim lastAngle As Double = endAngle - stepAngle
        Dim angleStep As Double = stepAngle
        Dim ascending As Boolean = angleStep >= 0.0
        Dim nextX As Double
        Dim nextY As Double
        Dim thisX As Double
        Dim thisY As Double
        If ascending Then
            Dim angle As Double = firstAngle
            While angle <= lastAngle
                nextX = centre.x + radius * System.Math.Sin(angle + stepAngle)
                nextY = centre.y + radius * System.Math.Cos(angle + stepAngle)
                colour.ApplyGlColor()
                OpenGL.GL.GLVertex3d(nextX, nextY, 0.0)
                thisX = centre.x + radius * System.Math.Sin(angle)
                thisY = centre.y + radius * System.Math.Cos(angle)
                colour.ApplyGlColor()
                OpenGL.GL.GLVertex3d(thisX, thisY, 0.0)
                angle = angle + angleStep
            End While
        Else
            Dim angle As Double = firstAngle
            While angle >= lastAngle
                nextX = centre.x + radius * System.Math.Sin(angle + stepAngle)
                nextY = centre.y + radius * System.Math.Cos(angle + stepAngle)
                colour.ApplyGlColor()
                OpenGL.GL.GLVertex3d(nextX, nextY, 0.0)
                thisX = centre.x + radius * System.Math.Sin(angle)
                thisY = centre.y + radius * System.Math.Cos(angle)
                colour.ApplyGlColor()
                OpenGL.GL.GLVertex3d(thisX, thisY, 0.0)
                angle = angle + angleStep
            End While
        End If
        OpenGL.GL.GLEnd()
        OpenGL.GL.GLPopMatrix()
    End Sub

    ''' <summary>
    ''' Splits the quad at the line joining the midpoints of edges 1–4 and 2–3, then patterns each
    ''' half outward from that centre line. The first half runs toward edge 1–2. The second runs
    ''' toward edge 4–3 with the pattern reversed and the fill winding flipped, so the two halves
    ''' mirror each other.
    ''' </summary>
    Public Shared Sub DrawPatternedBand(ByVal corner1 As Framework.GenericClasses.Geometry.Vector3D, ByVal corner2 As Framework.GenericClasses.Geometry.Vector3D, ByVal corner3 As Framework.GenericClasses.Geometry.Vector3D, ByVal corner4 As Framework.GenericClasses.Geometry.Vector3D, ByVal pattern As String, ByVal fillColour As App.Utilities.Colour, ByVal outlineColour As App.Utilities.Colour)
        Dim midStart As Framework.GenericClasses.Geometry.Vector3D = (corner4 - corner1) / 2 + corner1
        Dim midEnd As Framework.GenericClasses.Geometry.Vector3D = (corner3 - corner2) / 2 + corner2
        ' Reversal works character by character, which mirrors the order of comma-separated
        ' entries only while each entry is one character, e.g. "1,0,0" becomes "0,0,1".
        Dim chars As Char() = pattern.ToCharArray()
        System.Array.Reverse(chars)
        Dim reversedPattern As String = New String(chars)
        BendArrowRenderer.DrawPatternSegments(midStart, midEnd, corner2, corner1, pattern, fillColour, outlineColour, False)
        BendArrowRenderer.DrawPatternSegments(midStart, midEnd, corner3, corner4, reversedPattern, fillColour, outlineColour, True)
    End Sub

    ''' <summary>
    ''' Walks a line parallel to innerStart–innerEnd outward in 0.5-unit steps toward outerStart,
    ''' taking one comma-separated flag per step and cycling back to the first flag when they run
    ''' out. Each run of "1" flags becomes one quad. The line where the run starts is remembered,
    ''' and the quad is drawn when the flag changes to anything else, or at the outer edge if a run
    ''' is still open when the walk ends. Example: "1,1,0,0" opens a run at step 0 and closes it at
    ''' step 2, filling offsets 0 to 1.0, then leaves two steps empty before repeating.
    ''' </summary>
    Public Shared Sub DrawPatternSegments(ByVal innerStart As Framework.GenericClasses.Geometry.Vector3D, ByVal innerEnd As Framework.GenericClasses.Geometry.Vector3D, ByVal outerEnd As Framework.GenericClasses.Geometry.Vector3D, ByVal outerStart As Framework.GenericClasses.Geometry.Vector3D, ByVal pattern As String, ByVal fillColour As App.Utilities.Colour, ByVal outlineColour As App.Utilities.Colour, ByVal reversed As Boolean)
        Dim segmentFlags As String() = Split(pattern, ",", -1, CompareMethod.Text)
        Dim direction As Framework.GenericClasses.Geometry.Vector3D = outerStart - innerStart
        Dim bandWidth As Double = (outerStart - innerStart).Length()
        direction = direction.Normalized()
        Dim stepLength As Double = 0.5
        ' Half a step behind the inner edge; these starting values are drawn only if a flag other
        ' than "0" or "1" comes before any "1".
        Dim quadStart As Framework.GenericClasses.Geometry.Vector3D = innerStart - direction * stepLength
        Dim quadEnd As Framework.GenericClasses.Geometry.Vector3D = innerEnd - direction * stepLength
        Dim currentEnd As Framework.GenericClasses.Geometry.Vector3D = innerEnd
        Dim currentStart As Framework.GenericClasses.Geometry.Vector3D = innerStart
        Dim flagIndex As Integer = 0
        ' Both start at "0", so a leading "0" draws nothing and a leading "1" opens a run at the
        ' inner edge.
        Dim previousFlag As String = "0"
        Dim currentFlag As String = "0"
        ' The test measures from innerStart to the moving currentEnd, so the distance includes the
        ' length of the inner edge as well as the outward offset.
        While (currentEnd - innerStart).Length() < bandWidth
            previousFlag = currentFlag
            If flagIndex > segmentFlags.Length - 1 Then
                flagIndex = 0
            End If
            currentFlag = segmentFlags(flagIndex)
            flagIndex += 1
            If currentFlag <> previousFlag Then
                If currentFlag = "1" Then
                    quadStart = currentStart
                    quadEnd = currentEnd
                Else
                    If App.Common.AppState.ShowHiddenItems = False Then
                        fillColour.ApplyGlColor()
                        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                        ' The mirrored half lists the same corners in the opposite order, so its
                        ' filled quad keeps the same winding as the unreversed half; the outline
                        ' loop below needs no such swap.
                        If Not reversed Then
                            OpenGL.GL.GLVertex3d(quadStart.x, quadStart.y, quadStart.z)
                            OpenGL.GL.GLVertex3d(quadEnd.x, quadEnd.y, quadEnd.z)
                            OpenGL.GL.GLVertex3d(currentEnd.x, currentEnd.y, currentEnd.z)
                            OpenGL.GL.GLVertex3d(currentStart.x, currentStart.y, currentStart.z)
                        Else
                            OpenGL.GL.GLVertex3d(quadStart.x, quadStart.y, quadStart.z)
                            OpenGL.GL.GLVertex3d(currentStart.x, currentStart.y, currentStart.z)
                            OpenGL.GL.GLVertex3d(currentEnd.x, currentEnd.y, currentEnd.z)
                            OpenGL.GL.GLVertex3d(quadEnd.x, quadEnd.y, quadEnd.z)
                        End If
                        OpenGL.GL.GLEnd()
                    End If
                    ' The outline is drawn even when the fill is skipped for hidden items.
                    outlineColour.ApplyGlColor()
                    OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
                    OpenGL.GL.GLVertex3d(quadStart.x, quadStart.y, quadStart.z)
                    OpenGL.GL.GLVertex3d(quadEnd.x, quadEnd.y, quadEnd.z)
                    OpenGL.GL.GLVertex3d(currentEnd.x, currentEnd.y, currentEnd.z)
                    OpenGL.GL.GLVertex3d(currentStart.x, currentStart.y, currentStart.z)
                    OpenGL.GL.GLEnd()
                End If
            End If
            currentEnd = currentEnd + direction * stepLength
            currentStart = currentStart + direction * stepLength
        End While
        ' A run still open at the end is closed against the outer edge rather than the last step
        ' line, so the final filled strip reaches the band boundary exactly.
        If currentFlag = "1" Then
            If App.Common.AppState.ShowHiddenItems = False Then
                fillColour.ApplyGlColor()
                OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                If Not reversed Then
                    OpenGL.GL.GLVertex3d(quadStart.x, quadStart.y, quadStart.z)
                    OpenGL.GL.GLVertex3d(quadEnd.x, quadEnd.y, quadEnd.z)
                    OpenGL.GL.GLVertex3d(outerEnd.x, outerEnd.y, outerEnd.z)
                    OpenGL.GL.GLVertex3d(outerStart.x, outerStart.y, outerStart.z)
                Else
                    OpenGL.GL.GLVertex3d(quadStart.x, quadStart.y, quadStart.z)
                    OpenGL.GL.GLVertex3d(outerStart.x, outerStart.y, outerStart.z)
                    OpenGL.GL.GLVertex3d(outerEnd.x, outerEnd.y, outerEnd.z)
                    OpenGL.GL.GLVertex3d(quadEnd.x, quadEnd.y, quadEnd.z)
                End If
                OpenGL.GL.GLEnd()
            End If
            outlineColour.ApplyGlColor()
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
            OpenGL.GL.GLVertex3d(quadStart.x, quadStart.y, quadStart.z)
            OpenGL.GL.GLVertex3d(quadEnd.x, quadEnd.y, quadEnd.z)
            OpenGL.GL.GLVertex3d(outerEnd.x, outerEnd.y, outerEnd.z)
            OpenGL.GL.GLVertex3d(outerStart.x, outerStart.y, outerStart.z)
            OpenGL.GL.GLEnd()
        End If
    End Sub

    ''' <summary>
    ''' A fixed factor that, multiplied by camera z, turns a size into world units: size 5 at camera
    ''' z 1000 gives 0.004 × 5 × 1000 = 20.
    ''' </summary>
    Private Shared Function GetScaleFactor() As Double
        Return 0.004
    End Function

    Public Shared Sub DrawScaledDot(ByVal position As Framework.GenericClasses.Geometry.Vector3D, ByVal colour As App.Utilities.Colour, ByVal size As Double, ByVal reserved As Double, ByVal camera As Flythrough.CameraControllerBase)

        ' The radius grows in proportion to the camera's z; CSng rounds that z to single precision
        ' before the multiplication.
        Dim radius As Double = BendArrowRenderer.GetScaleFactor() * size * CSng(camera.Position.z)
        Dim stepAngle As Double = 0.41887902047863906
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLE_FAN)
        colour.ApplyGlColorWithAlpha(1.0)
        OpenGL.GL.GLVertex3d(position.x, position.y, position.z)
        colour.ApplyGlColorWithAlpha(1.0)
        ' Sixteen rim vertices (i = 0 to 15) at multiples of stepAngle, with y mirrored by − dy as
        ' in DrawDiscWithOutline; the whole fan lies at position.z.
        Dim lastIndex As Integer = 15
        For i As Integer = 0 To lastIndex
            Dim dx As Double = System.Math.Sin((i + 0.0) * stepAngle) * radius
            Dim dy As Double = System.Math.Cos((i + 0.0) * stepAngle) * radius
            OpenGL.GL.GLVertex3d(position.x + dx, position.y - dy, position.z)
        Next
        colour.ApplyGlColorWithAlpha(1.0)
        OpenGL.GL.GLEnd()
    End Sub

    Public Shared Sub DrawRingStrip(ByVal centre As Framework.GenericClasses.Geometry.Vector3D, ByVal colour As App.Utilities.Colour, ByVal innerRadius As Double, ByVal outerRadius As Double, ByVal reserved As Double, ByVal camera As Flythrough.CameraControllerBase)
        Dim ringWidth As Double = outerRadius - innerRadius
        ' Only the ring's width is scaled by camera z; the inner radius stays in world units.
        ' Example: inner 10, outer 12, camera z 500 gives width 2, so 0.004 × 2 × 500 = 4 and the
        ' drawn outer radius is 14.
        outerRadius = innerRadius + BendArrowRenderer.GetScaleFactor() * ringWidth * CSng(camera.Position.z)
        Dim stepAngle As Double = 0.41887902047863906
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLE_STRIP)
        Dim index As Integer = 0
        colour.ApplyGlColor()
        ' Strip order is outer(0), then inner(index) and outer(index + 1) for index 0 to 14, then
        ' inner(15). That makes 32 vertices and 30 triangles, each outer vertex one stepAngle
        ' ahead of the inner vertex before it.
        OpenGL.GL.GLVertex3d(centre.x + System.Math.Sin(0.0) * outerRadius, centre.y + System.Math.Cos(0.0) * outerRadius, centre.z)
        Do While index <= 14
            colour.ApplyGlColor()
            Dim innerX As Double = System.Math.Sin((index + 0.0) * stepAngle) * innerRadius
            Dim innerY As Double = System.Math.Cos((index + 0.0) * stepAngle) * innerRadius
            OpenGL.GL.GLVertex3d(centre.x + innerX, centre.y + innerY, centre.z)
            colour.ApplyGlColor()
            Dim outerX As Double = System.Math.Sin((index + 1.0) * stepAngle) * outerRadius
            Dim outerY As Double = System.Math.Cos((index + 1.0) * stepAngle) * outerRadius
            OpenGL.GL.GLVertex3d(centre.x + outerX, centre.y + outerY, centre.z)
            index += 1
        Loop
        colour.ApplyGlColor()
        Dim lastX As Double = System.Math.Sin((index + 0.0) * stepAngle) * innerRadius
        Dim lastY As Double = System.Math.Cos((index + 0.0) * stepAngle) * innerRadius
        OpenGL.GL.GLVertex3d(centre.x + lastX, centre.y + lastY, centre.z)
        OpenGL.GL.GLEnd()
    End Sub

    Public Shared Sub DrawPolyline(ByVal colour As App.Utilities.Colour, ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal width As Double, ByVal camera As Flythrough.CameraControllerBase)
        ' Each consecutive pair becomes its own thick segment, so n points give n − 1 separate
        ' pieces with no mitred joins between them; fewer than two points draw nothing.
        If points.Count >= 2 Then
            Dim lastIndex As Integer = points.Count - 2
            For i As Integer = 0 To lastIndex
                BendArrowRenderer.DrawThickSegment(colour, points(i), points(i + 1), width, camera)
            Next
        End If
    End Sub

    Public Shared Sub DrawThickSegment(ByVal colour As App.Utilities.Colour, ByVal startPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal endPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal width As Double, ByVal camera As Flythrough.CameraControllerBase)
        Dim scaledWidth As Double = BendArrowRenderer.GetScaleFactor() * width * CSng(camera.Position.z)
        ' Doubling each endpoint gives DrawThickOutline the four points it requires, and the
        ' zero-length neighbour directions send DrawMitredSegment into its fallback branches for a
        ' lone segment.
        Dim list As New List(Of Framework.GenericClasses.Geometry.Vector3D)()
        list.Add(startPoint)
        list.Add(startPoint)
        list.Add(endPoint)
        list.Add(endPoint)
        ' A fresh colour built from the GDI components serves as both the inner and outer colour,
        ' so the segment is one flat colour.
        Dim segmentColour As New App.Utilities.Colour(colour.RedGdi, colour.GreenGdi, colour.BlueGdi, colour.AlphaGdi)
        BendArrowRenderer.DrawThickOutline(list, segmentColour, segmentColour, scaledWidth)
    End Sub

    Public Shared Sub DrawThickPolyline(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal colour As App.Utilities.Colour, ByVal width As Double, ByVal camera As Flythrough.CameraControllerBase)
        ' points must hold at least four entries or DrawThickOutline throws; the list is treated
        ' as a closed loop, so the last point is joined back to the first.
        Dim scaledWidth As Double = BendArrowRenderer.GetScaleFactor() * width * CSng(camera.Position.z)
        Dim transparentColour As New App.Utilities.Colour(colour.RedGdi, colour.GreenGdi, colour.BlueGdi, 0.0)
        BendArrowRenderer.DrawThickOutline(points, colour, colour, scaledWidth)
    End Sub

    Private Shared Sub DrawThickOutline(ByVal points As List(Of Framework.GenericClasses.Geometry.Vector3D), ByVal innerColour As App.Utilities.Colour, ByVal outerColour As App.Utilities.Colour, ByVal width As Double)
        ' Four is the minimum because each edge needs its own two ends plus one neighbour on each
        ' side.
        If points.Count < 4 Then
            Throw New System.Exception("Too Few Points")
        End If

        ' Treats the list as closed: step i draws the edge points(i+1)→points(i+2), with points(i)
        ' and points(i+3) as neighbours. Indices wrap by one subtraction of Count, which is enough
        ' because Count ≥ 4 keeps i + 3 below 2 × Count. With four points, i = 2 draws the closing
        ' edge 3→0 and i = 3 draws 0→1.
        Dim lastIndex As Integer = points.Count - 1
        For i As Integer = 0 To lastIndex
            Dim index0 As Integer = i
            Dim index1 As Integer = i + 1
            Dim index2 As Integer = i + 2
            Dim index3 As Integer = i + 3
            If index1 > (points.Count - 1) Then
                index1 -= points.Count
            End If
            If index2 > (points.Count - 1) Then
                index2 -= points.Count
            End If
            If index3 > (points.Count - 1) Then
                index3 -= points.Count
            End If
            BendArrowRenderer.DrawMitredSegment(points(index0), points(index1), points(index2), points(index3), innerColour, outerColour, width)
        Next
        ' Leaves the current colour opaque red and the normal +z for whatever GL drawing follows.
        OpenGL.GL.GLColor4f(1.0F, 0.0F, 0.0F, 1.0F)
        OpenGL.GL.GLNormal3d(0.0, 0.0, 1.0)
    End Sub

    Private Shared Sub DrawMitredSegment(ByVal previousPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal startPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal endPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal nextPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal innerColour As App.Utilities.Colour, ByVal outerColour As App.Utilities.Colour, ByVal width As Double)
        ' Unit directions of the incoming edge, the edge itself and the outgoing edge. A repeated
        ' point makes one of them zero length, and the fallbacks below replace it; when both
        ' fallbacks in a block apply, the second assignment wins.
        Dim dirIn As Framework.GenericClasses.Geometry.Vector3D = (startPoint - previousPoint).Normalized()
        Dim dirMid As Framework.GenericClasses.Geometry.Vector3D = (endPoint - startPoint).Normalized()
        Dim dirOut As Framework.GenericClasses.Geometry.Vector3D = (nextPoint - endPoint).Normalized()
        If dirIn.Length() = 0.0 Then
            If dirOut.Length() <> 0.0 Then
                dirIn = New Framework.GenericClasses.Geometry.Vector3D(-dirOut.x, -dirOut.y, -dirOut.z)
            End If
            If dirMid.Length() <> 0.0 Then
                dirIn = dirMid.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, -1.0))
            End If
        End If
        If dirMid.Length() = 0.0 Then
            If dirOut.Length() <> 0.0 Then
                dirMid = dirOut.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, -1.0))
            End If
            If dirIn.Length() <> 0.0 Then
                dirMid = dirIn.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 1.0))
            End If
        End If
        If dirOut.Length() = 0.0 Then
            If dirIn.Length() <> 0.0 Then
                dirOut = New Framework.GenericClasses.Geometry.Vector3D(-dirIn.x, -dirIn.y, -dirIn.z)
            End If
            If dirMid.Length() <> 0.0 Then
                dirOut = dirMid.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 1.0))
            End If
        End If
        ' Taking Cross as the usual right-handed product, crossing with +z turns a direction 90°
        ' clockwise, e.g. (1,0,0) gives (0,−1,0). The offsets below apply −width, so the band lies
        ' on the left of the path, and each end moves along the average of its two adjoining
        ' normals to form a mitre.
        Dim normalIn As Framework.GenericClasses.Geometry.Vector3D = dirIn.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 1.0))
        Dim normalMid As Framework.GenericClasses.Geometry.Vector3D = dirMid.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 1.0))
        Dim normalOut As Framework.GenericClasses.Geometry.Vector3D = dirOut.Cross(New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 1.0))
        ' Example with the doubled points from DrawThickSegment, (0,0), (0,0), (10,0), (10,0), and
        ' width 2: the fallbacks give dirIn (0,1,0) and dirOut (0,−1,0). That puts offsetStart at
        ' about (−1.41, 1.41) and offsetEnd at about (11.41, 1.41), so the far edge sits 1.41
        ' above the path and flares 45° past each end.
        Dim offsetStart As Framework.GenericClasses.Geometry.Vector3D = startPoint + (normalIn + normalMid).Normalized() * -width
        Dim offsetEnd As Framework.GenericClasses.Geometry.Vector3D = endPoint + (normalMid + normalOut).Normalized() * -width
        ' When a point comes back, the band becomes a triangle from the segment to that point
        ' instead of a quad. The inner colour goes on the path edge and the outer colour on the
        ' far side, so the two colours shade across the width.
        Dim intersection As Framework.GenericClasses.Geometry.Vector3D = App.Geometry.PolylineGeometry.GetRayLineIntersection(startPoint, offsetStart, endPoint, offsetEnd)
        If intersection Is Nothing Then
            OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
            innerColour.ApplyGlColor()
            OpenGL.GL.GLVertex3d(startPoint.x, startPoint.y, startPoint.z)
            OpenGL.GL.GLVertex3d(endPoint.x, endPoint.y, endPoint.z)
            outerColour.ApplyGlColor()
            OpenGL.GL.GLVertex3d(offsetEnd.x, offsetEnd.y, offsetEnd.z)
            OpenGL.GL.GLVertex3d(offsetStart.x, offsetStart.y, offsetStart.z)
            OpenGL.GL.GLEnd()
        Else
            OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
            innerColour.ApplyGlColor()
            OpenGL.GL.GLVertex3d(startPoint.x, startPoint.y, startPoint.z)
            OpenGL.GL.GLVertex3d(endPoint.x, endPoint.y, endPoint.z)
            outerColour.ApplyGlColor()
            OpenGL.GL.GLVertex3d(intersection.x, intersection.y, intersection.z)
            OpenGL.GL.GLEnd()
        End If
    End Sub

    ''' <summary>
    ''' Shared, so the recorded geometry depends on nothing in the instance; only the list passed in
    ''' is filled.
    ''' </summary>
    Private Shared Sub RecordArrowBody(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        BendArrowRenderer.DrawArrowHeadFilled()
        displayList.EndRecording()
    End Sub

    Private Shared Sub RecordArrowOutline(ByVal displayList As App.DisplayLists.DisplayList)
        displayList.BeginRecording()
        BendArrowRenderer.DrawArrowHeadOutline()
        displayList.EndRecording()
    End Sub

    ''' <summary>
    ''' Unit arrowhead pointing along +x: tip at the origin, base on x = −1 from y = −1 to y = +1.
    ''' </summary>
    Public Shared Sub DrawArrowHeadFilled()
        Dim tip As New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 0.0)
        Dim upperCorner As New Framework.GenericClasses.Geometry.Vector3D(-1.0, +1.0, 0.0)
        Dim lowerCorner As New Framework.GenericClasses.Geometry.Vector3D(-1.0, -1.0, 0.0)

        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
        OpenGL.GL.GLVertex3d(tip.x, tip.y, tip.z)
        OpenGL.GL.GLVertex3d(upperCorner.x, upperCorner.y, upperCorner.z)
        OpenGL.GL.GLVertex3d(lowerCorner.x, lowerCorner.y, lowerCorner.z)
        OpenGL.GL.GLEnd()

    End Sub

    Public Shared Sub DrawArrowHeadOutline()
        Dim tip As New Framework.GenericClasses.Geometry.Vector3D(0.0, 0.0, 0.0)
        Dim upperCorner As New Framework.GenericClasses.Geometry.Vector3D(-1.0, +1.0, 0.0)
        Dim lowerCorner As New Framework.GenericClasses.Geometry.Vector3D(-1.0, -1.0, 0.0)

        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
        OpenGL.GL.GLVertex3d(tip.x, tip.y, tip.z)
        OpenGL.GL.GLVertex3d(upperCorner.x, upperCorner.y, upperCorner.z)
        OpenGL.GL.GLVertex3d(lowerCorner.x, lowerCorner.y, lowerCorner.z)
        OpenGL.GL.GLEnd()
    End Sub

    ''' <summary>
    ''' A thick line is 3 × camera z wide. Every call, thick or not, resets the width to
    ''' camera.NormalLineWidth afterwards, so later drawing does not inherit it.
    ''' </summary>
    Public Shared Sub DrawLine(ByVal startPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal endPoint As Framework.GenericClasses.Geometry.Vector3D, ByVal thick As Boolean, ByVal camera As Flythrough.CameraControllerBase)
        If thick Then
            OpenGL.GL.GLLineWidth(3.0 * camera.Position.z)
        End If
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
        OpenGL.GL.GLVertex3d(startPoint.x, startPoint.y, startPoint.z)
        OpenGL.GL.GLVertex3d(endPoint.x, endPoint.y, endPoint.z)
        OpenGL.GL.GLEnd()
        OpenGL.GL.GLLineWidth(camera.NormalLineWidth)
    End Sub

End Class
End Namespace
