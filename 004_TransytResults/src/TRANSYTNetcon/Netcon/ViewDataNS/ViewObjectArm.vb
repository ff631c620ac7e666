Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports App.Utilities
Imports App.Views
Imports ArrowStyling
Imports AuditTrail
Imports DiagramNodes
Imports DiagramRendering
Imports Localisation
Imports Rendering
Imports TransytDiagram

Namespace TRANSYTNetcon.Netcon.ViewDataNS
''' <summary>
''' View of one arm: its bent line, whose bends and segments can be picked and dragged, and the
''' views of its traffic streams. The streams and their lanes draw the arm's surface; the arm draws
''' its selection and its bend handles.
''' </summary>
Public Class ViewObjectArm
    Inherits ViewObjectBase

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    Private WithEvents _line As BendingLine
    Private _trafficStreams As New Dictionary(Of String, ViewObjectTrafficStream)
    Private _trafficNode As TrafficNodeDisplay

#Region "Properties"

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Public ReadOnly Property ParentWorld As NetworkViewModel
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property Arm As ArmDiagramItem
        Get
            Return DirectCast(_diagramObject, ArmDiagramItem)
        End Get
    End Property

    Public ReadOnly Property line As BendingLine
        Get
            Return _line
        End Get
    End Property

    Public ReadOnly Property TrafficStreams As ICollection(Of ViewObjectTrafficStream)
        Get
            Return _trafficStreams.Values
        End Get
    End Property

    ''' <summary>
    ''' The view of the traffic node the arm leads into.
    ''' </summary>
    Public ReadOnly Property TrafficNode As TrafficNodeDisplay
        Get
            Return _trafficNode
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property HalfWidth As Double
        Get
            Return Math.Max(Math.Abs(Arm.FrontageWidth) / 2, 1.0) * If(Arm.FrontageWidth < 0, -1, 1)
        End Get
    End Property

#End Region

