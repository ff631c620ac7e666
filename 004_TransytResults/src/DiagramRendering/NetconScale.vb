' Draws and edits a distance scale bar inside a WorldOverlay. It wraps a WorldScale and builds a
' BendingLine from its ScaleLine model, then supplies the line's behaviour through WithEvents
' handlers: ticks, a white-edged bar and a length label; pick circles and quads; drag moves by the
' pick offset; and a context menu or length prompt on click. Each bend and segment draw or
' collision handler checks GraphicsOptions.ScaleSetting, so hiding the bar also stops it being
' picked. The WorldScale factor turns graphical length into real length. PromptScaleLength resets
' that factor from a typed distance, then rebuilds the view world and raises a refresh.
Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports DiagramNodes
Imports ArrowStyling
Imports App.Utilities
Imports App.Interaction
Imports AuditTrail
Imports Localisation
Imports OpenGL
Imports Framework.GenericClasses.Geometry

Namespace DiagramRendering
Public Class NetconScale
    Inherits ViewObjectBase
    'events
    Private WithEvents _scaleLine As BendingLine
    'variables **** parents
    Private _parentWorld As WorldOverlay
    'variables **** others
    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property
    Public ReadOnly Property ParentWorld() As WorldOverlay
        Get
            Return _parentWorld
        End Get
    End Property
    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property
    Private _netconData As NetconDataBase
    Public ReadOnly Property Scale() As WorldScale
        Get
            Return CType(Me._diagramObject, WorldScale)
        End Get
    End Property
    Public ReadOnly Property ScaleLine() As BendingLine
        Get
            Return Me._scaleLine
        End Get
    End Property
    'methods **** constructors
    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As WorldOverlay, ByVal scaleIn As WorldScale)
        ' The base receives the WorldScale as its diagram object, which the Scale property casts
        ' back.
        MyBase.New(netconDataIn, scaleIn)

        Me._parentWorld = parentIn
        Me._netconData = netconDataIn
        ' The line is built from the scale's ScaleLine model with this object as its parent, and
        ' its events are handled below through the Handles clauses.
        Me._scaleLine = New BendingLine(netconDataIn, Me, scaleIn.ScaleLine)

        Me.ComputeLayout()
    End Sub
    'methods **** destructor
    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()

        Me._parentWorld = Nothing
        Me._netconData = Nothing
        ' The line is disposed first; assigning Nothing to the WithEvents field then detaches
        ' every Handles binding to it.
        Me._scaleLine.Dispose()
        Me._scaleLine = Nothing
    End Sub
    'methods **** boolean tests
    Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
        Get
            ' Only a 2D display list is built; DrawDisplayList3D is empty and no 3D list is
            ' requested.
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
        Get
            Return False
        End Get
    End Property
    'methods **** display
    Protected Overrides Sub DrawDisplayList2D()
        ' The 2D display list renders the whole line, whose bend and segment callbacks arrive in
        ' the handlers below.
        Me._scaleLine.Render()
    End Sub
    Protected Overrides Sub DrawOverlay()
        Me._scaleLine.Render2D()
    End Sub
    Protected Overrides Sub DrawOverlay3D()
        Me._scaleLine.Render3D()
    End Sub
    'methods **** get data
    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' The scale supplies no hover description.
        Return Nothing
    End Function
    'methods **** mouse
    Private Sub OnBendDragStart(ByVal bend As NetconBend, ByVal pickInput As PickInput) Handles _scaleLine.BendOnMouseDragStart
        ' A bend drag is only logged when it starts; OnBendDragEnd does nothing, and the move
        ' itself comes from AddBendMovingItems.
        EventLogHelper.LogEvent(Me.NetconData.DataFile, Translator.Translate("Netcon - Arm Bend Move"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
    End Sub
    Private Sub OnBendDragEnd(ByVal bend As NetconBend, ByVal pickInput As PickInput) Handles _scaleLine.BendOnMouseDragEnd

    End Sub
    Public Sub AddBendMovingItems(ByVal bend As NetconBend, ByVal pickStart As PickInput, ByVal pickEnd As PickInput, ByVal moves As List(Of MoveRequest)) Handles _scaleLine.BendGetItemsMoving
        ' Only a selected bend moves, shifted by the difference between the drag's start and
        ' current intersect points. For example, picks at (1,1) and (4,3) give an offset of (3,2).
        If bend.HitSelected = True Then
            Dim offset As Vector3D = pickEnd.IntersectPoint - pickStart.IntersectPoint
            moves.Add(New MoveRequest(bend.Bend.Position, Me, offset, Grade.Medium))
        End If
    End Sub
    Private Sub OnSegmentDragStart(ByVal segment As NetconLineSegment, ByVal pickInput As PickInput) Handles _scaleLine.SegmentOnMouseDragStart
        EventLogHelper.LogEvent(Me.NetconData.DataFile, Translator.Translate("Netcon - Arm Segment Move"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
    End Sub
    Private Sub OnSegmentDragEnd(ByVal segment As NetconLineSegment, ByVal pickInput As PickInput) Handles _scaleLine.SegmentOnMouseDragEnd

    End Sub
    Public Sub AddSegmentMovingItems(ByVal segment As NetconLineSegment, ByVal pickStart As PickInput, ByVal pickEnd As PickInput, ByVal moves As List(Of MoveRequest)) Handles _scaleLine.SegmentGetItemsMoving
        ' A selected segment moves both of its end bends by the same offset, so the segment
        ' translates without turning or stretching.
        If segment.HitSelected = True Then
            Dim offset As Vector3D = pickEnd.IntersectPoint - pickStart.IntersectPoint
            moves.Add(New MoveRequest(segment.StartBend.Bend.Position, Me, offset, Grade.Medium))
            moves.Add(New MoveRequest(segment.EndBend.Bend.Position, Me, offset, Grade.Medium))
        End If
    End Sub
    Private Sub OnSegmentMouseUp(ByVal segment As NetconLineSegment, ByVal pickStart As PickInput, ByVal pickEnd As PickInput) Handles _scaleLine.SegmentOnMouseUpInternal
        ' A right-button release on a selected segment opens the scale menu; other buttons, or a
        ' segment that is not selected, do nothing.
        If pickEnd.Button = MouseButtons.Right And segment.HitSelected = True Then
            Me.ShowContextMenu(pickEnd)
        End If
    End Sub
    Private Sub OnBendMouseUp(ByVal bend As NetconBend, ByVal pickStart As PickInput, ByVal pickEnd As PickInput) Handles _scaleLine.BendOnMouseUpInternal
        If pickEnd.Button = MouseButtons.Right And bend.HitSelected = True Then
            Me.ShowContextMenu(pickEnd)
        End If
    End Sub
    'methods **** collision model
    Protected Overrides Sub UpdateCollisionBounds()
        ' IsDisabled and IsActive always hold opposite values taken from ScaleSetting. That same option
        ' gates every draw handler below, so hit-testing follows whether the bar is shown.
        CollisionObject.IsDisabled = Not NetconData.GraphicsOptions.ScaleSetting.Value
        CollisionObject.IsActive = Not CollisionObject.IsDisabled
        CollisionObject.RecalculateBounds()

        ' Copied after RecalculateBounds so the line's collision object agrees with this object's.
        Me.ScaleLine.CollisionObject.IsDisabled = Me.CollisionObject.IsDisabled
        Me.ScaleLine.CollisionObject.IsActive = Me.CollisionObject.IsActive
    End Sub
    ''' <summary>
    ''' This override does no layout work, although the constructor calls it.
    ''' </summary>
    Protected Overrides Sub ComputeLayout()

    End Sub
    Private Sub RecalculateBendCollision(ByVal bend As NetconBend, ByVal circle As BoundingCircle) Handles _scaleLine.BendRecalculateCollisionModel
        ' The centre and the pick state are set again on each recalculation, so a moved bend or a
        ' toggled ScaleSetting takes effect without rebuilding the line.
        circle.sphereCenter = bend.Bend.Position.Value

        ' The pick circle's radius is twice ControlPointRadius.
        circle.Radius = NetconData.GraphicsOptions.ControlPointRadius * 2

        bend.CollisionObject.IsDisabled = Not NetconData.GraphicsOptions.ScaleSetting.Value
        bend.CollisionObject.IsActive = Not bend.CollisionObject.IsDisabled
    End Sub
    Private Sub RecalculateSegmentCollision(ByVal segment As NetconLineSegment, ByVal quad As BoundingQuad) Handles _scaleLine.SegmentRecalculateCollisionModel
        ' The quad reaches twice the perpendicular vector on each side of the segment, with
        ' corners listed in order around the rectangle. For example, start (0,0), end (10,0) and
        ' perpendicular (0,1) give (0,2), (0,-2), (10,-2), (10,2).
        quad.Vertex0 = segment.VertexStart + segment.VectorPerpendicular * 2
        quad.Vertex1 = segment.VertexStart - segment.VectorPerpendicular * 2
        quad.Vertex2 = segment.VertexEnd - segment.VectorPerpendicular * 2
        quad.Vertex3 = segment.VertexEnd + segment.VectorPerpendicular * 2

        segment.CollisionObject.IsDisabled = Not NetconData.GraphicsOptions.ScaleSetting.Value
        segment.CollisionObject.IsActive = Not segment.CollisionObject.IsDisabled
    End Sub
    'methods **** display
    Private Sub RenderBend2D(ByVal bend As NetconBend) Handles _scaleLine.BendRender2D
        ' Each bend gets a tick toward the minus-perpendicular side of the line, and only a bend
        ' with no EndSegment prints the length label. With graphical length 150 and scale 3, the
        ' label value is 50 before ToBaseUnit.
        If NetconData.GraphicsOptions.ScaleSetting.Value Then
            NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value.ApplyGlColorWithAlpha(1)
            Dim startDistance As Double = 0 / Me.Scale.Scale
            ' The label shows graphical length / scale, converted by ToBaseUnit into the unit named
            ' by GetUnitsLabel.
            Dim scaleLength As Double = bend.ParentLine.Line.GraphicalLength / Me.Scale.Scale
            Dim unitName As String = NetconData.DiagramDataInternal.DataFile.UnitManager.Distance.GetUnitsLabel()
            startDistance = NetconData.DiagramDataInternal.DataFile.UnitManager.Distance.ToBaseUnit(startDistance)
            scaleLength = NetconData.DiagramDataInternal.DataFile.UnitManager.Distance.ToBaseUnit(scaleLength)


            If bend.EndSegment Is Nothing = False Then
                Dim segment As NetconLineSegment = bend.EndSegment
                Dim bendPoint As Vector3D = bend.Bend.Position.Value
                Dim tickEnd As Vector3D = bendPoint - segment.VectorPerpendicular * 2
                Me.DrawTick(bendPoint, tickEnd)

                GL.GLPushMatrix()
                GL.GLTranslated(tickEnd.x, tickEnd.y, tickEnd.z)
                GL.GLRotated(Framework.GenericClasses.Geometry.Vector3D.RadiansToDegrees(segment.TextAngle) - 90, 0, 0, 1)
                GL.GLScaled(CDbl(2), CDbl(2), CDbl(2))
                GL.GLPopMatrix()
            Else
                Dim segment As NetconLineSegment = bend.StartSegment
                Dim bendPoint As Vector3D = bend.Bend.Position.Value
                Dim tickEnd As Vector3D = bendPoint - bend.StartSegment.VectorPerpendicular * 2
                Me.DrawTick(bendPoint, tickEnd)

                NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value.ApplyGlColor()

                GL.GLPushMatrix()
                GL.GLTranslated(tickEnd.x, tickEnd.y, tickEnd.z)
                ' The text is rotated to the segment's TextAngle less 90 degrees and drawn at
                ' double size, with TextFlip and its negation passed to Print.
                GL.GLRotated(Framework.GenericClasses.Geometry.Vector3D.RadiansToDegrees(segment.TextAngle) - 90, 0, 0, 1)
                GL.GLScaled(CDbl(2), CDbl(2), CDbl(2))
                ' The number uses the application's DecimalPlacesDisplayFormat and is followed by
                ' a space and the unit label.
                NetconData.OpenGLView.FontBold.Print(String.Concat(scaleLength.ToString(App.Common.AppHost.ElvitroApplication.DecimalPlacesDisplayFormat), " ", unitName), CInt((-segment.TextFlip)), segment.TextFlip)
                GL.GLPopMatrix()
            End If
            GL.GLLineWidth(CSng(NetconData.Camera.NormalLineWidth))
        End If
    End Sub
    Private Sub RenderSegment2D(ByVal segment As NetconLineSegment) Handles _scaleLine.SegmentRender2D
        Dim useBlack As Boolean = False
        ' A white line of width 2 is drawn 0.1 higher in y than the segment, then DrawTick draws
        ' the segment itself in the foreground colour. The white line therefore shows as a thin
        ' edge along one side of the bar.
        If NetconData.GraphicsOptions.ScaleSetting.Value Then
            Dim outerStart As Vector3D = segment.VertexStart - segment.VectorDirection * 1 + segment.VectorPerpendicular * 2
            Dim innerStart As Vector3D = segment.VertexStart - segment.VectorDirection * 1 - segment.VectorPerpendicular * 3
            Dim innerEnd As Vector3D = segment.VertexEnd + segment.VectorDirection * 1 - segment.VectorPerpendicular * 3
            Dim outerEnd As Vector3D = segment.VertexEnd + segment.VectorDirection * 1 + segment.VectorPerpendicular * 2
            Dim highlightColour As Colour = New Colour(CDbl(255), CDbl(255), CDbl(255), CDbl(128))
            Dim drawBlack As Boolean = ((useBlack = True) And NetconData.DiagramDataInternal.GraphicsOptionsFile.CanEdit())

            GL.GLLineWidth(CSng(CDbl(2)))
            GL.GLColor3d(CDbl(1), CDbl(1), CDbl(1))
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex2d(segment.VertexStart.x, segment.VertexStart.y + 0.1)
            GL.GLVertex2d(segment.VertexEnd.x, segment.VertexEnd.y + 0.1)
            GL.GLEnd()
            GL.GLLineWidth(CSng(NetconData.Camera.NormalLineWidth))
            Me.DrawTick(segment.VertexStart, segment.VertexEnd)
        End If
    End Sub
    Private Sub RenderSegmentOverlay2D(ByVal segment As NetconLineSegment) Handles _scaleLine.SegmentRenderOverlay2D
        If NetconData.GraphicsOptions.ScaleSetting.Value Then
            If segment.HoveringFlag Then
                ' Hover is shown as a thick selection-coloured band of width 3, with the
                ' foreground line drawn again over it.
                BendArrowRenderer.DrawThickSegment(Me.SelectionColour, segment.VertexStart, segment.VertexEnd, 3, NetconData.Camera)
                Me.DrawTick(segment.VertexStart, segment.VertexEnd)
            End If
        End If
    End Sub
    Private Sub RenderBendOverlay2D(ByVal bend As NetconBend) Handles _scaleLine.BendRenderOverlay2D
        If NetconData.GraphicsOptions.ScaleSetting.Value Then
            ' Chooses the same segment as RenderBend2D, EndSegment when present and otherwise
            ' StartSegment, so the hover band lies over the drawn tick.
            Dim segment As NetconLineSegment = bend.StartSegment
            If bend.EndSegment Is Nothing = False Then
                segment = bend.EndSegment
            End If
            Dim bendPoint As Vector3D = bend.Bend.Position.Value
            Dim tickEnd As Vector3D = bendPoint - segment.VectorPerpendicular * 2
            If bend.HoveringFlag Then
                BendArrowRenderer.DrawThickSegment(Me.SelectionColour, bendPoint, tickEnd, 3, NetconData.Camera)
                Me.DrawTick(bendPoint, tickEnd)
            End If
        End If
    End Sub
    Private Sub DrawTick(ByVal startPoint As Vector3D, ByVal endPoint As Vector3D)
        ' Sets the foreground colour itself and restores the camera's normal width afterwards, so
        ' the width of 2 does not leak into later drawing. The z coordinate is ignored.
        NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value.ApplyGlColor()

        GL.GLLineWidth(CSng(CDbl(2)))
        GL.GLBegin(GL.gl_LINES)
        GL.GLVertex2d(startPoint.x, startPoint.y)
        GL.GLVertex2d(endPoint.x, endPoint.y)
        GL.GLEnd()
        GL.GLLineWidth(CSng(NetconData.Camera.NormalLineWidth))
    End Sub
    'methods **** render 3D
    Protected Overrides Sub DrawDisplayList3D()

    End Sub
    'methods **** elements
    Private Sub ShowContextMenu(ByVal pickInput As PickInput)
        ' pickInput is not passed on; the owner form receives only this scale.
        NetconData.OwnerForm.ShowScaleContextMenu(Me)
    End Sub
    'methods **** interrogator tree
    Private Sub OnDoubleClick() Handles _scaleLine.SegmentOnMouseDoubleClickInternal, _scaleLine.BendOnMouseDoubleClickInternal
        ' Double-clicking either a segment or a bend opens the length prompt.
        Me.PromptScaleLength()
    End Sub
    'methods **** adjust scale
    Public Sub PromptScaleLength()
        ' The line and the scale are read through NetconData.ViewWorld rather than through this
        ' object's own fields.
        Dim scaleLineShape As BendLine = Me.NetconData.ViewWorld.Scale.ScaleLine.Line
        Dim graphicalLength As Double = scaleLineShape.GraphicalLength
        ' Real length = graphical length / scale. For example, 200 / 2 = 100, which ToBaseUnit then
        ' converts for display.
        Dim currentLength As Double = graphicalLength / Me.NetconData.ViewWorld.Scale.Scale.Scale
        Dim displayLength As Double = Me._netconData.DataFile.UnitManager.Distance.ToBaseUnit(currentLength)
        Dim answer As String = InputBox(String.Format(Translator.Translate("Enter Distance in {0}:"), Me._netconData.DataFile.UnitManager.Distance.GetUnitsLabel()), Translator.Translate("Adjust Scale Length"), CStr(displayLength), -1, -1)
        ' InputBox returns an empty string on Cancel, so cancelling or clearing the box leaves the
        ' scale unchanged.
        If (CStr(answer) <> "") Then
            Try
                Dim newDisplayLength As Double = CDbl(answer)
                ' The entry is converted back with ToDisplayUnit before the range check, so the bounds
                ' apply to the converted value. &H1869F is 99999, and both bounds are exclusive.
                Dim newLength As Double = Me._netconData.DataFile.UnitManager.Distance.ToDisplayUnit(newDisplayLength)
                If (((newLength <= 0) Or (newLength >= &H1869F)) = True) Then
                    MsgBox(Translator.Translate("Unable to adjust scale new distance must be larger than 0 and less than 99999."), MsgBoxStyle.Exclamation, Translator.Translate("Adjust Scale"))
                Else
                    Dim message As String = String.Format(Translator.Translate("Scale length changed from {0} to {1}."), CStr(Math.Round(displayLength, 2)), CStr(Math.Round(newDisplayLength, 2)))
                    EventLogHelper.LogEvent(Me.NetconData.DataFile, message, Translator.Translate("Diagram - Scale"), Framework.DataFileNS.EventLogging.EnumEventType.None)
                    ' The new scale makes the current graphical length read as the entered
                    ' distance: graphical length 200 and new length 50 give scale 4, and 200 / 4
                    ' is 50 again. The view world is then rebuilt, and the data file raises a
                    ' refresh with this object as sender.
                    Me.NetconData.ViewWorld.Scale.Scale.SetScale(graphicalLength / newLength)
                    Me.NetconData.RebuildViewWorld()
                    Me._netconData.DataFile.RaiseRefresh(False, Me)
                End If
            Catch ex As Exception
                ' Any exception inside the block, including CDbl rejecting non-numeric text, is
                ' reported with this invalid-decimal message.
                MsgBox(String.Format(Translator.Translate("Unable to adjust scale {0} is not a valid decimal."), answer), MsgBoxStyle.Exclamation, Translator.Translate("Adjust Scale"))
            End Try
        End If
    End Sub

End Class
End Namespace
