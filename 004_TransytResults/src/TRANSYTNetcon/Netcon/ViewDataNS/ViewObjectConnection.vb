' Draws a connector line in the network diagram and handles the user's interaction with it. The
' connector joins an upstream link or traffic stream to the link or traffic stream that is its
' parent. Each instance wraps one BendingLine built from the diagram connector's main or secondary
' line. That line raises per-segment and per-bend events, and the Handles methods below answer
' them: they draw connector bands, direction arrows, end stubs, overlay boxes, flow highlights,
' cell overlays, length gauges and queue arrivals, build move requests for drags, and prepare
' context menus. The upstream object is held as a link or as a traffic stream, and the two setters
' keep at most one of them. ComputeLayout caches colour and give-way state for later drawing.
' DrawOverlay refreshes the flow sample before rendering the line, so that segment handlers
' running in that pass read the new sample.
#Region "Imports"

Imports Framework.DataFileNS.EventLogging
Imports Framework.FileValidation
Imports Framework.GenericClasses.Geometry
Imports Localisation
Imports App.Common
Imports App.DataLeafBinding
Imports App.Interaction
Imports App.SignalDefaults
Imports App.Traffic.Analysis
Imports App.Utilities
Imports App.Views
Imports AppGlobals
Imports ArrowStyling
Imports AuditTrail
Imports BendContracts
Imports Cpdm.Units
Imports DiagramRendering
Imports LaneQueueModel
Imports Rendering
Imports TransytDiagram
Imports TransytResults
Imports ValidationResults

#End Region ' Imports

Namespace TRANSYTNetcon.Netcon.ViewDataNS

    ''' <summary>
    '''     ViewObjectConnection is derived from ViewObjectBase and implements the
    '''     connections between Stream objects.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ViewObjectConnection
        Inherits ViewObjectBase


#Region "Member Variables"

#Region "Objects"

        ''' <summary>
        ''' Typed as the Transyt view so that its graphics options, data file and animator can be
        ''' reached. It is set once in the constructor and returned by both NetconData and
        ''' NetconDataTransyt, so the base class and this class share the same object.
        ''' </summary>
        Private ReadOnly _netconDataTransyt As TransytNetconView = Nothing

#End Region ' Objects

