' Draws one traffic stream of an arm on the network diagram and handles its picking, dragging and
' context menu. The constructor builds child views for the lanes, flares, upstream and broken
' upstream connections and a bending line. The line's bend and segment events call back into this
' class to set collision shapes and to draw gauges, colour bands, cell overlays and flow bands for
' each segment. ComputeLayout places the stopline quad from the parent arm's end bend, and both
' hit testing and stopline drawing reuse those corners. RefreshSignalLinks(1) resolves the
' controller stream and end node; until it does, the signal cone, the stopline signal colour
' update and the phase disc are skipped. Values cached by one drawing pass are read by later ones:
' the flow sample from DrawOverlay and the gauge slots from the 2D segment pass.
Imports OpenGL
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports App.Views
Imports App.Interaction
Imports App.Utilities
Imports App.SignalDefaults
Imports App.Links
Imports App.Stopline.Timesteps
Imports App.DataLeafBinding
Imports ArrowStyling
Imports TransytDiagram
Imports AuditTrail
Imports ActiveDataNavigation
Imports Utilities
Imports LaneQueueModel
Imports AppGlobals
Imports BendModel
Imports TransytResults
Imports DiagramNodes
Imports MeasureModel
Imports NetworkModel

Namespace TRANSYTNetcon.Netcon.ViewDataNS

    ''' <summary>
    ''' Description of ViewObjectTrafficStream.
    ''' </summary>
    Partial Public Class ViewObjectTrafficStream
        Inherits ViewObjectBase

#Region " Instance Variables"

        ''' <summary>
        ''' The arm whose end bend supplies this stream's direction, stopline position and drag
        ''' target. ClearReferences sets it to Nothing.
        ''' </summary>
        Private _parentArm As ViewObjectArm
        ''' <summary>
        ''' The same object is exposed as NetconData and NetconDataTransyt, and every graphics
        ''' option, the data file and the fonts are read through it at draw time.
        ''' </summary>
        Private _netconData As TransytNetconView = Nothing
        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below receive the line's bend and segment
        ''' callbacks for collision models and per-segment drawing.
        ''' </summary>
        Private WithEvents _line As BendingLineView
        ''' <summary>
        ''' Keyed by each lane item's ID, so the constructor's Dictionary.Add throws if two lanes
        ''' share an ID. The first lane's animator supplies the signal colour in QSIM mode.
        ''' </summary>
        Private _lanes As New Dictionary(Of String, LaneDiagramObject)
        ''' <summary>
        ''' Keyed by flare node ID and filled from the stream's QuickFlares.
        ''' </summary>
        Private _flares As New Dictionary(Of String, TrafficStreamFlareView)
        ''' <summary>
        ''' Broken upstream connections have no key, so they are kept in data order in a list and
        ''' are drawn and rebuilt alongside the keyed upstreams.
        ''' </summary>
        Private _brokenUpstreams As New List(Of ViewObjectConnectedStream)
        ''' <summary>
        ''' Registered once with CollisionObject in the constructor. UpdateCollisionBounds then
        ''' overwrites its four vertices in place instead of adding another shape.
        ''' </summary>
        Private cachedCollisionObject As New BoundingQuad()
        ''' <summary>
        ''' Stays Nothing until RefreshSignalLinks(1) finds a controller stream view with the data's
        ''' controller ID.
        ''' </summary>
        Private _signalController As ControllerStreamView = Nothing
        ''' <summary>
        ''' Holds only upstream connections of type TrafficStreamSourceConnector, keyed by their
        ''' upstream ID.
        ''' </summary>
        Private _upstreams As New Dictionary(Of String, ViewObjectConnectedStream)
        ''' <summary>
        ''' Running distance of the arrow animation along the parent arm's line. DrawOverlay wraps
        ''' it to that line's graphical length.
        ''' </summary>
        Private animationTimeElapsedSeconds As Double = 0.0
        ''' <summary>
        ''' Looked up by ID through the parent world in RefreshSignalLinks and disposed in
        ''' ClearReferences.
        ''' </summary>
        Private fEndTrafficNode As TrafficNodeDisplay = Nothing
        ''' <summary>
        ''' Set by ComputeLayout. The signal disc and the 3D stopline bar are placed from this
        ''' point.
        ''' </summary>
        Private flareMiddlePosition As New Vector3D(0.0, 0.0, 0.0)
        ''' <summary>
        ''' Filled in DrawOverlay and read by DrawCellOverlays. It is not refreshed in low quality
        ''' mode, so the last sample stays in use there.
        ''' </summary>
        Private cachedFlowSample As FlowSample = Nothing
        ''' <summary>
        ''' Starts as Unknown so the first real start phase state seen by UpdateSignalState counts
        ''' as a change.
        ''' </summary>
        Private currentStopState As Status = Status.Unknown
        ''' <summary>
        ''' The three gauge fields hold -1 until CalculateGaugeOffsets runs in the 2D segment pass.
        ''' The overlay gauges read whatever it last stored.
        ''' </summary>
        Private queueGaugeOffset As Double = -1.0
        Private mmqGaugeOffset As Double = -1.0
        Private gaugeWidth As Double = -1.0
        ''' <summary>
        ''' Corners of the stopline quad, Nothing until ComputeLayout runs. Corners 1 and 2 lie
        ''' across the arm nearest the end bend, and corners 4 and 3 lie further along the arm
        ''' direction.
        ''' </summary>
        Private stoplineCorner1 As Vector3D = Nothing
        Private stoplineCorner2 As Vector3D = Nothing
        Private stoplineCorner3 As Vector3D = Nothing
        Private stoplineCorner4 As Vector3D = Nothing

#End Region

#Region " Properties"

        ''' <summary>
        ''' Get the parent View object on the screen
        ''' </summary>
        Public Overrides ReadOnly Property Parent() As DiagramElement
            Get
                Return _parentArm
            End Get
        End Property

        ''' <summary>
        ''' Get the parent View object on the screen
        ''' </summary>
        Public ReadOnly Property ParentArm() As ViewObjectArm
            Get
                Return _parentArm
            End Get
        End Property

        ''' <summary>
        ''' Get the data object this View object represents.
        ''' </summary>
        Protected Overrides ReadOnly Property NetconData() As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        ''' <summary>
        ''' Returns the same field as NetconData, typed as TransytNetconView so the Transyt graphics
        ''' options and data file can be reached without casts.
        ''' </summary>
        Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
            Get
                Return _netconData
            End Get
        End Property

        ''' <summary>
        ''' Get the Transyt data interpretation of this object
        ''' </summary>
        Public ReadOnly Property Trafficstream() As TrafficstreamDiagramItem
            Get
                ' The DirectCast throws InvalidCastException if the diagram object given to the
                ' base constructor is not a TrafficstreamDiagramItem.
                Return DirectCast(_diagramObject, TrafficstreamDiagramItem)
            End Get
        End Property

        ''' <summary>
        ''' Get the child lanes
        ''' </summary>
        Public ReadOnly Property lanes() As ICollection(Of LaneDiagramObject)
            Get
                ' Returns the dictionary's live value collection. After ClearReferences sets the
                ' dictionary to Nothing, this getter throws NullReferenceException.
                Return Me._lanes.Values
            End Get
        End Property

        ''' <summary>
        ''' Get the child flares
        ''' </summary>
        Public ReadOnly Property flares() As ICollection(Of TrafficStreamFlareView)
            Get
                Return Me._flares.Values
            End Get
        End Property

        ''' <summary>
        ''' Get the upstreamconnections child in the datanode structure
        ''' </summary>
        Public ReadOnly Property Upstreams() As Dictionary(Of String, ViewObjectConnectedStream)
            Get
                ' Returns the dictionary itself, not a copy, so a caller's changes alter what this
                ' view draws, refreshes and rebuilds.
                Return Me._upstreams
            End Get
        End Property

        ''' <summary>
        ''' Get the broken upstream connections
        ''' </summary>
        Public ReadOnly Property BrokenUpstreams() As ICollection(Of ViewObjectConnectedStream)
            Get
                Return Me._brokenUpstreams
            End Get
        End Property

        ''' <summary>
        ''' Get the controller stream of this traffic stream
        ''' </summary>
        Public ReadOnly Property SignalController() As ControllerStreamView
            Get
                Return Me._signalController
            End Get
        End Property

        ''' <summary>
        ''' Get the line this traffic stream is drawn along
        ''' </summary>
        Public ReadOnly Property line() As BendingLineView
            Get
                Return _line
            End Get
        End Property

        ''' <summary>
        ''' Get the lane child with the id passed
        ''' </summary>
        Public Function FindLane(id As String) As LaneDiagramObject
            ' Returns Nothing for an unknown ID instead of letting the indexer throw
            ' KeyNotFoundException.
            If _lanes.ContainsKey(id) Then
                Return _lanes.Item(id)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Get the flare child with the id passed
        ''' </summary>
        Public Function FindFlare(id As String) As TrafficStreamFlareView
            ' Follows the same lookup rule as FindLane, over the flares.
            If _flares.ContainsKey(id) Then
                Return _flares.Item(id)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Get the end traffic node of this stream
        ''' </summary>
        Public ReadOnly Property EndTrafficNode() As TrafficNodeDisplay
            Get
                ' Nothing until RefreshSignalLinks(1) resolves it. It also stays Nothing when the
                ' data has no end traffic node.
                Return fEndTrafficNode
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
            Get
                ' The 2D display list holds the line, drawn in DrawDisplayList2D.
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
            Get
                ' There is no 3D display list, so 3D content is drawn on each pass by
                ' DrawOverlay3D.
                Return False
            End Get
        End Property

#End Region

