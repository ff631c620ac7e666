' When the demand-arrows option is on, finds a downstream direction from the first entry
' connection of the parent location and lays out this box's flow arrows in a frame based there.
' The direction comes from the first segment of the connection's traffic stream line, or else from
' its link line. A pedestrian-crossing connection jumps past the layout and draws no arrows.
' Layout runs inside every Draw, because ComputeLayout here does nothing.
Imports Framework.GenericClasses.Geometry

Namespace LaneQueueModel
    Friend Class EntryFlowInfoBox
        Inherits TRANSYTNetcon.Diagram.ViewDataNs.ViewObjectFlowInfoBox

        Public Sub New(ByVal netconDataIn As App.Views.TransytNetconView, parentIn As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLocalLocation, ByVal diagramObjectIn As DiagramModel.FlowInfoBox)

            MyBase.New(netconDataIn, parentIn, diagramObjectIn)


        End Sub

        Protected Overrides Sub Draw()
            MyBase.Draw()

            'Draw arrow showing downstream direction
            If _netconData.GraphicsOptionsTransyt.DemandArrows.Value = True Then
                Dim downstreamVector As Vector3D = Nothing
                Dim downstreamEntries As IDictionary(Of String, TRANSYT.Netcon.DiagramDataNS.DiagramObjectLocalConnnection) = _diagramObject.DiagramObjectLocalLocation.EntryConnections
                ' With no entry connections, nothing beyond the base drawing happens.
                If downstreamEntries.Count > 0 Then
                    Dim entryStream = downstreamEntries.First().Value.TrafficStream
                    Dim entryLink = downstreamEntries.First().Value.Link
                    Dim entryCrossing = downstreamEntries.First().Value.PedestrianCrossing


                    If entryStream Is Nothing = False Then
                        downstreamVector = entryStream.Line.Segments.First().VectorDirection
                    ElseIf entryLink Is Nothing = False Then
                        downstreamVector = entryLink.line.Segments.First().VectorDirection
                    ElseIf entryCrossing Is Nothing = False Then
                        GoTo FlowDirectionFinished
                    End If
                    ' The frame's perpendicular is the direction crossed with +Z. For a direction
                    ' of (1,0,0) it is (0,-1,0).
                    Me.LayoutArrows(True, New DiagramNodes.LineFrame(_parentLocation.Location.Position.Value, downstreamVector, downstreamVector.Cross(New Vector3D(0, 0, 1))))
                End If
            End If
FlowDirectionFinished:

        End Sub
        Protected Overrides Sub ComputeLayout()
        End Sub
    End Class
End Namespace
