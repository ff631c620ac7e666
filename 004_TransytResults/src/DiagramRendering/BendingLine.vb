' Wraps a BendLine in a chain of drawable bend and segment objects and drives them as one diagram
' element. The constructor walks the model's bends and segments, wraps each in a NetconBend or
' NetconLineSegment, and links the wrappers into a chain anchored at StartBend and EndBend. Draw,
' Update, Render2D and Render3D each walk that chain in two passes, all segments first and then
' all bends. The Raise and Query methods expose per-bend and per-segment rendering, mouse and
' collision notifications as events on this one object. Helpers map a fraction of the line's
' length, or a point in space, to a segment.
Imports ArrowStyling
Imports System.ComponentModel
Imports Framework.GenericClasses.Platform
Imports Framework.GenericClasses.Geometry
Imports App.Geometry
Imports App.Interaction
Imports Framework.GenericClasses.MapObjects
Imports DiagramNodes

Namespace DiagramRendering
Public Class BendingLine
    Inherits DiagramElement
    ''' <summary>
    ''' Owning element, returned by Parent and dropped in ClearReferences.
    ''' </summary>
    Private m_parent As DiagramElement
    ''' <summary>
    ''' Returns this class's own copy of the data passed to the constructor rather than anything
    ''' kept by the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return Me.m_netconData
        End Get
    End Property
    Private m_netconData As NetconDataBase = Nothing


    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return Me.m_parent
        End Get
    End Property
    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As DiagramElement, ByVal bendinglineIn As BendLine)
        MyBase.New(netconDataIn, bendinglineIn)
        Me.m_parent = parentIn
        Me.m_netconData = netconDataIn

        ' Walks the model chain bend, segment, bend, and so on. Trace for A-s1-B-s2-C: A gets
        ' segments (Nothing, s1'); B gets (s1', s2') and closes s1'; C gets (s2', Nothing), closes
        ' s2' and becomes m_endBend.
        Dim l_currentBend_In = bendinglineIn.StartBend
        ' Despite its name, this holds the segment wrapper that leads into the current bend, or
        ' Nothing for the first bend.
        Dim l_lastBend As NetconLineSegment = Nothing
        Dim l_currentBend As NetconLineSegment = Nothing
        ' Ends after the bend with no EndSegment, because the step at the bottom of the loop then
        ' yields Nothing.
        While (l_currentBend_In IsNot Nothing)
            If l_currentBend_In.EndSegment IsNot Nothing Then
                ' The outgoing segment is wrapped before its bend so the bend can be linked to
                ' both neighbours in one SetSegments call.
                l_currentBend = New NetconLineSegment(netconDataIn, Me, l_currentBend_In.EndSegment)
            Else
                l_currentBend = Nothing
            End If
            Dim l_segment = New NetconBend(netconDataIn, Me, l_currentBend_In)
            l_segment.SetSegments(l_lastBend, l_currentBend)
            ' Closes the previous segment now that its end bend exists; the first segment's start
            ' bend was set on the iteration before.
            If l_lastBend IsNot Nothing Then l_lastBend.SetEndBend(l_segment)
            If l_currentBend IsNot Nothing Then l_currentBend.SetStartBend(l_segment)
            If l_currentBend_In.EndSegment Is Nothing Then
                Me.m_endBend = l_segment
            End If
            ' StartBend is chosen by the model bend having no StartSegment, not by being first in
            ' the walk. A chain that starts elsewhere would leave it Nothing.
            If l_currentBend_In.StartSegment Is Nothing Then
                Me.m_startBend = l_segment

            End If

            ' Carries the outgoing segment forward so the next bend can take it as its incoming
            ' segment.
            l_lastBend = l_currentBend
            If l_currentBend_In.EndSegment IsNot Nothing Then
                l_currentBend_In = l_currentBend_In.EndSegment.EndBend
            Else
                l_currentBend_In = Nothing
            End If
        End While
    End Sub
    ''' <summary>
    ''' Releases the parent and data and disposes only the two end-bend wrappers. Bends and segments
    ''' between them are not disposed by this method.
    ''' </summary>
    Protected Overrides Sub ClearReferences()
        Me.m_parent = Nothing
        Me.m_netconData = Nothing
        If (Me.m_startBend IsNot Nothing) Then
            Me.m_startBend.Dispose()
        End If
        Me.m_startBend = Nothing
        If (Me.m_endBend IsNot Nothing) Then
            Me.m_endBend.Dispose()
        End If
        Me.m_endBend = Nothing
    End Sub
    ''' <summary>
    ''' Segments are all rendered before any bend, so bends are drawn over the lines they join. The
    ''' line must have at least one segment, because each Do body runs before its Nothing check.
    ''' </summary>
    Protected Overrides Sub Draw()
        Dim l_segment As NetconLineSegment = Me.StartBend.EndSegment
        Do
            l_segment.Render()
            ' Steps to the next segment through the segment's end bend; it becomes Nothing after
            ' the last bend.
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
        ' Second pass: StartBend is rendered on its own, then each segment's EndBend, so every
        ' bend is visited exactly once and in order.
        l_segment = Me.StartBend.EndSegment
        Me.StartBend.Render()
        Do
            l_segment.EndBend.Render()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
    End Sub
    ''' <summary>
    ''' Uses the same two-pass order as Draw, rebuilding segment graphics before bend graphics.
    ''' </summary>
    Protected Overrides Sub Update()
        Dim l_segment As NetconLineSegment = Me.StartBend.EndSegment
        Do
            l_segment.ReconstructGraphics()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
        l_segment = Me.StartBend.EndSegment
        Me.StartBend.ReconstructGraphics()
        Do
            l_segment.EndBend.ReconstructGraphics()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
    End Sub
    ''' <summary>
    ''' Calls MoveStart on every segment and then on every bend, in the same order as Draw and with
    ''' the same need for at least one segment.
    ''' </summary>
    Public Sub Render2D()
        Dim l_segment As NetconLineSegment = Me.StartBend.EndSegment
        Do
            l_segment.MoveStart()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
        l_segment = Me.StartBend.EndSegment
        Me.StartBend.MoveStart()
        Do
            l_segment.EndBend.MoveStart()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
    End Sub
    ''' <summary>
    ''' Calls MoveEnd on every segment and then on every bend, in the same order as Render2D.
    ''' </summary>
    Public Sub Render3D()
        Dim l_segment As NetconLineSegment = Me.StartBend.EndSegment
        Do
            l_segment.MoveEnd()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
        l_segment = Me.StartBend.EndSegment
        Me.StartBend.MoveEnd()
        Do
            l_segment.EndBend.MoveEnd()
            l_segment = l_segment.EndBend.EndSegment
        Loop While l_segment IsNot Nothing
    End Sub
