' Diagram node at the end of a link, where one or more links meet; it holds those links by ID,
' seeded with the parent link. Before the node is raised, it computes the geometry for drawing
' source-group lines: a start and end vertex, a direction and a perpendicular. With several links
' it picks the two whose end bends lie farthest apart. It then squares the other links' end bends
' onto the line between those two and raises rebuild events on the moved links. Rebuilding
' recalculates every held link, and disposal disposes all of them, the parent link included.
Imports Core
Imports DiagramNodes
Imports Framework.GenericClasses.Geometry

Namespace TransytDiagram

    ''' <summary>
    ''' At the moment the ordering of the source groups at each end of the sources link is undefined
    ''' </summary>
    Public Class JunctionNode
        Inherits DiagramNode

#Region "Backing Fields"
        Private _parentLink As DiagramLink
        Private _diagramData As TransytDiagramData
#End Region

#Region "Private Variables"
        'There will be more than one downstream link if the sources pass onto multiple downstream links 
        'Or, the sources pass onto a subbranch of another link whose number will need to be changed
        Private _links As New Dictionary(Of String, DiagramLink)
#End Region

#Region "Constructor"
        Public Sub New(ByVal diagramDataIn As TransytDiagramData, ByVal parentIn As DiagramLink)
            _diagramData = diagramDataIn
            _parentLink = parentIn
            _links.Add(ParentLink.ID, ParentLink)
        End Sub
#End Region

#Region "Public Properties"

        Public Overrides ReadOnly Property DiagramData As DiagramContext
            Get
                Return DiagramDataTransyt
            End Get
        End Property

        Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
            Get
                Return _diagramData
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As DiagramNode
            Get
                Return ParentLink
            End Get
        End Property

        Public ReadOnly Property ParentLink As DiagramLink
            Get
                Return _parentLink
            End Get
        End Property

        Public Overrides ReadOnly Property XDataNodeItem As IModelObject
            Get
                Throw New NotSupportedException
            End Get
        End Property

        Public ReadOnly Property links As ICollection(Of DiagramLink)
            Get
                Return _links.Values
            End Get
        End Property

        Public Sub AddLink(ByVal newLink As DiagramLink)
            _links.Add(newLink.ID, newLink)
        End Sub

        Public Sub RemoveLink(ByVal existingLink As DiagramLink)
            _links.Remove(existingLink.ID)
        End Sub

        ''' <summary>
        ''' Returns the first link in the dictionary's enumeration, or Nothing when no links are
        ''' held.
        ''' </summary>
        Public ReadOnly Property FirstLink As DiagramLink
            Get
                For Each link In _links.Values
                    Return link
                Next
                Return Nothing
            End Get
        End Property

#End Region

#Region "Public Geometry Properties for the Origin of QSourceGroup Lines"
        ''' <summary>
        ''' The start point of the QSourcegroup line
        ''' </summary>
        Public ReadOnly Property VertexStart As Vector3D
            Get
                Return _vertexStart
            End Get
        End Property
        ''' <summary>
        ''' With a single link, start and end coincide at its end bend; with several links, they are
        ''' the two outermost end bends.
        ''' </summary>
        Private _vertexStart As Vector3D

        Public ReadOnly Property VertexEnd As Vector3D
            Get
                Return _vertexEnd
            End Get
        End Property
        Private _vertexEnd As Vector3D

        Public ReadOnly Property VectorDirection As Vector3D
            Get
                Return _vectorDirection
            End Get
        End Property
        Private _vectorDirection As Vector3D

        Public ReadOnly Property VectorPerpendicular As Vector3D
            Get
                Return _vectorPerpendicular
            End Get
        End Property
        Private _vectorPerpendicular As Vector3D

#End Region