#Region "Construction"

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal armIn As ArmDiagramItem)
        MyBase.New(netconDataIn, armIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn

        _line = New BendingLine(netconDataIn, Me, armIn.Line)

        For Each stream As TrafficstreamDiagramItem In armIn.TrafficStreams
            _trafficStreams.Add(stream.ID, New ViewObjectTrafficStream(netconDataIn, Me, stream))
        Next
    End Sub

    ''' <summary>
    ''' Level 0 finds the view of the traffic node the arm leads into; every node view must exist.
    ''' </summary>
    Public Sub SetTrafficstreamIcons(ByVal level As Integer)
        If level = 0 AndAlso Arm.EndTrafficNode IsNot Nothing Then
            _trafficNode = _parentWorld.FindTrafficNode(Arm.EndTrafficNode.ID)
        End If
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        For Each stream As ViewObjectTrafficStream In _trafficStreams.Values
            stream.Dispose()
        Next
        _trafficStreams.Clear()
        If _line IsNot Nothing Then
            _line.Dispose()
        End If
        _line = Nothing
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
        _trafficNode = Nothing
    End Sub

#End Region

#Region "Finding"

    Public Function FindTrafficStream(ByVal streamId As String) As ViewObjectTrafficStream
        Dim stream As ViewObjectTrafficStream = Nothing
        If streamId IsNot Nothing AndAlso _trafficStreams.TryGetValue(streamId, stream) Then
            Return stream
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The arm view an item belongs to: the arm itself or anything drawn under it (its bends and
    ''' segments, its streams and their lanes). Nothing for anything else.
    ''' </summary>
    Public Shared Function FindFromObject(ByVal objectIn As Object) As ViewObjectArm
        Dim element As DiagramElement = TryCast(objectIn, DiagramElement)
        While element IsNot Nothing
            If TypeOf element Is ViewObjectArm Then
                Return DirectCast(element, ViewObjectArm)
            End If
            element = element.Parent
        End While
        Return Nothing
    End Function

#End Region

#Region "Drawing"

    Protected Overrides Sub DrawDisplayList2D()
        _line.Render()
    End Sub

    Protected Overrides Sub DrawOverlay()
        _line.Render2D()
        DrawLabels()
    End Sub

    ''' <summary>
    ''' The arm's ID at the start of its line and its name at the middle of its first section, as
    ''' the display options ask, in the arm ID colour and size.
    ''' </summary>
    Private Sub DrawLabels()
        Dim options = NetconDataTransyt.GraphicsOptionsFileTransyt
        If HasState(1, Nothing) OrElse _line.StartBend Is Nothing OrElse _line.StartBend.EndSegment Is Nothing Then
            Return
        End If
        options.ArmIdColour.Value.ApplyGlColorWithAlpha(1)
        If options.ArmIdShow.Value Then
            DrawLabel(_line.StartBend.EndSegment, 0.0, Arm.ID)
        End If
        If options.ArmTextNameShow.Value Then
            DrawLabel(_line.StartBend.EndSegment, 0.5, Arm.xDataNodeItemArm.Name.Value)
        End If
    End Sub

    ''' <summary>
    ''' Prints text on the arm line at fraction along the segment, turned so it never reads upside
    ''' down.
    ''' </summary>
    Private Sub DrawLabel(ByVal segment As NetconLineSegment, ByVal fraction As Double, ByVal text As String)
        If String.IsNullOrEmpty(text) Then
            Return
        End If
        Dim position As Vector3D = segment.VertexStart + (segment.VertexEnd - segment.VertexStart) * fraction
        Dim scale As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.ArmIdSize.Value
        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(position.x, position.y, position.z)
        OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(segment.TextAngle) - 90, 0, 0, 1)
        OpenGL.GL.GLScaled(scale, scale, 1)
        NetconData.OpenGLView.FontNormal.Print(text, 0, -segment.TextFlip)
        OpenGL.GL.GLPopMatrix()
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        _line.ReconstructGraphics()
        _line.Render3D()
    End Sub

    ''' <summary>
    ''' A bend has a handle while it, its arm or a segment next to it is selected.
    ''' </summary>
    Private Shared Function IsBendActive(ByVal bend As NetconBend) As Boolean
        Return bend.HasState(0, Nothing) OrElse
            (bend.StartSegment IsNot Nothing AndAlso bend.StartSegment.HasState(0, Nothing)) OrElse
            (bend.EndSegment IsNot Nothing AndAlso bend.EndSegment.HasState(0, Nothing))
    End Function

    Private Sub RenderSegmentOverlay2D(ByVal segment As NetconLineSegment) Handles _line.SegmentRenderOverlay2D
        If segment.HasState(0, Nothing) Then
            Dim offset As Vector3D = segment.VectorPerpendicular * HalfWidth
            BendArrowRenderer.DrawThickPolyline(New List(Of Vector3D) From {segment.VertexStart, segment.VertexEnd, segment.VertexEnd + offset * 2, segment.VertexStart + offset * 2}, segment.SelectionColour, 2, NetconData.Camera)
        End If
    End Sub

    Private Sub RenderBend2D(ByVal bend As NetconBend) Handles _line.BendRender2D
        If IsBendActive(bend) Then
            Dim handleColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
            If bend.HitSelected Then
                handleColour = bend.SelectionColour
            End If
            handleColour.ApplyGlColorWithAlpha(1)
            BendArrowRenderer.DrawDiscWithOutline(bend.Bend.Position.Value, 1.5, 12)
        End If
    End Sub

#End Region