#Region " Constructor"

        ''' <summary>
        ''' Constructor: a basic constructor that needs to fill in the basic info
        ''' for this class
        ''' </summary>
        Public Sub New(netconDataIn As TransytNetconView, parentIn As ViewObjectArm, trafficStreamIn As TrafficstreamDiagramItem)
            ' The base class keeps the diagram item that the Trafficstream property casts back to
            ' its own type.
            MyBase.New(netconDataIn, trafficStreamIn)

            Me._parentArm = parentIn
            Me._netconData = netconDataIn

            ' Upstream connections of any other connector type are skipped. A repeated upstream ID
            ' makes Dictionary.Add throw ArgumentException.
            For Each up As SourceConnector In trafficStreamIn.UpstreamConnections
                If TypeOf up Is TrafficStreamSourceConnector Then

                    Dim uts As TrafficStreamSourceConnector = DirectCast(up, TrafficStreamSourceConnector)

                    _upstreams.Add(uts.IdUpstream, New ViewObjectConnectedStream(netconDataIn, Me, uts))
                End If
            Next

            ' The line view wraps the item's line. Because _line is WithEvents, assigning it here
            ' hooks the handlers in the Line events region.
            Me._line = New BendingLineView(netconDataIn, Me, trafficStreamIn.Line)

            ' Every child view gets this object as its parent view.
            For Each laneItem As LaneDiagramItem In trafficStreamIn.lanes
                Me._lanes.Add(laneItem.ID, New LaneDiagramObject(netconDataIn, Me, laneItem))
            Next

            ' Flares come from QuickFlares and are keyed by node ID. A duplicate ID throws in the
            ' same way as lanes.
            For Each flareItem As TrafficStreamFlareNode In trafficStreamIn.QuickFlares
                Me._flares.Add(flareItem.ID, New TrafficStreamFlareView(netconDataIn, Me, flareItem))
            Next

            ' Broken upstreams get the same view type as live ones but are stored apart, so they
            ' are never found by upstream ID.
            For Each brokenUpstream As TrafficStreamSourceConnector In trafficStreamIn.BrokenUpstreams
                Me._brokenUpstreams.Add(New ViewObjectConnectedStream(netconDataIn, Me, brokenUpstream))
            Next

            ' The quad is added here once and only refilled afterwards, so the collision object
            ' keeps exactly this one stopline shape.
            CollisionObject.AddShape(cachedCollisionObject)
        End Sub

#End Region

        ''' <summary>
        ''' Disposes the child views and sets each reference to Nothing. After this, the collection
        ''' properties and the drawing methods can no longer be used on this object.
        ''' </summary>
        Protected Overrides Sub ClearReferences()
            Me._parentArm = Nothing

            If Me._line IsNot Nothing Then
                Me._line.Dispose()
            End If
            Me._line = Nothing

            For Each lane As LaneDiagramObject In Me._lanes.Values
                lane.Dispose()
            Next
            Me._lanes = Nothing

            For Each flare As TrafficStreamFlareView In Me._flares.Values
                flare.Dispose()
            Next
            Me._flares = Nothing

            For Each conUpStream As ViewObjectConnectedStream In Me._upstreams.Values
                conUpStream.Dispose()
            Next
            Me._upstreams = Nothing

            For Each brokenUpstream As ViewObjectConnectedStream In Me._brokenUpstreams
                brokenUpstream.Dispose()
            Next
            Me._brokenUpstreams = Nothing

            If Me.fEndTrafficNode IsNot Nothing Then
                Me.fEndTrafficNode.Dispose()
            End If
            Me.fEndTrafficNode = Nothing
        End Sub

        ''' <summary>
        ''' Writes one fixed translated line, with no details and event type None, to the data
        ''' file's event log.
        ''' </summary>
        Public Overrides Sub LogMove(pickInputIn As PickInput)
            EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - Traffic Stream Move"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        End Sub

        ''' <summary>
        ''' Fills the shared quad with the corners from ComputeLayout. ComputeLayout must run first,
        ''' or the vertices are Nothing.
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()
            cachedCollisionObject.Vertex0 = stoplineCorner1
            cachedCollisionObject.Vertex1 = stoplineCorner2
            cachedCollisionObject.Vertex2 = stoplineCorner3
            cachedCollisionObject.Vertex3 = stoplineCorner4
            CollisionObject.RecalculateBounds()

            ' The overall bounds are then set to an axis-aligned box between the first vertex of
            ' the line's first segment and the last vertex of its last segment, flattened to z =
            ' 0. For example, a start at (10, 5) and an end at (2, 8) give the box from (2, 5) to
            ' (10, 8).
            Dim segStartPosition As Vector3D = Me.line.StartBend.EndSegment.VertexStart
            Dim segEndPosition As Vector3D = Me.line.EndBend.StartSegment.VertexEnd

            Dim minX As Double = Math.Min(segStartPosition.x, segEndPosition.x)
            Dim maxX As Double = Math.Max(segStartPosition.x, segEndPosition.x)

            Dim minY As Double = Math.Min(segStartPosition.y, segEndPosition.y)
            Dim maxY As Double = Math.Max(segStartPosition.y, segEndPosition.y)

            CollisionObject.SetBounds(New Vector3D(minX, minY, 0.0), New Vector3D(maxX, maxY, 0.0))
        End Sub

        ''' <summary>
        ''' Dragging this stream moves the parent arm's end bend by the drag vector, so the arm's
        ''' end follows. The list stays empty unless this view or the caller reports a hit on a
        ''' selected item.
        ''' </summary>
        Public Overrides Function GetDragItems(hitSelectedIn As Boolean, startInput As PickInput, endInput As PickInput) As List(Of MoveRequest)
            Dim toReturn As New List(Of MoveRequest)

            If Me.HitSelected Or hitSelectedIn Then
                ' For example, a drag from (4, 2) to (7, 1) gives a move of (3, -1).
                Dim differenceVector As Vector3D = endInput.IntersectPoint - startInput.IntersectPoint
                toReturn.Add(TransytNetconView.CreateMovableItem(Me.ParentArm.line.EndBend, differenceVector, Grade.Medium))
            End If

            Return toReturn
        End Function

        ''' <summary>
        ''' Fixed distance along the arm direction from the end bend to the near edge of the
        ''' stopline. ComputeLayout and DrawStoplineCuboid both use it, so changing it moves the
        ''' quad and the 3D bar together.
        ''' </summary>
        Private Function FlareDistanceFromCentre() As Double
            Return 1.5
        End Function

#Region " Geometry"

        ''' <summary>
        ''' Calculate the points of the stopline from the parent arm
        ''' </summary>
        Protected Overrides Sub ComputeLayout()

            ' Direction and perpendicular of the segment that ends at the arm's end bend. Every
            ' stopline point is built from the end bend's position along these two axes.
            Dim parentArmLineDirection As Vector3D = Me.ParentArm.line.EndBend.StartSegment.VectorDirection
            Dim parentArmCrossDirection As Vector3D = Me.ParentArm.line.EndBend.StartSegment.VectorPerpendicular

            ' Cross-arm offsets at fractions 0, 1 and 0.5 of this stream's share of the arm's
            ' width, as cached by the arm for this stream's data item.
            Dim posInnerLane As Double = Me.ParentArm.Arm.GetCachedDistance(Me.Trafficstream.XDataNodeItem, 0.0)
            Dim posOuterLane As Double = Me.ParentArm.Arm.GetCachedDistance(Me.Trafficstream.XDataNodeItem, 1.0)
            Dim posFlareMiddle As Double = Me.ParentArm.Arm.GetCachedDistance(Me.Trafficstream.XDataNodeItem, 0.5)

            Dim parentArmVertex As Vector3D = Me.ParentArm.line.EndBend.Bend.Position.Value

            ' One unit along the arm from the middle of the stream's width. It is a separate point
            ' from the stopline corners, which start at 1.5 along the arm.
            Me.flareMiddlePosition = parentArmVertex + parentArmCrossDirection * posFlareMiddle + parentArmLineDirection

            ' Stopline depth grows with the thickness option. For example, a thickness of 1.0
            ' gives 5 × 1.25 = 6.25, so corners 1 and 2 sit 1.5 along the arm and corners 3 and 4
            ' sit 7.75 along it.
            Dim lengthToStart As Double = 5.0 * (Me.NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineThickness.Value + 0.25)
            ' The corners run inner, outer, outer, inner, so the four points go round the quad
            ' without crossing. DrawStopline reverses this order for the other driving side.
            stoplineCorner1 = parentArmVertex + parentArmCrossDirection * posInnerLane + parentArmLineDirection * FlareDistanceFromCentre()
            stoplineCorner2 = parentArmVertex + parentArmCrossDirection * posOuterLane + parentArmLineDirection * FlareDistanceFromCentre()
            stoplineCorner3 = parentArmVertex + parentArmCrossDirection * posOuterLane + parentArmLineDirection * (FlareDistanceFromCentre() + lengthToStart)
            stoplineCorner4 = parentArmVertex + parentArmCrossDirection * posInnerLane + parentArmLineDirection * (FlareDistanceFromCentre() + lengthToStart)

        End Sub

        ''' <summary>
        ''' Resolves the views behind this stream's controller stream and end traffic node by ID
        ''' through the parent world. Only level 1 does any work, and the upstream connections are
        ''' refreshed at that same level.
        ''' </summary>
        Public Sub RefreshSignalLinks(subObjectLevel As Integer)

            If subObjectLevel = 1 Then
                For Each tsup As ViewObjectConnectedStream In Me.Upstreams.Values
                    tsup.UpdateUpstreamConnection()
                Next

                ' When the data has no end node or no controller, the view resolved earlier is
                ' kept.
                If Me.Trafficstream.EndTrafficNode IsNot Nothing Then
                    fEndTrafficNode = Me.ParentArm.ParentWorld.FindTrafficNode(Me.Trafficstream.EndTrafficNode.ID)
                End If

                If Me.Trafficstream.ControllerStream IsNot Nothing Then
                    _signalController = Me.ParentArm.ParentWorld.FindControllerStream(Me.Trafficstream.ControllerStream.ID)
                End If
            End If
        End Sub

#End Region

#Region " Rendering"

        ''' <summary>
        ''' Draws a triangle from the point passed towards the start of the traffic stream
        ''' </summary>
        Private Sub drawTriangle(pointIn As Vector3D, sizeOfCircle As Double, colourStart As Colour)

            ' Nothing is drawn when the background option is BackgroundAndNumbersOnly.
            If NetconData.GraphicsOptions.OptShowBackground <> BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then

                ' Standard source-alpha blending, so the 0.1 alpha colour below gives a faint cone
                ' over the diagram.
                GL.GLBlendFunc(GL.gl_SRC_ALPHA, GL.gl_ONE_MINUS_SRC_ALPHA)

                ' State 1 lightens the colour by blending it with white. The stopline and the
                ' texts use the same state check.
                If Me.HasState(1, Nothing) Then
                    colourStart = colourStart.BlendWithWhite()
                End If

                ' The apex is the stream's point at offset 1.0, and the base is centred on
                ' pointIn.
                Dim PointA As Vector3D = Me.Trafficstream.GetPointAtOffset(1.0)

                ' Crossing the pointIn-to-apex direction with the z axis gives a unit vector in
                ' the drawing plane at right angles to it. B and C therefore sit sizeOfCircle
                ' either side of pointIn, and the base is twice that wide.
                Dim vectorDirection As Vector3D = (PointA - pointIn).Normalized().Cross(New Vector3D(0.0, 0.0, 1.0)).Normalized()

                Dim PointB As Vector3D = pointIn - vectorDirection * sizeOfCircle
                Dim Pointc As Vector3D = pointIn + vectorDirection * sizeOfCircle

                colourStart.ApplyGlColorWithAlpha(0.1)

                GL.GLBegin(GL.gl_TRIANGLES)
                ' start centre
                GL.GLVertex3d(PointB.x, PointB.y, PointB.z)
                GL.GLVertex3d(Pointc.x, Pointc.y, Pointc.z)

                ' end centre
                colourStart.ApplyGlColorWithAlpha(0.1)
                GL.GLVertex3d(PointA.x, PointA.y, PointA.z)

                GL.GLEnd()

            End If

        End Sub

        ''' <summary>
        ''' Plot the starting location of the stream
        ''' </summary>
        Protected Overrides Sub DrawOverlay()

            ' The cone from the controller's position to the stream is drawn for signal-controlled
            ' streams with a resolved controller. It appears either when cones are switched on, or
            ' when the controller is selected and boxes are switched off.
            If Me.Trafficstream.xDataNodeItemTrafficstream.IsSignalControlled.Value AndAlso Me.SignalController IsNot Nothing AndAlso
                        (Me.NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsCones.Value Or (Me.SignalController.HitSelected And Not Me.NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsBoxes.Value)) Then
                drawTriangle(Me.Trafficstream.ControllerStream.Position.Value, Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value, Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSignalsConeColour.Value)
            End If

            ' Low quality mode skips the flow sample, the connected streams and the animated
            ' arrows.
            If Not _netconData.GraphicsOptions.LowQuality Then

                ' Sampled here so that DrawCellOverlays, which runs from the line's segment
                ' events, has data. Until the first sample it draws nothing.
                Me.cachedFlowSample = LinkFlowSampler.SampleTrafficStream(Me.NetconDataTransyt, Me)

                Me._line.UpdateGeometry()

                For Each conUp As ViewObjectConnectedStream In Me._upstreams.Values
                    conUp.Render()
                Next
                For Each brokenStream As ViewObjectConnectedStream In Me._brokenUpstreams
                    brokenStream.Render()
                Next

                ' In this link display mode, state 4 follows the end phase state: a zero state
                ' clears it and any other state sets it. In other modes state 4 is left as it is.
                If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option2 Then

                    If CInt(Me.Trafficstream.GetEndPhaseState()) = 0 Then
                        Me.ClearState(4)
                    Else
                        Me.SetState(4, False, 0)
                    End If

                End If

                If Me.HasState(4, Nothing) Then

                    ' Advances 10 units per second of heartbeat time. For example, a 0.05 second
                    ' heartbeat adds 0.5.
                    Me.animationTimeElapsedSeconds += Me.NetconData.DataFile.Animator.HeartbeatTimeDelta * 5.0 * 2.0

                    ' The distance is wrapped to the arm line's length and turned into a 0 to 1
                    ' fraction. With a zero length, the Mod and the division give NaN, so both
                    ' values are reset to zero just below.
                    animationTimeElapsedSeconds = animationTimeElapsedSeconds Mod Me.Trafficstream.ParentArm.Line.GraphicalLength

                    Dim proportionOfTimeForAnimation As Double = Me.animationTimeElapsedSeconds / Me.Trafficstream.ParentArm.Line.GraphicalLength

                    If Me.Trafficstream.ParentArm.Line.GraphicalLength = 0.0 Then
                        animationTimeElapsedSeconds = 0.0
                        proportionOfTimeForAnimation = 0.0
                    End If

                    ' Three arrows run along the line, spaced by the fractional parts of 3.33 and
                    ' 6.66. For example, a fraction of 0.2 places them at 0.2, 0.53 and 0.86.
                    ArrowRenderer.DrawArrowVariant(proportionOfTimeForAnimation Mod 1.0, Me._line, 0.0, Me.NetconDataTransyt.Templates)
                    ArrowRenderer.DrawArrowVariant((proportionOfTimeForAnimation + 3.33) Mod 1.0, Me._line, 0.0, Me.NetconDataTransyt.Templates)
                    ArrowRenderer.DrawArrowVariant((proportionOfTimeForAnimation + 6.66) Mod 1.0, Me._line, 0.0, Me.NetconDataTransyt.Templates)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Public entry that draws the stopline and then the B, A and C texts.
        ''' </summary>
        Public Sub DrawOverlays()
            Me.DrawStopline()
            Me.DrawMiddleText()
            Me.DrawStartText()
            Me.DrawEndText()
        End Sub

