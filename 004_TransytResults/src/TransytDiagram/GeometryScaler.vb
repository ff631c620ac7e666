' Rescales the diagram geometry of a TRANSYT network by one factor, in two different ways.
' ScaleWorldPositions multiplies positions about the world origin. It covers the bend chains of
' links, arms and pedestrian crossings, plus traffic nodes, signal controllers with their timing
' wheels, matrix labels with their locations, and text labels. Model and background corners move
' only on request. While walking links and arms it gathers the attached source connectors, then
' reroutes them once the geometry has moved. ScaleLinkAndArmBends instead moves only the first and
' last bend of each link and arm, scaling toward or away from the traffic node at that end.
Imports DiagramNodes

Namespace TransytDiagram
Friend Class GeometryScaler
    ''' <summary>
    ''' Independent of ScaleWorldPositions: it changes only the bend next to each end node, leaving
    ''' interior bends and the nodes themselves where they are.
    ''' </summary>
    Public Shared Sub ScaleLinkAndArmBends(ByVal diagramData As TransytDiagramData, ByVal scaleFactor As Double)
        For Each cur_link As DiagramLink In diagramData.WorldTransyt.Links
            ScaleLinkEndBends(cur_link, scaleFactor)
        Next
        For Each _arm As ArmDiagramItem In diagramData.WorldTransyt.Arms
            ScaleArmEndBends(_arm, scaleFactor)
        Next
    End Sub

    ''' <summary>
    ''' Scales each end bend about its own traffic node rather than the origin: bend = node + (bend
    ''' - node) * factor. For a node at (10,0,0), a bend at (14,0,0) and factor 0.5, the offset 4
    ''' becomes 2 and the bend lands at (12,0,0). An end with no traffic node is left unscaled.
    ''' </summary>
    Private Shared Sub ScaleLinkEndBends(ByVal link As DiagramLink, ByVal scaleFactor As Double)
        If link.EndTrafficNode IsNot Nothing Then
            Dim _end As Framework.GenericClasses.Geometry.Vector3D = link.EndTrafficNode.Position.Value
            Dim position As Framework.GenericClasses.Geometry.Vector3D = (link.line.EndBend.Position.Value - _end) * scaleFactor + _end
            link.line.EndBend.Position.RawValue = position
        End If

        If link.StartTrafficNode IsNot Nothing Then
            Dim start As Framework.GenericClasses.Geometry.Vector3D = link.StartTrafficNode.Position.Value
            Dim position As Framework.GenericClasses.Geometry.Vector3D = (link.line.StartBend.Position.Value - start) * scaleFactor + start
            link.line.StartBend.Position.RawValue = position
        End If
    End Sub

    ''' <summary>
    ''' Same node-relative scaling as ScaleLinkEndBends, applied to the arm's Line; each end is
    ''' handled only when it has a traffic node.
    ''' </summary>
    Private Shared Sub ScaleArmEndBends(ByVal arm As ArmDiagramItem, ByVal scaleFactor As Double)
        If arm.EndTrafficNode IsNot Nothing Then
            Dim _end As Framework.GenericClasses.Geometry.Vector3D = arm.EndTrafficNode.Position.Value
            Dim position As Framework.GenericClasses.Geometry.Vector3D = (arm.Line.EndBend.Position.Value - _end) * scaleFactor + _end
            arm.Line.EndBend.Position.RawValue = position
        End If

        If arm.StartTrafficNode IsNot Nothing Then
            Dim start As Framework.GenericClasses.Geometry.Vector3D = arm.StartTrafficNode.Position.Value
            Dim position As Framework.GenericClasses.Geometry.Vector3D = (arm.Line.StartBend.Position.Value - start) * scaleFactor + start
            arm.Line.StartBend.Position.RawValue = position
        End If
    End Sub

    Public Shared Sub ScaleWorldPositions(ByVal diagramData As TransytDiagramData, ByVal scaleFactor As Double, ByVal scaleBackgrounds As Boolean)

        ' Connectors met on any link or traffic stream, kept once each so UpdateRouting runs a
        ' single time per connector even when two items share it.
        Dim links_und_streams As List(Of SourceConnector) = New List(Of SourceConnector)

        ' Scaling here is about the world origin, so a point at (20,40,0) with factor 2 moves to
        ' (40,80,0); model corner nodes follow only when scaleBackgrounds is set.
        If scaleBackgrounds Then
            For Each _model As LineNode In diagramData.WorldTransyt.models
                _model.CornerNodeA.Position.RawValue = _model.CornerNodeA.Position.Value * scaleFactor
                _model.CornerNodeB.Position.RawValue = _model.CornerNodeB.Position.Value * scaleFactor
            Next
        End If

        For Each cur_link As DiagramLink In diagramData.WorldTransyt.Links
            Dim bend As BendLineBend = cur_link.line.StartBend
            ' Walks the chain from StartBend through each segment's EndBend and stops at the bend
            ' with no EndSegment, so every bend of the line, interior ones included, is multiplied
            ' once.
            While bend IsNot Nothing
                bend.Position.RawValue = bend.Position.Value * scaleFactor
                If bend.EndSegment IsNot Nothing Then
                    bend = bend.EndSegment.EndBend
                Else
                    bend = Nothing
                End If
            End While
            For Each stream As SourceConnector In cur_link.UpstreamConnections
                If Not links_und_streams.Contains(stream) Then
                    links_und_streams.Add(stream)
                End If
            Next
            For Each stream As SourceConnector In cur_link.DownstreamConnections
                If Not links_und_streams.Contains(stream) Then
                    links_und_streams.Add(stream)
                End If
            Next
        Next

        For Each _arm As ArmDiagramItem In diagramData.WorldTransyt.Arms
            Dim bend As BendLineBend = _arm.Line.StartBend
            While bend IsNot Nothing
                bend.Position.RawValue = bend.Position.Value * scaleFactor
                If bend.EndSegment IsNot Nothing Then
                    bend = bend.EndSegment.EndBend
                Else
                    bend = Nothing
                End If
            End While
            ' Arms are not asked for connectors directly; they are reached through each traffic
            ' stream on the arm.
            For Each stream As TrafficstreamDiagramItem In _arm.TrafficStreams
                For Each stream2 As SourceConnector In stream.UpstreamConnections
                    If Not links_und_streams.Contains(stream2) Then
                        links_und_streams.Add(stream2)
                    End If
                Next
                For Each stream2 As SourceConnector In stream.DownstreamConnections
                    If Not links_und_streams.Contains(stream2) Then
                        links_und_streams.Add(stream2)
                    End If
                Next
            Next
        Next

        For Each _pedcrossing As PedestrianCrossingView In diagramData.WorldTransyt.pedestrians.PedestrianCrossings
            Dim bend As BendLineBend = _pedcrossing.Line.StartBend
            While bend IsNot Nothing
                bend.Position.RawValue = bend.Position.Value * scaleFactor
                If bend.EndSegment IsNot Nothing Then
                    bend = bend.EndSegment.EndBend
                Else
                    bend = Nothing
                End If
            End While
        Next

        For Each _trafficnode As TrafficNodeDiagram In diagramData.WorldTransyt.TrafficNodes
            _trafficnode.Position.RawValue = _trafficnode.Position.Value * scaleFactor
        Next

        For Each _signalcontroller As SignalControllerNode In diagramData.WorldTransyt.ControllerStreams
            _signalcontroller.Position.RawValue = _signalcontroller.Position.Value * scaleFactor
            ' The timing wheel has its own position, so it is multiplied by the same factor as its
            ' controller to keep the two in proportion.
            _signalcontroller.TimingWheel.position.RawValue = _signalcontroller.TimingWheel.position.Value * scaleFactor
        Next

        For Each label As OdMatrixNode In diagramData.WorldTransyt.LocalMatrices
            label.Position.RawValue = label.Position.Value * scaleFactor
            ' Locations are a keyed collection here, so the loop goes over its Values.
            For Each location As LocalLocation In label.Locations.Values
                location.Position.RawValue = location.Position.Value * scaleFactor
            Next
        Next

        For Each label As AssignmentMatrixNode In diagramData.WorldTransyt.WideAreaMatrices
            label.position.RawValue = label.position.Value * scaleFactor
            For Each location As AssignmentLocation In label.locations
                location.position.RawValue = location.position.Value * scaleFactor
            Next
        Next

        For Each label As LabelNode In diagramData.WorldTransyt.Labels
            label.NodeA.Position.RawValue = label.NodeA.Position.Value * scaleFactor
            label.NodeB.Position.RawValue = label.NodeB.Position.Value * scaleFactor
        Next

        ' Rerouting waits until nodes, bends, controllers and labels all have their new positions,
        ' so each connector routes against the finished geometry rather than a partly scaled
        ' diagram.
        For Each _stream As SourceConnector In links_und_streams
            _stream.UpdateRouting()
        Next

        ' Background corners get the same origin scaling, only when scaleBackgrounds is set, and
        ' after the connectors have been rerouted.
        If scaleBackgrounds Then
            For Each background As BackgroundNode In diagramData.WorldTransyt.Backgrounds
                background.CornerNodeA.Position.RawValue = background.CornerNodeA.Position.RawValue * scaleFactor
                background.CornerNodeB.Position.RawValue = background.CornerNodeB.Position.RawValue * scaleFactor
            Next
        End If
    End Sub
End Class
End Namespace
