Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Interaction
Imports App.SignalDefaults
Imports App.Utilities
Imports App.Views
Imports ArrowStyling
Imports AuditTrail
Imports DiagramNodes
Imports DiagramRendering
Imports Localisation
Imports OpenGL
Imports Rendering
Imports TransytDiagram

Namespace TRANSYTNetcon.Netcon.ViewDataNS
''' <summary>
''' View of one link: its bent line drawn as a band with an arrow head, its texts, its stopline,
''' its upstream connectors and its uniform flow sources. The link is picked through the bends and
''' segments of its line; dragging a bend moves it, dragging a segment moves both its bends.
''' </summary>
Public Class ViewObjectLink
    Inherits ViewObjectBase

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    Private WithEvents _line As BendingLine
    Private _upstreamLinks As New List(Of ViewObjectConnectedLink)
    Private _brokenUpstreams As New List(Of ViewObjectConnectedLink)
    Private _flowSources As New List(Of UniformFlowSourceView)
    Private _stopline As StoplineView
    Private _ownsStopline As Boolean = False
    Private _startTrafficNode As TrafficNodeDisplay
    Private _endTrafficNode As TrafficNodeDisplay
    Private _controllerStream As ControllerStreamView
    Private _majorLink As ViewObjectLink
    Private _animationOffset As Double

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

    Public ReadOnly Property link As DiagramLink
        Get
            Return DirectCast(_diagramObject, DiagramLink)
        End Get
    End Property

    Public ReadOnly Property line As BendingLine
        Get
            Return _line
        End Get
    End Property

    ''' <summary>
    ''' The connectors from the links and streams feeding this link.
    ''' </summary>
    Public ReadOnly Property UpstreamLinks As ICollection(Of ViewObjectConnectedLink)
        Get
            Return _upstreamLinks
        End Get
    End Property

    Public ReadOnly Property StartTrafficNode As TrafficNodeDisplay
        Get
            Return _startTrafficNode
        End Get
    End Property

    Public ReadOnly Property EndTrafficNode As TrafficNodeDisplay
        Get
            Return _endTrafficNode
        End Get
    End Property

    Public ReadOnly Property ControllerStream As ControllerStreamView
        Get
            Return _controllerStream
        End Get
    End Property

    ''' <summary>
    ''' The link that draws the stopline this link shares; Nothing when this link draws it.
    ''' </summary>
    Public ReadOnly Property MajorLink As ViewObjectLink
        Get
            Return _majorLink
        End Get
    End Property

    Public ReadOnly Property stopline As StoplineView
        Get
            Return _stopline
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

    ''' <summary>
    ''' Half the drawn width of the link band.
    ''' </summary>
    Private ReadOnly Property HalfWidth As Double
        Get
            Return NetconDataTransyt.GraphicsOptions.LineWidth * 2.0
        End Get
    End Property

#End Region