#End Region

#Region "Signals"

        ''' <summary>
        ''' Reads the stream's start phase state. With segment signals on, a change of state
        ''' refreshes and re-renders the parent arm. The phase disc is drawn when phase signals are
        ''' on or the controller is selected.
        ''' </summary>
        Public Sub UpdateSignalState()

            ' Nothing is updated while HasState(1, Nothing) is true, when no controller view has
            ' been resolved, or when the stream is not signal controlled.
            If Not Me.HasState(1, Nothing) AndAlso Me.SignalController IsNot Nothing AndAlso Me.Trafficstream.xDataNodeItemTrafficstream.IsSignalControlled.Value Then

                Dim newState As Status = Me.Trafficstream.GetStartPhaseState()

                ' currentStopState is only updated while the segment signals option is on. Turning
                ' the option on later compares against whatever state was stored last.
                If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkSegmentSignals.Value And Not (newState = Me.currentStopState) Then
                    Me.Trafficstream.ParentArm.RefreshGeometry()
                    currentStopState = newState
                    ' Update the arm on signal change
                    ParentArm.Render()
                End If

                If Me.NetconDataTransyt.GraphicsOptionsTransyt.PhaseSignals.Value Or Me.SignalController.HitSelected Then
                    renderBasedUponPhasesOrStagesSelected(newState)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Show the signal state at the stopline, based on the phase or stage selected
        ''' </summary>
        Private Sub renderBasedUponPhasesOrStagesSelected(ns As Status)

            ' selected becomes True only when the single selected item lies in a phase or stage
            ' that controls this stream. The disc is then painted pure green.
            Dim selected As Boolean = False
            Dim itemsSelect As ICollection(Of ActiveElement) = NetconData.DataFile.SelectedItems.ActiveDataItems
            Dim lineSegment As NetconSegment
            Dim lineLength As Double
            Dim signalColour As Colour
            Dim animationControlForTrafficstream As LaneQueueTracker
            Dim displayString As String
            Dim textWidth As Double

            ' Filtering happens only when phase signals are off and exactly one item is selected.
            ' In every other case the disc is drawn with its signal colour.
            If Not Me.NetconDataTransyt.GraphicsOptionsTransyt.PhaseSignals.Value AndAlso NetconData.DataFile.SelectedItems.ActiveDataItems.Count = 1 Then

                ' Walks up from the selected item's data node to an enclosing SignalPhase, giving
                ' Nothing if there is none.
                Dim phase As TRANSYTDataModel.TRANSYTData.SignalPhase = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(itemsSelect.First().DataNode)
                Dim stage As TRANSYTDataModel.TRANSYTData.ResultantStage
                Dim phasesInStage As List(Of String)

                If phase IsNot Nothing Then
                    ' The phase's grandparent ID is compared with this stream's controller stream
                    ' ID. A phase of another controller ends the method with nothing drawn.
                    Dim phaseControllerStreamId As String = phase.Parent.Parent.UniqueID.Value
                    Dim controllerStreamId As String = Me.Trafficstream.ControllerStream.ID
                    If phaseControllerStreamId <> controllerStreamId Then
                        Return
                    End If

                    selected = True

                    ' With a second phase enabled, either of the stream's two phases may match.
                    ' Otherwise only the first phase can match.
                    If Me.Trafficstream.xDataNodeItemTrafficstream.Signals.Phase2Enabled.IsTrue Then
                        Dim phase1 As TRANSYTDataModel.TRANSYTData.SignalPhase = Me.Trafficstream.xDataNodeItemTrafficstream.PhaseObj
                        Dim phase2 As TRANSYTDataModel.TRANSYTData.SignalPhase = Me.Trafficstream.xDataNodeItemTrafficstream.Phase2Obj
                        If Not (phase.UniqueID.Value = phase1.UniqueID.Value Or phase.UniqueID.Value = phase2.UniqueID.Value) Then
                            Return
                        End If
                    Else
                        Dim phase1 As TRANSYTDataModel.TRANSYTData.SignalPhase = Me.Trafficstream.xDataNodeItemTrafficstream.PhaseObj
                        If phase.UniqueID.Value <> phase1.UniqueID.Value Then
                            Return
                        End If
                    End If
                End If

                ' The stage check runs after the phase check and can also end the method. A
                ' selection in neither a phase nor a stage leaves selected False, and the disc is
                ' drawn normally.
                stage = DataModelUtilities.UtilDataModel.FindAncestorByType(Of TRANSYTDataModel.TRANSYTData.ResultantStage)(itemsSelect.First().DataNode)
                phasesInStage = New List(Of String)

                If stage IsNot Nothing Then
                    Dim stageControllerStreamId As String = stage.Parent.Parent.UniqueID.Value
                    Dim controllerStreamId As String = Me.Trafficstream.ControllerStream.ID
                    If stageControllerStreamId <> controllerStreamId Then
                        Return
                    End If

                    selected = True
                    ' The stage lists its phase IDs as one comma-separated string, compared entry
                    ' by entry as exact strings. For example, "A,C" matches a stream on phase C
                    ' but not one on phase B.
                    phasesInStage = Split(stage.PhasesInThisStage.Value, ",").ToList()

                    If Me.Trafficstream.xDataNodeItemTrafficstream.Signals.Phase2Enabled.IsTrue Then
                        Dim phase1 As TRANSYTDataModel.TRANSYTData.SignalPhase = Me.Trafficstream.xDataNodeItemTrafficstream.PhaseObj
                        Dim phase2 As TRANSYTDataModel.TRANSYTData.SignalPhase = Me.Trafficstream.xDataNodeItemTrafficstream.Phase2Obj
                        If Not (phasesInStage.Contains(phase1.UniqueID.Value) Or phasesInStage.Contains(phase2.UniqueID.Value)) Then
                            Return
                        End If
                    Else
                        Dim phase1 As TRANSYTDataModel.TRANSYTData.SignalPhase = Me.Trafficstream.xDataNodeItemTrafficstream.PhaseObj
                        If Not phasesInStage.Contains(phase1.UniqueID.Value) Then
                            Return
                        End If
                    End If
                End If
            End If

            ' The disc and its outline have a radius of 4 units.
            lineSegment = line.EndBend.StartSegment
            lineLength = 4.0

            ' The matrix is pushed so the translation and text scaling below stay local. It is
            ' popped after the text is printed.
            GL.GLPushMatrix()

            Dim pointOnLine As Vector3D = Me.Trafficstream.GetPointAtOffset(1.0) + lineSegment.VectorDirection * 6

            ' Calculate position of the end of the animation line
            GL.GLTranslated(Me.flareMiddlePosition.x + (lineSegment.VectorDirection * 3).x, Me.flareMiddlePosition.y + (lineSegment.VectorDirection * 3).y, 0.1)

            ' The first lane's animator decides the colour, so a stream with no lanes makes
            ' First() throw InvalidOperationException.
            animationControlForTrafficstream = Me.lanes.First().Animator

            ' In QSIM mode the colour follows the animator's actual green flag. Otherwise it comes
            ' from the start phase state and the model options.
            If animationControlForTrafficstream.InQSIMMode Then
                signalColour = If(animationControlForTrafficstream.SignalsActualGreen, GlobalSettings.DefaultColorOne, GlobalSettings.DefaultColorThree)
            Else
                signalColour = ControllerStreamView.GetStatusColour(Me.Trafficstream.GetStartPhaseState(), NetconDataTransyt.DataFileTransyt.TransytData.Options.ModelAndResults)
            End If

            ' A missing colour gives grey, and a matching selection overrides the signal colour
            ' with pure green.
            If signalColour Is Nothing Then
                GL.GLColor4d(0.5, 0.5, 0.5, 1.0)
            ElseIf selected Then
                GL.GLColor4d(0.0, 1.0, 0.0, 1.0)
            Else
                signalColour.ApplyGlColor()
            End If

            ' The disc is split when the state is going from red to green, the stream is not
            ' selected and the starting amber option is on. The half from 0 to pi takes
            ' DefaultColorFive and the other half takes DefaultColorThree.
            If (ns = Status.GoingFromRedToGreen And Not selected) AndAlso Me.NetconDataTransyt.DataFileTransyt.TransytData.Options.ModelAndResults.DisplayStartingAmberTime.Value Then
                Dim startAngleAmberToGreen As Double = 0.0
                Dim endAngleAmberToGreen As Double = Math.PI
                Dim increment As Double = 0.17453292519943295

                Dim amberToGreenColour As Colour = If(selected, New Colour(0.0, 1.0, 0.0), GlobalSettings.DefaultColorFive)
                BendArrowRenderer.DrawArcFan(lineLength, New Vector3D(0.0, 0.0, 0.0), amberToGreenColour, startAngleAmberToGreen, endAngleAmberToGreen, increment)

                startAngleAmberToGreen = endAngleAmberToGreen
                endAngleAmberToGreen = Math.PI * 2

                Dim redColour As Colour = If(selected, New Colour(0.0, 1.0, 0.0), GlobalSettings.DefaultColorThree)
                BendArrowRenderer.DrawArcFan(lineLength, New Vector3D(0.0, 0.0, 0.0), redColour, startAngleAmberToGreen, endAngleAmberToGreen, increment)
            Else
                ' Otherwise the whole disc takes the colour set above.
                BendArrowRenderer.DrawDisc(lineLength, 15)
            End If

            ' A black outline of the same radius is drawn over either form of the disc.
            GL.GLColor4d(0.0, 0.0, 0.0, 1.0)
            BendArrowRenderer.DrawCircle(lineLength, 15)

            displayString = Me.Trafficstream.PhaseDisplayString
            ' The phase text is scaled so its width plus 0.2 padding fills 7 units. For example,
            ' an extent of 1.8 becomes 2.0, giving a scale of 3.5.
            textWidth = Me.NetconData.OpenGLView.FontBold.ExtentX(displayString) + 0.2
            GL.GLScaled(7.0 / textWidth, 7.0 / textWidth, 7.0 / textWidth)

            Me.NetconData.OpenGLView.FontBold.Print(displayString, 0, 0, True)
            GL.GLPopMatrix()

        End Sub

