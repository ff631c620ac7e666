' Describes a pending move of one position vector by a delta, together with the diagram element
' that must be rebuilt afterwards and a priority grade. Merge reduces a list to one request per
' vector. ApplyMoves adds each delta to its vector's raw value, and CommitMoves snaps and commits
' each vector. Both of these update every vector in the list before rebuilding any element.
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports App.Common
Imports Positioning

Namespace App.Interaction
    Public Class MoveRequest

        Public ReadOnly _priority As Grade
        Public ReadOnly _vector As PositionVector
        Public ReadOnly _item As DiagramElement
        Public ReadOnly _delta As Vector3D

        Public Sub New(vectorIn As PositionVector, itemIn As DiagramElement, deltaIn As Vector3D, priorityIn As Grade)

            _vector = vectorIn
            _item = itemIn
            _delta = deltaIn
            _priority = priorityIn

            ' The NaN check runs only in debug mode and only after the fields are assigned, so
            ' release builds accept a NaN delta as it is.
            If AppState.DebugMode AndAlso (Double.IsNaN(deltaIn.x) Or Double.IsNaN(deltaIn.y) Or Double.IsNaN(deltaIn.z)) Then
                Throw New Exception("Invalid Point!")
            End If

        End Sub

        ''' <summary>
        ''' Keeps one request per vector, ranking High over Medium over Low. Among equal
        ''' grades the first request wins.
        ''' </summary>
        Public Shared Function Merge(requests As List(Of MoveRequest)) As List(Of MoveRequest)

            ' Requests share a slot only when the dictionary's equality for PositionVector treats
            ' their vectors as the same key.
            Dim byVector As New Dictionary(Of PositionVector, MoveRequest)

            For Each request As MoveRequest In requests
                If Not byVector.ContainsKey(request._vector) Then
                    byVector.Add(request._vector, request)
                Else
                    ' The three checks run in sequence, and each sees the slot as the previous one
                    ' left it. Example: stored Low and incoming High skip the first check and
                    ' replace at the second; the third then compares High with High and does
                    ' nothing.
                    If byVector(request._vector)._priority = Grade.Low And request._priority = Grade.Medium Then
                        byVector(request._vector) = request
                    End If

                    If byVector(request._vector)._priority = Grade.Low And request._priority = Grade.High Then
                        byVector(request._vector) = request
                    End If

                    If byVector(request._vector)._priority = Grade.Medium And request._priority = Grade.High Then
                        byVector(request._vector) = request
                    End If
                End If
            Next

            ' Output order is the dictionary's enumeration order, which is not guaranteed to match
            ' the input order.
            Return New List(Of MoveRequest)(byVector.Values)

        End Function

        Public Shared Sub ApplyMoves(requests As List(Of MoveRequest))

            ' An empty list returns before any vector or element is touched.
            If requests.Count = 0 Then
                Exit Sub
            End If

            ' All vectors move before any Rebuild call, so each call sees every move. A vector
            ' listed twice gets both deltas, so run Merge first.
            For Each request As MoveRequest In requests
                With request._vector
                    .RawValue = .RawValue + request._delta
                End With
            Next

            ' An element named by several requests is rebuilt once for each of those requests.
            For Each request As MoveRequest In requests
                request._item.DiagramObject.Rebuild()
            Next

        End Sub

        Public Shared Sub CommitMoves(requests As List(Of MoveRequest))

            If requests.Count = 0 Then
                Exit Sub
            End If

            ' Uses the same two-pass order as ApplyMoves: every vector snaps and commits before
            ' any element rebuilds.
            For Each request As MoveRequest In requests
                request._vector.SnapAndCommit()
            Next

            For Each request As MoveRequest In requests
                request._item.DiagramObject.Rebuild()
            Next

        End Sub

    End Class
End Namespace