#Region "Variables"
        ''' <summary>
        ''' Declared WithEvents so that the Handles clauses below receive the line's segment and
        ''' bend events. It is created in the constructor and disposed and cleared in
        ''' ClearReferences; after that, the drawing methods that dereference it cannot be used.
        ''' </summary>
        Private WithEvents _line As BendingLine

        Private WithEvents _secondaryline As BendingLine

        ''' <summary>
        ''' Upstream link. SetLink and SetUpstreamTrafficStream keep this and the traffic stream
        ''' field mutually exclusive, so at most one is non-Nothing.
        ''' </summary>
        Private _viewObjectLink As ViewObjectLink

        ''' <summary>
        ''' Upstream traffic stream, the other half of the exclusive pair with the link field. When
        ''' it is set, RenderFlowHighlight also consults the first lane's queue tracker.
        ''' </summary>
        Private _viewObjectTrafficStream As ViewObjectTrafficStream


        ''' <summary>
        ''' Cached by ComputeLayout from HasGiveWayConflicts. It makes DrawSegmentEnd choose a
        ''' patterned band instead of a filled quad.
        ''' </summary>
        Private _hasGiveWayConflicts As Boolean

#End Region

#Region "Colour"

        ''' <summary>
        ''' Foreground colour cached by ComputeLayout from GetLinkColour, in the order link, then
        ''' traffic stream, then the configured connector colour.
        ''' </summary>
        Private _colourFore As Colour

#End Region

        ''' <summary>
        ''' Distance along the line that UpdateAnimation accumulates across frames. Each update
        ''' wraps it back into the range from zero to the line's graphical length.
        ''' </summary>
        Private _animationOffset As Double

        ''' <summary>
        ''' Replaced on each DrawOverlay when the parent is a link or traffic stream.
        ''' DrawCellOverlays draws nothing while this is Nothing.
        ''' </summary>
        Private _flowSample As FlowSample = Nothing

        ''' <summary>
        ''' DrawQueueAnimation, and through it DrawPendingArrivals, do nothing while this tracker is
        ''' Nothing.
        ''' </summary>
        Private _laneQueueTracker As LaneQueueTracker

#End Region ' Member Variables

        ''' <summary>
        ''' Supplies the severity whose style colours the segment overlay box when the overlay
        ''' binding is FlowConsistency.
        ''' </summary>
        Protected MustOverride Function GetSeverity() As ViewMode

#Region "Properties"

#Region "Objects"

        ''' <summary>
        ''' Exposes the Transyt view to the base class through its base type; it is the same object
        ''' as NetconDataTransyt.
        ''' </summary>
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

        ''' <summary>
        '''     Line, for drawing this connection.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property line As BendingLine
            Get
                Return _line
            End Get
        End Property

        ''' <summary>
        '''     DiagramObject pointer to the connection pointed to in the diagram file.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Connection As SourceConnector
            Get
                ' The constructor hands a SourceConnector to the base as the diagram object, so
                ' this cast holds for every instance built through it.
                Return DirectCast(_diagramObject, SourceConnector)
            End Get
        End Property

        ''' <summary>
        '''     ViewObjectLink from the declining link, if applicable.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        ''' </remarks>
        Public ReadOnly Property Link As ViewObjectLink
            Get
                Return _viewObjectLink
            End Get
        End Property

        ''' <summary>
        '''     ViewObjectTrafficStream from declining traffic stream, if applicable.
        ''' </summary>
        ''' <value></value>
        ''' <remarks>
        '''     Upstream TrafficStream
        ''' </remarks>
        Public ReadOnly Property UpstreamTrafficStream As ViewObjectTrafficStream
            Get
                Return _viewObjectTrafficStream
            End Get
        End Property

#End Region ' Objects

#Region "Flags for Draw Methods"

        ''' <summary>
        ''' Only 2D drawing goes through a display list, using DrawDisplayList2D. The 3D flag is
        ''' False, and DrawDisplayList3D is accordingly empty.
        ''' </summary>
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

#End Region ' Flags for Draw Methods

#End Region ' Properties

#Region "Construction and Destruction "

        ''' <summary>
        ''' Runs the base constructor first, so the diagram object exists before the line is built.
        ''' </summary>
        Public Sub New(netconDataIn As TransytNetconView, doConnectionIn As SourceConnector)
            MyBase.New(netconDataIn, doConnectionIn)

            _netconDataTransyt = netconDataIn

            ' When AlwaysStraightConnectors is on, the line is built from the connector's
            ' SecondaryLine instead of its Line. If GraphicsOptionsTransyt is Nothing, the AndAlso
            ' stops before reading the flag and Line is used.
            If NetconDataTransyt.GraphicsOptionsTransyt IsNot Nothing AndAlso
                NetconDataTransyt.GraphicsOptionsTransyt.AlwaysStraightConnectors.Value Then
                _line = New BendingLine(netconDataIn, Me, doConnectionIn.SecondaryLine)
            Else
                _line = New BendingLine(netconDataIn, Me, doConnectionIn.Line)
            End If
        End Sub

        ''' <summary>
        ''' Sets the upstream link and clears the traffic stream, so code that tests Link first and
        ''' then UpstreamTrafficStream never sees both set.
        ''' </summary>
        Protected Sub SetLink(newLink As ViewObjectLink)
            _viewObjectLink = newLink
            _viewObjectTrafficStream = Nothing
        End Sub

        ''' <summary>
        ''' Setting an upstream traffic stream clears the link, so at most one of the two is held.
        ''' </summary>
        Protected Sub SetUpstreamTrafficStream(newStream As ViewObjectTrafficStream)
            _viewObjectTrafficStream = newStream
            _viewObjectLink = Nothing
        End Sub

#End Region ' Construction and Destruction "

#Region "Overrides"

        ''' <summary>
        '''     Release the lines used by this ViewObjectConnection.
        ''' </summary>
        Protected Overrides Sub ClearReferences()

            ' The base is cleared first. Then the line is disposed and set to Nothing, so that
            ' later calls find no stale, disposed line.
            MyBase.ClearReferences()

            If _line IsNot Nothing Then
                _line.Dispose()
            End If

            _line = Nothing

            ' Dropping both upstream references releases the other view objects this connector
            ' points at.
            _viewObjectLink = Nothing
            _viewObjectTrafficStream = Nothing
        End Sub


        ''' <summary>
        ''' The collision box spans from the start of the first segment to the end of the last
        ''' segment. Min and Max normalise the box whatever the line's direction; for example, a
        ''' start of (10,5) and an end of (2,8) give left 2, right 10, top 5, bottom 8. Interior
        ''' bends lying outside those two points are not covered, and z is flattened to 0.
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()

            ' Calculate extent, just around the line, and nothing else.
            Dim topLeft As Vector3D =
                line.StartBend.EndSegment.VertexStart
            Dim bottomRight As Vector3D =
                line.EndBend.StartSegment.VertexEnd

            Dim left As Double = Math.Min(topLeft.x, bottomRight.x)
            Dim right As Double = Math.Max(topLeft.x, bottomRight.x)
            Dim top As Double = Math.Min(topLeft.y, bottomRight.y)
            Dim bottom As Double = Math.Max(topLeft.y, bottomRight.y)

            CollisionObject.SetBounds(New Vector3D(left, top, 0),
                                              New Vector3D(right, bottom, 0))

        End Sub

        ''' <summary>
        ''' Caches values that per-segment drawing reads many times per frame, so the link and
        ''' give-way data are not walked for every segment.
        ''' </summary>
        Protected Overrides Sub ComputeLayout()
            _colourFore = GetLinkColour()
            _hasGiveWayConflicts = HasGiveWayConflicts()
        End Sub

        ''' <summary>
        '''     Sample the flow of the parent link or traffic stream.
        ''' </summary>
        Protected Overrides Sub DrawOverlay()

            ' The base overlay runs first. The flow sample is then keyed by the connector's
            ' upstream id and taken from whichever type the parent is; a parent of any other type
            ' keeps the previous sample. The sample is taken before the line renders, so segment
            ' handlers raised during that render use it.
            MyBase.DrawOverlay()

            If TypeOf Parent Is ViewObjectLink Then
                Dim parentLink As ViewObjectLink = CType(Parent, ViewObjectLink)
                _flowSample = LinkFlowSampler.SampleLinkFlowByName(NetconDataTransyt,
                                                                  parentLink,
                                                                  Connection.IdUpstream)
            End If

            If TypeOf Parent Is ViewObjectTrafficStream Then
                Dim parentStream As ViewObjectTrafficStream = CType(Parent, ViewObjectTrafficStream)
                _flowSample = LinkFlowSampler.SampleTrafficStreamFlowByName(NetconDataTransyt,
                                                                           parentStream,
                                                                           Connection.IdUpstream)
            End If

            ' Render2D raises the segment and bend render events handled below; UpdateAnimation
            ' then draws the moving arrows over the rendered line.
            _line.Render2D()

            UpdateAnimation()

        End Sub


        Protected Overrides Sub DrawOverlay3D()

            ' When state 1 is set, neither the 3D line nor the connector text is drawn.
            If Not HasState(1, Nothing) Then
                _line.Render3D()

                RenderConnectorText()
            End If

        End Sub


        ''' <summary>
        ''' Activates the line's display list, then draws subclass extras and the flow cone, in that
        ''' order.
        ''' </summary>
        Protected Overrides Sub DrawDisplayList2D()
            _line.Activate()
            RenderExtras()
            RenderArrowHeads()
        End Sub


        ''' <summary>
        '''     Render the connector text.
        ''' </summary>
        Protected Overridable Sub RenderConnectorText()

            ' Everything here is skipped when state 1 is set. The text is placed by a push,
            ' translate, rotate, translate, scale sequence that is undone by the pop at the end.
            If Not HasState(1, Nothing) Then
                Dim foreColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value

                If HasState(1, Nothing) Then
                    foreColour.BlendWithWhite()
                End If

                foreColour.ApplyGlColorWithAlpha(1)

                Dim scale As Double =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.ConnectorTextSize.Value

                Dim offsetY As Double =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

                ' Nothing is drawn unless the connector has a text object. A Nothing DisplayValue
                ' prints as an empty string.
                If Connection.ConnectorText IsNot Nothing Then

                    ' By default the text is anchored at the end of the last segment. With more
                    ' than five bends it is anchored at the end of the segment that starts at the
                    ' third bend from the end; for example, with 7 bends that is
                    ' Bends(4).StartSegment. The indirect-turn flag then changes the offsets
                    ' applied below.
                    Dim segment As NetconLineSegment = line.EndBend.StartSegment
                    Dim isIndirectRightTurn As Boolean = False

                    ' Possibly adjust the position of the text
                    ' for indirect rightturns.
                    If line.Bends.Count > 5 Then
                        ' In doing this we align the connector text to a different
                        ' end of the arrow.
                        segment = line.Bends(line.Bends.Count - 3).StartSegment
                        isIndirectRightTurn = True
                    End If

                    OpenGL.GL.GLPushMatrix()
                    OpenGL.GL.GLTranslated(segment.VertexEnd.x,
                                           segment.VertexEnd.y,
                                           segment.VertexEnd.z)

                    ' The angle is measured from the segment direction to the Y axis. If the
                    ' camera faces along the segment, the text is turned a further half turn and
                    ' printed with direction 1. Otherwise direction -1 is passed to Print and used
                    ' to mirror the offsets.
                    Dim angle As Double =
                        segment.VectorDirection.SignedAngleX(New Vector3D(0, 1, 0))
                    Dim direction As Integer = 1

                    If NetconData.Camera.IsFacing(segment.VectorDirection) Then
                        direction = 1
                        angle += Math.PI
                    Else
                        direction = -1
                    End If

                    ' Rotates about the Z axis by the angle less 90 degrees.
                    OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(angle) - 90, 0, 0, 1)

                    Dim text As String = If(Connection.ConnectorText.DisplayValue, "")

                    Dim posX As Double = 0

                    Dim posY As Double =
                        NetconDataTransyt.GraphicsOptionsTransyt.LineWidthScale

                    ' In the normal case the text moves 5 units along x, against the direction,
                    ' and to the side by the line width scale plus the connector width. For
                    ' example, direction -1, posY 2 and offsetY 1 give a translation of (5, 3).
                    ' Indirect right turns get only the side offset, without the connector width.
                    If Not isIndirectRightTurn Then
                        OpenGL.GL.GLTranslated(posX - (5 * direction), posY * direction * -1 + offsetY, 0)
                    Else
                        OpenGL.GL.GLTranslated(0, posY * direction * -1, 0)
                    End If

                    ' Scaling is applied after the translations, so those offsets are not affected
                    ' by the text size.
                    OpenGL.GL.GLScaled(scale, scale, 1)

                    NetconData.OpenGLView.FontNormal.Print(text, direction, direction)
                    OpenGL.GL.GLPopMatrix()
                End If
            End If

        End Sub


        ''' <summary>
        ''' When ConnectorFlowCones is on, draws one translucent triangle. Its base lies across the
        ''' end bend and its apex is at the start bend. The half-width is the start-to-end direction
        ''' crossed with +Z, which is perpendicular in the XY plane, normalised and scaled by
        ''' ArrowScale2. Both colour calls use alpha 0.1, so the cone is uniformly faint.
        ''' </summary>
        Protected Overridable Sub RenderArrowHeads()

            If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorFlowCones.Value Then

                Dim highlight As Colour =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorFlowConeColour.Value

                ' The cone colour is blended with white while state 1 is set, matching the other
                ' parts of this connector.
                If HasState(1, Nothing) Then
                    highlight = highlight.BlendWithWhite()
                End If

                Dim halfWidth As Vector3D =
                    ((_line.EndBend.Bend.Position.Value -
                                                     _line.StartBend.Bend.Position.Value).Cross(
                                       New Vector3D(0, 0, 1)).Normalized() *
                                   NetconDataTransyt.GraphicsOptionsTransyt.ArrowScale2)

                Dim xPos1 As Vector3D =
                    (_line.EndBend.Bend.Position.Value + halfWidth)
                Dim xPos2 As Vector3D =
                    (_line.EndBend.Bend.Position.Value - halfWidth)

                Dim endTip As Vector3D = _line.StartBend.Bend.Position.Value

                OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)

                highlight.ApplyGlColorWithAlpha(0.1)

                OpenGL.GL.GLVertex3d(xPos1.x, xPos1.y, xPos1.z)
                OpenGL.GL.GLVertex3d(xPos2.x, xPos2.y, xPos2.z)

                highlight.ApplyGlColorWithAlpha(0.1)

                OpenGL.GL.GLVertex3d(endTip.x, endTip.y, endTip.z)
                OpenGL.GL.GLEnd()
            End If

        End Sub

#Region "Draw Segment"

        Private Sub DrawSegmentStart(segment As NetconLineSegment)
        End Sub

        ''' <summary>
        ''' Draws each segment as a band of LinkConnectorWidth centred on the segment. The band is
        ''' skipped when the background style is BackgroundAndNumbersOnly or connector visibility is
        ''' off. The length gauge and extras at the end are drawn whatever those settings are.
        ''' </summary>
        Private Sub DrawSegmentEnd(segment As NetconLineSegment)

            Dim connectorWidth As Double =
                NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

            If NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly AndAlso
                NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then

                Dim connectorColour As Colour =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorColour.Value

                If HasState(1, Nothing) Then
                    connectorColour = connectorColour.BlendWithWhite()
                End If

                connectorColour.ApplyGlColorWithAlpha(1)

                ' A and D sit at the segment end and B and C at its start, each offset by half the
                ' width. For example, width 2, perpendicular (0,1) and end (10,0) give A at
                ' (10,-1) and D at (10,1).
                Dim pointA As Vector3D =
                    (segment.VertexEnd -
                                      (segment.VectorPerpendicular * connectorWidth / 2))
                Dim pointB As Vector3D =
                    (segment.VertexStart -
                                      (segment.VectorPerpendicular * connectorWidth / 2))
                Dim pointC As Vector3D =
                    (segment.VertexStart +
                                 (segment.VectorPerpendicular * connectorWidth / 2))
                Dim pointD As Vector3D =
                    (segment.VertexEnd +
                                 (segment.VectorPerpendicular * connectorWidth / 2))

                ' Without give-way conflicts the band is filled, unless ShowHiddenItems is set,
                ' and is always outlined. With conflicts it is drawn instead as a patterned band
                ' whose corners run A, D, C, B.
                If Not _hasGiveWayConflicts Then
                    If Not AppState.ShowHiddenItems Then
                        GeometryRenderer.DrawQuad(pointA, pointB, pointC, pointD)
                    End If

                    GeometryRenderer.DrawLineLoop(pointA, pointB, pointC, pointD)
                Else
                    BendArrowRenderer.DrawPatternedBand(pointA, pointD, pointC, pointB,
                                                        "1,1,0,0,1,1,0,0,1,1,0,0,1,1,0,0",
                                                        connectorColour, connectorColour)
                End If

                ' A direction arrow goes on every segment of a line with fewer than three
                ' segments. Otherwise it goes only on the third segment, index 2.
                If line.Segments.Count < 3 OrElse segment Is line.Segments(2) Then

                    Dim arrowAxis As Vector3D =
                        (segment.VertexEnd - segment.VertexStart).Normalized()

                    Dim arrowPerpendicular As Vector3D =
                        (segment.VertexEnd - segment.VertexStart).Cross(
                            New Vector3D(0, 0, 1)).Normalized()

                    Dim length As Double =
                        NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorArrowSize.Value

                    ' A non-positive LinkConnectorArrowSize draws no arrow.
                    If length > 0 Then
                        ' The arrow base is 30% of the way along the segment from its start, and
                        ' the apex is 3 × size further along the axis. For example, segment
                        ' (0,0)-(10,0) with size 1 gives base (3,0), apex (6,0) and side corners
                        ' (3,-1) and (3,1).
                        Dim arrowBase As Vector3D =
                            (segment.VertexStart +
                                         ((segment.VertexEnd - segment.VertexStart) * 0.3))

                        Dim arrowStart As Vector3D =
                            (arrowBase + arrowPerpendicular * length)
                        Dim arrowEnd As Vector3D =
                            (arrowBase - arrowPerpendicular * length)

                        GeometryRenderer.DrawTriangle(
                            (arrowBase + arrowAxis * length * 3),
                            arrowEnd, arrowStart)
                    End If
                End If
            End If

            DrawLinkLengthGauge(segment)
            DrawSegmentExtras(segment)

        End Sub

        ''' <summary>
        ''' Draws a stub of fixed length 2.8 at the start of a line's first segment, forcing atEnd
        ''' to False.
        ''' </summary>
        Private Sub DrawSegmentStartInBackgroundIfConnectorNotTerminated(segment As NetconLineSegment)

            If NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly AndAlso
                NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then

                Dim width As Double =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value
                Dim radius As Double = 2.8

                DrawOrnateConnectorStubEnd(radius, width, segment, False)
            End If

        End Sub

        Protected Overridable Sub RenderExtras()
        End Sub

        Private Sub DrawSegmentLabel(segment As NetconLineSegment)
        End Sub


        ''' <summary>
        ''' Draws a stub at the end of a line's last segment, with length LinkConnectorTailSize. The
        ''' short overload chooses which end from the segment's neighbours.
        ''' </summary>
        Private Sub DrawSegmentEndInBackgroundIfConnectorNotTerminated(segment As NetconLineSegment)
            If NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly AndAlso
                NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value Then
                Dim width As Double =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value
                Dim length As Double =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorTailSize.Value

                DrawOrnateConnectorStubEnd(length, width, segment)
            End If
        End Sub


        ''' <summary>
        ''' atEnd is True only when the segment has no following segment. A first segment that is
        ''' not also last therefore takes the start branch.
        ''' </summary>
        Private Sub DrawOrnateConnectorStubEnd(radius As Double, width As Double, segment As NetconLineSegment)
            DrawOrnateConnectorStubEnd(radius, width, segment, segment.EndBend.EndSegment Is Nothing)
        End Sub

        ''' <summary>
        ''' Builds a rectangle from ctrlPos, the line's outer end, back along the segment by radius,
        ''' clamped so it never runs past the segment's other vertex. For example, a 2-unit segment
        ''' with radius 2.8 ends its stub at the opposite vertex. A call for a segment that is not
        ''' at the requested end throws. For a single-segment line both ends qualify, and atEnd
        ''' decides which one is used.
        ''' </summary>
        Private Sub DrawOrnateConnectorStubEnd(radius As Double, width As Double, segment As NetconLineSegment,
                                               atEnd As Boolean)
            Dim back As Vector3D = Nothing

            Dim ctrlPos As Vector3D = Nothing

            If atEnd AndAlso segment.EndBend.EndSegment Is Nothing Then
                back = segment.VertexEnd - segment.VectorDirection * radius
                ctrlPos = segment.VertexEnd

                If (segment.VertexEnd - back).Length() >
                    (segment.VertexEnd - segment.VertexStart).Length() Then
                    back = segment.VertexStart
                End If
            ElseIf Not atEnd AndAlso segment.StartBend.StartSegment Is Nothing Then

                back = segment.VertexStart + segment.VectorDirection * radius
                ctrlPos = segment.VertexStart

                If (back - segment.VertexStart).Length() >
                    (segment.VertexEnd - segment.VertexStart).Length() Then
                    back = segment.VertexEnd
                End If
            Else
                Throw New Exception("Connector stubs cannot be drawn on non-start or end segments")
            End If


            ' Both ends of the stub must be set before the corners are built.
            If back Is Nothing Then
                Throw New Exception("Broken")
            End If
            If ctrlPos Is Nothing Then
                Throw New Exception("Broken")
            End If

            ' The corners run front +offset, front -offset, back -offset, back +offset. That order
            ' walks round the rectangle, so the fill and the outline both trace its edge.
            Dim offset As Vector3D = segment.VectorPerpendicular * width / 2

            Dim offsetFrontRight As Vector3D = ctrlPos + offset
            Dim offsetFrontLeft As Vector3D = ctrlPos - offset
            Dim offsetBackRight As Vector3D = back - offset
            Dim offsetBackLeft As Vector3D = back + offset
            Dim stubColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorStubColour.Value

            If HasState(1, Nothing) Then
                stubColour = stubColour.BlendWithWhite()
            End If

            stubColour.ApplyGlColorWithAlpha(1)

            ' As with the connector band, the fill is left out when ShowHiddenItems is set, and
            ' the outline is always drawn.
            If Not AppState.ShowHiddenItems Then
                GeometryRenderer.DrawQuad(offsetFrontRight, offsetFrontLeft, offsetBackRight, offsetBackLeft)
            End If

            GeometryRenderer.DrawLineLoop(offsetFrontRight, offsetFrontLeft, offsetBackRight, offsetBackLeft)
        End Sub


        ''' <summary>
        ''' The box colour comes from the validator issue recorded for the connector's data item
        ''' under ErrorOverlay, or from GetSeverity under FlowConsistency. Any other binding returns
        ''' without drawing. The box extends boxBorder on each side of the segment, a total width of
        ''' twice boxBorder, whereas the connector band uses half its width on each side.
        ''' </summary>
        Private Sub DrawSegmentEndOverlayBox(segment As NetconLineSegment)

            Dim currentOverlayBoxAlpha As Double =
                NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxAlpha.Value

            Select Case NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value

                Case OverlayBoxOption.OverlayBoxType.ErrorOverlay

                    Dim problem As FileValidatorIssue =
                        NetconData.DataFile.Validator.GetIssue(Connection.XDataNodeItem)

                    ' With no recorded issue, the NoIssue style is used.
                    Dim severityLevel As ViewMode = ViewMode.NoIssue

                    If problem IsNot Nothing Then
                        severityLevel = problem.SeverityValue
                    End If

                    Dim boxColour As Colour =
                        FileValidator.GetSeverityStyle(severityLevel)

                    If HasState(1, Nothing) Then
                        boxColour = boxColour.BlendWithWhite()
                    End If

                    boxColour.ApplyGlColorWithAlpha(currentOverlayBoxAlpha)

                Case OverlayBoxOption.OverlayBoxType.FlowConsistency

                    Dim boxColour As Colour =
                        FileValidator.GetSeverityStyle(GetSeverity())

                    If HasState(1, Nothing) Then
                        boxColour = boxColour.BlendWithWhite()
                    End If

                    boxColour.ApplyGlColorWithAlpha(currentOverlayBoxAlpha)
                Case Else
                    Exit Sub
            End Select

            ' The alpha applied in the Select above is still in effect when the quad is drawn.
            Dim boxBorder As Double =
                NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value

            'Create corners for quadrilateral

            Dim pointA As Vector3D =
                (segment.VertexEnd + segment.VectorPerpendicular * boxBorder)
            Dim pointB As Vector3D =
                (segment.VertexEnd - segment.VectorPerpendicular * boxBorder)
            Dim pointC As Vector3D =
                (segment.VertexStart - segment.VectorPerpendicular * boxBorder)
            Dim pointD As Vector3D =
                (segment.VertexStart + segment.VectorPerpendicular * boxBorder)

            GeometryRenderer.DrawQuad(pointA, pointB, pointC, pointD)

        End Sub


        ''' <summary>
        ''' When segment state 0 is set, a thick segment of width 2 is drawn in SelectionColour over
        ''' the segment.
        ''' </summary>
        Protected Overridable Sub RenderSelection(segment As NetconLineSegment)
            If segment.HasState(0, Nothing) Then
                BendArrowRenderer.DrawThickSegment(SelectionColour, segment.VertexStart, segment.VertexEnd, 2,
                                                   NetconData.Camera)
            End If
        End Sub

#End Region ' Draw Segment

#Region "Animation"

        ''' <summary>
        ''' In LinkDisplayMode Option2 the upstream start-phase state drives state 4. Red clears it;
        ''' Green, Amber and RedAmber set it; Unknown leaves it as it was. In other modes state 4 is
        ''' left untouched here.
        ''' </summary>
        Protected Sub UpdateAnimation()

            If NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode =
                FlowOverlay.ViewSettings.LinkDisplayModeKind.Option2 Then

                Select Case GetCurrentFlowState()
                    Case Status.Unknown
                    Case Status.Red
                        ClearState(4)
                    Case Status.Green
                        SetState(4, False, 0)
                    Case Status.Amber
                        SetState(4, False, 0)
                    Case Status.RedAmber
                        SetState(4, False, 0)
                End Select
            End If

            If HasState(4, Nothing) Then
                ' The offset advances by 10 × the heartbeat delta on each call and wraps at the
                ' line length. For example, length 50, offset 48 and delta 0.5 give 53 Mod 50 = 3,
                ' a proportion of 0.06. The three arrows then sit at 0.06, (0.06+3.33) Mod 1 =
                ' 0.39 and (0.06+6.66) Mod 1 = 0.72.
                _animationOffset += NetconData.DataFile.Animator.HeartbeatTimeDelta * 5 * 2
                _animationOffset = _animationOffset Mod _line.Line.GraphicalLength

                Dim proportion As Double = _animationOffset / _line.Line.GraphicalLength

                ArrowRenderer.DrawArrow(proportion Mod 1, _line, NetconDataTransyt.Templates)
                ArrowRenderer.DrawArrow((proportion + 3.33) Mod 1, _line, NetconDataTransyt.Templates)
                ArrowRenderer.DrawArrow((proportion + 6.66) Mod 1, _line, NetconDataTransyt.Templates)
            End If
        End Sub

        ''' <summary>
        ''' True only when every endpoint that exists is hit-selected: the upstream link's or
        ''' stream's end bend, and the parent link's or stream's start bend. The checks stop at the
        ''' first unselected one. With no upstream and a parent of neither type, the result is True.
        ''' </summary>
        Public Function IsFullySelected() As Boolean
            Dim result As Boolean

            If Link IsNot Nothing AndAlso Not Link.line.EndBend.HitSelected Then
                result = False
            ElseIf UpstreamTrafficStream IsNot Nothing AndAlso Not UpstreamTrafficStream.line.EndBend.HitSelected Then
                result = False
            ElseIf TypeOf Parent Is ViewObjectLink AndAlso
                Not CType(Parent, ViewObjectLink).line.StartBend.HitSelected Then
                result = False
            ElseIf TypeOf Parent Is ViewObjectTrafficStream AndAlso
                Not CType(Parent, ViewObjectTrafficStream).line.StartBend.HitSelected Then
                result = False
            Else
                result = True
            End If

            Return result
        End Function

        Protected Overrides Sub DrawDisplayList3D()
        End Sub

        ''' <summary>
        ''' Reads the upstream object's start-phase state; without an upstream it returns Unknown.
        ''' GetPreviousFlowState mirrors this with the end-phase state.
        ''' </summary>
        Protected Function GetCurrentFlowState() As Status
            Dim state As Status = Status.Unknown

            If Link IsNot Nothing Then
                state = Link.link.GetStartPhaseState()
            ElseIf UpstreamTrafficStream IsNot Nothing Then
                state = UpstreamTrafficStream.Trafficstream.GetStartPhaseState()
            End If

            Return state
        End Function

        Protected Function GetPreviousFlowState() As Status
            Dim state As Status = Status.Unknown

            If Link IsNot Nothing Then
                state = Link.link.GetEndPhaseState()
            ElseIf UpstreamTrafficStream IsNot Nothing Then
                state = UpstreamTrafficStream.Trafficstream.GetEndPhaseState()
            End If

            Return state
        End Function

        ''' <summary>
        ''' Only the two default colours, compared by reference, are passed through; any other
        ''' status colour becomes Nothing. RenderFlowHighlight treats Nothing as no highlight.
        ''' </summary>
        Protected Function GetFlowColour(state As Status) As Colour
            Dim result As Colour

            Dim statusColour As Colour =
                ControllerStreamView.GetStatusColour(state,
                                                  NetconDataTransyt.DataFileTransyt.TransytData.Options.ModelAndResults)

            If statusColour Is GlobalSettings.DefaultColorOne OrElse
                statusColour Is GlobalSettings.DefaultColorFive Then
                result = statusColour
            Else
                result = Nothing
            End If

            Return result
        End Function

        ''' <summary>
        ''' Runs only when ConnectorSignals is on. The colour comes from the upstream end-phase
        ''' state. For a traffic-stream upstream whose first lane's tracker is in QSIM mode, the
        ''' colour is instead DefaultColorOne while signals are actually green, and Nothing
        ''' otherwise.
        ''' </summary>
        Protected Sub RenderFlowHighlight(segment As NetconLineSegment)

            If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorSignals.Value Then

                Dim state As Status = GetPreviousFlowState()
                Dim signalColour As Colour = GetFlowColour(state)

                If _viewObjectTrafficStream IsNot Nothing Then
                    Dim tracker As LaneQueueTracker = _viewObjectTrafficStream.lanes.First().Animator

                    If tracker.InQSIMMode Then
                        signalColour = If(tracker.SignalsActualGreen, GlobalSettings.DefaultColorOne, Nothing)
                    End If
                End If

                If signalColour IsNot Nothing Then
                    If HasState(1, Nothing) Then
                        signalColour = signalColour.BlendWithWhite()
                    End If

                    Dim width As Double =
                        NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

                    ' The width is floored at 0.2 before being multiplied by four. For example,
                    ' 0.1 becomes 0.2 and gives thickness 0.8, while 0.5 gives 2.0.
                    If width < 0.2 Then
                        width = 0.2
                    End If

                    Dim thickness As Double = 4 * width

                    BendArrowRenderer.DrawThickSegment(signalColour, segment.VertexStart, segment.VertexEnd,
                                                       thickness, NetconData.Camera)
                End If
            End If

        End Sub

#End Region ' Animation

#Region "Utilities"

        ''' <summary>
        ''' Accepts either a line segment or a bend and walks to its parent line. Any other figure,
        ''' or a line whose parent is not a ViewObjectConnection, yields Nothing.
        ''' </summary>
        Public Shared Function FindConnection(figure As Object) As ViewObjectConnection
            'Shared method to find a connection from any figure.

            Dim result As BendingLine = Nothing


            If TypeOf figure Is NetconLineSegment Then
                result = CType(figure, NetconLineSegment).ParentLine
            End If
            If TypeOf figure Is DiagramRendering.NetconBend Then
                result = CType(figure, DiagramRendering.NetconBend).ParentLine
            End If

            If result Is Nothing Then
                Return Nothing
            End If

            If TypeOf result.Parent Is ViewObjectConnection Then
                Return CType(result.Parent, ViewObjectConnection)
            End If

            Return Nothing
        End Function


#Region "Event handlers for internal model - connections"

        ''' <summary>
        ''' After a segment drag, the bend positions of the segment's owning line are refreshed.
        ''' </summary>
        Protected Overridable Sub OnSegmentDragEnd(segment As NetconLineSegment,
                                                   mouseStart As PickInput) _
            Handles _line.SegmentOnMouseDragEnd

            segment.LineSegment.ParentLine.RefreshBendPositions()

        End Sub

        ''' <summary>
        ''' Logs only while bend handles are shown, which is also the only case in which
        ''' GetSegmentMovingItems produces moves.
        ''' </summary>
        Protected Overridable Sub OnSegmentDragStart(segment As NetconLineSegment,
                                                     mouseStart As PickInput) _
            Handles _line.SegmentOnMouseDragStart

            If AreBendHandlesShown() Then
                EventLogHelper.LogEvent(NetconData.DataFile,
                                        Translator.Translate("Netcon - Source Segment Move"), "",
                                        EnumEventType.None)
            End If

        End Sub

        ''' <summary>
        ''' Show context menu.
        ''' </summary>
        ''' <param name="segment"></param>
        ''' <param name="lastMouse"></param>
        ''' <param name="currentMouse"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnSegmentMouseUp(segment As NetconLineSegment,
                                                   lastMouse As PickInput, currentMouse As PickInput) _
            Handles _line.SegmentOnMouseUpInternal

            ' Only a right-button release on a hit-selected segment queues the segment context
            ' menu.
            If currentMouse.Button = MouseButtons.Right And segment.HitSelected Then
                ' Selected and RMB triggered.

                ShowSegmentContextMenu(segment, currentMouse)

            End If

        End Sub


        Private Function AreBendHandlesShown() As Boolean
            Return NetconDataTransyt.GraphicsOptionsTransyt.ConnectorBendHandles.Value
        End Function

        ''' <summary>
        '''     Collect the items moved when a connection segment is dragged.
        ''' </summary>
        ''' <param name="segment">    dragged segment.</param>
        ''' <param name="lastMouse"></param>
        ''' <param name="currentMouse"></param>
        ''' <param name="itemsMoving"></param>
        ''' <remarks>
        '''     The Translated distance is relative to the last mouse position.
        ''' </remarks>
        Public Sub GetSegmentMovingItems(segment As NetconLineSegment, lastMouse As PickInput,
                                         currentMouse As PickInput,
                                         itemsMoving As List(Of MoveRequest)) _
            Handles _line.SegmentGetItemsMoving

            ' The translation is the change since the previous mouse event, not since the drag
            ' began. Both bends of the dragged segment move together, except a bend that is a
            ' terminus of the line, which is never moved. The connection's _isInitialLayout is
            ' then set to True.
            If AreBendHandlesShown() AndAlso segment.HitSelected Then
                Dim translate As Vector3D = currentMouse.IntersectPoint - lastMouse.IntersectPoint

                If segment.LineSegment.EndBend.EndSegment IsNot Nothing Then
                    itemsMoving.Add(TransytNetconView.CreateMovableItem(segment.EndBend,
                                                                        translate,
                                                                        Grade.Medium))
                End If

                If segment.LineSegment.StartBend.StartSegment IsNot Nothing Then
                    itemsMoving.Add(TransytNetconView.CreateMovableItem(segment.StartBend,
                                                                        translate,
                                                                        Grade.Medium))
                End If

                Connection._isInitialLayout = True
            End If
        End Sub

        ''' <summary>
        ''' Disables segment hits while connectors are hidden. The quad's half-width comes from
        ''' LowQueueThreshold, and its vertices go end -, end +, start +, start -, walking round the
        ''' segment.
        ''' </summary>
        Protected Overridable Sub RecalculateSegmentCollision(segment As NetconLineSegment,
                                                              bounds As BoundingQuad) _
            Handles _line.SegmentRecalculateCollisionModel

            segment.CollisionObject.IsDisabled = Not NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value

            Dim arrowHalfWidth As Double = NetconDataTransyt.GraphicsOptionsTransyt.LowQueueThreshold
            Dim boundsOffset As Vector3D = segment.VectorPerpendicular * arrowHalfWidth

            bounds.Vertex0 = segment.VertexEnd - boundsOffset
            bounds.Vertex1 = segment.VertexEnd + boundsOffset
            bounds.Vertex2 = segment.VertexStart + boundsOffset
            bounds.Vertex3 = segment.VertexStart - boundsOffset
        End Sub

        ''' <summary>
        '''     2D render segment.
        ''' </summary>
        ''' <param name="segment"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub Render2DSegment(segment As NetconLineSegment) _
            Handles _line.SegmentRender2D

            ' DrawSegmentStart and DrawSegmentLabel have empty bodies. Terminal segments also get
            ' their stub. The label test takes the segment where the line's midpoint lies after
            ' its start and at or before its end. For example, a line of length 40 has midpoint
            ' 20, so a segment from 15 to 25 qualifies, and a bend exactly at 20 gives the label
            ' to the segment ending there.
            DrawSegmentStart(segment)
            DrawSegmentEnd(segment)

            If segment.EndBend.EndSegment Is Nothing Then
                DrawSegmentEndInBackgroundIfConnectorNotTerminated(segment)
            End If

            If segment.StartBend.StartSegment Is Nothing Then
                DrawSegmentStartInBackgroundIfConnectorNotTerminated(segment)
            End If

            Dim circleMiddleInLine As Double =
                segment.ParentLine.Line.GraphicalLength / 2
            Dim startPosition As Double = segment.StartBend.Bend.PositionAlongLine
            Dim endPosition As Double = segment.EndBend.Bend.PositionAlongLine

            If circleMiddleInLine > startPosition And circleMiddleInLine <= endPosition Then
                DrawSegmentLabel(segment)
            End If

        End Sub

        ''' <summary>
        '''     2D overlay render segment
        ''' </summary>
        ''' <param name="segment"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub RenderOverlay2DSegment(segment As NetconLineSegment) _
            Handles _line.SegmentRenderOverlay2D

            ' Order sets stacking: the flow highlight is drawn first, beneath the overlay box,
            ' selection, cell overlays, gauge, extras and queue arrivals.
            RenderFlowHighlight(segment)
            DrawSegmentEndOverlayBox(segment)
            RenderSelection(segment)
            DrawCellOverlays(segment, False, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D)
            DrawLinkLengthGauge(segment)
            DrawSegmentExtras(segment)
            DrawQueueAnimation(segment)

        End Sub

        Private Sub RenderOverlay3DSegment(segment As NetconLineSegment) _
            Handles _line.SegmentRenderOverlay3D

            ' The 3D overlay draws only the cell overlays, using the 3D cell-box option.
            DrawCellOverlays(segment, True, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D)
        End Sub

#End Region

#Region "Connection bends and segments look and feel"

        Protected Overridable Sub OnBendDragStart(bend As DiagramRendering.NetconBend, mouseLocationStart As PickInput) _
            Handles _line.BendOnMouseDragStart

            ' Unlike a segment drag, a bend drag logs its start whether or not bend handles are
            ' shown.
            EventLogHelper.LogEvent(NetconData.DataFile,
                                    Translator.Translate("Netcon - Source Bend Move"), "",
                                    EnumEventType.None)
        End Sub

        Protected Overridable Sub OnBendDragEnd(bend As DiagramRendering.NetconBend, mouseLocation As PickInput) _
            Handles _line.BendOnMouseDragEnd

            ' After a bend drag the connector is rebuilt from its moved bends.
            Connection.Rebuild()
        End Sub

        Protected Overridable Sub OnBendMouseUp(bend As DiagramRendering.NetconBend, lastMouse As PickInput,
                                                currentMouse As PickInput) _
            Handles _line.BendOnMouseUpInternal

            If currentMouse.Button = MouseButtons.Right And bend.HitSelected Then
                ShowBendContextMenu(bend, currentMouse)
            End If

        End Sub

        Public Sub GetBendMovingItems(bend As DiagramRendering.NetconBend, lastMouse As PickInput,
                                      currentMouse As PickInput,
                                      itemsMoving As List(Of MoveRequest)) _
            Handles _line.BendGetItemsMoving

            ' Only a hit-selected bend produces a move request. The translation is the mouse
            ' movement since the last event, and _isInitialLayout is set on the connection.
            If bend.HitSelected Then
                Dim translation As Vector3D = currentMouse.IntersectPoint - lastMouse.IntersectPoint

                itemsMoving.Add(TransytNetconView.CreateMovableItem(bend, translation,
                                                                    Grade.Medium))

                Connection._isInitialLayout = True
            End If
        End Sub


        ''' <summary>
        ''' The hit circle is centred on the bend with radius SpacingFactor. It is disabled when
        ''' bend handles are off and for either terminus bend, so only interior bends can be picked.
        ''' </summary>
        Protected Overridable Sub RecalculateBendCollision(bend As DiagramRendering.NetconBend, bounds As BoundingCircle) _
            Handles _line.BendRecalculateCollisionModel

            bounds.sphereCenter = bend.Bend.Position.Value
            bounds.Radius = NetconDataTransyt.GraphicsOptionsTransyt.SpacingFactor

            bend.CollisionObject.IsDisabled = Not NetconDataTransyt.GraphicsOptionsTransyt.ConnectorBendHandles.Value

            If bend.StartSegment Is Nothing Then
                bend.CollisionObject.IsDisabled = True
            End If

            If bend.EndSegment Is Nothing Then
                bend.CollisionObject.IsDisabled = True
            End If

        End Sub


        Protected Overridable Sub RenderBend2D(bend As DiagramRendering.NetconBend) Handles _line.BendRender2D

            ' A handle disc of radius 0.3 is drawn only for interior bends, with handles and
            ' connectors both enabled and a background style other than BackgroundAndNumbersOnly.
            ' Push and pop keep the translation local to the disc.
            If NetconDataTransyt.GraphicsOptionsTransyt.ConnectorBendHandles.Value AndAlso
                NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value AndAlso
                NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly AndAlso
                Not (bend.StartSegment Is Nothing Or bend.EndSegment Is Nothing) Then

                OpenGL.GL.GLPushMatrix()

                Dim highlightColor As Colour =
                    NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorColour.Value

                OpenGL.GL.GLTranslated(bend.Bend.Position.Value.x, bend.Bend.Position.Value.y, bend.Bend.Position.Value.z)

                If bend.HasState(1, Nothing) Then
                    highlightColor = highlightColor.BlendWithWhite()
                End If

                highlightColor.ApplyGlColorWithAlpha(1)

                BendArrowRenderer.DrawDisc(0.3, 15)

                OpenGL.GL.GLPopMatrix()

            End If
        End Sub

        Protected Overridable Sub RenderBendOverlay2D(bend As DiagramRendering.NetconBend) Handles _line.BendRenderOverlay2D
        End Sub


        ''' <summary>
        ''' The bend is stored in the menu's Tag so the menu's command handlers can find it.
        ''' Deleting a bend is disabled for a terminus bend. The menu is queued as pending rather
        ''' than shown immediately.
        ''' </summary>
        Protected Overridable Sub ShowBendContextMenu(bend As DiagramRendering.NetconBend, currentMouse As PickInput)

            Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)

            form.mnuBendDeleteUpstream.Text =
                String.Format(Translator.Translate("Delete Connector"))

            Dim contextm As ContextMenuStrip = form.ctxSourceBend
            contextm.Tag = bend

            form.mnuDeleteSourceBend.Enabled = Not (bend.EndSegment Is Nothing Or
                                                    bend.StartSegment Is Nothing)

            NetconData.ContextMenu.SetPendingContextMenu(contextm)
        End Sub


        ''' <summary>
        ''' The segment is stored in the menu's Tag. Deleting a section is enabled only when the
        ''' line has more than two bends, which means at least two segments.
        ''' </summary>
        Private Sub ShowSegmentContextMenu(segment As NetconLineSegment,
                                           currentMouse As PickInput)

            Dim form As frmNetcon = DirectCast(NetconData.OwnerForm, frmNetcon)

            form.mnuSegmentDeleteUpstream.Text =
                String.Format(Translator.Translate("Delete Connector"))

            Dim contextm As ContextMenuStrip = form.ctxSource
            contextm.Tag = segment

            form.mnuDeleteSourceSection.Enabled = segment.LineSegment.ParentLine.Bends.Count > 2

            NetconData.ContextMenu.SetPendingContextMenu(contextm)
        End Sub