#End Region

#Region " Helper functions"

        ''' <summary>
        ''' This converts the data node parameter over into its visual counterpart
        ''' </summary>
        Public Shared Function FindFromObject(dataObjectIn As Object) As ViewObjectTrafficStream

            ' Nothing, an object that is not a DiagramElement, or an element whose parent chain
            ' ends without a traffic stream all give Nothing.
            If dataObjectIn Is Nothing Then
                Return Nothing
            End If

            If Not TypeOf dataObjectIn Is DiagramElement Then
                Return Nothing
            End If

            Dim vObject As DiagramElement = DirectCast(dataObjectIn, DiagramElement)

            If TypeOf vObject Is ViewObjectTrafficStream Then
                Return DirectCast(dataObjectIn, ViewObjectTrafficStream)
            End If

            If vObject.Parent Is Nothing Then
                Return Nothing
            End If

            ' Recurses one parent at a time until a traffic stream view or the top of the chain is
            ' reached.
            Return FindFromObject(vObject.Parent)

        End Function

#End Region

        ''' <summary>
        ''' The line is the only thing drawn into the 2D display list.
        ''' </summary>
        Protected Overrides Sub DrawDisplayList2D()
            Me._line.Render()
        End Sub

        Protected Overrides Sub DrawDisplayList3D()
        End Sub

        ''' <summary>
        ''' Draws the stopline bar first, then rebuilds the line's graphics and draws the middle,
        ''' start and end bars. Every live and broken upstream connection is rebuilt last.
        ''' </summary>
        Protected Overrides Sub DrawOverlay3D()
            Me.DrawStoplineCuboid()

            Me._line.ReconstructGraphics()

            Me.DrawMiddleCuboid()
            Me.DrawStartCuboid()
            Me.DrawEndCuboid()

            For Each conStream As ViewObjectConnectedStream In Me._upstreams.Values
                conStream.ReconstructGraphics()
            Next

            For Each conStream As ViewObjectConnectedStream In Me._brokenUpstreams
                conStream.ReconstructGraphics()
            Next
        End Sub