#Region "Picking and moving"

    ''' <summary>
    ''' A segment is picked on the arm's own strip, from the arm line to the near edge of its first
    ''' traffic stream, where no lane lies: the lanes (and their streams) over the rest of the
    ''' frontage are picked as themselves.
    ''' </summary>
    Private Sub RecalculateSegmentCollision(ByVal segment As NetconLineSegment, ByVal bounds As BoundingQuad) Handles _line.SegmentRecalculateCollisionModel
        Dim offset As Vector3D = segment.VectorPerpendicular * Arm.GetCachedDistance(Arm.TrafficStreams.First().XDataNodeItem, 0)
        bounds.Vertex0 = segment.VertexStart
        bounds.Vertex1 = segment.VertexEnd
        bounds.Vertex2 = segment.VertexEnd + offset
        bounds.Vertex3 = segment.VertexStart + offset
    End Sub

    Private Sub RecalculateBendCollision(ByVal bend As NetconBend, ByVal bounds As BoundingCircle) Handles _line.BendRecalculateCollisionModel
        bounds.sphereCenter = bend.Bend.Position.Value
        bounds.Radius = 1.5
        bend.CollisionObject.IsDisabled = Not IsBendActive(bend)
    End Sub

    Private Sub GetBendMovingItems(ByVal bend As NetconBend, ByVal lastMouse As PickInput, ByVal currentMouse As PickInput, ByVal itemsMoving As List(Of MoveRequest)) Handles _line.BendGetItemsMoving
        If bend.HitSelected Then
            Dim translation As Vector3D = currentMouse.IntersectPoint - lastMouse.IntersectPoint
            itemsMoving.Add(TransytNetconView.CreateMovableItem(bend, translation, Grade.Medium))
        End If
    End Sub

    Private Sub GetSegmentMovingItems(ByVal segment As NetconLineSegment, ByVal lastMouse As PickInput, ByVal currentMouse As PickInput, ByVal itemsMoving As List(Of MoveRequest)) Handles _line.SegmentGetItemsMoving
        If segment.HitSelected Then
            Dim translation As Vector3D = currentMouse.IntersectPoint - lastMouse.IntersectPoint
            itemsMoving.Add(TransytNetconView.CreateMovableItem(segment.StartBend, translation, Grade.Medium))
            itemsMoving.Add(TransytNetconView.CreateMovableItem(segment.EndBend, translation, Grade.Medium))
        End If
    End Sub

    Private Sub OnBendDragStart(ByVal bend As NetconBend, ByVal pickInput As PickInput) Handles _line.BendOnMouseDragStart
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Arm Bend Move"), "", EnumEventType.None)
    End Sub

    Private Sub OnSegmentDragStart(ByVal segment As NetconLineSegment, ByVal pickInput As PickInput) Handles _line.SegmentOnMouseDragStart
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Arm Segment Move"), "", EnumEventType.None)
    End Sub

    Private Sub OnSegmentDragEnd(ByVal segment As NetconLineSegment, ByVal pickInput As PickInput) Handles _line.SegmentOnMouseDragEnd
        ApplySegmentMove(segment)
    End Sub

    ''' <summary>
    ''' Writes a moved segment's line back to the diagram data.
    ''' </summary>
    Public Sub ApplySegmentMove(ByVal segment As NetconLineSegment)
        NetconDataTransyt.DiagramDataTransyt.ApplyLineChange(segment.LineSegment)
    End Sub

    Private Sub OnSegmentMouseUp(ByVal segment As NetconLineSegment, ByVal lastMouse As PickInput, ByVal currentMouse As PickInput) Handles _line.SegmentOnMouseUpInternal
        If currentMouse.Button = MouseButtons.Right AndAlso segment.HitSelected Then
            ShowContextMenu(segment)
        End If
    End Sub

    Private Sub OnBendMouseUp(ByVal bend As NetconBend, ByVal lastMouse As PickInput, ByVal currentMouse As PickInput) Handles _line.BendOnMouseUpInternal
        If currentMouse.Button = MouseButtons.Right AndAlso bend.HitSelected Then
            ShowContextMenu(bend)
        End If
    End Sub

    ''' <summary>
    ''' The menu's Tag is the bend or segment clicked, from which the menu handlers find the arm.
    ''' The menu is shared with streams and lanes, so only the arm's items are shown.
    ''' </summary>
    Private Sub ShowContextMenu(ByVal element As DiagramElement)
        Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)
        For Each item As ToolStripItem In form.ctxArmSegment.Items
            item.Visible = CStr(item.Tag) = "Arm"
        Next
        form.mnuAddCopyArm.Text = String.Format(Translator.Translate("Add copy of Arm {0}"), Arm.ID)
        form.mnuDeleteArm.Text = String.Format(Translator.Translate("Delete Arm {0}"), Arm.ID)
        form.mnuSplitArm.Text = String.Format(Translator.Translate("Split Arm {0}"), Arm.ID)
        ' The section items act on a clicked section; an arm's only section can be neither deleted
        ' nor straightened, as with link and crossing sections.
        Dim segment As NetconLineSegment = TryCast(element, NetconLineSegment)
        form.mnuAddArmSection.Enabled = segment IsNot Nothing
        form.mnuDeleteArmSection.Enabled = segment IsNot Nothing AndAlso Not (segment.StartBend.StartSegment Is Nothing AndAlso segment.EndBend.EndSegment Is Nothing)
        form.mnuStraightenArm.Enabled = form.mnuDeleteArmSection.Enabled
        form.ctxArmSegment.Tag = element
        NetconData.ContextMenu.SetPendingContextMenu(form.ctxArmSegment)
    End Sub

#End Region

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        Return String.Format(Translator.Translate("<b>Arm {0}"), Arm.ID) & vbNewLine &
            String.Format(Translator.Translate("Traffic Streams: {0}"), _trafficStreams.Count)
    End Function

End Class
End Namespace
