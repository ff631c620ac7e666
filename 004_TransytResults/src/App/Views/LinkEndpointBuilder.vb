' Builds the bend moves that keep a link's or arm's line attached when one of its end nodes is
' dragged from oldPosition to newPosition. Each Build method returns a list of MoveRequest items
' made by TransytNetconView.CreateMovableItem, each pairing a bend with the offset to apply to it.
' The Start builders handle a drag of the line's start end and the End builders a drag of its
' finish end. The link and arm versions differ only in how they reach the traffic nodes. Every
' offset comes from RotateAboutPivot, which carries a bend along with a moving pivot and turns it
' by the change in direction toward a reference point.
Imports Framework.GenericClasses.Geometry
Imports App.Interaction
Imports App.Graphics
Imports DiagramRendering
Namespace App.Views
''' <summary>
''' Stateless helper: every member is Shared and reads the current bend and node positions, so each
''' returned offset is relative to the layout at the moment of the call.
''' </summary>
Friend Class LinkEndpointBuilder
    ''' <summary>
    ''' Returns the bend moves for a drag of a link's start node, in three cases: both ends on the
    ''' same node, a line that is one straight segment, and a line with intermediate bends.
    ''' </summary>
    Public Shared Function BuildLinkStartSegments(ByVal link As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink, ByVal oldPosition As Vector3D, ByVal newPosition As Vector3D) As List(Of MoveRequest)
        Dim objectList As New List(Of MoveRequest)()
        Dim startBend As NetconBend = link.line.StartBend
        Dim endBend As NetconBend = link.line.EndBend
        ' A link that starts and ends at the same node moves rigidly, with both bends getting the
        ' full drag offset; BuildLinkEndSegments returns an empty list for the same case.
        If link.StartTrafficNode IsNot Nothing AndAlso link.StartTrafficNode.Equals(link.EndTrafficNode) Then
            objectList.Add(TransytNetconView.CreateMovableItem(startBend, newPosition - oldPosition, Grade.Medium))
            objectList.Add(TransytNetconView.CreateMovableItem(endBend, newPosition - oldPosition, Grade.Medium))
            Return objectList
        End If
        ' Holds when the segment after the start bend ends at a bend with no further segment,
        ' meaning the line is a single segment from StartBend to EndBend.
        If link.line.StartBend.EndSegment.EndBend.EndSegment Is Nothing Then
            ' AndAlso binds tighter than Or, so this test holds whenever EndTrafficNode is set;
            ' that node's position then serves as the fixed pivot and reference below.
            If link.EndTrafficNode IsNot Nothing Or link.StartTrafficNode IsNot Nothing AndAlso link.EndTrafficNode IsNot Nothing AndAlso link.StartTrafficNode.TrafficNode.ID <> link.EndTrafficNode.TrafficNode.ID Then
                Dim startPosition As Vector3D = link.line.StartBend.Bend.Position.RawValue
                ' The start bend keeps its offset from the dragged node, which moves from
                ' oldPosition to newPosition, turned by however far the direction from that node
                ' to the end node turns. Example: dragging from (0,0) to (5,0) with the end node
                ' at (10,0) leaves the direction unchanged, so the bend simply shifts by (5,0).
                Dim rotatedStartPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, link.line.StartBend.Bend.Position.RawValue, link.EndTrafficNode.TrafficNode.Position.RawValue, link.EndTrafficNode.TrafficNode.Position.RawValue)
                Dim endPosition As Vector3D = link.line.EndBend.Bend.Position.RawValue
                ' The end bend is turned about the fixed end node by the change in direction from
                ' that node to the dragged position, so both bends turn by the same amount.
                Dim rotatedEndPosition As Vector3D = RotateAboutPivot(link.EndTrafficNode.TrafficNode.Position.RawValue, link.EndTrafficNode.TrafficNode.Position.RawValue, link.line.EndBend.Bend.Position.RawValue, newPosition, oldPosition)
                ' CreateMovableItem takes an offset rather than a target, so each rotated position
                ' becomes a delta from the bend's current position.
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, rotatedStartPosition - startPosition, Grade.High))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, rotatedEndPosition - endPosition, Grade.High))
            Else
                ' With no end node to pivot on, both bends are translated by the plain drag
                ' offset.
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, newPosition - oldPosition, Grade.Medium))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, newPosition - oldPosition, Grade.Medium))
            End If
        Else
            ' With intermediate bends, only the start bend moves. It is rotated about the next
            ' bend, which is used as both old and new pivot, so the rest of the polyline stays
            ' where it is.
            Dim bendPosition As Vector3D = link.line.StartBend.Bend.Position.RawValue
            Dim rotatedBendPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, link.line.StartBend.Bend.Position.RawValue, link.line.StartBend.EndSegment.EndBend.Bend.Position.RawValue, link.line.StartBend.EndSegment.EndBend.Bend.Position.RawValue)
            objectList.Add(TransytNetconView.CreateMovableItem(startBend, rotatedBendPosition - bendPosition, Grade.High))
        End If
        Return objectList
    End Function

    ''' <summary>
    ''' Mirror of BuildLinkStartSegments for a drag of the link's end node. Here a single segment is
    ''' detected by the first and last segments being equal, and the start node is the fixed pivot.
    ''' </summary>
    Public Shared Function BuildLinkEndSegments(ByVal link As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink, ByVal oldPosition As Vector3D, ByVal newPosition As Vector3D) As List(Of MoveRequest)
        Dim objectList As New List(Of MoveRequest)()
        Dim startBend As NetconBend = link.line.StartBend
        Dim endBend As NetconBend = link.line.EndBend
        ' Same-node links get an empty list because BuildLinkStartSegments already moves both of
        ' their bends.
        If link.StartTrafficNode IsNot Nothing AndAlso link.StartTrafficNode.Equals(link.EndTrafficNode) Then
            Return objectList
        End If
        Dim firstSegment As NetconLineSegment = link.line.StartBend.EndSegment
        Dim lastSegment As NetconLineSegment = link.line.EndBend.StartSegment
        If firstSegment.Equals(lastSegment) Then
            ' As in the start builder, this holds whenever StartTrafficNode is set; its position
            ' is the pivot below.
            If link.StartTrafficNode IsNot Nothing Or link.StartTrafficNode IsNot Nothing AndAlso link.EndTrafficNode IsNot Nothing AndAlso link.StartTrafficNode.TrafficNode.ID <> link.EndTrafficNode.TrafficNode.ID Then
                Dim endPosition As Vector3D = endBend.Bend.Position.RawValue
                ' The end bend follows the dragged end node and turns with the direction from it
                ' to the start node. The start bend is then turned about the start node by the
                ' same change.
                Dim rotatedEndPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, endBend.Bend.Position.RawValue, link.StartTrafficNode.TrafficNode.Position.RawValue, link.StartTrafficNode.TrafficNode.Position.RawValue)
                Dim startPosition As Vector3D = startBend.Bend.Position.RawValue
                Dim rotatedStartPosition As Vector3D = RotateAboutPivot(link.StartTrafficNode.TrafficNode.Position.RawValue, link.StartTrafficNode.TrafficNode.Position.RawValue, startBend.Bend.Position.RawValue, newPosition, oldPosition)
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, rotatedStartPosition - startPosition, Grade.High))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, rotatedEndPosition - endPosition, Grade.High))
            Else
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, newPosition - oldPosition, Grade.Medium))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, newPosition - oldPosition, Grade.Medium))
            End If
        Else
            ' With intermediate bends, only the end bend moves, rotated about the bend before it.
            Dim bendPosition As Vector3D = link.line.EndBend.Bend.Position.RawValue
            Dim rotatedBendPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, link.line.EndBend.Bend.Position.RawValue, link.line.EndBend.StartSegment.StartBend.Bend.Position.RawValue, link.line.EndBend.StartSegment.StartBend.Bend.Position.RawValue)
            objectList.Add(TransytNetconView.CreateMovableItem(endBend, rotatedBendPosition - bendPosition, Grade.High))
        End If
        Return objectList
    End Function

    ''' <summary>
    ''' Arm counterpart of BuildLinkStartSegments; the nodes come from arm.Arm, and their ID and
    ''' Position are read on them directly instead of through TrafficNode.
    ''' </summary>
    Public Shared Function BuildArmStartSegments(ByVal arm As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectArm, ByVal oldPosition As Vector3D, ByVal newPosition As Vector3D) As List(Of MoveRequest)
        Dim objectList As New List(Of MoveRequest)()
        Dim startBend As NetconBend = arm.line.StartBend
        Dim endBend As NetconBend = arm.line.EndBend
        If arm.Arm.StartTrafficNode IsNot Nothing AndAlso arm.Arm.StartTrafficNode.Equals(arm.Arm.EndTrafficNode) Then
            objectList.Add(TransytNetconView.CreateMovableItem(startBend, newPosition - oldPosition, Grade.Medium))
            objectList.Add(TransytNetconView.CreateMovableItem(endBend, newPosition - oldPosition, Grade.Medium))
            Return objectList
        End If
        If arm.line.StartBend.EndSegment.EndBend.EndSegment Is Nothing Then
            If arm.Arm.EndTrafficNode IsNot Nothing Or arm.Arm.StartTrafficNode IsNot Nothing AndAlso arm.Arm.EndTrafficNode IsNot Nothing AndAlso arm.Arm.StartTrafficNode.ID <> arm.Arm.EndTrafficNode.ID Then
                Dim startPosition As Vector3D = arm.line.StartBend.Bend.Position.RawValue
                Dim rotatedStartPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, arm.line.StartBend.Bend.Position.RawValue, arm.Arm.EndTrafficNode.Position.RawValue, arm.Arm.EndTrafficNode.Position.RawValue)
                Dim endPosition As Vector3D = arm.line.EndBend.Bend.Position.RawValue
                Dim rotatedEndPosition As Vector3D = RotateAboutPivot(arm.Arm.EndTrafficNode.Position.RawValue, arm.Arm.EndTrafficNode.Position.RawValue, arm.line.EndBend.Bend.Position.RawValue, newPosition, oldPosition)
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, rotatedStartPosition - startPosition, Grade.High))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, rotatedEndPosition - endPosition, Grade.High))
            Else
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, newPosition - oldPosition, Grade.Medium))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, newPosition - oldPosition, Grade.Medium))
            End If
        Else
            Dim bendPosition As Vector3D = arm.line.StartBend.Bend.Position.RawValue
            Dim rotatedBendPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, arm.line.StartBend.Bend.Position.RawValue, arm.line.StartBend.EndSegment.EndBend.Bend.Position.RawValue, arm.line.StartBend.EndSegment.EndBend.Bend.Position.RawValue)
            objectList.Add(TransytNetconView.CreateMovableItem(startBend, rotatedBendPosition - bendPosition, Grade.High))
        End If
        Return objectList
    End Function

    ''' <summary>
    ''' Arm counterpart of BuildLinkEndSegments. The single-segment test walks back from EndBend and
    ''' checks that the bend before it has no earlier segment.
    ''' </summary>
    Public Shared Function BuildArmEndSegments(ByVal arm As TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectArm, ByVal oldPosition As Vector3D, ByVal newPosition As Vector3D) As List(Of MoveRequest)
        Dim objectList As New List(Of MoveRequest)()
        Dim startBend As NetconBend = arm.line.StartBend
        Dim endBend As NetconBend = arm.line.EndBend
        If arm.Arm.StartTrafficNode IsNot Nothing AndAlso arm.Arm.StartTrafficNode.Equals(arm.Arm.EndTrafficNode) Then
            Return objectList
        End If
        If arm.line.EndBend.StartSegment.StartBend.StartSegment Is Nothing Then
            If arm.Arm.StartTrafficNode IsNot Nothing Or arm.Arm.StartTrafficNode IsNot Nothing AndAlso arm.Arm.EndTrafficNode IsNot Nothing AndAlso arm.Arm.StartTrafficNode.ID <> arm.Arm.EndTrafficNode.ID Then
                Dim endPosition As Vector3D = arm.line.EndBend.Bend.Position.RawValue
                Dim rotatedEndPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, arm.line.EndBend.Bend.Position.RawValue, arm.Arm.StartTrafficNode.Position.RawValue, arm.Arm.StartTrafficNode.Position.RawValue)
                Dim startPosition As Vector3D = arm.line.StartBend.Bend.Position.RawValue
                Dim rotatedStartPosition As Vector3D = RotateAboutPivot(arm.Arm.StartTrafficNode.Position.RawValue, arm.Arm.StartTrafficNode.Position.RawValue, arm.line.StartBend.Bend.Position.RawValue, newPosition, oldPosition)
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, rotatedStartPosition - startPosition, Grade.High))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, rotatedEndPosition - endPosition, Grade.High))
            Else
                objectList.Add(TransytNetconView.CreateMovableItem(startBend, newPosition - oldPosition, Grade.Medium))
                objectList.Add(TransytNetconView.CreateMovableItem(endBend, newPosition - oldPosition, Grade.Medium))
            End If
        Else
            Dim bendPosition As Vector3D = arm.line.EndBend.Bend.Position.RawValue
            Dim rotatedBendPosition As Vector3D = RotateAboutPivot(newPosition, oldPosition, arm.line.EndBend.Bend.Position.RawValue, arm.line.EndBend.StartSegment.StartBend.Bend.Position.RawValue, arm.line.EndBend.StartSegment.StartBend.Bend.Position.RawValue)
            objectList.Add(TransytNetconView.CreateMovableItem(endBend, rotatedBendPosition - bendPosition, Grade.High))
        End If
        Return objectList
    End Function

    ''' <summary>
    ''' Maps point by the motion of a pivot. The point's offset from oldPivot is rotated about the Z
    ''' axis by the change in angle of the pivot-to-reference direction, then added to newPivot. All
    ''' inputs are flattened to z = 0 first.
    ''' </summary>
    Private Shared Function RotateAboutPivot(ByVal newPivot As Vector3D, ByVal oldPivot As Vector3D, ByVal point As Vector3D, ByVal newReference As Vector3D, ByVal oldReference As Vector3D) As Vector3D
        newPivot.z = 0.0
        oldPivot.z = 0.0
        point.z = 0.0
        oldReference.z = 0.0
        newReference.z = 0.0
        Dim oldDirection As Vector3D = oldReference - oldPivot
        ' A pivot that coincides with its reference gives no direction, so the flattened point is
        ' returned without any rotation or translation.
        If oldDirection.Length() = 0 Then
            Return point
        End If
        ' Both angles are measured with SignedAngleX against the +Y axis, and only their
        ' difference is used.
        Dim oldAngle As Double = oldDirection.SignedAngleX(New Vector3D(0, 1, 0))
        Dim newDirection As Vector3D = newReference - newPivot
        If newDirection.Length() = 0 Then
            Return point
        End If
        Dim newAngle As Double = newDirection.SignedAngleX(New Vector3D(0, 1, 0))
        Dim angleDifference As Double = oldAngle - newAngle
        Dim pointToRotate As Vector3D = point
        Dim matrix As New Matrix4
        matrix.SetIdentity()
        ' The rotation angle is -(oldAngle - newAngle), i.e. newAngle - oldAngle, about the Z
        ' axis.
        matrix = matrix.RotateAxis(New Vector3D(0, 0, 1), -angleDifference)
        ' When the angle difference is zero, the rotation is the identity and the result reduces
        ' to point - oldPivot + newPivot.
        Return ((pointToRotate - oldPivot) * matrix) + newPivot
    End Function
End Class
End Namespace
