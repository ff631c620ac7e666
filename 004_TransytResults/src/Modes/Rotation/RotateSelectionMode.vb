' Implements an interactive rotate tool for the network diagram: the constructor registers a
' rotation button mode, and the drag handlers turn a pointer drag into a rotation about the point
' where the drag began. OnDragStart records the start point and resets the accumulated angle. Each
' OnMove derives an angle from the drag direction and applies only the change since the previous
' move, and OnDrop ends the drag and returns to the default mode. Two type-dispatch helpers map
' selected elements to the positions to move and the nodes to rebuild, and OnActivated draws a
' dial showing the current angle while a drag is in progress.
Imports DiagramNodes
Imports TransytDiagram
Imports Positioning
Imports App.Graphics
Imports ArrowStyling
Imports DiagramRendering
Imports App.Views
Imports App.Modes
Imports AuditTrail
Imports ProjectResources
Imports Localisation
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports TRANSYTNetcon.Netcon
Imports OpenGL
Imports Framework.GenericClasses
Imports Framework.DataFileNS

Namespace Modes.Rotation
''' <summary>
''' Every drag handler acts only while this instance's rotation mode is the current mode, compared
''' by EnumName, so drags in other modes pass through untouched.
''' </summary>
Public Class RotateSelectionMode
    Inherits InteractionBase

    ''' <summary>
    ''' Held as the Transyt-specific view and exposed through both NetconData and NetconDataTransyt;
    ''' the handlers dereference it, so they rely on it being set until Dispose clears it.
    ''' </summary>
    Private netconView As TransytNetconView = Nothing
    ''' <summary>
    ''' Chooses what a drag rotates: RotateSelection acts only for SelectionOnly, and OnDrop's pass
    ''' over all traffic nodes and links runs only for WholeDiagram.
    ''' </summary>
    Private currentRotateScope As RotateScope = RotateScope.SelectionOnly
    ''' <summary>
    ''' Idle until OnDragStart accepts a drag; OnMove, OnDrop and OnActivated act only while
    ''' Dragging.
    ''' </summary>
    Private currentDragPhase As DragPhase = DragPhase.Idle
    ''' <summary>
    ''' Screen positions from the pick input; dragStart also fixes the rotation centre, and
    ''' dragCurrent is the latest move position, which OnDrop reuses instead of the drop position.
    ''' </summary>
    Private dragStart As New Geometry.Vector3D(0, 0, 0)
    Private dragCurrent As New Geometry.Vector3D(0, 0, 0)
    ''' <summary>
    ''' Angle already applied during this drag, so each move rotates by the difference only; e.g.
    ''' angles 0.2 then 0.5 rotate by 0.2 then 0.3, totalling 0.5.
    ''' </summary>
    Private lastAngle As Double = 0
    ''' <summary>
    ''' Registered with the view's mode manager in the constructor; its EnumName is the key every
    ''' handler compares with the current mode.
    ''' </summary>
    Private rotationButtonMode As ButtonMode

    ''' <summary>
    ''' Both properties return the same view: this one satisfies the base class's NetconDataBase
    ''' contract, the other gives typed access to the Transyt diagram data used by OnDrop.
    ''' </summary>
    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return netconView
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
        Get
            Return netconView
        End Get
    End Property

    ''' <summary>
    ''' Needs netconDataIn and its OwnerForm to be set, since the mode is built from the form's
    ''' rotate button name before it is registered.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As TransytNetconView)
        MyBase.New()

        netconView = netconDataIn
        ' Binds the mode to the rotate button by its control name, at segment level, with a cursor
        ' made from the rotation icon.
        rotationButtonMode = New ButtonMode("ROTATION_VIEW", New List(Of String)(New String() {netconView.OwnerForm.cmdRotateView.Name}), Level.Segment, ButtonMode.CursorFromImage(ResourceAssets.ico_rotation.ToBitmap))
        netconDataIn.NetconModes.RegisterMode(rotationButtonMode)
    End Sub


    ''' <summary>
    ''' Calls the base Dispose before dropping the view reference.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()

        netconView = Nothing
    End Sub

    ''' <summary>
    ''' Drag leave, end and over need no action: rotation is driven entirely by OnDragStart, OnMove
    ''' and OnDrop.
    ''' </summary>
    Public Overrides Sub OnDragLeave(ByVal objectInfoOld As PickInput, ByVal objectInfoNew As PickInput)

    End Sub

    Public Overrides Sub OnDragEnd(ByVal objectInfoOld As PickInput, ByVal objectInfoNew As PickInput)

    End Sub

    Public Overrides Sub OnDragOver(ByVal objectInfoOld As PickInput, ByVal objectInfoNew As PickInput)

    End Sub

    Public Overrides Sub OnDragStart(ByVal objectInfoOld As PickInput, ByVal objectInfoNew As PickInput)
        ' A second start while already Dragging is ignored, so a drag in progress cannot restart
        ' midway and lose its accumulated lastAngle.
        If NetconData.NetconModes.CurrentMode.EnumName = rotationButtonMode.EnumName AndAlso currentDragPhase = DragPhase.Idle Then
            dragStart = objectInfoNew.ScreenPosition
            dragCurrent = objectInfoNew.ScreenPosition
            currentDragPhase = DragPhase.Dragging
            ' Resetting lastAngle makes the first OnMove apply its full angle as the delta.
            lastAngle = 0
            ' Logs one translated entry in the data file's event log per accepted drag.
            EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Rotate Selection"), "", EventLogging.EnumEventType.None)

        End If

    End Sub

    Public Overrides Sub OnMove(ByVal objectInfoOld As PickInput, ByVal objectInfoNew As PickInput)
        If NetconData.NetconModes.CurrentMode.EnumName = rotationButtonMode.EnumName AndAlso currentDragPhase = DragPhase.Dragging Then
            dragCurrent = objectInfoNew.ScreenPosition
            ' The centre is the drag start converted to OpenGL coordinates, so the diagram pivots
            ' about the point first pressed, while the direction is taken in screen coordinates.
            Dim center = NetconData.OpenGLView.OpenGLSurface.ToGlCoordinates(dragStart)
            Dim direction = (dragStart - dragCurrent).Normalized

            ' With the pointer back on the start point the difference is a zero vector; falling
            ' back to the up vector, which is also the angle's reference, keeps the angle defined.
            If direction.Length = 0 Then direction = New Geometry.Vector3D(0, 1, 0)

            ' Angle of the drag direction relative to straight up, as given by SignedAngleX;
            ' ApplyRotation turns it into an incremental turn about the centre.
            Dim angle = direction.SignedAngleX(New Geometry.Vector3D(0, 1, 0))
            ApplyRotation(center, angle)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the angle from the last position seen by OnMove. The selection has already been
    ''' rotated step by step, so the full angle is used here only for the whole-diagram pass.
    ''' </summary>
    Public Overrides Sub OnDrop(ByVal objectInfoOld As PickInput, ByVal objectInfoNew As PickInput)
        If NetconData.NetconModes.CurrentMode.EnumName = rotationButtonMode.EnumName AndAlso currentDragPhase = DragPhase.Dragging Then

            Dim direction = (dragStart - dragCurrent).Normalized
            If direction.Length = 0 Then direction = New Geometry.Vector3D(0, 1, 0)

            Dim angle = direction.SignedAngleX(New Geometry.Vector3D(0, 1, 0))
            Dim center = NetconData.OpenGLView.OpenGLSurface.ToGlCoordinates(dragStart)
            ' Chains a translation to the centre, a z rotation by minus the full angle and a
            ' translation back, so the turn is about the centre rather than the origin.
            Dim transform As Matrix4 = New Matrix4()

            transform = transform.Translate(center)
            transform = transform.RotateAxis(New Geometry.Vector3D(0, 0, 1), -angle)
            transform = transform.Translate(New Geometry.Vector3D(0, 0, 0) - center)
            If currentRotateScope = RotateScope.WholeDiagram Then

                ' Each traffic node is transformed, committed and told to rebuild its display.
                For Each trafficNode In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.TrafficNodes
                    trafficNode.Position.RawValue = transform * trafficNode.Position.RawValue
                    trafficNode.Position.Commit()
                    trafficNode.RaiseRebuildEvent()
                Next

                ' For each link only the line's start bend and, when that bend has an end segment,
                ' the segment's end bend are moved; the segment and link are rebuilt so their
                ' drawing follows the moved bends.
                For Each link In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Links
                    Dim bend = link.line.StartBend
                    bend.Position.RawValue = transform * bend.Position.RawValue
                    bend.Position.Commit()
                    If bend.EndSegment IsNot Nothing Then
                        bend.EndSegment.RaiseRebuildEvent()
                        bend = bend.EndSegment.EndBend
                        bend.Position.RawValue = transform * bend.Position.RawValue
                        bend.Position.Commit()
                        bend.RaiseRebuildEvent()
                    End If
                    link.RaiseRebuildEvent()
                Next


            End If
            ' Returning to Idle before ApplyDefaultMode lets the next OnDragStart begin a new drag.
            currentDragPhase = DragPhase.Idle
            NetconData.NetconModes.ApplyDefaultMode()

        End If
    End Sub

    ''' <summary>
    ''' While a rotation drag is in progress, recomputes the angle as OnMove does and draws the dial
    ''' at the drag start; otherwise it draws nothing.
    ''' </summary>
    Protected Overrides Sub OnActivated()
        If NetconData.NetconModes.CurrentMode.EnumName = rotationButtonMode.EnumName AndAlso currentDragPhase = DragPhase.Dragging Then
            Dim center = NetconData.OpenGLView.OpenGLSurface.ToGlCoordinates(dragStart)
            Dim direction = (dragStart - dragCurrent).Normalized

            If direction.Length = 0 Then direction = New Geometry.Vector3D(0, 1, 0)

            Dim angle = direction.SignedAngleX(New Geometry.Vector3D(0, 1, 0))
            DrawRotationIndicator(angle, center)
        End If

    End Sub


    ''' <summary>
    ''' Rotates by angle minus lastAngle, the part not yet applied, then stores angle so the next
    ''' call continues from it; the z rotation is negated, as in OnDrop.
    ''' </summary>
    Private Sub ApplyRotation(ByVal center As Geometry.Vector3D, ByVal angle As Double)
        Dim transform As Matrix4 = New Matrix4()
        transform = transform.Translate(center)
        transform = transform.RotateAxis(New Geometry.Vector3D(0, 0, 1), -(angle - lastAngle))
        transform = transform.Translate(New Geometry.Vector3D(0, 0, 0) - center)
        RotateSelection(transform)
        lastAngle = angle
    End Sub


    ''' <summary>
    ''' Maps a selected element to the position vectors a rotation should move. Checks run in order
    ''' and the first matching type returns; an element matching none yields an empty array and
    ''' contributes nothing.
    ''' </summary>
    Private Shared Function GetPositions(ByVal element As DiagramElement) As IEnumerable(Of PositionVector)
        If TypeOf element Is TrafficNodeDisplay Then
            Dim nodeDisplay = DirectCast(element, TrafficNodeDisplay)
            Return {nodeDisplay.TrafficNode.Position}
        End If


        If TypeOf element Is NetconBend Then
            ' A bend on a source connector moves the connector's Bezier end points and projections
            ' with it, but only when the whole connection is selected; otherwise this branch
            ' returns nothing and the element goes on to the remaining checks.
            If TypeOf element.DiagramObject.Parent.Parent Is SourceConnector Then
                If DirectCast(DirectCast(element, NetconBend).Parent.Parent, ViewObjectConnection).IsFullySelected() Then
                    Dim diagramObjectConnection = DirectCast(element.DiagramObject.Parent.Parent, SourceConnector)
                    Dim list As List(Of PositionVector) = New List(Of PositionVector)()
                    list.Add(diagramObjectConnection.BezierStartPosition)
                    list.Add(diagramObjectConnection.BezierStartProjection)
                    list.Add(diagramObjectConnection.BezierEndPosition)
                    list.Add(diagramObjectConnection.BezierEndProjection)
                    Dim bendView = DirectCast(element, NetconBend)
                    list.Add(bendView.Bend.Position)
                    Return list
                End If
            Else
                ' A bend on any other line moves only itself.
                Dim bendView = DirectCast(element, NetconBend)
                Dim list As List(Of PositionVector) = New List(Of PositionVector)()
                list.Add(bendView.Bend.Position)
                Return list

            End If
        End If

        If TypeOf element Is NetconLineSegment Then
            If TypeOf element.DiagramObject.Parent.Parent Is SourceConnector Then
                ' Segments follow the same rule as bends, adding both of their bends instead of
                ' one.
                If DirectCast(DirectCast(element, NetconLineSegment).Parent.Parent, ViewObjectConnection).IsFullySelected() Then
                    Dim diagramObjectConnection = DirectCast(element.DiagramObject.Parent.Parent, SourceConnector)
                    Dim list As List(Of PositionVector) = New List(Of PositionVector)()
                    list.Add(diagramObjectConnection.BezierStartPosition)
                    list.Add(diagramObjectConnection.BezierStartProjection)
                    list.Add(diagramObjectConnection.BezierEndPosition)
                    list.Add(diagramObjectConnection.BezierEndProjection)
                    Dim segmentView = DirectCast(element, NetconLineSegment)
                    list.Add(segmentView.StartBend.Bend.Position)
                    list.Add(segmentView.EndBend.Bend.Position)
                    Return list
                End If
            Else
                Dim segmentView = DirectCast(element, NetconLineSegment)
                Dim list As List(Of PositionVector) = New List(Of PositionVector)()
                list.Add(segmentView.StartBend.Bend.Position)
                list.Add(segmentView.EndBend.Bend.Position)
                Return list
            End If
        End If

        ' These two kinds move the internal position of their bends.
        If TypeOf element Is OffsetLineBendView Then
            Dim bend2View = DirectCast(element, OffsetLineBendView)
            Return {bend2View.Bend.PositionInternal}
        End If

        If TypeOf element Is NetconSegment Then
            Dim segment = DirectCast(element, NetconSegment)
            Return {segment.StartBend.Bend.PositionInternal, segment.EndBend.Bend.PositionInternal}
        End If

        If TypeOf element Is ViewObjectLocalMatrix Then
            Dim viewObjectLocalMatrix = DirectCast(element, ViewObjectLocalMatrix)
            Return {viewObjectLocalMatrix.Matrix.Position}
        End If


        If TypeOf element Is ViewObjectLocalLocation Then
            Dim localLocationView = DirectCast(element, ViewObjectLocalLocation)
            Return {localLocationView.Location.Position}
        End If

        If TypeOf element Is MatrixViewObject Then
            Dim matrixView = DirectCast(element, MatrixViewObject)
            Return {matrixView.matrix.position}
        End If

        If TypeOf element Is LocationViewObject Then
            Dim locationView = DirectCast(element, LocationViewObject)
            Return {locationView.location.position}
        End If

        If TypeOf element Is ControllerStreamView Then
            Dim controllerStream = DirectCast(element, ControllerStreamView)
            Return {controllerStream.SignalController.Position}
        End If

        If TypeOf element Is TimingWheelView Then
            Dim timingWheelView = DirectCast(element, TimingWheelView)
            Return {timingWheelView.timingwheel.position}
        End If

        ' A selected connection moves only its Bezier start and end points, not their projections.
        If TypeOf element Is ViewObjectConnection Then
            Dim diagramObjectConnection = DirectCast(element.DiagramObject, SourceConnector)
            Return {diagramObjectConnection.BezierStartPosition, diagramObjectConnection.BezierEndPosition}
        End If


        ' A label moves both of its label nodes.
        If TypeOf element Is NetconLabel Then
            Dim label = DirectCast(element, NetconLabel)
            Return {label.NodeA.LabelNode.Position, label.NodeB.LabelNode.Position}
        End If

        If TypeOf element Is ControlPointNode Then
            Dim controlPoint = DirectCast(element, ControlPointNode)
            Return {controlPoint.LabelNode.Position}
        End If

        ' Empty array with upper bound -1, not Nothing, so callers can iterate without a check.
        Return New PositionVector(-1) {}
    End Function


    ''' <summary>
    ''' Maps a selected element to the diagram nodes to rebuild after its positions move, in the
    ''' same type order as GetPositions. For segments and offset bends the node is the parent of the
    ''' owning line, so the whole line redraws; unmatched elements give an empty array.
    ''' </summary>
    Private Shared Function GetNodes(ByVal element As DiagramElement) As IEnumerable(Of DiagramNode)
        If TypeOf element Is TrafficNodeDisplay Then
            Dim nodeDisplay = DirectCast(element, TrafficNodeDisplay)
            Return {nodeDisplay.TrafficNode}
        End If

        If TypeOf element Is NetconBend Then
            Dim bendView = DirectCast(element, NetconBend)
            Return {bendView.Bend}
        End If

        If TypeOf element Is NetconLineSegment Then
            Dim segmentView = DirectCast(element, NetconLineSegment)
            Return {segmentView.ParentLine.Line.Parent}
        End If

        If TypeOf element Is OffsetLineBendView Then
            Dim bend2View = DirectCast(element, OffsetLineBendView)
            Return {bend2View.ParentLine.Line.Parent}
        End If

        If TypeOf element Is NetconSegment Then
            Dim segment = DirectCast(element, NetconSegment)
            Return {segment.ParentLine.Line.Parent}
        End If

        If TypeOf element Is ViewObjectLocalMatrix Then
            Dim viewObjectLocalMatrix = DirectCast(element, ViewObjectLocalMatrix)
            Return {viewObjectLocalMatrix.Matrix}
        End If

        If TypeOf element Is ViewObjectLocalLocation Then
            Dim localLocationView = DirectCast(element, ViewObjectLocalLocation)
            Return {localLocationView.Location}
        End If

        If TypeOf element Is MatrixViewObject Then
            Dim matrixView = DirectCast(element, MatrixViewObject)
            Return {matrixView.matrix}
        End If

        If TypeOf element Is LocationViewObject Then
            Dim locationView = DirectCast(element, LocationViewObject)
            Return {locationView.location}
        End If

        If TypeOf element Is ControllerStreamView Then
            Dim controllerStream = DirectCast(element, ControllerStreamView)
            Return {controllerStream.SignalController}
        End If

        If TypeOf element Is TimingWheelView Then
            Dim timingWheelView = DirectCast(element, TimingWheelView)
            Return {timingWheelView.timingwheel}
        End If

        If TypeOf element Is NetconLabel Then
            Dim label = DirectCast(element, NetconLabel)
            Return {label.Label}
        End If

        If TypeOf element Is ControlPointNode Then
            Dim controlPoint = DirectCast(element, ControlPointNode)
            Return {controlPoint.LabelNode}
        End If

        Return New DiagramNode(-1) {}
    End Function

    Private Sub RotateSelection(ByVal transform As Matrix4)
        If currentRotateScope = RotateScope.SelectionOnly Then
            Dim positions As List(Of PositionVector) = New List(Of PositionVector)()
            Dim nodes As List(Of DiagramNode) = New List(Of DiagramNode)()
            ' Duplicates are skipped while collecting, so a point reachable from several selected
            ' elements, such as a bend and a segment ending on it, is rotated once rather than
            ' twice.
            For Each selectedItem In NetconData.SelectionManager.SelectedRenderableItems
                For Each position In GetPositions(selectedItem)
                    If Not positions.Contains(position) Then positions.Add(position)
                Next
                For Each node In GetNodes(selectedItem)
                    If Not nodes.Contains(node) Then nodes.Add(node)
                Next
            Next
            ' All positions are moved and committed before any node is rebuilt, so each rebuild
            ' sees the final positions.
            For Each position In positions
                position.RawValue = position.RawValue * transform
                position.Commit()
            Next
            For Each node In nodes
                node.Rebuild()
            Next
            For Each node In nodes
                node.Rebuild()
            Next

        End If
    End Sub

    ''' <summary>
    ''' Draws a dial centred on the drag start: circle, faint spokes, an upright reference line, a
    ''' line to the current angle, a shaded sector and the angle in degrees. Points use x = sin and
    ''' y = cos, so angles run from the +y axis towards +x.
    ''' </summary>
    Private Sub DrawRotationIndicator(ByVal angle As Double, ByVal center As Geometry.Vector3D)
        GL.GLPushMatrix()
        GL.GLTranslated(center.x, center.y, center.z)
        ' Scales x and y in proportion to the camera's z position, so the dial's size follows the
        ' camera distance, then turns it by the camera's angle from vertical.
        Dim p = NetconData.Camera.Position.z * 12
        GL.GLScaled(p, p, 1.0)
        GL.GLRotated(Framework.GenericClasses.Geometry.Vector3D.RadiansToDegrees(NetconData.Camera.AngleFromVertical), 0.0, 0.0, 1.0)
        Dim radius = 0.01
        GL.GLColor4d(0, 0, 0, 1)
        BendArrowRenderer.DrawCircle(radius, 50)
        GL.GLColor4d(0, 0, 0, 0.1)
        ' Sixteen spokes (i = 0 to 15) at π/8 spacing cover the full circle.
        Dim stepAngle = Math.PI / 8
        GL.GLBegin(GL.gl_LINES)
        Dim lastSpoke = 15
        Dim i = 0
        Dim spokeCount = lastSpoke
        While i <= spokeCount
            GL.GLVertex3d(0.0, 0.0, 0.0)
            GL.GLVertex3d(Math.Sin((i + 0) * stepAngle) * radius, Math.Cos((i + 0) * stepAngle) * radius, 0.0)
            i += 1
        End While

        GL.GLEnd()
        ' Both points use the raw signed angle; the label point lies 0.005 beyond the rim.
        Dim rimPoint As New Geometry.Vector3D(Math.Sin(angle) * radius, Math.Cos(angle) * radius, 0.0)
        Dim labelPoint As New Geometry.Vector3D(Math.Sin(angle) * (radius + 0.005), Math.Cos(angle) * (radius + 0.005), 0.0)

        ' Wrapping a negative angle into 0 to 2π lets the fan and label treat it as a sweep; e.g.
        ' -π/2 becomes 3π/2 and is labelled 270.
        If angle < 0 Then
            angle = Math.PI * 2 + angle
        End If

        GL.GLBegin(GL.gl_LINES)
        GL.GLColor4d(0, 0, 0, 1)
        GL.GLVertex3d(0.0, 0.0, 0.0)
        GL.GLVertex3d(0.0, radius + 0.005, 0.0)
        GL.GLVertex3d(0.0, 0.0, 0.0)
        GL.GLVertex3d(rimPoint.x, rimPoint.y, rimPoint.z)
        GL.GLColor4d(0, 0, 0, 1)
        GL.GLVertex3d(rimPoint.x, rimPoint.y, rimPoint.z)
        GL.GLColor4d(0, 0, 0, 0)
        GL.GLVertex3d(labelPoint.x, labelPoint.y, labelPoint.z)
        GL.GLEnd()
        GL.GLColor4d(0, 0, 1, 0.2)
        stepAngle = Math.PI / 25
        ' The fan runs from the centre to the rim point at the angle, then back through those of
        ' the 51 steps of π/25 (one full turn) that lie below the angle, descending to 0.
        GL.GLBegin(GL.gl_TRIANGLE_FAN)
        GL.GLVertex3d(0.0, 0.0, 0.0)
        GL.GLVertex3d(Math.Sin(angle) * radius, Math.Cos(angle) * radius, 0.0)
        Dim fanStep = 50

        While fanStep >= 0
            ' e.g. an angle of π/2 keeps steps 12 down to 0, since 12·π/25 < π/2 < 13·π/25.
            If (fanStep + 0) * stepAngle < angle Then
                GL.GLVertex3d(Math.Sin((fanStep + 0) * stepAngle) * radius, Math.Cos((fanStep + 0) * stepAngle) * radius, 0.0)

            End If

            fanStep -= 1
        End While

        GL.GLEnd()
        GL.GLColor4d(0, 0, 0, 1)
        GL.GLTranslated(labelPoint.x, labelPoint.y, labelPoint.z)
        GL.GLScaled(0.0025, 0.0025, 0.0025)
        ' Prints the wrapped angle, rounded to whole degrees, at the label point, scaled down to
        ' dial size.
        NetconData.OpenGLView.FontNormal.Print(System.Math.Round(Geometry.Vector3D.RadiansToDegrees(angle), 0) & "", 0, 0)
        GL.GLPopMatrix()
    End Sub


    ''' <summary>
    ''' Tracks whether a rotation drag is in progress.
    ''' </summary>
    Private Enum DragPhase As Integer
        Idle = 0
        Dragging = 1
    End Enum

    ''' <summary>
    ''' SelectionOnly and WholeDiagram select the branches taken in RotateSelection and OnDrop.
    ''' </summary>
    Private Enum RotateScope As Integer
        SelectionOnly = 0
        WholeDiagram = 1
        Extended = 2
    End Enum
End Class
End Namespace
