' Draws and hit-tests the connector line that joins two pedestrian crossing views on the 2D
' network diagram. GetEndPoints derives the line from the crossings' bend positions, and
' UpdateCollisionBounds, DrawDisplayList2D, DrawOverlay, DrawClearanceMarkings and
' DrawClearanceBand each recompute it from there rather than caching it. DrawDisplayList2D samples
' link flows into _flowSampleA and _flowSampleB, and DrawOverlay reuses those samples, so overlay
' cells reflect the most recent 2D display list build. Until SetCrossings supplies at least one
' crossing view, the endpoints fall back to a fixed 20-unit line about the origin.
Imports Framework.FileValidation
Imports Framework.GenericClasses.Geometry
Imports LinkByLink.Network_Data_Model
Imports OpenGL
Imports Framework
Imports Localisation
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports AppGlobals
Imports App.Utilities
Imports BendContracts
Imports TransytResults
Imports App.SignalDefaults
Imports ValidationResults
Imports DiagramRendering
Imports Rendering
Imports ArrowStyling
Imports TransytDiagram
Imports DiagramNodes

Namespace App.Views
Public Class PedestrianCrossingConnectorView
    Inherits ViewObjectBase

    ''' <summary>
    ''' Returned both as the generic Parent and as the typed ParentPedestrians.
    ''' </summary>
    Private _parentPedestrians As PedestrianCollection
    ''' <summary>
    ''' Holds the same object passed to the base constructor, kept with its Transyt type so
    ''' NetconDataTransyt can reach the Transyt graphics options without a cast.
    ''' </summary>
    Private _netconData As TransytNetconView = Nothing
    Private _crossingA As PedestrianCrossingView
    Private _crossingB As PedestrianCrossingView
    Private _colour As Colour
    Private _value As Double
    ''' <summary>
    ''' Registered once with the collision object in the constructor; UpdateCollisionBounds then
    ''' moves its vertices in place, so this instance must stay the one registered.
    ''' </summary>
    Private _boundingQuad As New BoundingQuad
    ''' <summary>
    ''' Filled by DrawDisplayList2D and read by DrawOverlay; each is Nothing when the matching
    ''' crossing on the connection is Nothing.
    ''' </summary>
    Private _flowSampleA As FlowSample = Nothing
    Private _flowSampleB As FlowSample = Nothing


#Region "Properties"

    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return _parentPedestrians
        End Get
    End Property

    Public ReadOnly Property ParentPedestrians() As PedestrianCollection
        Get
            Return _parentPedestrians
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
        Get
            Return _netconData
        End Get
    End Property

    ''' <summary>
    ''' Relies on the base diagram object being the PedestrianConnector given to the constructor;
    ''' the narrowing conversion fails if it is anything else.
    ''' </summary>
    Public ReadOnly Property Connection() As PedestrianConnector
        Get
            Return MyBase._diagramObject
        End Get
    End Property

    Public ReadOnly Property CrossingA() As PedestrianCrossingView
        Get
            Return Me._crossingA
        End Get
    End Property

    Public ReadOnly Property CrossingB() As PedestrianCrossingView
        Get
            Return Me._crossingB
        End Get
    End Property

    ''' <summary>
    ''' Only a 2D display list is built; DrawDisplayList3D is empty.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The base constructor stores the network data and diagram object; the bounding quad is added
    ''' afterwards and keeps its default vertices until UpdateCollisionBounds runs.
    ''' </summary>
    Public Sub New(netconDataIn As TransytNetconView, parentIn As PedestrianCollection, doConnectionIn As PedestrianConnector)
        MyBase.New(netconDataIn, doConnectionIn)
        Me._parentPedestrians = parentIn
        Me._netconData = netconDataIn

        Me.CollisionObject.AddShape(Me._boundingQuad)
    End Sub

    ''' <summary>
    ''' Either argument may be Nothing; GetEndPoints then builds the line from the remaining
    ''' crossing alone, or falls back to the default line if both are missing.
    ''' </summary>
    Public Sub SetCrossings(crossingA As PedestrianCrossingView, crossingB As PedestrianCrossingView)
        Me._crossingA = crossingA
        Me._crossingB = crossingB
    End Sub

    ''' <summary>
    ''' Drops the crossing views after the base cleanup; the cached flow samples are left as they
    ''' are until the next 2D draw.
    ''' </summary>
    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        Me._crossingA = Nothing
        Me._crossingB = Nothing
    End Sub

    ''' <summary>
    ''' The hit quad extends four connector widths to each side, eight widths in total, against one
    ''' width for the drawn band. With a width of 0.5, the band is 0.5 wide but clicks within 2
    ''' units of the centre line still hit.
    ''' </summary>
    Protected Overrides Sub UpdateCollisionBounds()
        Dim ls As Tuple(Of Vector3D, Vector3D) = GetEndPoints()
        Dim start As Vector3D = ls.Item1
        Dim [end] As Vector3D = ls.Item2

        ' Crossing the unit direction with +Z gives a perpendicular in the XY plane, for example
        ' direction (1,0,0) gives (0,-1,0).
        Dim up As Vector3D = ([end] - start).Normalized().Cross(New Vector3D(0, 0, 1))
        Dim dbWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

        _boundingQuad.Vertex0 = [end] - up * dbWidth * 4
        _boundingQuad.Vertex1 = [end] + up * dbWidth * 4
        _boundingQuad.Vertex2 = start + up * dbWidth * 4
        _boundingQuad.Vertex3 = start - up * dbWidth * 4

        CollisionObject.RecalculateBounds()
    End Sub

    Protected Overrides Sub ComputeLayout()
    End Sub

    ''' <summary>
    ''' For each crossing, takes the bend at the side named in the connection, pushes it 2 units
    ''' outward beyond the crossing line, and also computes a point 15 units farther out. The
    ''' connector runs from crossing A's pushed point to crossing B's pushed point. When only one
    ''' crossing is known, its far point stands in for the missing end, which gives a 15-unit stub.
    ''' </summary>
    Private Function GetEndPoints() As Tuple(Of Vector3D, Vector3D)
        Dim EndA As Vector3D = Nothing
        Dim StartB As Vector3D = Nothing
        Dim StartAAlt As Vector3D = Nothing
        Dim EndBAlt As Vector3D = Nothing
        Dim dbYOffset As Double = 2.0

        If Me.CrossingA IsNot Nothing Then
            ' Side 1 uses the line's start bend and steps backwards against the first segment's
            ' direction; any other side uses the end bend and steps forwards along the last
            ' segment. Example: start bend at (0,0,0) with direction (1,0,0) gives StartAAlt
            ' (-2,0,0) and EndA (-17,0,0).
            Select Case Connection.IDA.Side
                Case 1
                    StartAAlt = Me.CrossingA.Crossing.Line.StartBend.Position.Value
                    StartAAlt = StartAAlt - Me.CrossingA.Crossing.Line.StartBend.EndSegment.VectorDirection * dbYOffset
                    EndA = StartAAlt - Me.CrossingA.Crossing.Line.StartBend.EndSegment.VectorDirection * 15
                Case Else
                    StartAAlt = Me.CrossingA.Crossing.Line.EndBend.Position.Value
                    StartAAlt = StartAAlt + Me.CrossingA.Crossing.Line.EndBend.StartSegment.VectorDirection * dbYOffset
                    EndA = StartAAlt + Me.CrossingA.Crossing.Line.EndBend.StartSegment.VectorDirection * 15
            End Select
        End If

        If Me.CrossingB IsNot Nothing Then
            Select Case Connection.IDB.Side
                Case 1
                    StartB = Me.CrossingB.Crossing.Line.StartBend.Position.Value
                    StartB = StartB - Me.CrossingB.Crossing.Line.StartBend.EndSegment.VectorDirection * dbYOffset
                    EndBAlt = StartB - Me.CrossingB.Crossing.Line.StartBend.EndSegment.VectorDirection * 15
                Case Else
                    StartB = Me.CrossingB.Crossing.Line.EndBend.Position.Value
                    StartB = StartB + Me.CrossingB.Crossing.Line.EndBend.StartSegment.VectorDirection * dbYOffset
                    EndBAlt = StartB + Me.CrossingB.Crossing.Line.EndBend.StartSegment.VectorDirection * 15
            End Select
        End If

        ' Neither crossing view is set, so a placeholder line from (-10,0,0) to (10,0,0) is
        ' returned to keep the later geometry finite.
        If StartAAlt Is Nothing And StartB Is Nothing Then
            Return New Tuple(Of Vector3D, Vector3D)(New Vector3D(-10, 0, 0), New Vector3D(10, 0, 0))
        Else
            If StartAAlt Is Nothing Then
                StartAAlt = EndBAlt
            End If
            If StartB Is Nothing Then
                StartB = EndA
            End If
            Return New Tuple(Of Vector3D, Vector3D)(StartAAlt, StartB)
        End If
    End Function

    ''' <summary>
    ''' Order matters: flow samples are refreshed first for use here and later in DrawOverlay, then
    ''' the band, the selection segment, the flow cells, the clearance bands and finally the overlay
    ''' box are drawn over one another.
    ''' </summary>
    Protected Overrides Sub DrawDisplayList2D()
        MyBase.DrawDisplayList2D()

        ' Reads crossings from the connector data rather than from the view fields; side 1 samples
        ' the entry link of side index 0, and any other side samples side index 1.
        If Me.Connection.CrossingA IsNot Nothing Then
            Select Case Me.Connection.IDA.Side
                Case 1
                    Me._flowSampleA = LinkFlowSampler.SampleLinkFromDataLink(NetconDataTransyt, Me.Connection.CrossingA.XDataNodeItemPedestrianCrossing.Sides.Item(0).EntryLink)
                Case Else
                    Me._flowSampleA = LinkFlowSampler.SampleLinkFromDataLink(NetconDataTransyt, Me.Connection.CrossingA.XDataNodeItemPedestrianCrossing.Sides.Item(1).EntryLink)
            End Select
        Else
            Me._flowSampleA = Nothing
        End If
        If Me.Connection.CrossingB IsNot Nothing Then
            Select Case Me.Connection.IDB.Side
                Case 1
                    Me._flowSampleB = LinkFlowSampler.SampleLinkFromDataLink(NetconDataTransyt, Me.Connection.CrossingB.XDataNodeItemPedestrianCrossing.Sides.Item(0).EntryLink)
                Case Else
                    Me._flowSampleB = LinkFlowSampler.SampleLinkFromDataLink(NetconDataTransyt, Me.Connection.CrossingB.XDataNodeItemPedestrianCrossing.Sides.Item(1).EntryLink)
            End Select
        Else
            Me._flowSampleB = Nothing
        End If

        Dim ls = GetEndPoints()
        Dim start As Vector3D = ls.Item1
        Dim [end] As Vector3D = ls.Item2

        Dim up As Vector3D = ([end] - start).Normalized().Cross(New Vector3D(0, 0, 1))
        Dim dbWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

        ' The connector band is skipped entirely in the background-and-numbers-only mode, and
        ' otherwise only drawn when connector visibility is on.
        If Not Me.NetconData.GraphicsOptions.OptShowBackground = BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then
            If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then
                Dim markedOverlayFillColour As Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorColour.Value
                ' When state 1 is set, the connector colour is blended with white; the same rule
                ' is applied to the stub, box and clearance colours.
                If HasState(1, Nothing) Then
                    markedOverlayFillColour = markedOverlayFillColour.BlendWithWhite()
                End If
                markedOverlayFillColour.ApplyGlColorWithAlpha(1)

                ' The band is centred on the line, half a width to each side. The fill gets the
                ' corners in the reverse order of the outline.
                Dim p1 As Vector3D = [end] - up * dbWidth / 2
                Dim p2 As Vector3D = [end] + up * dbWidth / 2
                Dim p3 As Vector3D = start + up * dbWidth / 2
                Dim p4 As Vector3D = start - up * dbWidth / 2
                DrawQuad(p4, p3, p2, p1)
                DrawQuadOutline(p1, p2, p3, p4)
            End If
        End If

        ' State 0 adds a thick segment in the selection colour along the whole connector.
        If Me.HasState(0, Nothing) Then
            BendArrowRenderer.DrawThickSegment(MyBase.SelectionColour, start, [end], 2, Me.NetconData.Camera)
        End If

        If Me._flowSampleA IsNot Nothing Then
            ' Both samples are laid over the same whole connector line; they differ only in the
            ' seventh argument, True for A and False for B, and use the 2D cell-box option.
            CellOverlayRenderer.DrawOverlayCellsOnCurve(NetconDataTransyt, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value, ls, Me._flowSampleA, 1.0, False, True, Me.HasState(1, Nothing), False)
        End If
        If Me._flowSampleB IsNot Nothing Then
            CellOverlayRenderer.DrawOverlayCellsOnCurve(NetconDataTransyt, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value, ls, Me._flowSampleB, 1.0, False, False, Me.HasState(1, Nothing), False)
        End If

        DrawClearanceMarkings()

        DrawOverlayBox(start, [end], up)
    End Sub


    ''' <summary>
    ''' Reuses the samples from the last DrawDisplayList2D rather than sampling again, and passes
    ''' the 3D cell-box option with a final True where the 2D pass passes False.
    ''' </summary>
    Protected Overrides Sub DrawOverlay()
        MyBase.DrawOverlay()

        Dim ls = GetEndPoints()

        If Me._flowSampleA IsNot Nothing Then
            CellOverlayRenderer.DrawOverlayCellsOnCurve(NetconDataTransyt, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value, ls, Me._flowSampleA, 1.0, False, True, Me.HasState(1, Nothing), True)
        End If

        If Me._flowSampleB IsNot Nothing Then
            CellOverlayRenderer.DrawOverlayCellsOnCurve(NetconDataTransyt, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value, ls, Me._flowSampleB, 1.0, False, False, Me.HasState(1, Nothing), True)
        End If

    End Sub

    Protected Overrides Sub DrawDisplayList3D()
    End Sub

    Private Sub RenderSegment2D(segment As NetconLineSegment)
    End Sub

    ''' <summary>
    ''' Builds the same centred band as DrawDisplayList2D, but from one segment's own vertices and
    ''' perpendicular instead of from GetEndPoints.
    ''' </summary>
    Private Sub RenderSegmentMarkedOverlay(segment As NetconLineSegment)
        Dim dbWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

        If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then
            Dim markedOverlayFillColour As Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorColour.Value
            If HasState(1, Nothing) Then
                markedOverlayFillColour = markedOverlayFillColour.BlendWithWhite()
            End If
            markedOverlayFillColour.ApplyGlColorWithAlpha(1)

            Dim p1 As Vector3D = segment.VertexEnd - segment.VectorPerpendicular * dbWidth / 2
            Dim p2 As Vector3D = segment.VertexEnd + segment.VectorPerpendicular * dbWidth / 2
            Dim p3 As Vector3D = segment.VertexStart + segment.VectorPerpendicular * dbWidth / 2
            Dim p4 As Vector3D = segment.VertexStart - segment.VectorPerpendicular * dbWidth / 2
            DrawQuad(p1, p2, p3, p4)
            DrawQuadOutline(p1, p2, p3, p4)
        End If
    End Sub

    ''' <summary>
    ''' Uses a fixed stub length of 2.8 instead of the tail-size option that RenderConnectorStub
    ''' reads.
    ''' </summary>
    Private Sub RenderStartStub(segment As NetconLineSegment)
        If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then
            Dim dbWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value
            Dim dbLength As Double = 2.8

            Dim vStart As Vector3D = segment.VertexStart + segment.VectorDirection * dbLength
            DrawStub(dbLength, dbWidth, segment)
        End If
    End Sub

    Private Sub RenderSegment3D(segment As NetconLineSegment)
    End Sub

    Private Sub RenderConnectorStub(segment As NetconLineSegment)
        If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then
            Dim dbWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value
            Dim dbLength As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorTailSize.Value
            DrawStub(dbLength, dbWidth, segment)
        End If
    End Sub

    ''' <summary>
    ''' Draws a stub of the given length at the free end of a bending line. The end is tested first:
    ''' if the segment has no following segment, the stub sits at its end; otherwise, if it has no
    ''' preceding segment, the stub sits at its start. A segment with neighbours on both sides
    ''' throws.
    ''' </summary>
    Private Sub DrawStub(dbLength As Double, dbWidth As Double, segment As NetconLineSegment)
        Dim vStart As Vector3D = Nothing

        Dim vUp As Vector3D = segment.VectorPerpendicular * dbWidth / 2
        Dim pMid4 As Vector3D = Nothing
        Dim pMid3 As Vector3D = Nothing

        If segment.EndBend.EndSegment Is Nothing Then
            vStart = segment.VertexEnd - segment.VectorDirection * dbLength
            pMid4 = segment.VertexEnd + vUp
            pMid3 = segment.VertexEnd - vUp

            ' Clamps the stub to the segment's length; with a 3-unit segment and a 5-unit stub,
            ' vStart becomes the segment start.
            If (segment.VertexEnd - vStart).Length() > (segment.VertexEnd - segment.VertexStart).Length() Then vStart = segment.VertexStart

        ElseIf segment.StartBend.StartSegment Is Nothing Then
            vStart = segment.VertexStart + segment.VectorDirection * dbLength
            pMid4 = segment.VertexStart + vUp
            pMid3 = segment.VertexStart - vUp

            If (vStart - segment.VertexStart).Length() > (segment.VertexEnd - segment.VertexStart).Length() Then vStart = segment.VertexEnd
        Else
            Throw New NotImplementedException("Connector stubs cannot be drawn on non-start or end segments")
        End If

        If vStart Is Nothing Then Throw New Exception("Broken")
        If pMid4 Is Nothing Then Throw New Exception("Broken")
        If pMid3 Is Nothing Then Throw New Exception("Broken")

        ' Together with pMid4 and pMid3, forms a rectangle one width wide running from the free
        ' end back to vStart.
        Dim vUpRight As Vector3D = vStart - vUp
        Dim vUpLeft As Vector3D = vStart + vUp

        Dim outlineStyle As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorStubColour.Value
        If Me.HasState(1, Nothing) Then
            outlineStyle = outlineStyle.BlendWithWhite()
        End If
        outlineStyle.ApplyGlColorWithAlpha(1)

        DrawQuad(pMid4, pMid3, vUpRight, vUpLeft)
        DrawQuadOutline(pMid4, pMid3, vUpRight, vUpLeft)
    End Sub

    ''' <summary>
    ''' The alpha comes from the OverlayBoxAlpha option. Only the error and flow-consistency
    ''' bindings reach the drawing step, and every other binding returns before anything is drawn.
    ''' </summary>
    Private Sub DrawOverlayBox(vStart As Vector3D, vEnd As Vector3D, vUp As Vector3D)
        Dim dbHeight As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxAlpha.Value
        Select Case NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value
            Case OverlayBoxOption.OverlayBoxType.ErrorOverlay
                ' The error overlay is coloured by the severity of this connector's validator
                ' issue.
                Dim issue As FileValidatorIssue = NetconData.DataFile.Validator.GetIssue(Connection.XDataNodeItem)
                ' With no validator issue for this item, severity stays at NoIssue.
                Dim severity As ViewMode = ViewMode.NoIssue
                If issue IsNot Nothing Then
                    severity = issue.SeverityValue
                End If
                Dim boxFillColour As Colour = FileValidator.GetSeverityStyle(severity)
                If Me.HasState(1, Nothing) Then
                    boxFillColour = boxFillColour.BlendWithWhite()
                End If
                boxFillColour.ApplyGlColorWithAlpha(dbHeight)
            ' No colour is applied in this case, so the box is drawn in whatever GL colour was set
            ' last.
            Case OverlayBoxOption.OverlayBoxType.FlowConsistency
            Case Else
                Return
        End Select

        Dim dbWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value

        ' The box extends the overlay width to each side of the line, twice that width in total.
        Dim vQ As Vector3D = vEnd + vUp * dbWidth
        Dim vR As Vector3D = vEnd - vUp * dbWidth
        Dim vS As Vector3D = vStart - vUp * dbWidth
        Dim vP As Vector3D = vStart + vUp * dbWidth

        GeometryRenderer.DrawQuad(vQ, vR, vS, vP)
    End Sub

    ''' <summary>
    ''' Draws the thick selection highlight over one segment when that segment, rather than the
    ''' connector, has state 0.
    ''' </summary>
    Protected Overridable Sub DrawSelectedSegment(segment As NetconLineSegment)
        If segment.HasState(0, Nothing) Then
            BendArrowRenderer.DrawThickSegment(MyBase.SelectionColour, segment.VertexStart, segment.VertexEnd, 2, Me.NetconData.Camera)
        End If
    End Sub

    Public Function CanSelect() As Boolean
        Return True
    End Function

    Protected Overrides Sub DrawOverlay3D()
    End Sub

    ''' <summary>
    ''' Only Green maps to a colour; every other state returns Nothing.
    ''' </summary>
    Protected Function GetStateColour(state As Status) As Colour
        Select Case state
            Case Status.Red
                Return Nothing
            Case Status.Green
                Return GlobalSettings.DefaultColorOne
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a picked object to its connector view. The view itself is returned directly, and a
    ''' segment or bend is followed to its parent line, which counts only when that line's parent is
    ''' a connector view. Any other object gives Nothing.
    ''' </summary>
    Public Shared Function FindConnector(diagramObject As Object) As PedestrianCrossingConnectorView
        If TypeOf diagramObject Is PedestrianCrossingConnectorView Then Return CType(diagramObject, PedestrianCrossingConnectorView)

        Dim oParentLine As BendingLine = Nothing

        If TypeOf diagramObject Is NetconLineSegment Then
            oParentLine = CType(diagramObject, NetconLineSegment).ParentLine
        End If

        If TypeOf diagramObject Is DiagramRendering.NetconBend Then
            oParentLine = CType(diagramObject, DiagramRendering.NetconBend).ParentLine
        End If

        If oParentLine Is Nothing Then Return Nothing

        If TypeOf oParentLine.Parent Is PedestrianCrossingConnectorView Then Return oParentLine.Parent

        Return Nothing
    End Function

    ''' <summary>
    ''' A right button press over a hit connector queues the connector's context menu; setting Tag
    ''' to this view lets the menu's handlers find which connector was clicked.
    ''' </summary>
    Public Overrides Sub OnMouseUp(EventArgsMouseCurrent As PickInput, EventArgsMouseDown As PickInput)
        If EventArgsMouseDown.Button = MouseButtons.Right And Me.HitSelected Then
            Dim m_oPedestrianCrossingConnectorContextMenuStrip As ContextMenuStrip = CType(Me.NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon).ctxPedCrossingConnector
            m_oPedestrianCrossingConnectorContextMenuStrip.Tag = Me
            NetconData.ContextMenu.SetPendingContextMenu(m_oPedestrianCrossingConnectorContextMenuStrip)
        End If

    End Sub

    Protected Overridable Sub OnSegmentMouseDown(bend As DiagramRendering.NetconBend, eventArgsMouseDown As PickInput)
    End Sub

    Private Sub OnLineSegmentMouseDown(segment As NetconLineSegment, eventArgsMouseDown As PickInput)
    End Sub

    Protected Sub DrawTriangle(vec1 As Vector3D, vec2 As Vector3D, vec3 As Vector3D)
        GL.GLBegin(GL.gl_TRIANGLES)
        GL.GLVertex3d(vec1.x, vec1.y, vec1.z)
        GL.GLVertex3d(vec2.x, vec2.y, vec2.z)
        GL.GLVertex3d(vec3.x, vec3.y, vec3.z)
        GL.GLEnd()
    End Sub

    Protected Sub DrawQuad(vec1 As Vector3D, vec2 As Vector3D, vec3 As Vector3D, vec4 As Vector3D)
        GL.GLBegin(GL.gl_QUADS)
        GL.GLVertex3d(vec1.x, vec1.y, vec1.z)
        GL.GLVertex3d(vec2.x, vec2.y, vec2.z)
        GL.GLVertex3d(vec3.x, vec3.y, vec3.z)
        GL.GLVertex3d(vec4.x, vec4.y, vec4.z)
        GL.GLEnd()
    End Sub

    Protected Sub DrawQuadOutline(vec1 As Vector3D, vec2 As Vector3D, vec3 As Vector3D, vec4 As Vector3D)
        GL.GLBegin(GL.gl_LINE_LOOP)
        GL.GLVertex3d(vec1.x, vec1.y, vec1.z)
        GL.GLVertex3d(vec2.x, vec2.y, vec2.z)
        GL.GLVertex3d(vec3.x, vec3.y, vec3.z)
        GL.GLVertex3d(vec4.x, vec4.y, vec4.z)
        GL.GLEnd()
    End Sub

    ''' <summary>
    ''' Under GL_LINES consecutive vertices pair into separate lines, so callers pass an even number
    ''' of points.
    ''' </summary>
    Protected Sub DrawLines(ParamArray lst() As Vector3D)
        GL.GLBegin(GL.gl_LINES)
        For Each vector As Vector3D In lst
            GL.GLVertex3d(vector.x, vector.y, vector.z)
        Next
        GL.GLEnd()
    End Sub

    ''' <summary>
    ''' Only drawn when link length labels are on. The ratio compares the crossing's length in
    ''' metres with the drawn length divided by the view scale. Example: a drawn length of 40 at
    ''' scale 2 gives 20, and a 30 m crossing gives a ratio of 1.5.
    ''' </summary>
    Private Sub DrawClearanceMarkings()
        If NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value Then

            Dim ls = GetEndPoints()

            Dim dbLengthOfSpaceOnName As Double = (ls.Item2 - ls.Item1).Length() / NetconDataTransyt.ViewWorldTransyt.Scale.Scale.Scale
            Dim dbLengthOfSpaceAvailable As Double = Connection.XDataNodeItemConnectedCrossing.Length.Value.metre
            Dim dbAssumedArrowWidth As Double = 1
            ' Dividing by an assumed arrow width of 1 leaves the ratio as the plain length ratio.
            Dim dbPercentOfSpaceOccupiedByArrows As Double = dbLengthOfSpaceAvailable / (dbLengthOfSpaceOnName * dbAssumedArrowWidth)

            Dim outlineColour As New Colour(255.0, 255.0, 0.0)
            Dim dbArrowWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorArrowSize.Value
            If NetconDataTransyt.GraphicsOptionsTransyt.TransparentQueues.Value Then
                outlineColour.AlphaOpenGL = 0.7

            End If

            ' The first band covers fractions 0 to the ratio, reversed so it is measured from the
            ' B end. A ratio of 0.5 fills the half nearest B, and any ratio of 1 or more fills the
            ' whole line.
            DrawClearanceBand(outlineColour, -dbArrowWidth, -dbArrowWidth, dbArrowWidth * 2, dbArrowWidth * 2, 0, dbPercentOfSpaceOccupiedByArrows, True)


            ' Above 1 the excess is drawn as a band twice as wide, measured from the A end. A
            ' ratio of 1.5 adds a wide band from A to the midpoint.
            If dbPercentOfSpaceOccupiedByArrows > 1 Then
                DrawClearanceBand(outlineColour, -dbArrowWidth * 2, -dbArrowWidth * 2, dbArrowWidth * 4, dbArrowWidth * 4, 2 - dbPercentOfSpaceOccupiedByArrows, 1, True)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Draws one filled, outlined quad along the connector between two fractions, with its own
    ''' offset and width at each end, so a band can taper.
    ''' </summary>
    Private Sub DrawClearanceBand(fillColour As Colour, startOffset As Double, endOffset As Double, startWidth As Double, endWidth As Double, startFraction As Double, endFraction As Double, reversed As Boolean)

        Dim ls = GetEndPoints()

        Dim upDirection As Vector3D = (ls.Item2 - ls.Item1).Normalized().Cross(New Vector3D(0, 0, 1))

        Dim outlineColour As New Colour(0.0, 0.0, 0.0, 1.0, Colour.ColourSpace.OpenGl)
        If Me.HasState(1, Nothing) Then
            fillColour = fillColour.BlendWithWhite()
            outlineColour = outlineColour.BlendWithWhite()
        End If

        Dim vectorStart As Vector3D
        Dim vectorEnd As Vector3D

        ' Reversing mirrors [a, b] to [1 - b, 1 - a]. For example, [0, 0.5] becomes [0.5, 1].
        If reversed Then
            Dim temp = endFraction
            endFraction = 1 - startFraction
            startFraction = 1 - temp
        End If

        vectorStart = GetPointAlong(startFraction, PositionMode.ExtendStart, ls)
        vectorEnd = GetPointAlong(endFraction, PositionMode.ExtendEnd, ls)

        If vectorStart IsNot Nothing And vectorEnd IsNot Nothing Then

            ' Offsets and widths are scaled by 0.1 before use, so the first clearance band ends up
            ' 0.2 arrow sizes wide and centred on the line.
            Dim p1 As Vector3D = vectorStart + upDirection * (startOffset * 0.1)
            Dim p2 As Vector3D = p1 + upDirection * (startWidth * 0.1)
            Dim p4 As Vector3D = vectorEnd + upDirection * (endOffset * 0.1)
            Dim p3 As Vector3D = p4 + upDirection * (endWidth * 0.1)

            fillColour.ApplyGlColor()
            GL.GLBegin(GL.gl_QUADS)
            GL.GLNormal3d(0, 0, 1)
            GL.GLVertex3d(p1.x, p1.y, p1.z)
            GL.GLVertex3d(p2.x, p2.y, p2.z)
            GL.GLVertex3d(p3.x, p3.y, p3.z)
            GL.GLVertex3d(p4.x, p4.y, p4.z)
            GL.GLEnd()

            outlineColour.ApplyGlColorWithAlpha(1)
            GL.GLBegin(GL.gl_LINE_LOOP)
            GL.GLNormal3d(0, 0, 1)
            GL.GLVertex3d(p1.x, p1.y, p1.z)
            GL.GLVertex3d(p2.x, p2.y, p2.z)
            GL.GLVertex3d(p3.x, p3.y, p3.z)
            GL.GLVertex3d(p4.x, p4.y, p4.z)
            GL.GLEnd()

        End If
    End Sub

    ''' <summary>
    ''' Interpolates linearly between the two points. Fractions at or below 0 return the first point
    ''' and fractions at or above 1 return the second, so a band never runs past the connector.
    ''' Example: 0.25 between (0,0,0) and (8,0,0) gives (2,0,0).
    ''' </summary>
    Private Function GetPointAlong(ByVal fraction As Double, positionMode As PositionMode, start_end As Tuple(Of Vector3D, Vector3D)) As Vector3D
        If fraction <= 0 Then
            Return start_end.Item1
        ElseIf fraction >= 1 Then
            Return start_end.Item2
        End If

        Return start_end.Item1 + (start_end.Item2 - start_end.Item1) * fraction

    End Function

    ''' <summary>
    ''' Formats the translated label with the connector's index from its data object.
    ''' </summary>
    Public Overrides Function GetDescription(Optional oRecalculateFrom As DiagramElement = Nothing) As String
        Return "" & String.Format(Translator.Translate("Pedestrian Crossing Connector {0}"), Connection.Index)
    End Function


End Class
End Namespace