#Region "Class Object"
    Public Delegate Sub BendRender2DHandler(ByVal bend As NetconBend)
    Public Delegate Sub BendRenderOverlay2DHandler(ByVal bend As NetconBend)
    Public Delegate Sub BendRenderOverlay3DHandler(ByVal bend As NetconBend)
    Public Delegate Sub BendRender3DHandler(ByVal bend As NetconBend)
    Public Delegate Sub BendOnMouseDoubleClickInternalHandler(ByVal bend As NetconBend, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
    Public Delegate Sub BendOnMouseUpInternalHandler(ByVal bend As NetconBend, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
    Public Delegate Sub BendOnMouseDragStartHandler(ByVal bend As NetconBend, ByVal mouseData As PickInput)
    Public Delegate Sub BendOnMouseDragEndHandler(ByVal bend As NetconBend, ByVal mouseData As PickInput)
    Public Delegate Sub BendRecalculateCollisionModelHandler(ByVal bend As NetconBend, ByVal collisionCircle As BoundingCircle)
    Public Delegate Sub BendGetItemsMovingHandler(ByVal bend As NetconBend, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput, ByVal movementItems As System.Collections.Generic.List(Of MoveRequest))

    Public Event BendRender2D As BendRender2DHandler
    Public Event BendRenderOverlay2D As BendRenderOverlay2DHandler
    Public Event BendRenderOverlay3D As BendRenderOverlay3DHandler
    Public Event BendRender3D As BendRender3DHandler

    Public Event BendOnMouseDoubleClickInternal As BendOnMouseDoubleClickInternalHandler
    Public Event BendOnMouseUpInternal As BendOnMouseUpInternalHandler

    Public Event BendOnMouseDragStart As BendOnMouseDragStartHandler
    Public Event BendOnMouseDragEnd As BendOnMouseDragEndHandler
    Public Event BendRecalculateCollisionModel As BendRecalculateCollisionModelHandler
    Public Event BendGetItemsMoving As BendGetItemsMovingHandler

    ''' <summary>
    ''' Each Raise method forwards its arguments unchanged to the matching event. With no
    ''' subscribers, RaiseEvent does nothing.
    ''' </summary>
    Public Sub RaiseBendRender2D(ByVal bend As NetconBend)
        RaiseEvent BendRender2D(bend)
    End Sub
    Public Sub RaiseBendRender3D(ByVal bend As NetconBend)
        RaiseEvent BendRender3D(bend)
    End Sub

    Public Sub RaiseBendOnMouseUpInternal(ByVal bend As NetconBend, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseUpInternal(bend, oldMouseData, mouseData)
    End Sub
    Public Sub RaiseBendOnMouseDoubleClickInternal(ByVal bend As NetconBend, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseDoubleClickInternal(bend, oldMouseData, mouseData)
    End Sub
    Public Sub RaiseBendOnMouseDragStart(ByVal bend As NetconBend, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseDragStart(bend, mouseData)
    End Sub
    Public Sub RaiseBendOnMouseDragEnd(ByVal bend As NetconBend, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseDragEnd(bend, mouseData)
    End Sub
    Public Sub RaiseBendRecalculateCollisionModel(ByVal bend As NetconBend, ByVal collisionCircle As BoundingCircle)
        RaiseEvent BendRecalculateCollisionModel(bend, collisionCircle)
    End Sub
    Public Sub RaiseBendRenderOverlay2D(ByVal bend As NetconBend)
        RaiseEvent BendRenderOverlay2D(bend)
    End Sub
    Public Sub RaiseBendRenderOverlay3D(ByVal bend As NetconBend)
        RaiseEvent BendRenderOverlay3D(bend)
    End Sub
    ''' <summary>
    ''' Handlers fill the shared list in place; each call starts with a fresh list, so with no
    ''' handlers the result is an empty list, never Nothing.
    ''' </summary>
    Public Function QueryBendItemsMoving(ByVal bend As NetconBend, ByVal oldmouseData As PickInput, ByVal mouseData As PickInput) As System.Collections.Generic.List(Of MoveRequest)
        Dim movementItems As New System.Collections.Generic.List(Of MoveRequest)()
        RaiseEvent BendGetItemsMoving(bend, oldmouseData, mouseData, movementItems)
        Return movementItems

    End Function
    Public Delegate Sub SegmentRender2DHandler(ByVal segment As NetconLineSegment)
    Public Delegate Sub SegmentRenderOverlay2DHandler(ByVal segment As NetconLineSegment)
    Public Delegate Sub SegmentRenderOverlay3DHandler(ByVal segment As NetconLineSegment)
    Public Delegate Sub SegmentRender3DHandler(ByVal segment As NetconLineSegment)
    Public Delegate Sub SegmentOnMouseDoubleClickInternalHandler(ByVal segment As NetconLineSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
    Public Delegate Sub SegmentOnMouseUpInternalHandler(ByVal segment As NetconLineSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
    Public Delegate Sub SegmentOnMouseDragStartHandler(ByVal segment As NetconLineSegment, ByVal mouseData As PickInput)
    Public Delegate Sub SegmentOnMouseDragEndHandler(ByVal segment As NetconLineSegment, ByVal mouseData As PickInput)
    Public Delegate Sub SegmentRecalculateCollisionModelHandler(ByVal segment As NetconLineSegment, ByVal collisionQuad As BoundingQuad)
    Public Delegate Sub SegmentGetItemsMovingHandler(ByVal segment As NetconLineSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput, ByVal movementItems As System.Collections.Generic.List(Of MoveRequest))

    Public Event SegmentRender2D As SegmentRender2DHandler
    Public Event SegmentRenderOverlay2D As SegmentRenderOverlay2DHandler
    Public Event SegmentRenderOverlay3D As SegmentRenderOverlay3DHandler

    Public Event SegmentRender3D As SegmentRender3DHandler

    Public Event SegmentOnMouseDoubleClickInternal As SegmentOnMouseDoubleClickInternalHandler
    Public Event SegmentOnMouseUpInternal As SegmentOnMouseUpInternalHandler

    Public Event SegmentOnMouseDragStart As SegmentOnMouseDragStartHandler
    Public Event SegmentOnMouseDragEnd As SegmentOnMouseDragEndHandler
    Public Event SegmentRecalculateCollisionModel As SegmentRecalculateCollisionModelHandler
    Public Event SegmentGetItemsMoving As SegmentGetItemsMovingHandler
    Public Sub RaiseSegmentRender2D(ByVal segment As NetconLineSegment)
        RaiseEvent SegmentRender2D(segment)
    End Sub
    Public Sub RaiseSegmentRender3D(ByVal segment As NetconLineSegment)
        RaiseEvent SegmentRender3D(segment)
    End Sub
    Public Sub RaiseSegmentRenderOverlay2D(ByVal segment As NetconLineSegment)
        RaiseEvent SegmentRenderOverlay2D(segment)
    End Sub
    Public Sub RaiseSegmentRenderOverlay3D(ByVal segment As NetconLineSegment)
        RaiseEvent SegmentRenderOverlay3D(segment)
    End Sub
    Public Sub RaiseSegmentOnMouseUpInternal(ByVal segment As NetconLineSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseUpInternal(segment, oldMouseData, mouseData)
    End Sub
    Public Sub RaiseSegmentOnMouseDragStart(ByVal segment As NetconLineSegment, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseDragStart(segment, mouseData)
    End Sub
    Public Sub RaiseSegmentOnMouseDragEnd(ByVal segment As NetconLineSegment, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseDragEnd(segment, mouseData)
    End Sub

    Public Sub RaiseSegmentOnMouseDoubleClickInternal(ByVal segment As NetconLineSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseDoubleClickInternal(segment, oldMouseData, mouseData)
    End Sub
    Public Sub RaiseSegmentRecalculateCollisionModel(ByVal segment As NetconLineSegment, ByVal collisionQuad As BoundingQuad)
        RaiseEvent SegmentRecalculateCollisionModel(segment, collisionQuad)
    End Sub
    ''' <summary>
    ''' Works like QueryBendItemsMoving but for segments: handlers append MoveRequest entries to a
    ''' new list, which is returned even if empty.
    ''' </summary>
    Public Function QuerySegmentItemsMoving(ByVal segment As NetconLineSegment, ByVal oldmouseData As PickInput, ByVal mouseData As PickInput) As System.Collections.Generic.List(Of MoveRequest)
        Dim movementItems As New System.Collections.Generic.List(Of MoveRequest)()
        RaiseEvent SegmentGetItemsMoving(segment, oldmouseData, mouseData, movementItems)
        Return movementItems

    End Function

#End Region

    ''' <summary>
    ''' Returns the diagram object held by the base class, cast to BendLine. CType throws if it
    ''' holds another type.
    ''' </summary>
    Public ReadOnly Property Line As BendLine
        Get
            Return CType(Me._diagramObject, BendLine)
        End Get
    End Property
    Protected Overrides Sub UpdateCollisionBounds()

    End Sub

    Protected Overrides Sub ComputeLayout()

    End Sub
    Public ReadOnly Property StartBend As NetconBend
        Get
            Return Me.m_startBend
        End Get
    End Property
    Public ReadOnly Property EndBend As NetconBend
        Get
            Return Me.m_endBend
        End Get
    End Property
    Private m_startBend As NetconBend = Nothing
    Private m_endBend As NetconBend = Nothing
    ''' <summary>
    ''' pos is a fraction of the whole line. Example: GraphicalLength 100 and pos 0.5 give 50; with
    ''' bends at 0, 30 and 100, the range 0–30 fails and 30–100 returns the second segment. Both
    ''' bounds are inclusive, so a point on a shared bend goes to the earlier segment. Positions
    ''' outside every range return Nothing.
    ''' </summary>
    Public Function GetSegmentAtLength(ByVal pos As Double) As NetconLineSegment
        Dim posMeters = pos * Me.Line.GraphicalLength
        Dim currentBend = Me.StartBend
        While (currentBend IsNot Nothing)
            If currentBend.EndSegment IsNot Nothing Then
                Dim min = currentBend.Bend.PositionAlongLine
                ' The upper bound is read from the model's next bend rather than the wrapper, so
                ' both ends come from PositionAlongLine in the model.
                Dim max = currentBend.Bend.EndSegment.EndBend.PositionAlongLine
                If posMeters >= min And posMeters <= max Then
                    Return currentBend.EndSegment
                End If
                currentBend = currentBend.EndSegment.EndBend
            Else
                Return Nothing
            End If
        End While
        Return Nothing
    End Function
    Public Function GetPointsBetween(ByVal startpart As Double, ByVal endpart As Double) As List(Of Vector3D)
        Return Me.Line.GetPointsBetween(startpart, endpart)
    End Function


    ''' <summary>
    ''' Builds a new list on every access by following EndSegment.EndBend from StartBend. It is
    ''' empty when StartBend is Nothing.
    ''' </summary>
    Public ReadOnly Property Bends As System.Collections.Generic.List(Of NetconBend)
        Get
            Dim l_result As New System.Collections.Generic.List(Of NetconBend)()
            Dim b = Me.StartBend
            While b IsNot Nothing
                l_result.Add(b)
                If b.EndSegment IsNot Nothing Then
                    b = b.EndSegment.EndBend

                Else
                    b = Nothing
                End If
            End While

            Return l_result
        End Get
    End Property
    ''' <summary>
    ''' Takes each bend's incoming segment; the first bend has none, so the segments come out in
    ''' order and number one fewer than the bends. Both lists are rebuilt on each access.
    ''' </summary>
    Public ReadOnly Property Segments As System.Collections.Generic.List(Of NetconLineSegment)
        Get
            Dim l_result As New System.Collections.Generic.List(Of NetconLineSegment)()
            For Each b In Me.Bends
                If b.StartSegment IsNot Nothing Then
                    l_result.Add(b.StartSegment)
                End If
            Next
            Return l_result
        End Get
    End Property
    ''' <summary>
    ''' For each segment, a very long line through position along the segment's perpendicular is
    ''' intersected with the segment between its two bend positions. The crossing nearest to
    ''' position wins. Example: point (5,3), segment (0,0)-(10,0), perpendicular (0,1): the crossing
    ''' is (5,0) at distance 3.
    ''' </summary>
    Public Function FindNearestSegment(ByVal position As Vector3D) As NetconLineSegment
        Dim l_result As NetconLineSegment = Nothing
        ' Starting minimum; a crossing this far away or farther is never chosen.
        Dim l_minDistance = 99999999.0
        For Each l_segment In Me.Segments
            Dim p1 = position - l_segment.VectorPerpendicular * 999999
            Dim p2 = position + l_segment.VectorPerpendicular * 999999
            Dim p3 = l_segment.StartBend.Bend.Position.Value
            Dim p4 = l_segment.EndBend.Bend.Position.Value


            Dim result = App.Geometry.PolylineGeometry.GetSegmentIntersection(p1, p2, p3, p4)
            ' Segments the perpendicular line does not cross are skipped, so a point beyond the
            ' ends of every segment returns Nothing.
            If result IsNot Nothing Then
                Dim dis = (result - position).Length()
                If dis < l_minDistance Then
                    l_minDistance = dis
                    l_result = l_segment
                End If
            End If
        Next
        Return l_result
    End Function
End Class
End Namespace