#Region " Line events"

        ''' <summary>
        ''' Bends of this line get a zero-radius collision circle at the bend's position.
        ''' </summary>
        Private Sub Line_BendRecalculateCollisionModel(sender As DiagramRendering.OffsetLineBendView, p1 As BoundingCircle) Handles _line.BendRecalculateCollisionModel
            p1.sphereCenter = sender.Bend.Position
            p1.Radius = 0.0
        End Sub

        Private Sub Line_BendRender2D(sender As DiagramRendering.OffsetLineBendView) Handles _line.BendRender2D
        End Sub

        Private Sub Line_BendRenderOverlay2D(sender As DiagramRendering.OffsetLineBendView) Handles _line.BendRenderOverlay2D
        End Sub

        ''' <summary>
        ''' Each segment's collision quad collapses to one point, offset from the segment end across
        ''' the line by the low queue threshold option.
        ''' </summary>
        Private Sub Line_SegmentRecalculateCollisionModel(sender As NetconSegment, p1 As BoundingQuad) Handles _line.SegmentRecalculateCollisionModel
            Dim offset As Double = Me.NetconDataTransyt.GraphicsOptionsTransyt.LowQueueThreshold
            Dim CP1 As Vector3D = sender.VertexEnd - sender.VectorPerpendicular * offset

            p1.Vertex0 = CP1
            p1.Vertex1 = CP1
            p1.Vertex2 = CP1
            p1.Vertex3 = CP1
        End Sub

        ''' <summary>
        ''' Gauge slots are computed in the 2D pass. The overlay pass that draws the gauges then
        ''' reads slots that match the current options.
        ''' </summary>
        Private Sub Line_SegmentRender2D(sender As NetconSegment) Handles _line.SegmentRender2D
            Me.CalculateGaugeOffsets(sender)
            Me.DrawSegmentBackground(sender)
        End Sub

        Private Sub Line_SegmentRenderOverlay2D(sender As NetconSegment) Handles _line.SegmentRenderOverlay2D
            Me.DrawOverlayBand(sender)
            Me.DrawCellOverlays(sender, False, Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D)
            Me.DrawQueueGauge(sender)
            Me.DrawMeanMaxQueueGauge(sender)
            Me.DrawLengthGauge(sender)
            Me.DrawFlowBands(sender)
            Me.DrawSegmentOverlayFinish(sender)
        End Sub

#End Region

#Region " Segment overlays"

        Private Sub DrawSegmentOverlayFinish(segment As NetconSegment)
        End Sub

        Private Sub DrawSegmentBackground(segment As NetconSegment)
        End Sub

        ''' <summary>
        ''' Splits ten times the stream's lane offset into equal side-by-side gauge slots centred on
        ''' the line, with the mean max queue slot first and the queue slot second. For example, a
        ''' width of 6 with both gauges gives slots 3 wide at offsets -3 and 0, and a single gauge
        ''' gets one slot 6 wide at -3.
        ''' </summary>
        Private Sub CalculateGaugeOffsets(segment As NetconSegment)
            Dim totalWidth As Double = Me.Trafficstream.ParentArm.CalculateLanesOffset(Me.Trafficstream, 1.0) * 10.0
            Dim gaugeCount As Integer = 0

            ' A queue gauge slot is reserved only for streams not on the CTM model while the 2D
            ' cell boxes show queues or traffic.
            If Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.TrafficModelActive.Value <> TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM AndAlso
                (Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues Or Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic) Then
                gaugeCount += 1
            End If

            ' The mean max queue slot is reserved whenever its 2D option is on.
            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value Then
                gaugeCount += 1
            End If

            Dim offset As Double = -(totalWidth / 2.0)
            gaugeWidth = totalWidth / gaugeCount

            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value Then
                mmqGaugeOffset = offset
                offset += gaugeWidth
            End If

            If Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.TrafficModelActive.Value <> TRANSYTDataModel.TRANSYTData.MetaEnumerationLinkTrafficModelActive.MetaEnumLinkTrafficModelActive.CTM AndAlso
                (Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues Or Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic) Then
                queueGaugeOffset = offset
                offset += gaugeWidth
            End If
        End Sub

        ''' <summary>
        ''' Fills the mean max queue slot in amber, up to the mean max queue divided by the queue
        ''' storage for the current time segment.
        ''' </summary>
        Private Sub DrawMeanMaxQueueGauge(segment As NetconSegment)
            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value Then
                Dim mmqColour As New Colour(255.0, 185.0, 15.0)
                Dim timeSegment As Integer = Me.NetconDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
                Dim maxQueueStorage As Double = Me.Trafficstream.xDataNodeItemTrafficstream.GetResultAt(timeSegment).QueuesAndBlocking.MaxQueueStorage.Value.value
                Dim meanMaxQueue As Double = Me.Trafficstream.xDataNodeItemTrafficstream.GetResultAt(timeSegment).QueuesAndBlocking.MeanMaxQueue.Value.value
                Dim proportion As Double

                ' If either value is zero the gauge is skipped, which also keeps the division off
                ' zero.
                If Not (meanMaxQueue = 0.0 Or maxQueueStorage = 0.0) Then
                    proportion = meanMaxQueue / maxQueueStorage
                    GaugeRenderer.DrawGauge(segment, mmqColour, mmqGaugeOffset, mmqGaugeOffset, gaugeWidth, gaugeWidth, 0.0, proportion, True)

                    ' Above capacity, a black band from 0.95 to 1.0 marks the storage limit. For
                    ' example, 12 over a storage of 8 gives 1.5, so both the gauge and the black
                    ' band are drawn.
                    If proportion > 1.0 Then
                        GaugeRenderer.DrawGauge(segment, New Colour(0.0, 0.0, 0.0), mmqGaugeOffset, mmqGaugeOffset, gaugeWidth, gaugeWidth, 0.95, 1.0, True)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Colours and draws the stopline quad from ComputeLayout, its E text and its selection
        ''' outline. It also switches the stream's collision shape on or off with the stopline
        ''' option.
        ''' </summary>
        Private Sub DrawStopline()
            Dim segment As NetconSegment = Me._line.GetSegmentAtPosition(1.0)
            Dim stoplineColour As Colour = Me.Trafficstream.StoplineColour

            ' A stopline colour equal to the configured green, compared by ARGB value, is replaced
            ' by a darker green.
            If stoplineColour.GetColor.ToArgb() = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ColourGreen.GetColor.ToArgb() Then
                stoplineColour = New Colour(0.0, 150.0, 0.0)
            End If

            If Me.HasState(1, Nothing) Then
                stoplineColour = stoplineColour.BlendWithWhite()
            End If

            stoplineColour.ApplyGlColorWithAlpha(1.0)

            ' Hidden stoplines are also removed from picking.
            CollisionObject.IsDisabled = Not Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value

            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value Then
                Dim lineWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineThickness.Value
                Dim foregroundColour As Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value

                ' For signal-controlled streams with stopline signals on, the signal colour
                ' replaces the stopline colour. It is chosen the same way as for the phase disc,
                ' and a missing signal colour keeps the earlier colour.
                If Me.Trafficstream.xDataNodeItemTrafficstream.IsSignalControlled.Value AndAlso Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplineSignals.Value AndAlso Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value Then
                    Dim signalColour As Colour
                    Dim animationControlForTrafficstream As LaneQueueTracker = Me.lanes.First().Animator

                    If animationControlForTrafficstream.InQSIMMode Then
                        signalColour = If(animationControlForTrafficstream.SignalsActualGreen, GlobalSettings.DefaultColorOne, GlobalSettings.DefaultColorThree)
                    Else
                        signalColour = ControllerStreamView.GetStatusColour(Me.Trafficstream.GetStartPhaseState(), Me.NetconDataTransyt.DataFileTransyt.TransytData.Options.ModelAndResults)
                    End If

                    If signalColour IsNot Nothing Then
                        stoplineColour = signalColour
                    End If
                End If

                If Me.HasState(1, Nothing) Then
                    stoplineColour = stoplineColour.BlendWithWhite()
                End If

                If Me.HasState(1, Nothing) Then
                    foregroundColour = foregroundColour.BlendWithWhite()
                End If

                Dim fillColour As Colour = stoplineColour
                ' A pure black stopline colour, checked on its GDI channels, is drawn with a white
                ' fill.
                If stoplineColour.RedGdi = 0.0 And stoplineColour.GreenGdi = 0.0 And stoplineColour.BlueGdi = 0.0 Then
                    fillColour = New Colour(Color.White)
                End If

                ' Driving side 0 draws the corners in ComputeLayout's order. Any other value
                ' reverses them, which reverses the strip's winding.
                If CInt(Me.Trafficstream.ParentArm.ParentWorld.DrivingSide) = 0 Then
                    StoplineView.DrawStrip(True, lineWidth + 0.001, New Vector3D() {stoplineCorner1, stoplineCorner2, stoplineCorner3, stoplineCorner4}, stoplineColour, fillColour)
                Else
                    StoplineView.DrawStrip(True, lineWidth + 0.001, New Vector3D() {stoplineCorner4, stoplineCorner3, stoplineCorner2, stoplineCorner1}, stoplineColour, fillColour)
                End If

                ' The E text that follows is drawn in white, lightened in state 1.
                stoplineColour = New Colour(Color.White)
                If Me.HasState(1, Nothing) Then
                    stoplineColour = stoplineColour.BlendWithWhite()
                End If

                stoplineColour.ApplyGlColorWithAlpha(1.0)

                If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextEShow.Value Then
                    Dim textScale As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextESize.Value * 0.7
                    ' The E text is turned to lie along the stopline. If the camera does not face
                    ' the segment's perpendicular, it is turned a further half turn so it is not
                    ' shown upside down.
                    Dim angle As Double = segment.VectorPerpendicular.SignedAngleX(New Vector3D(0.0, 1.0, 0.0))

                    If Not Me.NetconData.Camera.IsFacing(segment.VectorPerpendicular) Then
                        angle += Math.PI
                    End If

                    GL.GLPushMatrix()
                    ' The text is centred on the midpoint of the diagonal from corner 1 to corner
                    ' 3.
                    Dim textPosition As Vector3D = (stoplineCorner1 + stoplineCorner3) / 2
                    GL.GLTranslated(textPosition.x, textPosition.y, 0.0)
                    GL.GLRotated(Vector3D.RadiansToDegrees(angle) + 90.0, 0.0, 0.0, 1.0)
                    GL.GLScaled(textScale, textScale, 0.0)
                    Me.NetconData.OpenGLView.FontBold.Print(Me.Trafficstream.TextE.DisplayValue, 0, 0)
                    GL.GLPopMatrix()
                End If

                ' State 0 adds a 2-unit outline in the selection colour around the quad.
                If Me.HasState(0, Nothing) Then
                    BendArrowRenderer.DrawThickPolyline(New List(Of Vector3D) From {stoplineCorner4, stoplineCorner3, stoplineCorner2, stoplineCorner1}, SelectionColour, 2.0, Me.NetconData.Camera)
                End If
            End If
        End Sub

        Private Sub DrawStoplineCuboid()
            Dim segment As NetconSegment = Me._line.GetSegmentAtPosition(1.0)

            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value AndAlso Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextE3D.Value AndAlso Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextE3D.Value Then
                ' When Camera.IsFacing is false, the cuboid is turned a half turn and shifted to
                ' the opposite side, so it stays on the same screen side of the stopline.
                Dim angle As Double = segment.VectorPerpendicular.SignedAngleX(New Vector3D(0.0, 1.0, 0.0))
                Dim direction As Integer = 0

                If Not Me.NetconData.Camera.IsFacing(segment.VectorPerpendicular) Then
                    direction = -1
                    angle += Math.PI
                Else
                    direction = 1
                End If

                Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityBarColour3D.Value.ApplyGlColor()
                GL.GLPushMatrix()
                ' The bar starts 1.5 beyond the stream's middle point along the segment and is
                ' rotated to the stopline's direction. It then steps sideways by 1 unit, by the E
                ' text height if that text is shown, and by half the bar width, so it sits beside
                ' the text.
                GL.GLTranslated(Me.flareMiddlePosition.x + (segment.VectorDirection * FlareDistanceFromCentre()).x, Me.flareMiddlePosition.y + (segment.VectorDirection * FlareDistanceFromCentre()).y, 0.0)
                GL.GLRotated(Vector3D.RadiansToDegrees(angle) + 90.0, 0.0, 0.0, 1.0)
                GL.GLTranslated(0.0, 1 * direction, 0.0)

                If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextEShow.Value Then
                    Dim textHeight As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextESize.Value * Me.NetconData.OpenGLView.FontNormal.ExtentY(Me.Trafficstream.TextE.DisplayValue)
                    GL.GLTranslated(0.0, textHeight * direction, 0.0)
                End If

                Dim cuboidWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingBaseSize3D.Value
                Dim cuboidHeight As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingHeight3D.Value
                GL.GLTranslated(0.0, cuboidWidth / 2.0 * direction, 0.0)
                ' The cuboid height is TextE.NumericalValue times the height option. Its footprint is a
                ' square of cuboidWidth.
                GL.GLScaled(cuboidWidth, cuboidWidth, Me.Trafficstream.TextE.NumericalValue * cuboidHeight)
                Me.NetconDataTransyt.TemplatesTransyt.CuboidDisplayList.Call()
                GL.GLPopMatrix()
            End If
        End Sub

        Private Sub DrawEndText()
            Dim segment As NetconSegment = Me._line.EndBend.StartSegment
            Dim textColour As Colour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value

            If Me.HasState(1, Nothing) Then
                textColour = textColour.BlendWithWhite()
            End If

            textColour.ApplyGlColorWithAlpha(1.0)

            textColour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
            If Me.HasState(1, Nothing) Then
                textColour = textColour.BlendWithWhite()
            End If

            textColour.ApplyGlColorWithAlpha(1.0)

            ' The C text sits 9 units back from the end of the segment before the end bend. alignX
            ' is the negated text flip, so DrawText throws unless TextFlip is -1, 0 or 1.
            If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextCShow.Value Then
                Dim textPosition As Vector3D = segment.VertexEnd
                textPosition = textPosition - segment.VectorDirection * 9
                Me.DrawText(textPosition, segment.TextAngle, Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextCSize.Value, Me.Trafficstream.TextC.DisplayValue, -1 * segment.TextFlip, 0, Nothing)
            End If
        End Sub

        Public Sub OnSegmentRender(segment As NetconSegment) Handles _line.SegmentRenderOverlay2D
        End Sub

        Private Sub DrawMiddleText()
            ' Uses the segment at the middle of the line, takes that segment's midpoint, and
            ' centres the B text there in both directions.
            Dim segment As NetconSegment = Me._line.GetSegmentAtPosition(0.5)

            If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextBShow.Value Then
                Dim textPosition As Vector3D = segment.VertexStart + (segment.VertexEnd - segment.VertexStart) / 2
                Dim textScale As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextBSize.Value
                Me.DrawText(textPosition, segment.TextAngle, textScale, Me.Trafficstream.TextB.DisplayValue, 0, 0, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Fills a band of the stream's lane width along one segment in the overlay colour. When no
        ''' overlay colour is returned, no band is drawn.
        ''' </summary>
        Private Sub DrawOverlayBand(segment As NetconSegment)
            Dim overlayColour As Colour = CellOverlayRenderer.GetOverlayColour(Me.NetconDataTransyt, Me.Trafficstream.XDataNodeItem)

            If overlayColour IsNot Nothing Then
                If segment.HasState(1, Nothing) Then
                    overlayColour = overlayColour.BlendWithWhite()
                End If

                overlayColour.ApplyGlColor()

                ' Half of the lane offset at fraction 1.0, so the band spans that offset centred
                ' on the segment.
                Dim halfWidth As Double = Me.ParentArm.Arm.CalculateLanesOffset(Me.Trafficstream, 1.0) / 2.0
                Dim startFrame As LineFrame = segment.LineSegment.GetPointAt(0.0, PositionMode.ExtendBoth)
                Dim endFrame As LineFrame = segment.LineSegment.GetPointAt(1.0, PositionMode.ExtendBoth)
                Dim corner1 As Vector3D = Nothing
                Dim corner2 As Vector3D = Nothing
                Dim corner3 As Vector3D = Nothing
                Dim corner4 As Vector3D = Nothing

                ' At each end, if there is a neighbouring segment and the exact point lookup at
                ' that end returns Nothing, the corners come from GetOffsetVertex against the
                ' neighbour. Otherwise the end is cut square across the segment.
                If startFrame IsNot Nothing And endFrame IsNot Nothing Then
                    If segment.StartBend.StartSegment IsNot Nothing Then
                        If segment.LineSegment.GetPointAt(0.0, PositionMode.Exact) IsNot Nothing Then
                            corner1 = startFrame.Position - segment.VectorPerpendicular * halfWidth
                            corner2 = corner1 + segment.VectorPerpendicular * (2.0 * halfWidth)
                        Else
                            corner1 = segment.StartBend.StartSegment.GetOffsetVertex(segment, -halfWidth)
                            corner2 = segment.StartBend.StartSegment.GetOffsetVertex(segment, halfWidth)
                        End If
                    Else
                        corner1 = startFrame.Position - segment.VectorPerpendicular * halfWidth
                        corner2 = corner1 + segment.VectorPerpendicular * (2.0 * halfWidth)
                    End If

                    If segment.EndBend.EndSegment IsNot Nothing Then
                        If segment.LineSegment.GetPointAt(1.0, PositionMode.Exact) IsNot Nothing Then
                            corner4 = endFrame.Position - segment.VectorPerpendicular * halfWidth
                            corner3 = corner4 + segment.VectorPerpendicular * (2.0 * halfWidth)
                        Else
                            corner4 = segment.GetOffsetVertex(segment.EndBend.EndSegment, -halfWidth)
                            corner3 = segment.GetOffsetVertex(segment.EndBend.EndSegment, halfWidth)
                        End If
                    Else
                        corner4 = endFrame.Position - segment.VectorPerpendicular * halfWidth
                        corner3 = corner4 + segment.VectorPerpendicular * (2.0 * halfWidth)
                    End If
                End If

                ' The corners go 1, 2, 3, 4 round the band, so the quad does not cross itself.
                GL.GLBegin(GL.gl_QUADS)
                GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
                GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
                GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
                GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
                GL.GLEnd()
            End If
        End Sub

        ''' <summary>
        ''' Draws the A text one unit in from the start of the first segment, aligned by the
        ''' segment's text flip.
        ''' </summary>
        Private Sub DrawStartText()
            Dim segment As NetconSegment = Me._line.StartBend.EndSegment

            If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextAShow.Value Then
                Dim textPosition As Vector3D = segment.VertexStart
                textPosition = textPosition + segment.VectorDirection * 1
                Dim textScale As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextASize.Value
                Me.DrawText(textPosition, segment.TextAngle, textScale, Me.Trafficstream.TextA.DisplayValue, 1 * segment.TextFlip, 0, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' alignX and alignY accept only -1, 0 or 1. Any other value throws. Nothing is drawn while
        ''' HasState(1, Nothing) is true.
        ''' </summary>
        Private Sub DrawText(position As Vector3D, angle As Double, textScale As Double, text As String, alignX As Integer, alignY As Integer, Optional colourIn As Colour = Nothing)
            If Not Me.HasState(1, Nothing) Then
                Dim textWidth As Double = Me.NetconData.OpenGLView.FontNormal.ExtentX(text)
                Dim textHeight As Double = Me.NetconData.OpenGLView.FontNormal.ExtentY(text)
                Dim xMin As Double = -1.0
                Dim xMax As Double = -1.0
                Dim yMin As Double = -1.0
                Dim yMax As Double = -1.0

                ' The extents are worked out for each alignment. An invalid alignment throws
                ' before any matrix is pushed, so the matrix stack stays balanced.
                Select Case alignX
                    Case -1
                        xMin = 0.0
                        xMax = 0.0 + textWidth
                    Case 0
                        xMin = 0.0 - textWidth / 2.0
                        xMax = 0.0 + textWidth / 2.0
                    Case 1
                        xMin = 0.0 - textWidth
                        xMax = 0.0
                    Case Else
                        Throw New Exception("Invalid Text X Alignment (only -1,0,1 are valid)")
                End Select

                Select Case alignY
                    Case -1
                        yMin = 0.0
                        yMax = 0.0 + textHeight
                    Case 0
                        yMin = 0.0 - textHeight / 2.0
                        yMax = 0.0 + textHeight / 2.0
                    Case 1
                        yMin = 0.0 - textHeight
                        yMax = 0.0
                    Case Else
                        Throw New Exception("Invalid Text Y Alignment (only -1,0,1 are valid)")
                End Select

                GL.GLPushMatrix()
                GL.GLTranslated(position.x, position.y, position.z)
                ' Translate, then rotate by the angle less 90 degrees, then scale. The scale
                ' therefore acts in the rotated frame about the text position.
                GL.GLRotated(Vector3D.RadiansToDegrees(angle) - 90.0, 0.0, 0.0, 1.0)
                GL.GLScaled(textScale, textScale, textScale)

                Dim textColour As Colour = Nothing
                textColour = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmIdColour.Value
                ' A passed colour overrides the option colour, and is still blended with white
                ' when HasState(1, Nothing) is true.
                If colourIn IsNot Nothing Then
                    textColour = colourIn
                End If

                If Me.HasState(1, Nothing) Then
                    textColour = textColour.BlendWithWhite()
                End If

                textColour.ApplyGlColorWithAlpha(1.0)
                ' The font receives the same alignment codes that were checked above.
                Me.NetconData.OpenGLView.FontNormal.Print(text, alignX, alignY)
                GL.GLPopMatrix()
            End If
        End Sub

        ''' <summary>
        ''' 3D cell overlays are skipped in state 1.
        ''' </summary>
        Private Sub Line_SegmentRender3D(sender As NetconSegment) Handles _line.SegmentRender3D
            If Not Me.HasState(1, Nothing) Then
                Me.DrawCellOverlays(sender, True, Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D)
            End If
        End Sub

        Private Sub Line_SegmentOnMouseDragStart(sender As NetconSegment, nodeParticipantIn As PickInput) Handles _line.SegmentOnMouseDragStart
        End Sub

        Private Sub Line_SegmentOnMouseDragEnd(sender As NetconSegment, nodeParticipantIn As PickInput) Handles _line.SegmentOnMouseDragEnd
        End Sub

        ''' <summary>
        ''' Only a right-button release while this view is hit-selected opens the menu.
        ''' </summary>
        Public Overrides Sub OnMouseUp(startInput As PickInput, endInput As PickInput)
            If endInput.Button = MouseButtons.Right And HitSelected Then
                Me.ShowContextMenu(endInput)
            End If
        End Sub

        Private Sub Line_SegmentOnMouseUpInternal(sender As NetconSegment, clickInfo As PickInput, dragFinishInfo As PickInput) Handles _line.SegmentOnMouseUpInternal
        End Sub

        ''' <summary>
        ''' Sets the stream's part of the arm segment menu and shows only the stream's items; a
        ''' lane's menu calls this first and then shows its own items as well. Adding and deleting
        ''' streams follow the data file's add/remove rules, separating into a new arm needs another
        ''' stream on the arm, and the control type items show the stream's control.
        ''' </summary>
        Public Sub PrepareContextMenu()
            ' The owner form must be frmNetcon, or this DirectCast throws InvalidCastException.
            Dim form As frmNetcon = DirectCast(Me.NetconData.OwnerForm, frmNetcon)
            Dim stream As TRANSYTDataModel.TRANSYTData.TrafficStream = Me.Trafficstream.xDataNodeItemTrafficstream
            ' Adding a new stream and adding a copy share one rule check.
            Dim canAdd As Boolean = DataFileRules.RuleRegistry.AddRemoveRules.CanAdd(Me.NetconData.DataFile, stream)
            form.mnuAddCopyTrafficStream.Enabled = canAdd
            form.mnuAddNewTrafficStream.Enabled = canAdd
            form.mnuDeleteTrafficStream.Enabled = DataFileRules.RuleRegistry.AddRemoveRules.CanRemove(Me.NetconData.DataFile, stream)
            ' Separating a stream needs at least two streams on the arm.
            form.cmdSeparateTrafficStream.Enabled = Me.ParentArm.TrafficStreams.Count > 1
            form.UpdateTrafficStreamControlMenu(stream)
            ' The controlling phases are those of the stream's controller, ticked as the stream
            ' holds them; a click sets or clears the phase (SetPhase) or the second phase
            ' (SetPhase2, whose "[None]" turns the second phase on or off).
            form.mnuTrafficStreamControllingPhases.DropDownItems.Clear()
            form.mnuArmSegmentSecondPhase.DropDownItems.Clear()
            If Me.Trafficstream.ControllerStream IsNot Nothing Then
                ' The [None] entry is ticked while the second phase is disabled.
                form.mnuArmSegmentSecondPhase.DropDownItems.Add(New ToolStripMenuItem("[None]", Nothing, AddressOf form.SetPhase2) With {.Tag = "[None]", .Checked = Not stream.Signals.Phase2Enabled.Value})
                For Each phase As SignalModel.PlanPhase In Me.Trafficstream.ControllerStream.SignalData.Phases.Values
                    ' Each phase is listed in both menus with the same heading and its ID as the
                    ' tag. The tick shows whether it is the stream's first or second phase.
                    Dim heading As String = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.NetconDataTransyt.DataFileTransyt, phase.XPhase).Heading
                    form.mnuTrafficStreamControllingPhases.DropDownItems.Add(New ToolStripMenuItem(heading, Nothing, AddressOf form.SetPhase) With {.Tag = phase.Id, .Checked = stream.Signals.Phase.Value = phase.Id})
                    form.mnuArmSegmentSecondPhase.DropDownItems.Add(New ToolStripMenuItem(heading, Nothing, AddressOf form.SetPhase2) With {.Tag = phase.Id, .Checked = stream.Signals.Phase2.Value = phase.Id})
                Next
            End If
            ' The second-phase submenu is appended after a separator even when there is no
            ' controller, and is then left with no entries.
            form.mnuTrafficStreamControllingPhases.DropDownItems.Add(New ToolStripSeparator())
            form.mnuTrafficStreamControllingPhases.DropDownItems.Add(form.mnuArmSegmentSecondPhase)
            ' Menu texts name the stream by its display ID through translated format strings.
            form.mnuAddCopyTrafficStream.Text = String.Format(Localisation.Translator.Translate("Add copy of Traffic Stream {0}"), stream.DisplayID)
            form.mnuDeleteTrafficStream.Text = String.Format(Localisation.Translator.Translate("Delete Traffic Stream {0}"), stream.DisplayID)
            ' Only items tagged TrafficStream stay visible. A lane's menu shows its own items
            ' after this call.
            For Each item As ToolStripItem In form.ctxArmSegment.Items
                item.Visible = CStr(item.Tag) = "TrafficStream"
            Next
            ' Set after the loop, which may have made the command visible, so it is shown only
            ' when enabled.
            form.cmdSeparateTrafficStream.Visible = form.cmdSeparateTrafficStream.Enabled
        End Sub

        ''' <summary>
        ''' Prepares the items, tags the menu with this view, and hands it to the view's context
        ''' menu helper instead of opening it here.
        ''' </summary>
        Private Sub ShowContextMenu(clickInfo As PickInput)
            Me.PrepareContextMenu()
            Dim menu As ContextMenuStrip = DirectCast(Me.NetconData.OwnerForm, frmNetcon).ctxArmSegment
            menu.Tag = Me
            Me.NetconData.ContextMenu.SetPendingContextMenu(menu)
        End Sub

        ''' <summary>
        ''' Animates the queue gauge from the detailed stopline results of the current time segment.
        ''' If any check below fails, the gauge is not drawn.
        ''' </summary>
        Private Sub DrawQueueGauge(segment As NetconSegment)
            If Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues Or Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic Then
                Dim timeSegment As Integer = Me.NetconDataTransyt.DataFileTransyt.TimeSegmentManager.CurrentTimeSegment
                Dim maxQueueStorage As Occupancy = Me.Trafficstream.xDataNodeItemTrafficstream.GetResultAt(timeSegment).QueuesAndBlocking.MaxQueueStorage.Value

                ' A storage of zero draws nothing, which also keeps the divisions below off zero.
                If maxQueueStorage.value <> 0.0 Then
                    Dim greenColour As New Colour(0.0, 255.0, 0.0)
                    Dim redColour As New Colour(255.0, 0.0, 0.0)
                    Dim amberColour As New Colour(255.0, 185.0, 15.0)
                    Dim blockedColour As New Colour(255.0, 0.0, 0.0)

                    ' With transparent queues on, all four colours use alpha 0.7.
                    If Me.NetconDataTransyt.GraphicsOptionsTransyt.TransparentQueues.Value Then
                        greenColour.AlphaOpenGL = 0.7
                        redColour.AlphaOpenGL = 0.7
                        amberColour.AlphaOpenGL = 0.7
                        blockedColour.AlphaOpenGL = 0.7
                    End If

                    Dim cycleTime = Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value
                    ' Current and next animation time steps within the stream's cycle time. They
                    ' pick the two queue windows.
                    Dim currentTimestep As Integer = Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value)
                    Dim nextTimestep As Integer = Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.NextTimestep(Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value)

                    ' Time segment 0 and a missing result set are both skipped.
                    If timeSegment <> 0 AndAlso Me.NetconDataTransyt.DataFileTransyt(timeSegment) IsNot Nothing Then
                        Dim linkModel As CtmLink = Me.NetconDataTransyt.DataFileTransyt(timeSegment).InputData.FindStoplineByStream(Me.Trafficstream.xDataNodeItemTrafficstream)

                        ' The model's time segment count must equal the file's, and its step count
                        ' must equal the animator's for this cycle time. Otherwise the gauge is
                        ' not drawn.
                        If linkModel IsNot Nothing AndAlso linkModel._network.TimesegmentCount = Me.NetconData.DataFile.TimeSegmentManager.NumberOfTimeSegments AndAlso linkModel._network.TimeSteps = Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.NumberOfTimesteps(Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value) Then
                            Dim results As IStoplineDetailedResults = Me.NetconDataTransyt.DataFileTransyt(timeSegment).Stoplines(linkModel).results
                            Dim proportionQueue As Double = -1.0
                            Dim proportionTotal As Double = -1.0
                            ' Fraction of the way from the current step to the next, used only
                            ' when interpolation is on.
                            Dim interpolation As Double = Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT(Me.Trafficstream.xDataNodeItemTrafficstream.Modelling.Advanced.CycleTime.Value)

                            ' Only FlowCalculator results are read for queue windows. Any other
                            ' result type draws nothing.
                            If TypeOf results Is FlowCalculator Then
                                Dim calculator As FlowCalculator = DirectCast(results, FlowCalculator)
                                Dim currentQueue As QueueWindow = calculator.queues(currentTimestep)
                                Dim nextQueue As QueueWindow = calculator.queues(nextTimestep)

                                ' Green runs from 0 to queue start over storage, and red runs from
                                ' there to queue end over storage. For example, a storage of 20
                                ' with start 4 and end 10 gives 0.2 and 0.5.
                                proportionQueue = currentQueue.QueueStart.value / maxQueueStorage.value
                                proportionTotal = currentQueue.QueueEnd.value / maxQueueStorage.value

                                If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.InterpolateValues.Value Then
                                    Dim nextProportionQueue As Double = nextQueue.QueueStart.value / maxQueueStorage.value
                                    Dim nextProportionTotal As Double = nextQueue.QueueEnd.value / maxQueueStorage.value

                                    ' Interpolation is skipped when the next total is zero. For
                                    ' example, a next start of 6 and end of 14 give 0.3 and 0.7,
                                    ' and an interpolation of 0.5 moves the pair to 0.25 and 0.6.
                                    If nextProportionTotal <> 0.0 Then
                                        proportionQueue += interpolation * (nextProportionQueue - proportionQueue)
                                        proportionTotal += interpolation * (nextProportionTotal - proportionTotal)
                                    End If
                                End If

                                GaugeRenderer.DrawGauge(segment, greenColour, queueGaugeOffset, queueGaugeOffset, gaugeWidth, gaugeWidth, 0.0, proportionQueue, True)
                                GaugeRenderer.DrawGauge(segment, redColour, queueGaugeOffset, queueGaugeOffset, gaugeWidth, gaugeWidth, proportionQueue, proportionTotal, True)

                                ' As in the mean max queue gauge, a total above 1.0 adds the black
                                ' band from 0.95 to 1.0.
                                If proportionTotal > 1.0 Then
                                    GaugeRenderer.DrawGauge(segment, New Colour(0.0, 0.0, 0.0), queueGaugeOffset, queueGaugeOffset, gaugeWidth, gaugeWidth, 0.95, 1.0, True)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        Private Sub DrawCellOverlays(segment As NetconSegment, is3D As Boolean, displayOption As DataLeafAdapter)
            ' Draws when sources or flow arrows are on or the given cell box option is not None,
            ' but only after DrawOverlay has stored a flow sample. The same call serves 2D and 3D
            ' through is3D.
            If (Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmSources.Value Or Not (displayOption.Value = LinkDisplayOption.LinkDisplayMode.None) Or Me.NetconDataTransyt.GraphicsOptionsTransyt.CtmFlowArrows.Value) AndAlso cachedFlowSample IsNot Nothing Then
                CellOverlayRenderer.DrawOverlayCellsOnLane(Me.NetconDataTransyt, displayOption.Value, segment, cachedFlowSample, Me.Trafficstream.ProportionOfFlowAnimationToShowOnTrafficstream, False, is3D)
                CellOverlayRenderer.DrawLaneSegmentArrows(Me.NetconDataTransyt, segment, cachedFlowSample, Me.Trafficstream.ProportionOfFlowAnimationToShowOnTrafficstream, False)
                CellOverlayRenderer.DrawLaneStartMarker(Me.NetconDataTransyt, Me, segment, cachedFlowSample)
            End If
        End Sub

        Private Sub DrawFlowBands(segment As NetconSegment)
            ' Only a non-zero arrow style with label mode Option1 draws bands. The scale is the
            ' overlay box width option divided by 30, per unit of hourly flow.
            If CInt(Me.NetconDataTransyt.GraphicsOptionsTransyt.ArrowStyle) <> 0 Then
                Dim flowScale As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value / 30.0

                If Me.NetconDataTransyt.GraphicsOptionsTransyt.Options.LabelMode = FlowOverlay.DisplayOptions.LabelModeKind.Option1 Then
                    Dim heightScale As Double = 1.0
                    ' Entries are keyed by string in a SortedDictionary, so the bands appear in
                    ' key order.
                    Dim flowEntries As SortedDictionary(Of String, CellOverlayRenderer.FlowEntry) = CellOverlayRenderer.GetFlowEntriesByMode(Me.NetconDataTransyt, Me.Trafficstream)

                    If flowEntries IsNot Nothing Then
                        Dim totalWidth As Double = 0.0
                        For Each entry As CellOverlayRenderer.FlowEntry In flowEntries.Values
                            totalWidth += entry.Flow.hour * flowScale
                        Next

                        ' Bands are laid side by side, each twice its flow width, starting at
                        ' minus the total so the set is centred. For example, a scale of 0.5 with
                        ' flows 4 and 2 gives widths 2 and 1, a total of 3, and bands from -3 to 1
                        ' and from 1 to 3.
                        Dim offset As Double = -totalWidth
                        For Each entry As CellOverlayRenderer.FlowEntry In flowEntries.Values
                            Dim bandWidth As Double = entry.Flow.hour * flowScale
                            GaugeRenderer.DrawGauge(segment, entry.Colour, offset, offset, bandWidth * 2.0, bandWidth * 2.0, 0.0, 100.0, True)
                            offset += bandWidth * 2.0
                        Next
                    End If
                End If
            End If
        End Sub

        Private Sub DrawLengthGauge(segment As NetconSegment)
            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value Then
                ' The graphical length is the stream length in metres times the world scale. The
                ' gauge fills that length divided by the turning ratio.
                Dim graphicalLength As Double = Me.Trafficstream.xDataNodeItemTrafficstream.Length.Value.metre * Me.NetconDataTransyt.ViewWorldTransyt.Scale.Scale.Scale
                Dim turningRatio As Double = Me.Trafficstream.GetTurningRatio()
                Dim factor As Double = 1.0
                Dim proportion As Double = graphicalLength / (turningRatio * factor)
                Dim barColour As New Colour(255.0, 255.0, 0.0)
                Dim barWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.LinkQueueWidth.Value

                If Me.NetconDataTransyt.GraphicsOptionsTransyt.TransparentQueues.Value Then
                    barColour.AlphaOpenGL = 0.7
                End If

                ' The bar is twice the queue width option wide and centred on the line.
                GaugeRenderer.DrawGauge(segment, barColour, -barWidth, -barWidth, barWidth * 2.0, barWidth * 2.0, 0.0, proportion, True)

                ' For a stream with no upstreams, a fraction above 1.0 adds a bar twice as wide,
                ' running from 2 minus the fraction to the end. For example, 1.25 draws the wide
                ' bar from 0.75 to 1.0.
                If Me.Upstreams.Count = 0 AndAlso proportion > 1.0 Then
                    GaugeRenderer.DrawGauge(segment, barColour, -barWidth * 2.0, -barWidth * 2.0, barWidth * 4.0, barWidth * 4.0, 2.0 - proportion, 1.0, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws the A bar at the start of the first segment, beside the A text. It is skipped in
        ''' state 1.
        ''' </summary>
        Private Sub DrawStartCuboid()
            If Not Me.HasState(1, Nothing) Then
                Dim segment As NetconSegment = Me._line.GetSegmentAtPosition(0.0)

                If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextA3D.Value Then
                    Dim position As Vector3D = segment.VertexStart
                    Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityBarColour3D.Value.ApplyGlColor()
                    GL.GLPushMatrix()
                    GL.GLTranslated(position.x, position.y, position.z)
                    GL.GLRotated(Vector3D.RadiansToDegrees(segment.TextAngle) - 90.0, 0.0, 0.0, 1.0)
                    ' Steps along the rotated x axis by 1 unit, then by the scaled A text width if
                    ' shown, then by half the bar width. The side is set by the negated text flip.
                    GL.GLTranslated(1 * -segment.TextFlip, 0.0, 0.0)

                    If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextAShow.Value Then
                        GL.GLTranslated(Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextASize.Value * Me.NetconData.OpenGLView.FontNormal.ExtentX(Me.Trafficstream.TextA.DisplayValue) * -segment.TextFlip, 0.0, 0.0)
                    End If

                    Dim cuboidWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingBaseSize3D.Value
                    Dim cuboidHeight As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingHeight3D.Value
                    GL.GLTranslated(cuboidWidth / 2.0 * -segment.TextFlip, 0.0, 0.0)
                    ' The footprint is a square of the base size. The height is the A value times
                    ' the height option, so a zero value gives a flat bar.
                    GL.GLScaled(cuboidWidth, cuboidWidth, Me.Trafficstream.TextA.NumericalValue * cuboidHeight)
                    Me.NetconDataTransyt.TemplatesTransyt.CuboidDisplayList.Call()
                    GL.GLPopMatrix()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same layout as DrawStartCuboid, but at the end of the last segment for the C text. Every
        ''' sideways step uses the positive text flip.
        ''' </summary>
        Private Sub DrawEndCuboid()
            If Not Me.HasState(1, Nothing) Then
                Dim segment As NetconSegment = Me._line.GetSegmentAtPosition(1.0)

                If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextC3D.Value Then
                    Dim position As Vector3D = segment.VertexEnd
                    Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityBarColour3D.Value.ApplyGlColor()
                    GL.GLPushMatrix()
                    GL.GLTranslated(position.x, position.y, position.z)
                    GL.GLRotated(Vector3D.RadiansToDegrees(segment.TextAngle) - 90.0, 0.0, 0.0, 1.0)
                    GL.GLTranslated(1 * segment.TextFlip, 0.0, 0.0)

                    If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextCShow.Value Then
                        GL.GLTranslated(Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextCSize.Value * Me.NetconData.OpenGLView.FontNormal.ExtentX(Me.Trafficstream.TextC.DisplayValue) * segment.TextFlip, 0.0, 0.0)
                    End If

                    Dim cuboidWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingBaseSize3D.Value
                    Dim cuboidHeight As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingHeight3D.Value
                    GL.GLTranslated(cuboidWidth / 2.0 * segment.TextFlip, 0.0, 0.0)
                    GL.GLScaled(cuboidWidth, cuboidWidth, Me.Trafficstream.TextC.NumericalValue * cuboidHeight)
                    Me.NetconDataTransyt.TemplatesTransyt.CuboidDisplayList.Call()
                    GL.GLPopMatrix()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same layout as DrawStartCuboid, but at the midpoint of the middle segment for the B
        ''' text, stepping by the negated text flip.
        ''' </summary>
        Private Sub DrawMiddleCuboid()
            If Not Me.HasState(1, Nothing) Then
                Dim segment As NetconSegment = Me._line.GetSegmentAtPosition(0.5)

                If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextB3D.Value Then
                    Dim position As Vector3D = segment.VertexStart + (segment.VertexEnd - segment.VertexStart) / 2
                    Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityBarColour3D.Value.ApplyGlColor()
                    GL.GLPushMatrix()
                    GL.GLTranslated(position.x, position.y, position.z)
                    GL.GLRotated(Vector3D.RadiansToDegrees(segment.TextAngle) - 90.0, 0.0, 0.0, 1.0)
                    GL.GLTranslated(1 * -segment.TextFlip, 0.0, 0.0)

                    If Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextBShow.Value Then
                        GL.GLTranslated(Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmTextBSize.Value * Me.NetconData.OpenGLView.FontNormal.ExtentX(Me.Trafficstream.TextB.DisplayValue) * -segment.TextFlip, 0.0, 0.0)
                    End If

                    Dim cuboidWidth As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingBaseSize3D.Value
                    Dim cuboidHeight As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingHeight3D.Value
                    GL.GLTranslated(cuboidWidth / 2.0 * -segment.TextFlip, 0.0, 0.0)
                    ' The bar height is the B value times the height option.
                    GL.GLScaled(cuboidWidth, cuboidWidth, Me.Trafficstream.TextB.NumericalValue * cuboidHeight)
                    Me.NetconDataTransyt.TemplatesTransyt.CuboidDisplayList.Call()
                    GL.GLPopMatrix()
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
