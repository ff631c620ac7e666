' Highlights the links and traffic streams reachable upstream or downstream from the item under
' the mouse, when the link display mode is Option0 or Option1. OnMove first resets highlight state
' 4 with ClearHighlights. It then takes the nearest hit from the view's octree and resolves it to
' a link or traffic stream. HighlightConnected then walks the diagram's source connectors
' recursively, storing each object's hop count as its state level. Option0 traces upstream and
' Option1 downstream; a right-button drag in either mode returns to the default mode.
Option Explicit On
Option Strict On

Namespace TransytNetconInput
    Public Class NetconInteractionHandler
        Inherits DiagramRendering.InteractionBase


        ''' <summary>
        ''' Holds the only reference to the view data. Both properties return it, so the base class
        ''' sees it as NetconDataBase while this class reaches the Transyt-specific options and view
        ''' model. It is Nothing after Dispose, so no handler should run after that.
        ''' </summary>
        Dim _netconDataTransyt As App.Views.TransytNetconView = Nothing
        Protected Overrides ReadOnly Property NetconData As DiagramRendering.NetconDataBase
            Get
                Return _netconDataTransyt

            End Get
        End Property
        Protected ReadOnly Property NetconDataTransyt As App.Views.TransytNetconView
            Get
                Return _netconDataTransyt

            End Get
        End Property

        Public Sub New(ByVal netconDataIn As App.Views.TransytNetconView)
            MyBase.New()
            _netconDataTransyt = netconDataIn

        End Sub
        ''' <summary>
        ''' The base is disposed while the field is still set, so any base teardown that reads
        ''' NetconData still gets the view.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()
            _netconDataTransyt = Nothing
        End Sub

        ''' <summary>
        ''' Resets state 4 on every link and every traffic stream of every arm, and on each of their
        ''' upstream connection entries. These are the same four kinds of object HighlightConnected
        ''' marks, so a new trace leaves no leftovers. It is shared and uses only the view model
        ''' passed in.
        ''' </summary>
        Public Shared Sub ClearHighlights(ByVal viewModel As App.Views.NetworkViewModel)
            Dim link As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink

            For Each link In viewModel.Links
                link.ClearState(4)
                For Each UpstreamLink In link.UpstreamLinks
                    UpstreamLink.ClearState(4)
                Next
            Next

            ' Traffic streams are reached only through their arms, so every arm is walked to reach
            ' every stream.
            Dim arm As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectArm
            For Each arm In viewModel.Arms
                Dim trafficStream As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream
                For Each trafficStream In arm.TrafficStreams
                    trafficStream.ClearState(4)
                    For Each upstream In trafficStream.Upstreams.Values
                        upstream.ClearState(4)
                    Next
                Next

            Next

        End Sub

        ''' <summary>
        ''' Recursively marks node, and the nodes connected to it in one direction, with state 4 at
        ''' level depth. A link or traffic-stream diagram item is looked up in viewModel by ID; any
        ''' other node type does nothing. Each ID reached must resolve, because lookup results are
        ''' used without a check.
        ''' </summary>
        Private Shared Sub HighlightConnected(ByVal node As DiagramNodes.DiagramNode, ByVal viewModel As App.Views.NetworkViewModel, ByVal downstream As Boolean, ByVal depth As Integer)
            ' Levels stay within 0 to 10. A start at 0 gives its neighbours 1, and anything eleven
            ' or more hops away is still marked 10.
            depth = Math.Min(depth, 10)

            If TypeOf node Is TransytDiagram.DiagramLink Then
                Dim link As TransytDiagram.DiagramLink = DirectCast(node, TransytDiagram.DiagramLink)
                Dim link1 As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink = viewModel.FindLink(link.ID)
                ' Both parts are evaluated, since this uses And rather than AndAlso. A node
                ' already marked at a level no higher than depth is skipped. A stream reached at 3
                ' and later at 5 keeps 3, while one reached at 5 and later at 2 is relabelled and
                ' walked again. Depth never falls along a path, so a cycle stops when it meets its
                ' own marks.
                If Not (link1.HasState(4, Nothing) And link1.GetStateLevel(4) <= depth) Then
                    ' The mark is set before recursing, so a path that loops back to this link
                    ' sees it and stops.
                    link1.SetState(4, False, depth)
                    If downstream Then
                        Dim connector As TransytDiagram.SourceConnector
                        For Each connector In link1.link.DownstreamConnections
                            If TypeOf connector Is TransytDiagram.LinkSourceConnector Then
                                Dim linkConnector As TransytDiagram.LinkSourceConnector = DirectCast(connector, TransytDiagram.LinkSourceConnector)
                                Dim link2 As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink = viewModel.FindLink(linkConnector.ParentLink.ID)
                                ' Also marks the downstream link's connection entry that comes
                                ' from this link, giving the connecting edge the same level as
                                ' this link.
                                For Each upstreamLink As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectConnectedLink In link2.UpstreamLinks
                                    If upstreamLink.ConnectedLink.UpstreamLink IsNot Nothing AndAlso upstreamLink.ConnectedLink.UpstreamLink.ID = link.ID Then
                                        upstreamLink.SetState(4, False, depth)
                                    End If
                                Next
                                ' The next link is one hop further, so it gets depth + 1.
                                HighlightConnected(linkConnector.ParentLink, viewModel, downstream, depth + 1)
                            ElseIf TypeOf connector Is TransytDiagram.TrafficStreamSourceConnector Then
                                Dim streamConnector As TransytDiagram.TrafficStreamSourceConnector = DirectCast(connector, TransytDiagram.TrafficStreamSourceConnector)
                                HighlightConnected(streamConnector.ParentTrafficstream, viewModel, downstream, depth + 1)
                            End If
                        Next
                    Else
                        Dim upstreamConnector As TransytDiagram.SourceConnector
                        ' Upstream tracing follows this link's upstream connectors and recurses
                        ' into whatever feeds each one.
                        For Each upstreamConnector In link1.link.UpstreamConnections
                            If TypeOf upstreamConnector Is TransytDiagram.LinkSourceConnector Then
                                Dim linkConnector As TransytDiagram.LinkSourceConnector = DirectCast(upstreamConnector, TransytDiagram.LinkSourceConnector)
                                Dim link3 As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink = viewModel.FindLink(linkConnector.ParentLink.ID)
                                For Each upstreamLink As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectConnectedLink In link3.UpstreamLinks
                                    ' Marks the entries of the connector's parent link whose
                                    ' owning link is the current link.
                                    If upstreamLink.ParentLink.link.ID = link.ID Then
                                        upstreamLink.SetState(4, False, depth)
                                    End If
                                Next
                                ' When a connector has both an upstream link and an upstream
                                ' stream, only the link is followed.
                                If linkConnector.UpstreamLink IsNot Nothing Then
                                    HighlightConnected(linkConnector.UpstreamLink, viewModel, downstream, depth + 1)
                                ElseIf linkConnector.UpstreamTrafficstream IsNot Nothing Then
                                    HighlightConnected(linkConnector.UpstreamTrafficstream, viewModel, downstream, depth + 1)
                                End If

                            ElseIf TypeOf upstreamConnector Is TransytDiagram.TrafficStreamSourceConnector Then
                                ' Stream connectors on a link mark no connection entry; they only
                                ' continue the walk upstream.
                                Dim trafficstream = CType(upstreamConnector, TransytDiagram.TrafficStreamSourceConnector)
                                If trafficstream.UpstreamLink IsNot Nothing Then
                                    HighlightConnected(trafficstream.UpstreamLink, viewModel, downstream, depth + 1)
                                ElseIf trafficstream.UpstreamTrafficstream IsNot Nothing Then
                                    HighlightConnected(trafficstream.UpstreamTrafficstream, viewModel, downstream, depth + 1)
                                End If

                            End If
                        Next
                    End If
                End If
            ElseIf TypeOf node Is TransytDiagram.TrafficstreamDiagramItem Then
                ' Despite its name, arm is the traffic stream diagram item. Its ParentArm.ID and
                ' its own ID together identify the view-model stream.
                Dim arm As TransytDiagram.TrafficstreamDiagramItem = DirectCast(node, TransytDiagram.TrafficstreamDiagramItem)
                ' Traffic streams are found through their parent arm, so the arm lookup and
                ' FindTrafficStream both need IDs from the diagram item.
                Dim trafficStream As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream = viewModel.FindArm(arm.ParentArm.ID).FindTrafficStream(arm.ID)
                ' Same skip rule as for links: an existing mark at a level no higher than depth
                ' stops the walk here.
                If Not (trafficStream.HasState(4, Nothing) And trafficStream.GetStateLevel(4) <= depth) Then
                    trafficStream.SetState(4, False, depth)
                    If downstream Then
                        For Each item In trafficStream.Trafficstream.DownstreamConnections
                            If TypeOf item Is TransytDiagram.LinkSourceConnector Then
                                ' A downstream link is reached without marking any connection
                                ' entry on it.
                                Dim traffic = CType(item, TransytDiagram.LinkSourceConnector)
                                HighlightConnected(traffic.ParentLink, viewModel, downstream, depth + 1)
                            ElseIf TypeOf item Is TransytDiagram.TrafficStreamSourceConnector Then
                                Dim traffic = CType(item, TransytDiagram.TrafficStreamSourceConnector)
                                ' The downstream stream is found through its arm, as every stream
                                ' lookup here is.
                                Dim trafficStream1 As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream = viewModel.FindArm(traffic.ParentTrafficstream.ParentArm.ID).FindTrafficStream(traffic.ParentTrafficstream.ID)
                                For Each upstream In trafficStream1.Upstreams.Values
                                    ' An entry counts as coming from this stream only if both the
                                    ' arm ID and the stream ID match, which mirrors the per-arm
                                    ' lookup.
                                    If (upstream.ConnectedTrafficstream.UpstreamTrafficstream IsNot Nothing AndAlso upstream.ConnectedTrafficstream.UpstreamTrafficstream.ParentArm.ID = arm.ParentArm.ID) AndAlso upstream.ConnectedTrafficstream.UpstreamTrafficstream.ID = arm.ID Then
                                        upstream.SetState(4, False, depth)
                                    End If
                                Next
                                HighlightConnected(traffic.ParentTrafficstream, viewModel, downstream, depth + 1)
                            End If
                        Next
                    Else

                        ' Upstream tracing from a stream follows its upstream connectors, marking
                        ' the matching entry on the connector's parent before recursing.
                        For Each item In trafficStream.Trafficstream.UpstreamConnections
                            If TypeOf item Is TransytDiagram.LinkSourceConnector Then
                                Dim traffic As TransytDiagram.LinkSourceConnector = DirectCast(item, TransytDiagram.LinkSourceConnector)
                                Dim link As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink = viewModel.FindLink(traffic.ParentLink.ID)
                                For Each upstreamLink In link.UpstreamLinks
                                    If (upstreamLink.ConnectedLink.UpstreamTrafficstream IsNot Nothing AndAlso upstreamLink.ConnectedLink.UpstreamTrafficstream.ParentArm.ID = arm.ParentArm.ID) AndAlso upstreamLink.ConnectedLink.UpstreamTrafficstream.ID = arm.ID Then
                                        upstreamLink.SetState(4, False, depth)
                                    End If
                                Next
                                ' For link connectors the upstream link is preferred over the
                                ' upstream stream.
                                If traffic.UpstreamLink IsNot Nothing Then
                                    HighlightConnected(traffic.UpstreamLink, viewModel, downstream, depth + 1)
                                ElseIf traffic.UpstreamTrafficstream IsNot Nothing Then
                                    HighlightConnected(traffic.UpstreamTrafficstream, viewModel, downstream, depth + 1)

                                End If


                            ElseIf TypeOf item Is TransytDiagram.TrafficStreamSourceConnector Then
                                Dim streamConnector As TransytDiagram.TrafficStreamSourceConnector = DirectCast(item, TransytDiagram.TrafficStreamSourceConnector)
                                Dim trafficStream1 As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream = viewModel.FindArm(streamConnector.ParentTrafficstream.ParentArm.ID).FindTrafficStream(streamConnector.ParentTrafficstream.ID)
                                For Each upstream As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectConnectedStream In trafficStream1.Upstreams.Values
                                    ' Here the match is made on the entry's parent stream rather
                                    ' than on its upstream stream.
                                    If (upstream.ParentTrafficstream.Trafficstream IsNot Nothing AndAlso upstream.ParentTrafficstream.Trafficstream.ParentArm.ID = arm.ParentArm.ID) AndAlso upstream.ParentTrafficstream.Trafficstream.ID = arm.ID Then
                                        upstream.SetState(4, False, depth)
                                    End If
                                Next
                                ' For stream connectors the upstream stream is preferred, the
                                ' reverse of the link-connector order above.
                                If streamConnector.UpstreamTrafficstream IsNot Nothing Then
                                    HighlightConnected(streamConnector.UpstreamTrafficstream, viewModel, downstream, depth + 1)
                                ElseIf streamConnector.UpstreamLink IsNot Nothing Then
                                    HighlightConnected(streamConnector.UpstreamLink, viewModel, downstream, depth + 1)
                                End If

                            End If
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Right-button drags in the tracing modes leave the current interaction mode.
        ''' </summary>
        Public Overrides Sub OnDragStart(ByVal startInput As ArrowStyling.PickInput, ByVal currentInput As ArrowStyling.PickInput)

            ' Both comparisons are evaluated, since this uses Or. Option0 and Option1 are the only
            ' modes in which this handler traces connections.
            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option1 Or Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option0 Then
                If currentInput.Button = System.Windows.Forms.MouseButtons.Right Then

                    ' Switches the view back to its default interaction mode; other buttons or
                    ' display modes do nothing here.
                    Me.NetconData.NetconModes.ApplyDefaultMode()

                End If
            End If
        End Sub


        ''' <summary>
        ''' On each mouse move in a tracing mode, the old trace is replaced by one from the item now
        ''' under the cursor.
        ''' </summary>
        Public Overrides Sub OnMove(ByVal startInput As ArrowStyling.PickInput, ByVal currentInput As ArrowStyling.PickInput)

            If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option1 Or Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option0 Then

                ' Clearing first means only the current trace stays lit. If nothing is hit, the
                ' move simply removes all highlights.
                ClearHighlights(Me.NetconDataTransyt.ViewWorldTransyt)

                ' Hits that are not diagram elements are ignored, leaving the view cleared.
                Dim item As ArrowStyling.IPickable = ArrowStyling.SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentInput)
                If item IsNot Nothing AndAlso TypeOf item Is DiagramRendering.DiagramElement Then
                    Dim element As DiagramRendering.DiagramElement = DirectCast(item, DiagramRendering.DiagramElement)
                    Dim link As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink = Nothing
                    Dim arm As App.Views.LaneDiagramObject = Nothing
                    Dim trafficStream As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream = Nothing

                    ' These type checks are separate Ifs, so the cases run in turn and a later one
                    ' overwrites an earlier result.
                    If TypeOf element Is TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink Then
                        link = CType(CObj(element), TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink)
                    End If

                    If TypeOf element Is TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream Then
                        trafficStream = CType(CObj(element), TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream)
                    End If

                    ' Bends and line segments are not links themselves. The owning link comes from
                    ' GetViewObjectLink, and a stream comes from the lane object's
                    ' ParentTrafficstream.
                    If TypeOf element Is DiagramRendering.NetconBend Then
                        link = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(element)
                        arm = App.Views.LaneDiagramObject.FindLaneObject(element)
                        If arm IsNot Nothing Then
                            trafficStream = arm.ParentTrafficstream
                        End If
                    End If

                    If TypeOf element Is DiagramRendering.NetconLineSegment Then
                        link = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(element)
                        arm = App.Views.LaneDiagramObject.FindLaneObject(element)
                        If arm IsNot Nothing Then
                            trafficStream = arm.ParentTrafficstream
                        End If
                    End If

                    ' A resolved link takes priority; the stream is traced only when no link was
                    ' found.
                    If link IsNot Nothing Then
                        ' Option0 traces upstream (downstream = False) and Option1 downstream,
                        ' each starting at depth 0.
                        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option0 Then
                            HighlightConnected(link.link, Me.NetconDataTransyt.ViewWorldTransyt, False, 0)

                        End If

                        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option1 Then
                            HighlightConnected(link.link, Me.NetconDataTransyt.ViewWorldTransyt, True, 0)

                        End If
                    ElseIf trafficStream IsNot Nothing Then

                        ' The same mode split is applied when starting from a traffic stream.
                        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option0 Then
                            HighlightConnected(trafficStream.Trafficstream, Me.NetconDataTransyt.ViewWorldTransyt, False, 0)

                        End If

                        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option1 Then
                            HighlightConnected(trafficStream.Trafficstream, Me.NetconDataTransyt.ViewWorldTransyt, True, 0)

                        End If

                    End If
                End If
            End If

        End Sub

    End Class
End Namespace
