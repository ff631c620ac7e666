' Draws a traffic node on the 2D network diagram and builds the move requests that drag its
' connected items along with it. The constructor looks up the node's upstream and downstream
' links, the arms of its upstream and downstream traffic streams and its pedestrian crossings
' through the parent NetworkViewModel, and caches them in dictionaries keyed by ID. GetDragItems
' later walks those caches, plus the OD matrices and signal controllers, and returns one
' MoveRequest per item that should follow the same mouse displacement. DrawDisplayList2D paints
' translucent cones toward streams and crossings that end at this node, then the node body and
' label, then the validation and auto-create overlays. ClearReferences sets the caches and parent
' references to Nothing.
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Framework.GenericClasses.Geometry
Imports TRANSYTNetcon.Netcon
Imports OpenGL
Imports Localisation
Imports Framework.DataFileNS.EventLogging

Imports App.Base
Imports App.Interaction
Imports DataFileRules
Imports App.Common
Imports AuditTrail
Imports TransytResults
Imports TransytDiagram
Imports ArrowStyling
Imports App.Utilities
Imports ValidationResults
Imports Validation.Reporting
Imports DiagramRendering
Imports BendContracts
Imports DiagramNodes
Imports Core

Namespace App.Views

    ''' <summary>
    ''' View object for one TrafficNodeDiagram. It holds typed references to the parent world and
    ''' the TRANSYT view data, and a bounding circle used for hit testing.
    ''' </summary>
    Public Class TrafficNodeDisplay
        Inherits ViewObjectBase