#Region "Construction"

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal linkIn As DiagramLink)
        MyBase.New(netconDataIn, linkIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn

        _line = New BendingLine(netconDataIn, Me, linkIn.line)

        For Each upstream As SourceConnector In linkIn.UpstreamConnections
            If TypeOf upstream Is LinkSourceConnector Then
                _upstreamLinks.Add(New ViewObjectConnectedLink(netconDataIn, Me, DirectCast(upstream, LinkSourceConnector)))
            End If
        Next
        For Each broken As LinkSourceConnector In linkIn.BrokenUpstreams
            _brokenUpstreams.Add(New ViewObjectConnectedLink(netconDataIn, Me, broken))
        Next
        For Each source As LinkSourceNode In linkIn.UniformFlowSource
            _flowSources.Add(New UniformFlowSourceView(netconDataIn, Me, source))
        Next
    End Sub

    ''' <summary>
    ''' Level 0 finds the traffic nodes, the controller stream and the major link in the world and
    ''' builds the stopline of a major link; level 1 lets a minor link share its major link's
    ''' stopline. Every link view must exist before level 0 runs.
    ''' </summary>
    Public Sub SetUpstreamViewLink(ByVal level As Integer)
        If level = 0 Then
            If link.StartTrafficNode IsNot Nothing Then _startTrafficNode = _parentWorld.FindTrafficNode(link.StartTrafficNode.ID)
            If link.EndTrafficNode IsNot Nothing Then _endTrafficNode = _parentWorld.FindTrafficNode(link.EndTrafficNode.ID)
            If link.ControllerStream IsNot Nothing Then _controllerStream = _parentWorld.FindControllerStream(link.ControllerStream.ID)
            If link.SharedMajorLink IsNot Nothing AndAlso link.SharedMajorLink IsNot link Then
                _majorLink = _parentWorld.FindLink(link.SharedMajorLink.ID)
            End If
            If _majorLink Is Nothing AndAlso link.stopline IsNot Nothing Then
                _stopline = New StoplineView(NetconDataTransyt, Me, link.stopline)
                _ownsStopline = True
            End If
        ElseIf level = 1 Then
            If _majorLink IsNot Nothing Then
                _stopline = _majorLink.stopline
            End If
        End If
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        For Each upstream As ViewObjectConnectedLink In _upstreamLinks
            upstream.Dispose()
        Next
        _upstreamLinks.Clear()
        For Each broken As ViewObjectConnectedLink In _brokenUpstreams
            broken.Dispose()
        Next
        _brokenUpstreams.Clear()
        For Each source As UniformFlowSourceView In _flowSources
            source.Dispose()
        Next
        _flowSources.Clear()
        If _ownsStopline AndAlso _stopline IsNot Nothing Then
            _stopline.Dispose()
        End If
        _stopline = Nothing
        If _line IsNot Nothing Then
            _line.Dispose()
        End If
        _line = Nothing
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
        _startTrafficNode = Nothing
        _endTrafficNode = Nothing
        _controllerStream = Nothing
        _majorLink = Nothing
    End Sub

#End Region

#Region "Finding"

    ''' <summary>
    ''' The link view an item belongs to: the link itself or one of the bends, segments or
    ''' connectors under it. Nothing for anything else.
    ''' </summary>
    Public Shared Function GetViewObjectLink(ByVal objectIn As Object) As ViewObjectLink
        Dim element As DiagramElement = TryCast(objectIn, DiagramElement)
        While element IsNot Nothing
            If TypeOf element Is ViewObjectLink Then
                Return DirectCast(element, ViewObjectLink)
            End If
            element = element.Parent
        End While
        Return Nothing
    End Function

#End Region

#Region "Drawing"

    Private Function GetLinkColour() As Colour
        Dim colour As Colour = link.colour
        If HasState(1, Nothing) Then
            colour = colour.BlendWithWhite()
        End If
        Return colour
    End Function

    Protected Overrides Sub DrawDisplayList2D()
        If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then
            _line.Render()
        End If
    End Sub

    Protected Overrides Sub DrawOverlay()
        _line.Render2D()

        For Each upstream As ViewObjectConnectedLink In _upstreamLinks
            upstream.Render()
        Next
        For Each broken As ViewObjectConnectedLink In _brokenUpstreams
            broken.Render()
        Next
        For Each source As UniformFlowSourceView In _flowSources
            source.Render()
        Next

        ' State 4 marks a highlighted link: arrows run along it, a third of the line apart.
        If HasState(4, Nothing) AndAlso link.line.GraphicalLength > 0 Then
            _animationOffset += NetconData.DataFile.Animator.HeartbeatTimeDelta * 5 * 2
            _animationOffset = _animationOffset Mod link.line.GraphicalLength
            Dim proportion As Double = _animationOffset / link.line.GraphicalLength
            ArrowRenderer.DrawArrow(proportion Mod 1.0, _line, NetconDataTransyt.Templates)
            ArrowRenderer.DrawArrow((proportion + 0.333) Mod 1.0, _line, NetconDataTransyt.Templates)
            ArrowRenderer.DrawArrow((proportion + 0.666) Mod 1.0, _line, NetconDataTransyt.Templates)
        End If
    End Sub

    Protected Overrides Sub DrawOverlay3D()
        _line.ReconstructGraphics()
        _line.Render3D()
        For Each upstream As ViewObjectConnectedLink In _upstreamLinks
            upstream.ReconstructGraphics()
        Next
        For Each broken As ViewObjectConnectedLink In _brokenUpstreams
            broken.ReconstructGraphics()
        Next
    End Sub

    ''' <summary>
    ''' Draws the link's texts over everything drawn before, once every link has been drawn: the
    ''' link ID at the start of the line and its name at the end, as the display options ask, and
    ''' the first text label at its middle.
    ''' </summary>
    Public Sub DrawOverlays()
        If HasState(1, Nothing) OrElse _line Is Nothing OrElse _line.StartBend Is Nothing OrElse _line.StartBend.EndSegment Is Nothing Then
            Return
        End If
        NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdColour.Value.ApplyGlColorWithAlpha(1)

        If NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdShow.Value Then
            DrawSegmentText(_line.StartBend.EndSegment, 0.0, link.ID, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdSize.Value)
        End If
        If NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextNameShow.Value Then
            DrawSegmentText(_line.EndBend.StartSegment, 0.75, link.xDataNodeItemLink.Name.Value, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextNameSize.Value)
        End If
        If link.TextA IsNot Nothing Then
            Dim middle As NetconLineSegment = _line.GetSegmentAtLength(0.5)
            If middle IsNot Nothing Then
                DrawSegmentText(middle, 0.5, link.TextA.DisplayValue, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextASize.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prints text along a segment, on the left of the link at fraction along the segment, turned
    ''' so it never reads upside down.
    ''' </summary>
    Private Sub DrawSegmentText(ByVal segment As NetconLineSegment, ByVal fraction As Double, ByVal text As String, ByVal scale As Double)
        If String.IsNullOrEmpty(text) Then
            Return
        End If
        Dim position As Vector3D = segment.VertexStart + (segment.VertexEnd - segment.VertexStart) * fraction
        position = position + segment.VectorPerpendicular * (HalfWidth * 2)
        Dim angle As Double = segment.TextAngle

        GL.GLPushMatrix()
        GL.GLTranslated(position.x, position.y, position.z)
        GL.GLRotated(Vector3D.RadiansToDegrees(angle) - 90, 0, 0, 1)
        GL.GLScaled(scale, scale, 1)
        NetconData.OpenGLView.FontNormal.Print(text, 0, segment.TextFlip)
        GL.GLPopMatrix()
    End Sub

    Private Sub RenderSegment2D(ByVal segment As NetconLineSegment) Handles _line.SegmentRender2D
        Dim offset As Vector3D = segment.VectorPerpendicular * HalfWidth
        GetLinkColour().ApplyGlColorWithAlpha(1)
        GeometryRenderer.DrawQuad(segment.VertexStart + offset, segment.VertexEnd + offset, segment.VertexEnd - offset, segment.VertexStart - offset)

        ' The last segment ends in an arrow head pointing down the link.
        If segment.EndBend.EndSegment Is Nothing Then
            Dim tip As Vector3D = segment.VertexEnd
            Dim back As Vector3D = tip - segment.VectorDirection * (HalfWidth * 4)
            GeometryRenderer.DrawTriangle(tip, back - offset * 2, back + offset * 2)
        End If
    End Sub

    Private Sub RenderSegmentOverlay2D(ByVal segment As NetconLineSegment) Handles _line.SegmentRenderOverlay2D
        If segment.HasState(0, Nothing) Then
            Dim offset As Vector3D = segment.VectorPerpendicular * HalfWidth
            BendArrowRenderer.DrawThickPolyline(New List(Of Vector3D) From {segment.VertexStart - offset, segment.VertexEnd - offset, segment.VertexEnd + offset, segment.VertexStart + offset}, segment.SelectionColour, 2, NetconData.Camera)
        End If
    End Sub

    ''' <summary>
    ''' A bend has a handle while it, its link or a segment next to it is selected.
    ''' </summary>
    Private Shared Function IsBendActive(ByVal bend As NetconBend) As Boolean
        Return bend.HasState(0, Nothing) OrElse
            (bend.StartSegment IsNot Nothing AndAlso bend.StartSegment.HasState(0, Nothing)) OrElse
            (bend.EndSegment IsNot Nothing AndAlso bend.EndSegment.HasState(0, Nothing))
    End Function

    Private Sub RenderBend2D(ByVal bend As NetconBend) Handles _line.BendRender2D
        If IsBendActive(bend) Then
            Dim handleColour As Colour = GetLinkColour()
            If bend.HitSelected Then
                handleColour = bend.SelectionColour
            End If
            handleColour.ApplyGlColorWithAlpha(1)
            BendArrowRenderer.DrawDiscWithOutline(bend.Bend.Position.Value, HalfWidth * 1.5, 12)
        End If
    End Sub

#End Region

#Region "Picking and moving"

    Private Sub RecalculateSegmentCollision(ByVal segment As NetconLineSegment, ByVal bounds As BoundingQuad) Handles _line.SegmentRecalculateCollisionModel
        Dim offset As Vector3D = segment.VectorPerpendicular * (HalfWidth * 1.5)
        bounds.Vertex0 = segment.VertexStart - offset
        bounds.Vertex1 = segment.VertexEnd - offset
        bounds.Vertex2 = segment.VertexEnd + offset
        bounds.Vertex3 = segment.VertexStart + offset
    End Sub

    Private Sub RecalculateBendCollision(ByVal bend As NetconBend, ByVal bounds As BoundingCircle) Handles _line.BendRecalculateCollisionModel
        bounds.sphereCenter = bend.Bend.Position.Value
        bounds.Radius = HalfWidth * 1.5
        ' A bend can be picked only while it shows a handle, so a click on a link picks a
        ' segment first.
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
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Link Bend Move"), "", EnumEventType.None)
    End Sub

    Private Sub OnSegmentDragStart(ByVal segment As NetconLineSegment, ByVal pickInput As PickInput) Handles _line.SegmentOnMouseDragStart
        EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Link Segment Move"), "", EnumEventType.None)
    End Sub

    Private Sub OnSegmentMouseUp(ByVal segment As NetconLineSegment, ByVal lastMouse As PickInput, ByVal currentMouse As PickInput) Handles _line.SegmentOnMouseUpInternal
        If currentMouse.Button = MouseButtons.Right AndAlso segment.HitSelected Then
            ShowContextMenu(segment)
        End If
    End Sub

    ''' <summary>
    ''' A bend has its own menu, whose Delete Bend takes the bend from the Tag; only a bend between
    ''' two sections can be deleted, as with crossing bends.
    ''' </summary>
    Private Sub OnBendMouseUp(ByVal bend As NetconBend, ByVal lastMouse As PickInput, ByVal currentMouse As PickInput) Handles _line.BendOnMouseUpInternal
        If currentMouse.Button = MouseButtons.Right AndAlso bend.HitSelected Then
            Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)
            form.mnuDeleteBend.Enabled = bend.StartSegment IsNot Nothing AndAlso bend.EndSegment IsNot Nothing
            form.ctxLinkNode.Tag = bend
            NetconData.ContextMenu.SetPendingContextMenu(form.ctxLinkNode)
        End If
    End Sub

    ''' <summary>
    ''' The menu's Tag is the segment clicked, from which the menu handlers find the link.
    ''' The items name the link and show its control type and user arrows.
    ''' </summary>
    Private Sub ShowContextMenu(ByVal element As DiagramElement)
        Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)
        form.mnuAddCopyLink.Text = String.Format(Translator.Translate("Add copy of Link {0}"), link.ID)
        form.mnuSplitLink.Text = String.Format(Translator.Translate("Split Link {0}"), link.ID)
        form.mnuDeleteLink.Text = String.Format(Translator.Translate("Delete Link {0}"), link.ID)
        form.UpdateLinkControlMenu(link.xDataNodeItemLink)
        form.mnuLeftMovement.Checked = link.xDataNodeItemLink.Netcon.LeftUserMovement.Value
        form.mnuStraightMovement.Checked = link.xDataNodeItemLink.Netcon.AheadUserMovement.Value
        form.mnuRightMovement.Checked = link.xDataNodeItemLink.Netcon.RightUserMovement.Value
        ' A link's only section can be neither deleted nor straightened, as with arm and crossing
        ' sections.
        Dim segment As NetconLineSegment = DirectCast(element, NetconLineSegment)
        form.mnuDeleteSegment.Enabled = Not (segment.StartBend.StartSegment Is Nothing AndAlso segment.EndBend.EndSegment Is Nothing)
        form.mnuStraightenLink.Enabled = form.mnuDeleteSegment.Enabled
        form.ctxLinkSegment.Tag = element
        NetconData.ContextMenu.SetPendingContextMenu(form.ctxLinkSegment)
    End Sub

#End Region

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        Dim description As String = String.Format(Translator.Translate("<b>Link {0}"), link.ID)
        If link.TextA IsNot Nothing Then
            description &= vbNewLine & link.TextA.DisplayValue
        End If
        Return description
    End Function

End Class
End Namespace