#End Region ' Connection bends and segments look and feel

#Region "Stream Colouring"

        ''' <summary>
        ''' Draws when a flow sample exists and any of CTM sources, a cell-box mode other than None,
        ''' or CTM flow arrows is on. Cells and lane arrows are scaled by the parent's
        ''' flow-animation proportion, which is read from the link or the traffic stream depending
        ''' on the parent's type.
        ''' </summary>
        Private Sub DrawCellOverlays(segment As NetconLineSegment, is3D As Boolean,
                                     cellBoxes As DataLeafAdapter)

            Dim options As FlowOverlay.ViewSettings = NetconDataTransyt.GraphicsOptionsTransyt

            If (options.CtmSources.Value Or
                cellBoxes.Value <> LinkDisplayOption.LinkDisplayMode.None Or
                options.CtmFlowArrows.Value) AndAlso _flowSample IsNot Nothing Then

                If TypeOf Parent Is ViewObjectLink Then
                    Dim proportion As Double =
                        CType(Parent, ViewObjectLink).link.ProportionOfFlowAnimationToShowOnLink

                    CellOverlayRenderer.DrawOverlayCellsOnLink(NetconDataTransyt, cellBoxes.Value, segment,
                                                               _flowSample, proportion, True, is3D)
                    CellOverlayRenderer.DrawLinkLaneArrows(NetconDataTransyt, segment, _flowSample,
                                                           proportion, True)
                End If

                If TypeOf Parent Is ViewObjectTrafficStream Then
                    Dim proportion As Double =
                        CType(Parent, ViewObjectTrafficStream).Trafficstream.ProportionOfFlowAnimationToShowOnTrafficstream

                    CellOverlayRenderer.DrawOverlayCellsOnLink(NetconDataTransyt, cellBoxes.Value, segment,
                                                               _flowSample, proportion, True, is3D)
                    CellOverlayRenderer.DrawLinkLaneArrows(NetconDataTransyt, segment, _flowSample,
                                                           proportion, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' extraLength is the parent's modelled length in metres, times the world scale, minus the
        ''' parent line's drawn length. The ratio compares it with this connector's drawn length.
        ''' For example, 100 m at scale 2 gives 200; less 150 drawn gives 50; over a 25-unit
        ''' connector that is a ratio of 2.
        ''' </summary>
        Private Sub DrawLinkLengthGauge(segment As NetconLineSegment)

            If NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value Then

                Dim extraLength As Double = 0

                If TypeOf Parent Is ViewObjectLink Then
                    Dim parentLink As ViewObjectLink = CType(Parent, ViewObjectLink)
                    extraLength = parentLink.link.xDataNodeItemLink.Length.Value.metre *
                                  NetconDataTransyt.ViewWorldTransyt.Scale.Scale.Scale -
                                  parentLink.link.line.GraphicalLength
                End If

                If TypeOf Parent Is ViewObjectTrafficStream Then
                    Dim parentStream As ViewObjectTrafficStream = CType(Parent, ViewObjectTrafficStream)
                    extraLength = parentStream.Trafficstream.xDataNodeItemTrafficstream.Length.Value.metre *
                                  NetconDataTransyt.ViewWorldTransyt.Scale.Scale.Scale -
                                  parentStream.Trafficstream.Line.GraphicalLength
                End If

                Dim graphicalLength As Double = line.Line.GraphicalLength
                Dim scaleFactor As Double = 1
                Dim ratio As Double = extraLength / (graphicalLength * scaleFactor)
                ' Yellow gauge, with alpha 0.7 when TransparentQueues is on.
                Dim gaugeColour As Colour = New Colour(255.0, 255.0, 0.0)
                Dim gaugeSize As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorWidth.Value

                If NetconDataTransyt.GraphicsOptionsTransyt.TransparentQueues.Value Then
                    gaugeColour.AlphaOpenGL = 0.7
                End If

                GaugeRenderer.DrawGauge(segment, gaugeColour, -gaugeSize, -gaugeSize,
                                        gaugeSize * 2, gaugeSize * 2, 0, ratio, True)

                ' A ratio above 1 adds a second gauge at twice the size, filled from 2 - ratio to
                ' 1. For example, ratio 1.5 fills 0.5 to 1; ratio 2 or more fills it entirely.
                If ratio > 1 Then
                    GaugeRenderer.DrawGauge(segment, gaugeColour, -gaugeSize * 2, -gaugeSize * 2,
                                            gaugeSize * 4, gaugeSize * 4, 2 - ratio, 1, True)
                End If
            End If
        End Sub

        Private Sub DrawSegmentExtras(segment As NetconLineSegment)
        End Sub

        ''' <summary>
        ''' True only when the upstream is a link marked give-way with at least one conflict; a
        ''' traffic-stream upstream always gives False here.
        ''' </summary>
        Protected Overridable Function HasGiveWayConflicts() As Boolean
            Dim result As Boolean

            If Link IsNot Nothing AndAlso
                Link.link.xDataNodeItemLink.IsGiveWay.Value AndAlso
                Link.link.xDataNodeItemLink.GiveWayData.Conflicts.Count > 0 Then
                result = True
            Else
                result = False
            End If

            Return result
        End Function

        ''' <summary>
        ''' The colour priority is upstream link, then upstream traffic stream, then the configured
        ''' connector colour.
        ''' </summary>
        Protected Function GetLinkColour() As Colour
            Dim result As Colour

            If Link IsNot Nothing Then
                result = Link.link.colour
            ElseIf UpstreamTrafficStream IsNot Nothing Then
                result = UpstreamTrafficStream.Trafficstream.Colour
            Else
                result = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkConnectorColour.Value
            End If

            Return result
        End Function

#End Region ' Stream Colouring

#Region "Queue Animation"

        ''' <summary>
        ''' Needs both a tracker and lane analysis results. It advances the tracker to the
        ''' animator's current modelled time on each overlay pass, and draws pending arrivals only
        ''' in Summary report mode.
        ''' </summary>
        Private Sub DrawQueueAnimation(segment As NetconLineSegment)

            If _laneQueueTracker IsNot Nothing AndAlso
                _netconDataTransyt.DataFileTransyt.LastRunLaneAnalysisResults IsNot Nothing Then

                Dim currentTime As Duration =
                    NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeInModelledPeriod

                _laneQueueTracker.Update(currentTime, NetconDataTransyt.GraphicsOptionsFileTransyt, NetconData, False)

                Dim selectedMode As ReportSettings.DisplayMode =
                    _netconDataTransyt.DataFileTransyt._reportConfiguration.Mode

                If selectedMode = ReportSettings.DisplayMode.Summary Then
                    DrawPendingArrivals(segment, currentTime)
                End If
            End If
        End Sub

        Private Function GetAnimationSnapshot(snapshotIndex As Integer) As AnimationSnapshot
            Dim result As AnimationSnapshot

            If _netconDataTransyt.DataFileTransyt.LastRunLaneAnalysisResults Is Nothing Then
                result = Nothing
            Else
                Dim segmentsPerSnapshot As Double =
                    _netconDataTransyt.DataFileTransyt.TimeSegmentManager.NumberOfTimeSegments /
                    _netconDataTransyt.DataFileTransyt.AnimatorTRANSYT.NumberOfSnapshots

                ' The index is mapped to a time segment by segmentsPerSnapshot. For example, 4
                ' segments over 8 snapshots gives 0.5, so snapshot 5 falls in segment floor(2.5) =
                ' 2, and 5 Mod (1/0.5) = 1 is its position within that segment.
                Dim timeSegmentIndex As Integer = CInt(Math.Floor(snapshotIndex * segmentsPerSnapshot))
                Dim snapshotInSegment As Integer = CInt(snapshotIndex Mod (1 / segmentsPerSnapshot))

                Dim downstreamId As String = Connection.IdDownstream
                Dim laneId As String = "1"

                ' Results are looked up by the connector's downstream id, first match only, and
                ' lane "1".
                Dim streamResult As TrafficStreamResult =
                    _netconDataTransyt.DataFileTransyt.LastRunLaneAnalysisResults.TrafficStreamResults.Where(
                        Function(r) r.Name = downstreamId).FirstOrDefault()

                If streamResult IsNot Nothing AndAlso streamResult.LaneResults.ContainsKey(laneId) Then
                    Dim laneResult As LaneResult = streamResult.LaneResults(laneId)

                    ' A time segment or snapshot index beyond the lane's stored data returns
                    ' Nothing rather than throwing.
                    If laneResult.Timesegments.Count() <= timeSegmentIndex Then
                        result = Nothing
                    Else
                        Dim series As LaneQueueSeries = laneResult.Timesegments(timeSegmentIndex)

                        If series.Snapshots.Count() <= snapshotInSegment Then
                            result = Nothing
                        Else
                            result = series.Snapshots(snapshotInSegment)
                        End If
                    End If
                Else
                    result = Nothing
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Draws queue entries still travelling along this connector, positioned by elapsed time at
        ''' cruise speed. It requires a ViewObjectTrafficStream parent and a
        ''' TrafficStreamSourcesSource data item, since both CType casts throw otherwise. Nothing is
        ''' drawn unless ShowLegend is set.
        ''' </summary>
        Private Sub DrawPendingArrivals(segment As NetconLineSegment, currentTime As Duration)

            OpenGL.GL.GLLineWidth(CSng(NetconData.Camera.NormalLineWidth))

            If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowLegend Then

                Dim parentStream As ViewObjectTrafficStream = CType(Parent, ViewObjectTrafficStream)
                Dim source As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource =
                    CType(Connection.XDataNodeItem, TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource)

                Dim cruiseSpeed As Speed = source.NormalCruiseSpeed.Value
                ' The cruise distance is split in proportion to drawn lengths. For example, a
                ' connector of 30 and a stream of 70 give a fraction of 0.3, so a 200 cruise
                ' distance leaves 60 on the connector.
                Dim cruiseDistance As Double = cruiseSpeed.mps * source.NormalCruiseTime.Value

                Dim totalLength As Double =
                    line.Line.GraphicalLength + parentStream.Trafficstream.Line.GraphicalLength
                Dim connectorFraction As Double = line.Line.GraphicalLength / totalLength
                Dim connectorDistance As Double = cruiseDistance * connectorFraction
                ' Converts the connector's drawn length to world metres by dividing by the world
                ' scale, then to PCUs by dividing by PcuLength.
                Dim connectorPcus As Double =
                    line.Line.GraphicalLength / NetconDataTransyt.ViewWorld.Scale.Scale.Scale / AppState.PcuLength

                For Each entry As QueueEntry In _laneQueueTracker.QueuePendingArrivals
                    Dim timeNow As Duration =
                        NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeInModelledPeriod

                    cruiseSpeed = source.NormalCruiseSpeed.Value

                    Dim metresPerSecond As Double = cruiseSpeed.mps
                    ' Position counts down from the connector's PCU length as the entry travels.
                    ' For example, 10 mps for 3 s is 30 m; with PcuLength 5 that is 6 PCUs, so a
                    ' 10-PCU connector places the entry at 4. Entries that have already travelled
                    ' the connector's share of the cruise distance are skipped.
                    Dim distanceTravelled As Double = (timeNow.second - entry.StartTime.second) * metresPerSecond
                    Dim pcusTravelled As Double = distanceTravelled / AppState.PcuLength
                    Dim position As Double = connectorPcus - pcusTravelled

                    If distanceTravelled < connectorDistance Then
                        Dim entryColour As Color = entry.DisplayColor

                        ' The Fade animation style replaces each entry's own colour with blue.
                        If _netconDataTransyt.DataFileTransyt._reportConfiguration.Animation =
                            ReportSettings.AnimationStyle.Fade Then
                            entryColour = Color.Blue
                        End If

                        DrawQueueEntry(segment, entry, position, False, entryColour)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Priority entries are always drawn with their own distance and colour. Other entries are
        ''' hidden when ShowFlows is off. Otherwise ShowPedestrians takes precedence, giving
        ''' distance 1 in white; then ShowGrid, giving distance 0 with no colour. With neither, they
        ''' are hidden.
        ''' </summary>
        Private Sub DrawQueueEntry(segment As NetconLineSegment, entry As QueueEntry, position As Double,
                                   highlight As Boolean, entryColour As Color)

            Dim distance As Double = entry.DistanceToStop
            Dim origin As String = entry.OriginLink
            Dim isVisible As Boolean = True

            If Not entry.IsPriority Then
                If Not _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowFlows Then
                    isVisible = False
                ElseIf _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowPedestrians Then
                    distance = 1
                    entryColour = Color.White
                ElseIf _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowGrid Then
                    distance = 0
                    entryColour = Nothing
                Else
                    isVisible = False
                End If
            End If

            If isVisible Then
                CellOverlayRenderer.DrawConnectionFlow(Me, NetconDataTransyt, segment, _netconDataTransyt,
                                                       position, distance, origin, entryColour, highlight)
            End If
        End Sub

#End Region ' Queue Animation

#End Region ' Utilities

#End Region ' Overrides

    End Class

End Namespace