#Region "Properties"


        ''' <summary>
        ''' Parent and ParentWorld both return this field, one typed as DiagramElement and the other
        ''' as NetworkViewModel.
        ''' </summary>
        Private _parentWorld As NetworkViewModel

        Public Overrides ReadOnly Property Parent() As DiagramElement
            Get
                Return _parentWorld
            End Get
        End Property

        Public ReadOnly Property ParentWorld() As NetworkViewModel
            Get
                Return _parentWorld
            End Get
        End Property


        ''' <summary>
        ''' NetconData and NetconDataTransyt both expose this one field, so the base class sees it
        ''' as NetconDataBase while this class gets the TRANSYT-specific members.
        ''' </summary>
        Private _netconDataTransyt As TransytNetconView = Nothing

        Protected Overrides ReadOnly Property NetconData() As NetconDataBase
            Get
                Return _netconDataTransyt
            End Get
        End Property

        Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
            Get
                Return _netconDataTransyt
            End Get
        End Property

        ''' <summary>
        ''' Casts the base diagram object on every call, so a diagram object of any other type
        ''' raises an invalid cast here.
        ''' </summary>
        Public ReadOnly Property TrafficNode() As TrafficNodeDiagram
            Get
                Return CType(_diagramObject, TrafficNodeDiagram)
            End Get
        End Property

        ''' <summary>
        ''' Only a 2D display list is built for this view. DrawDisplayList3D is therefore left
        ''' empty.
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


        ''' <summary>
        ''' One circle is registered with CollisionObject in the constructor. UpdateCollisionBounds
        ''' then moves and resizes that same instance in place.
        ''' </summary>
        Private Dim_object As BoundingCircle = New BoundingCircle


#End Region

        ''' <summary>
        ''' The loops below read TrafficNode, which casts _diagramObject, so they run after the base
        ''' constructor.
        ''' </summary>
        Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal trafficnodeIn As TrafficNodeDiagram)
            MyBase.New(netconDataIn, trafficnodeIn)

            ' Both references are stored before the lookups, and the drag helpers later read them
            ' through ParentWorld and NetconDataTransyt.
            _parentWorld = parentIn
            _netconDataTransyt = netconDataIn

            'add bounding dimension object
            CollisionObject.AddShape(Dim_object)

            'Links
            For Each link As DiagramLink In TrafficNode.UpstreamLinks
                ' Links are added with Add and no key check, so the same link ID listed twice in
                ' UpstreamLinks throws. The stored value is whatever FindLink returns for that ID.
                dictUpstreamLinkData.Add(link.ID, parentIn.FindLink(link.ID))
            Next

            For Each link As DiagramLink In TrafficNode.DownstreamLinks
                dictDownstreamLinkData.Add(link.ID, parentIn.FindLink(link.ID))
            Next

            'Streams (arms)
            For Each tstream As TrafficstreamDiagramItem In TrafficNode.UpstreamTrafficstreams
                ' Several traffic streams can share one parent arm, so the key check keeps each
                ' arm once. For example, three streams on arm A give one entry.
                If Not dictUpstreamArmData.ContainsKey(tstream.ParentArm.ID) Then dictUpstreamArmData.Add(tstream.ParentArm.ID, parentIn.FindArm(tstream.ParentArm.ID))
            Next

            For Each tstream As TrafficstreamDiagramItem In TrafficNode.DownstreamTrafficstreams
                If Not dictDownstreamArmData.ContainsKey(tstream.ParentArm.ID) Then dictDownstreamArmData.Add(tstream.ParentArm.ID, parentIn.FindArm(tstream.ParentArm.ID))
            Next

            'Pedestrian Crossings
            For Each ped As TransytDiagram.PedestrianCrossingView In trafficnodeIn.PedestrianCrossings
                ' Crossings are read from trafficnodeIn directly and resolved through
                ' FindPedestrianGroup; a repeated crossing ID is skipped.
                If Not dictPedestrianCrossings.ContainsKey(ped.ID) Then dictPedestrianCrossings.Add(ped.ID, parentIn.FindPedestrianGroup(ped.ID))
            Next

        End Sub

        ''' <summary>
        ''' The base class is cleared first, then this class's own references. After this call the
        ''' dictionaries are Nothing, not empty.
        ''' </summary>
        Protected Overrides Sub ClearReferences()
            MyBase.ClearReferences()

            'release managed resources + call dispose on managed resources
            _parentWorld = Nothing   'reference - set to nothing
            _netconDataTransyt = Nothing 'reference - set to nothing

            dictUpstreamLinkData = Nothing 'reference
            dictDownstreamLinkData = Nothing 'reference

            dictUpstreamArmData = Nothing 'reference
            dictDownstreamArmData = Nothing 'reference

            dictPedestrianCrossings = Nothing 'reference

        End Sub


#Region "UpdateData private methods"

        ''' <summary>
        ''' A context menu opens only for a right-button release while this node is hit-selected.
        ''' </summary>
        Public Overrides Sub OnMouseUp(ByVal oldInput As PickInput, ByVal e As PickInput)
            If e.Button = MouseButtons.Right And HitSelected Then ShowContextMenu(e)
        End Sub

        ''' <summary>
        ''' Writes one event-log entry with translated text, an empty detail string and type None;
        ''' the pick input is not used.
        ''' </summary>
        Public Overrides Sub LogMove(ByVal messageIn As PickInput)
            EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Traffic Node Move"), "", EnumEventType.None)
        End Sub

        ''' <summary>
        ''' Rebuilds the priority element of every T junction, roundabout and crossroad in the
        ''' parent world, not only the ones attached to this node.
        ''' </summary>
        Private Sub UpdatePriorityNodeRules()

            For Each tjunt As PriorityTJunction In ParentWorld.PriorityTJunctions
                tjunt.PriorityElement.Rebuild()
            Next

            For Each roundaboutt As PriorityRoundabout In ParentWorld.PriorityRoundabouts
                roundaboutt.PriorityElement.Rebuild()
            Next

            For Each crossroadst As PriorityCrossroad In ParentWorld.PriorityCrossroads
                crossroadst.PriorityElement.Rebuild()
            Next

        End Sub

        ''' <summary>
        ''' View objects for links that enter and leave this node, keyed by link ID. They are filled
        ''' only in the constructor.
        ''' </summary>
        Private dictUpstreamLinkData As Dictionary(Of String, ViewObjectLink) = New Dictionary(Of String, ViewObjectLink)
        Private dictDownstreamLinkData As Dictionary(Of String, ViewObjectLink) = New Dictionary(Of String, ViewObjectLink)

        ''' <summary>
        ''' Upstream links end at this node, so their end segments are rebuilt. Downstream links
        ''' start here, so their start segments are rebuilt. Both use the old node position and the
        ''' old position plus the drag offset.
        ''' </summary>
        Private Function GetUpstreamLinksSelectPolys(ByVal change3D As Vector3D) As List(Of MoveRequest)

            Dim quad As List(Of MoveRequest) = New List(Of MoveRequest)

            For Each linkdata As ViewObjectLink In dictUpstreamLinkData.Values
                'remember dragging (changing) is done using change vector, so start point of line is constantly moving
                quad.AddRange(LinkEndpointBuilder.BuildLinkEndSegments(linkdata, TrafficNode.Position.RawValue, TrafficNode.Position.RawValue + change3D))
            Next

            For Each linkdata As ViewObjectLink In dictDownstreamLinkData.Values

                'remember dragging (changing) is done using change vector, so start point of line is constantly moving
                quad.AddRange(LinkEndpointBuilder.BuildLinkStartSegments(linkdata, TrafficNode.Position.RawValue, TrafficNode.Position.RawValue + change3D))
            Next

            Return quad
        End Function

        ''' <summary>
        ''' Arms of streams that end at or leave this node, keyed by arm ID and filled once in the
        ''' constructor.
        ''' </summary>
        Private dictUpstreamArmData As Dictionary(Of String, ViewObjectArm) = New Dictionary(Of String, ViewObjectArm)
        Private dictDownstreamArmData As Dictionary(Of String, ViewObjectArm) = New Dictionary(Of String, ViewObjectArm)

        ''' <summary>
        ''' Works like the link version: upstream arms get end segments and downstream arms get
        ''' start segments, built from the node's position before and after the offset.
        ''' </summary>
        Private Function GetArmsSelectPolys(ByVal change3D As Vector3D) As List(Of MoveRequest)

            Dim quad As List(Of MoveRequest) = New List(Of MoveRequest)

            For Each armdata As ViewObjectArm In dictUpstreamArmData.Values
                'remember dragging (changing) is done using change vector, so start point of line is constantly moving
                quad.AddRange(LinkEndpointBuilder.BuildArmEndSegments(armdata, TrafficNode.Position.RawValue, TrafficNode.Position.RawValue + change3D))
            Next

            For Each armdata As ViewObjectArm In dictDownstreamArmData.Values

                'remember dragging (changing) is done using change vector, so start point of line is constantly moving
                quad.AddRange(LinkEndpointBuilder.BuildArmStartSegments(armdata, TrafficNode.Position.RawValue, TrafficNode.Position.RawValue + change3D))
            Next

            Return quad
        End Function

        ''' <summary>
        ''' Each OD location for which IsAtTrafficNode(Me) is true gets moved. The matrix itself moves
        ''' only when every one of its locations passes that check and at least one exists, so an
        ''' empty matrix, or one shared with other nodes, stays where it is.
        ''' </summary>
        Private Function GetODSelectPolys(ByVal change3D As Vector3D) As List(Of MoveRequest)
            Dim quad As List(Of MoveRequest) = New List(Of MoveRequest)

            ' Every OD matrix in the TRANSYT view world is scanned, not only matrices tied to this
            ' node, and its two flags are reset for each matrix.
            For Each matrixData As ViewObjectLocalMatrix In NetconDataTransyt.ViewWorldTransyt.OdMatrices

                Dim allPedLocations As Boolean = True 'not have to make compound poly if not all in locations have locations
                Dim oneMatches As Boolean = False 'not have to make compound poly if not some at this node are locations at this node

                For Each locationData As ViewObjectLocalLocation In matrixData.locations.Values

                    If locationData.IsAtTrafficNode(Me) Then
                        quad.Add(TransytNetconView.CreateMovableItem(locationData, change3D, Grade.Medium))
                        oneMatches = True
                    Else
                        allPedLocations = False
                    End If

                Next

                ' For example, a matrix whose two locations are both at this node adds three
                ' requests: two locations and the matrix. If one of them is elsewhere, only the
                ' matching location is added.
                If allPedLocations And oneMatches Then
                    quad.Add(TransytNetconView.CreateMovableItem(matrixData, change3D, Grade.Medium))
                End If
            Next

            Return quad
        End Function

        ''' <summary>
        ''' Collects each distinct controller reached from upstream links or from streams on
        ''' upstream arms. Downstream links and arms are not consulted.
        ''' </summary>
        Private Function GetControllerStreamSelectPoly(ByVal change3D As Vector3D) As List(Of MoveRequest)

            Dim listControllers As List(Of ControllerStreamView) = New List(Of ControllerStreamView)

            For Each link As ViewObjectLink In dictUpstreamLinkData.Values
                If link.ControllerStream IsNot Nothing Then
                    If Not listControllers.Contains(link.ControllerStream) Then listControllers.Add(link.ControllerStream)
                End If
            Next

            ' Controllers come from the streams' SignalController, not from the arms themselves. A
            ' stream without one is skipped.
            For Each arm As ViewObjectArm In dictUpstreamArmData.Values
                For Each stream As ViewObjectTrafficStream In arm.TrafficStreams
                    If stream.SignalController IsNot Nothing Then
                        If Not listControllers.Contains(stream.SignalController) Then listControllers.Add(stream.SignalController)
                    End If
                Next
            Next

            ' Each controller adds two requests, one for itself and one for its timing wheel. For
            ' example, two links sharing one controller plus a stream with another controller give
            ' four requests.
            Dim list_quad As List(Of MoveRequest) = New List(Of MoveRequest)
            For Each control As ControllerStreamView In listControllers
                list_quad.Add(TransytNetconView.CreateMovableItem(control, change3D, Grade.Medium))
                list_quad.Add(TransytNetconView.CreateMovableItem(control.TimingWheel, change3D, Grade.Medium))
            Next

            Return list_quad
        End Function

        Private dictPedestrianCrossings As Dictionary(Of String, PedestrianCrossingView) = New Dictionary(Of String, PedestrianCrossingView)

        ''' <summary>
        ''' Every bend on each cached crossing's line becomes its own request. These use Grade.Low,
        ''' while the other helpers use Grade.Medium.
        ''' </summary>
        Private Function GetPedestrianCrossingsSelectPolys(ByVal change3D As Vector3D) As List(Of MoveRequest)

            Dim list_quad As List(Of MoveRequest) = New List(Of MoveRequest)

            For Each pedestrian_crossing As PedestrianCrossingView In dictPedestrianCrossings.Values
                For Each bend_node As DiagramRendering.NetconBend In pedestrian_crossing.Line.Bends
                    list_quad.Add(New MoveRequest(bend_node.Bend.Position, bend_node, change3D, Grade.Low))
                Next
            Next

            Return list_quad
        End Function

        ''' <summary>
        ''' Returns an empty list unless the node is hit-selected or CheckChange is set.
        ''' </summary>
        Public Overrides Function GetDragItems(ByVal CheckChange As Boolean, ByVal mouseOldPoint3D As PickInput, ByVal mouseNewPoint3D As PickInput) As List(Of MoveRequest)

            Dim quad As List(Of MoveRequest) = New List(Of MoveRequest)

            If HitSelected Or CheckChange Then

                ' The offset is the difference of the two pick intersections. For example, old
                ' (10,5,0) and new (12,8,0) give (2,3,0), and the same offset is applied to every
                ' item collected below.
                Dim change3D As Vector3D = mouseNewPoint3D.IntersectPoint - mouseOldPoint3D.IntersectPoint
                ' The node's own request always comes first in the list.
                quad.Add(TransytNetconView.CreateMovableItem(Me, change3D, Grade.Medium))

                ' While key code 160 is down, only the node itself moves and the attached items
                ' stay put.
                If Not DemoMode.IsKeyDown(160) Then

                    'TJunction links' - upstream and downstream links
                    quad.AddRange(GetUpstreamLinksSelectPolys(change3D))

                    'TJunction streams' - Straight/ Ahead Left Right Right Approaching
                    quad.AddRange(GetArmsSelectPolys(change3D))

                    'Pedestrian Phases
                    quad.AddRange(GetODSelectPolys(change3D))

                    quad.AddRange(GetControllerStreamSelectPoly(change3D))

                    'pedestrian crossings
                    quad.AddRange(GetPedestrianCrossingsSelectPolys(change3D))

                End If


            End If

            ' The result can mix Medium and Low grade requests for one drag.
            Return quad

        End Function

        ''' <summary>
        ''' Sets up the shared node menu on the owner form, which is cast to frmNetcon, for this
        ''' node. The menu is queued as pending rather than shown here.
        ''' </summary>
        Private Sub ShowContextMenu(ByVal e As PickInput)
            Dim netconForm As TRANSYTNetcon.Netcon.frmNetcon = CType(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)
            Dim nodeItem As IModelObject = TrafficNode.XDataNodeItem

            ' The add-rule and remove-rule checks for the node's model item decide which menu
            ' entries are enabled. Both add entries share the one check.
            If RuleRegistry.AddRemoveRules.CanAdd(NetconData.DataFile, nodeItem) Then
                netconForm.mnuAddCopyNode.Enabled = True
                netconForm.mnuAddNewNode.Enabled = True
            Else
                netconForm.mnuAddCopyNode.Enabled = False
                netconForm.mnuAddNewNode.Enabled = False
            End If

            If RuleRegistry.AddRemoveRules.CanRemove(NetconData.DataFile, nodeItem) Then
                netconForm.mnuDeleteNode.Enabled = True
            Else
                netconForm.mnuDeleteNode.Enabled = False
            End If

            ' The menu texts are rebuilt from translated format strings and the node ID each time
            ' the menu opens.
            netconForm.mnuAddCopyNode.Text = String.Format(Translator.Translate("Add copy of Traffic Node {0}"), TrafficNode.ID)
            netconForm.mnuDeleteNode.Text = String.Format(Translator.Translate("Delete Traffic Node {0}"), TrafficNode.ID)

            Dim menu As ContextMenuStrip = netconForm.ctxNode
            ' The three collection entries belong to the form and are added again on each open. In
            ' Windows Forms, a ToolStripItem has a single owner, so adding it here moves it into
            ' ctxNode.
            menu.Items.Add(netconForm.tssStoreCollection)
            menu.Items.Add(netconForm.mnuStoreNewCollection)
            menu.Items.Add(netconForm.mnuAddToExistingCollection)
            ' The menu's Tag carries this view, so the menu handlers can tell which node the menu
            ' was opened for.
            menu.Tag = Me
            NetconData.ContextMenu.SetPendingContextMenu(menu)
        End Sub

        ''' <summary>
        ''' The collision circle follows the node position and uses the node size option as its
        ''' radius. RecalculateBounds must run after both fields are set so the new values take
        ''' effect.
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()
            Dim_object.sphereCenter = TrafficNode.Position.Value
            Dim_object.Radius = NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value
            CollisionObject.RecalculateBounds()
        End Sub

        ''' <summary>
        ''' Does nothing for a traffic node, because its drawing is computed directly in
        ''' DrawDisplayList2D.
        ''' </summary>
        Protected Overrides Sub ComputeLayout()

        End Sub


#End Region


#Region "Display List"
        ''' <summary>
        ''' Draws one filled triangle at alpha 0.1 with its base centred on perpendicularIn (callers
        ''' pass the node position) and its apex at offsetIn. The base is 2 × halfRedBlueWidth wide.
        ''' </summary>
        Private Sub DrawBackgroundShadow(ByVal offsetIn As Vector3D, ByVal perpendicularIn As Vector3D, ByVal halfRedBlueWidth As Double, ByVal colourIn As Colour)

            If NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then

                ' Standard alpha blending is set so the 0.1 alpha takes effect.
                GL.GLBlendFunc(GL.gl_SRC_ALPHA, GL.gl_ONE_MINUS_SRC_ALPHA)

                ' When HasState(1, Nothing) is true the colour is blended with white; the node
                ' label is also skipped in that case.
                If HasState(1, Nothing) Then colourIn = colourIn.BlendWithWhite()

                ' The node-to-apex direction crossed with +Z gives a perpendicular in the XY
                ' plane. For example, apex (10,0,0) with the node at the origin gives (0,−1,0), so
                ' a width of 4 puts the base from (0,4,0) to (0,−4,0).
                Dim unitP As Vector3D = (offsetIn - perpendicularIn).Normalized()
                unitP = unitP.Cross(New Vector3D(0, 0, 1))
                unitP = unitP.Normalized()

                Dim baseStart As Vector3D = perpendicularIn - unitP * halfRedBlueWidth
                Dim baseEnd As Vector3D = perpendicularIn + unitP * halfRedBlueWidth
                ' The colour is set before the base vertices and again before the apex, both times
                ' with the same alpha.
                colourIn.ApplyGlColorWithAlpha(0.1)

                GL.GLBegin(GL.gl_TRIANGLES)
                GL.GLVertex3d(baseStart.x, baseStart.y, baseStart.z)
                GL.GLVertex3d(baseEnd.x, baseEnd.y, baseEnd.z)
                colourIn.ApplyGlColorWithAlpha(0.1)
                GL.GLVertex3d(offsetIn.x, offsetIn.y, offsetIn.z)
                GL.GLEnd()
            End If
        End Sub

        Protected Overrides Sub DrawDisplayList3D()

        End Sub

        ''' <summary>
        ''' When the background style is BackgroundAndNumbersOnly, nothing is drawn at all,
        ''' including the overlays.
        ''' </summary>
        Protected Overrides Sub DrawDisplayList2D()

            ' NodeSize serves as the radius of the circle and also as the half-width of each cone
            ' base.
            If NetconData.GraphicsOptions.OptShowBackground <> BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then
                Dim drawWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value

                ' Every stream of every arm in the world is checked for EndTrafficNode being this
                ' view. A cone is drawn if the cone option is on or that stream is selected.
                For Each arm As ViewObjectArm In _netconDataTransyt.ViewWorldTransyt.Arms
                    For Each tstream As ViewObjectTrafficStream In arm.TrafficStreams
                        If tstream.EndTrafficNode Is Me Then
                            If NetconDataTransyt.GraphicsOptionsTransyt.NodeTrafficCones.Value Or tstream.HitSelected Then

                                ' The apex is the stream's point at offset 1.0.
                                DrawBackgroundShadow(tstream.Trafficstream.GetPointAtOffset(1.0), TrafficNode.Position.Value, drawWidth, NetconDataTransyt.GraphicsOptionsFileTransyt.NodeTrafficConeColour.Value)
                            End If
                        End If
                    Next
                Next

                ' Crossings whose TrafficNode is this view get a cone toward a point taken halfway
                ' along the segment found at length 0.5 of the crossing line.
                For Each ped As PedestrianCrossingView In _netconDataTransyt.ViewWorldTransyt.Pedestrians.PedestrianCrossings
                    If ped.TrafficNode Is Me Then
                        If NetconDataTransyt.GraphicsOptionsTransyt.NodeTrafficCones.Value Or ped.HitSelected Then
                            Dim mp As Vector3D = ped.Line.GetSegmentAtLength(0.5).GetPointAtOffset(0.5, PositionMode.ExtendBoth).Position
                            DrawBackgroundShadow(mp, TrafficNode.Position.Value, drawWidth, NetconDataTransyt.GraphicsOptionsFileTransyt.NodeTrafficConeColour.Value)
                        End If
                    End If
                Next

                ' Everything up to the matching pop is drawn relative to the node position, so the
                ' circle calls below use the origin.
                GL.GLPushMatrix()
                GL.GLTranslated(TrafficNode.Position.Value.x, TrafficNode.Position.Value.y, TrafficNode.Position.Value.z)

                Dim shapefilecolour As Colour = New Colour(Color.White)
                shapefilecolour.ApplyGlColorWithAlpha(1)

                ' The node template display list is called with white at full alpha. After that,
                ' the foreground colour is set for the circle.
                NetconDataTransyt.TemplatesTransyt.NodeSignalledDisplayList.Call()

                'draw shapefile
                NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value.ApplyGlColorWithAlpha(1.0)
                ' Circle segment count is 30 unless drawing at low quality, otherwise 15, and ShowHiddenItems
                ' overrides both with 12.
                Dim val As Integer = If(NetconDataTransyt.GraphicsOptionsTransyt.LowQuality = False, 30, 15)
                If AppState.ShowHiddenItems Then
                    val = 12
                End If

                ' A node type of 0 draws a filled circle; any other type draws only its outline,
                ' both with the segment count chosen above.
                If TrafficNode.TrafficNodeType = 0 Then
                    BendArrowRenderer.DrawCircle(drawWidth, val)
                Else
                    BendArrowRenderer.DrawCircleLines(New Vector3D(0.0, 0.0, 0.0), drawWidth, val)
                End If


                'add text
                If Not HasState(1, Nothing) Then

                    If NetconDataTransyt.GraphicsOptionsTransyt.ShowNodes Then

                        ' The label is turned by the camera's angle from vertical about Z and
                        ' scaled by 4. It is then lifted 0.001 in Z so it draws just above the
                        ' circle.
                        GL.GLRotated(Vector3D.RadiansToDegrees(NetconData.Camera.AngleFromVertical), 0.0, 0.0, 1.0)
                        GL.GLScalef(4.0F, 4.0F, 4.0F)
                        GL.GLTranslatef(0.0F, 0.0F, 0.001F)


                        'text
                        GL.GLPushMatrix()
                        ' Label scale is half of radius times NodeIdSize, e.g. 4 * 0.5 / 2 = 1.0,
                        ' applied on top of the fixed 4x scale.
                        Dim scaler As Double = (NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value * NetconDataTransyt.GraphicsOptionsFileTransyt.NodeIdSize.Value) / 2.0
                        GL.GLScaled(scaler, scaler, 1.0)

                        NetconData.OpenGLView.FontBold.Print(TrafficNode.ID, 0, 0) 'NOTE GLPrint has a blend

                        GL.GLPopMatrix()

                    End If
                End If

                ' Pops the node-relative transform. The overlays below take the node position
                ' themselves, so they must run after this pop.
                GL.GLPopMatrix()

                'draw validation here
                DrawValidationOverlay()
                ' The auto-create ring is drawn last, on top of the validation disc.
                DrawAutoCreateCircle()
            End If
        End Sub

        ''' <summary>
        ''' When HasState(0, Nothing) is true, draws a ring in the selection colour from the node
        ''' radius out to 5 units beyond it. For example, a node size of 4 gives a ring from 4 to 9.
        ''' </summary>
        Private Sub DrawAutoCreateCircle()

            If HasState(0, Nothing) Then
                BendArrowRenderer.DrawRingStrip(TrafficNode.Position.Value, SelectionColour, NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value, NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value + 5.0, 0.0, NetconData.Camera)
            End If

        End Sub

        ''' <summary>
        ''' Only the error overlay option draws anything. With no issue for this node the default
        ''' severity ViewMode.NoIssue sets the colour, and the disc radius is the node radius plus
        ''' box width, e.g. 4 + 2 = 6.
        ''' </summary>
        Private Sub DrawValidationOverlay()

            ' The overlay alpha and width come from the file graphics options, while the choice of
            ' overlay comes from the TRANSYT options.
            Dim actualAlpha As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxAlpha.Value
            Select Case NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value

                Case OverlayBoxOption.OverlayBoxType.ErrorOverlay


                    ' GetIssue can return Nothing for a node with no issue, which the default
                    ' severity below handles.
                    Dim area_overlayIn As Framework.FileValidation.FileValidatorIssue = NetconData.DataFile.Validator.GetIssue(TrafficNode.XDataNodeItem)
                    Dim postSeverity As ViewMode = ViewMode.NoIssue
                    If area_overlayIn IsNot Nothing Then postSeverity = area_overlayIn.SeverityValue

                    Dim postColour As Colour = FileValidator.GetSeverityStyle(postSeverity)
                    If HasState(1, Nothing) Then postColour = postColour.BlendWithWhite()
                    postColour.ApplyGlColorWithAlpha(actualAlpha)

                    Dim boxwidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
                    Dim halfredbluewidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value + boxwidth
                    ' Drawn at the node's world position, because this runs after
                    ' DrawDisplayList2D has popped its translation.
                    BendArrowRenderer.DrawDiscWithOutline(TrafficNode.Position.Value, halfredbluewidth, 10)



            End Select


        End Sub


