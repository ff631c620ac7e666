' Builds a ribbon of fixed width along a polyline and draws it. The constructor makes one node per
' point and one segment per consecutive pair. It then fills in the geometry in separate passes:
' segment directions and normals, node directions, and finally segment corners. Corners come last
' because they read the neighbours' normals. Drawing flattens everything to z=0, with filled quads
' for the segments and a line strip through the nodes.
Imports System.Collections.Generic
Imports Framework.GenericClasses.Geometry

Namespace RouteDrawing


#Region "Class Definitions"
Public Class RouteStrip
    Private _width As Double
    Private _nodes As List(Of RouteNode)
    Private _segments As List(Of RouteSegment)
    Public ReadOnly Property Nodes As ICollection(Of RouteNode)
        Get
            Return Me._nodes
        End Get
    End Property
    Public Sub New(ByVal width As Double, ByVal points As IList(Of Vector3D))
        Me._nodes = New List(Of RouteNode)()
        Me._segments = New List(Of RouteSegment)()
        Me._width = width
        Dim previousNode As RouteNode = Nothing
        For Each point As Vector3D In points
            Dim node As RouteNode = Nothing
            Dim segment As RouteSegment = Nothing
            node = New RouteNode()
            node.Position = point
            Me._nodes.Add(node)
            ' Each segment is linked both ways, so nodes and segments can reach their neighbours.
            If previousNode IsNot Nothing Then
                segment = New RouteSegment()
                segment.Direction = Nothing
                segment.EndNode = node
                segment.StartNode = previousNode
                previousNode.OutgoingSegment = segment
                node.IncomingSegment = segment
                Me._segments.Add(segment)
            End If
            previousNode = node
        Next
        For Each segment As RouteSegment In Me._segments
            ' Crossing with +Z keeps the normal in the XY plane; direction (1,0,0) gives (0,-1,0).
            segment.Direction = (segment.EndNode.Position - segment.StartNode.Position).Normalized()
            segment.Normal = segment.Direction.Cross(New Vector3D(0, 0, 1))
        Next
        ' The point list must be empty or hold at least two points, because a single node has
        ' neither segment to take a direction from.
        For Each node As RouteNode In Me._nodes
            If node.IncomingSegment Is Nothing Then
                node.Direction = node.OutgoingSegment.Direction
            End If
            If node.OutgoingSegment Is Nothing Then
                node.Direction = node.IncomingSegment.Direction
            End If
            If node.OutgoingSegment IsNot Nothing And node.IncomingSegment IsNot Nothing Then
                ' The average is not re-normalized: (1,0,0) and (0,1,0) give (0.5,0.5,0), of
                ' length about 0.707.
                node.Direction = (node.IncomingSegment.Direction + node.OutgoingSegment.Direction) / 2
            End If
            node.Normal = node.Direction.Cross(New Vector3D(0, 0, 1))
        Next
        ' Corners are computed in a separate pass because each segment reads its neighbours'
        ' Normal and Direction.
        For Each segment As RouteSegment In Me._segments
            segment.ComputeCorners(Me._width)
        Next
    End Sub

    Public Sub DrawOutline()
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_STRIP)
        For Each node As RouteNode In Me._nodes
            OpenGL.GL.GLVertex3d(node.Position.x, node.Position.y, 0.0)
        Next
        OpenGL.GL.GLEnd()
    End Sub
    Public Sub DrawBody()
        ' Each segment emits its corners in order 1-2-3-4, which goes around the quad.
        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
        For Each segment As RouteSegment In Me._segments
            OpenGL.GL.GLVertex3d(segment.Corner1.x, segment.Corner1.y, 0.0)
            OpenGL.GL.GLVertex3d(segment.Corner2.x, segment.Corner2.y, 0.0)
            OpenGL.GL.GLVertex3d(segment.Corner3.x, segment.Corner3.y, 0.0)
            OpenGL.GL.GLVertex3d(segment.Corner4.x, segment.Corner4.y, 0)
        Next
        OpenGL.GL.GLEnd()
    End Sub
End Class
#End Region
End Namespace