#Region "Overrides"

        Protected Overrides Sub OnRebuilt()
            ' Every held link, the parent included, is recalculated when this node rebuilds.
            For Each existingLink In links
                existingLink.Recalculate()
            Next
        End Sub

        Protected Overrides Sub OnRecalculated()
        End Sub

        Protected Overrides Sub OnPreRaise()

            Dim link As DiagramLink

            ' Single link: both vertices sit on its end bend, and the direction is the unit vector
            ' of its final segment. For a segment from (0,0,0) to (0,5,0), the direction is
            ' (0,1,0), and the perpendicular, the direction crossed with (0,0,1), is (1,0,0).
            If links.Count = 1 Then

                ' The empty loop leaves link set to the only element of the collection.
                For Each link In links
                    Exit For
                Next

                Dim vert As Vector3D = link.line.EndBend.Position.Value

                _vectorDirection = (link.line.EndBend.Position.Value - link.line.EndBend.StartSegment.StartBend.Position.Value).Normalized()
                _vectorPerpendicular = _vectorDirection.Cross(New Vector3D(0, 0, 1))
                _vertexStart = vert
                _vertexEnd = vert

            Else
                ' Starting at -1 means even a pair at distance zero, such as a link paired with
                ' itself, beats the start value, so a pair is always chosen.
                Dim dist As Double = -1
                Dim linka As DiagramLink = Nothing
                Dim linkb As DiagramLink = Nothing
                Dim linka_max As DiagramLink = Nothing
                Dim linkb_max As DiagramLink = Nothing
                ' Every ordered pair is compared, so the work grows with the square of the number
                ' of links.
                For Each linka In links
                    'Find the maximum distance
                    For Each linkb In links
                        Dim temp_dist = (linka.line.EndBend.Position.RawValue - linkb.line.EndBend.Position.RawValue).Length()
                        If temp_dist > dist Then
                            dist = temp_dist
                            linka_max = linka
                            linkb_max = linkb
                        End If
                    Next
                Next

                _vertexStart = linka_max.line.EndBend.Position.RawValue
                _vertexEnd = linkb_max.line.EndBend.Position.RawValue

                ' First pass: the perpendicular runs from the first extreme end bend to the
                ' second. The direction is that perpendicular crossed with (0,0,1), which turns it
                ' by a right angle in the XY plane.
                _vectorPerpendicular = (_vertexEnd - _vertexStart).Normalized()
                _vectorDirection = _vectorPerpendicular.Cross(New Vector3D(0, 0, 1)).Normalized()

                ' linka is left at the last link of the outer loop. If its final segment points
                ' more than 90 degrees away from the direction, the two extremes are swapped,
                ' which reverses both recomputed vectors so that the direction agrees with that
                ' segment.
                If (linka.line.EndBend.Position.RawValue - linka.line.EndBend.StartSegment.StartBend.Position.RawValue).AngleTo(_vectorDirection) > Math.PI / 2 Then
                    Dim swap As DiagramLink
                    swap = linka_max : linka_max = linkb_max : linkb_max = swap
                End If

                _vertexStart = linka_max.line.EndBend.Position.RawValue
                _vertexEnd = linkb_max.line.EndBend.Position.RawValue

                _vectorPerpendicular = (_vertexEnd - _vertexStart).Normalized()
                _vectorDirection = _vectorPerpendicular.Cross(New Vector3D(0, 0, 1)).Normalized()
                ' The perpendicular is negated after the direction has been taken from it, so it
                ' now points from the second extreme back towards the first.
                _vectorPerpendicular = _vectorPerpendicular * -1

                Dim pca As Vector3D
                Dim DistanceAlongPC As Double
                For Each link In links
                    pca = link.line.EndBend.Position.RawValue
                    ' Solves for t so that start + perpendicular·t lies on the line through this
                    ' end bend parallel to the direction, which projects the bend onto the line
                    ' through the two extremes. Example: start (0,0,0), perpendicular (1,0,0),
                    ' direction (0,1,0), end bend (-4,3,0) give numerator 4, denominator -1, t =
                    ' -4 and a new position of (-4,0,0).
                    DistanceAlongPC = ((_vertexStart.x - pca.x) * _vectorDirection.y + (pca.y - _vertexStart.y) * _vectorDirection.x) / (_vectorPerpendicular.y * _vectorDirection.x - _vectorPerpendicular.x * _vectorDirection.y)
                    ' A zero denominator or NaN vectors give NaN; in that case the point falls
                    ' back to the start vertex.
                    If Double.IsNaN(DistanceAlongPC) Then DistanceAlongPC = 0
                    Dim newPos As Vector3D = _vertexStart + _vectorPerpendicular * DistanceAlongPC

                    ' The two extremes define the line and are not moved.
                    If Not link Is linkb_max And Not link Is linka_max Then
                        'The endbend line segment deltas are unset here as they should be unaffected by this change.
                        link.line.EndBend.Position.RawValue = newPos
                        ' Rebuild events go to the link, its end bend, the segment ending there
                        ' and each downstream LinkSourceConnector; other downstream connection
                        ' types are not notified.
                        link.RaiseRebuildEvent()
                        link.line.EndBend.RaiseRebuildEvent()
                        link.line.EndBend.StartSegment.RaiseRebuildEvent()
                        For Each drawstreamconnection In link.DownstreamConnections
                            If TypeOf (drawstreamconnection) Is LinkSourceConnector Then
                                DirectCast(drawstreamconnection, LinkSourceConnector).RaiseRebuildEvent()
                            End If
                        Next drawstreamconnection
                    End If

                Next

                ' The final vectors are recomputed from Position.Value of the two extremes after
                ' all moves, using the same sign steps as the pass above.
                _vertexStart = linka_max.line.EndBend.Position.Value
                _vertexEnd = linkb_max.line.EndBend.Position.Value
                _vectorPerpendicular = (_vertexEnd - _vertexStart).Normalized()
                _vectorDirection = _vectorPerpendicular.Cross(New Vector3D(0, 0, 1)).Normalized()
                _vectorPerpendicular = _vectorPerpendicular * -1

            End If

        End Sub

#End Region

#Region "IDisposable Support"
        Protected Overrides Sub OnDisposing()

            _diagramData = Nothing
            _parentLink = Nothing

            ' Every held link is disposed here, so the parent link is disposed along with any
            ' links that were added.
            For Each _link In _links.Values
                _link.Dispose()
            Next
            _links = Nothing

        End Sub
#End Region

    End Class

End Namespace