#End Region

#Region "Database properties"


        ''' <summary>
        ''' Does nothing for a traffic node. All of its overlays are drawn from DrawDisplayList2D.
        ''' </summary>
        Protected Overrides Sub DrawOverlay()

        End Sub

#End Region

#Region "Table"
        Protected Overrides Sub DrawOverlay3D()

        End Sub


#End Region

        ''' <summary>
        ''' Sets the Mouse click text string here for the status bar - used by the base class when mouse click doubleclick occurs
        ''' </summary>
        Public Overrides Function GetDescription(Optional ByVal parentElement As DiagramElement = Nothing) As String

            ' With no validation text, the result is two lines: a bold header with the node ID,
            ' then the translated junction type.
            Dim ret As String = ""

            Dim junctionType As String = ""
            ' A node kind other than Priority or Signalised leaves the type text empty, so only
            ' "Type: " follows.
            Select Case TrafficNode.TrafficNodeType

                Case NodeKind.Priority 'Non-Priority (Non-Signalised)
                    junctionType = Translator.Translate("Non-Signalised")


                Case NodeKind.Signalised
                    junctionType = Translator.Translate("Signalised")

            End Select

            ret &= String.Format(Translator.Translate("<b>Traffic Node {0}"), TrafficNode.ID) & vbCrLf
            ret &= String.Format(Translator.Translate("Type: {0}"), junctionType)

            'add validation here
            If NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ErrorOverlay Then
                ' Applies only when the error overlay is selected, the same condition
                ' DrawValidationOverlay checks.
                Dim validator As String = ValidationIssueFormatter.FormatIssues(NetconData.DataFile.Validator.GetIssuesForNode(TrafficNode.XDataNodeItem))
                ' Non-empty validation text replaces the header and type lines completely rather
                ' than being appended to them.
                If validator <> "" Then ret = validator
            End If

            Return ret
        End Function



    End Class

End Namespace
