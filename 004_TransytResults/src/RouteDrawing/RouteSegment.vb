' One stretch of a route strip between two nodes, turned into a four-corner quad offset by half
' the width on each side along Normal. Where a neighbouring segment exists, the corners at the
' shared node are moved to where this segment's edges meet the neighbour's edges, so that adjacent
' quads join at a mitred corner. Direction, Normal and the node links must be set, on this segment
' and its neighbours, before ComputeCorners runs.
Imports Framework.GenericClasses.Geometry
Imports App.Geometry

Namespace RouteDrawing


Public Class RouteSegment 
    Public Direction As Vector3D
    Public Normal As Vector3D
    Public StartNode As RouteNode
    Public EndNode As RouteNode
    Public Corner1 As Vector3D
    Public Corner2 As Vector3D
    Public Corner3 As Vector3D
    Public Corner4 As Vector3D
    Public Sub ComputeCorners(ByVal width As Double)
        ' Corners 1 and 4 lie on the minus-normal side and corners 2 and 3 on the plus side,
        ' ordered around the quad; e.g. (0,0) to (10,0) with Normal (0,-1) and width 2 gives
        ' (0,1), (0,-1), (10,-1), (10,1).
        Me.Corner1 = Me.StartNode.Position - Me.Normal * width / 2
        Me.Corner2 = Me.StartNode.Position + Me.Normal * width / 2
        Me.Corner3 = Me.EndNode.Position + Me.Normal * width / 2
        Me.Corner4 = Me.EndNode.Position - Me.Normal * width / 2
        If Me.StartNode.IncomingSegment IsNot Nothing Then
            Dim previousSegment As RouteSegment = Me.StartNode.IncomingSegment
            Dim previousPlus As Vector3D = previousSegment.EndNode.Position + previousSegment.Normal * width / 2
            Dim previousMinus As Vector3D = previousSegment.EndNode.Position - previousSegment.Normal * width / 2
            ' Each ray runs from the corner along this direction; the line runs through the
            ' previous segment's matching edge point at the shared node, back along that segment's
            ' direction.
            Dim corner1Intersection As Vector3D = PolylineGeometry.GetRayLineIntersectionOrOrigin(Me.Corner1, Me.Corner1 + Me.Direction, previousMinus, previousMinus - previousSegment.Direction)
            Dim corner2Intersection As Vector3D = PolylineGeometry.GetRayLineIntersectionOrOrigin(Me.Corner2, Me.Corner2 + Me.Direction, previousPlus, previousPlus - previousSegment.Direction)
            ' When no intersection is returned, the unmitred corner is kept.
            If corner1Intersection IsNot Nothing Then
                Me.Corner1 = corner1Intersection
            End If
            If corner2Intersection IsNot Nothing Then
                Me.Corner2 = corner2Intersection
            End If
        End If
        If Me.EndNode.OutgoingSegment IsNot Nothing Then
            Dim nextSegment As RouteSegment = Me.EndNode.OutgoingSegment
            Dim nextMinus As Vector3D = nextSegment.StartNode.Position - nextSegment.Normal * width / 2
            Dim nextPlus As Vector3D = nextSegment.StartNode.Position + nextSegment.Normal * width / 2
            ' Same mitring at the end node, against the next segment's edges going forward.
            Dim corner3Intersection As Vector3D = PolylineGeometry.GetRayLineIntersectionOrOrigin(Me.Corner3, Me.Corner3 + Me.Direction, nextPlus, nextPlus + nextSegment.Direction)
            Dim corner4Intersection As Vector3D = PolylineGeometry.GetRayLineIntersectionOrOrigin(Me.Corner4, Me.Corner4 + Me.Direction, nextMinus, nextMinus + nextSegment.Direction)
            If corner3Intersection IsNot Nothing Then
                Me.Corner3 = corner3Intersection
            End If
            If corner4Intersection IsNot Nothing Then
                Me.Corner4 = corner4Intersection
            End If
        End If
    End Sub
End Class
End Namespace
