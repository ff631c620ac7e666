' Builds and drives a view-side chain that mirrors an OffsetLine. The constructor walks the
' model's bends from its start bend, creating an OffsetLineBendView for each bend and a
' NetconSegment for each segment between them, and links them into an alternating bend, segment,
' bend list. Only the first and last bend views are kept in fields, and every other view is
' reached by following EndSegment.EndBend from the start bend. Update, UpdateGeometry and Draw
' each walk that chain twice: first over every segment, then over every bend. The public Raise
' methods fire the bend and segment events declared here, and the Get...ItemsMoving functions
' gather MoveRequest items from all handlers into one list.
Imports Framework.GenericClasses.Geometry
Imports App.Interaction
Imports DiagramNodes
Imports ArrowStyling

Namespace DiagramRendering
''' <summary>
''' Every bend and segment view created in the constructor is given this object as its parent, so
''' they can reach the events and helpers declared below.
''' </summary>
Public Class BendingLineView
    Inherits DiagramElement

    ''' <summary>
    ''' Returned by the Parent override; cleared in ClearReferences.
    ''' </summary>
    Private _parent As DiagramElement
    Private _netconData As NetconDataBase = Nothing

    ' Create the bends at the start and end of the bendling line
    Private _startBend As OffsetLineBendView = Nothing
    ''' <summary>
    ''' Set to the bend whose model EndSegment is Nothing, which ends the chain walk in the
    ''' constructor and in Bends.
    ''' </summary>
    Private _endBend As OffsetLineBendView = Nothing

    ''' <summary>
    ''' Example: for model bends B0, B1 and B2 joined by segments S0 and S1, the first pass makes V0
    ''' with segments (Nothing, S0v) and sets _startBend. The second pass makes V1 with (S0v, S1v)
    ''' and gives S0v its end bend. The third pass makes V2 with (S1v, Nothing), gives S1v its end
    ''' bend and sets _endBend.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal parentIn As DiagramElement, ByVal bendinglineIn As OffsetLine)
        MyBase.New(netconDataIn, bendinglineIn)

        _parent = parentIn
        _netconData = netconDataIn

        ' if we have a start bend create it here.
        Dim lineBend As OffsetLineBend = bendinglineIn.StartBend
        ' Holds the segment view made on the previous pass, so the current bend view can be linked
        ' as its end bend.
        Dim last As NetconSegment = Nothing
        Dim [next] As NetconSegment = Nothing

        ' When the model line has no start bend, the loop body never runs and both _startBend and
        ' _endBend stay Nothing.
        Do While (lineBend IsNot Nothing)

            If (lineBend.EndSegment IsNot Nothing) Then
                [next] = New NetconSegment(netconDataIn, Me, lineBend.EndSegment)
            Else
                [next] = Nothing
            End If

            ' Each bend view is created after its following segment view, so SetSegments can
            ' receive both neighbours in a single call.
            Dim generictiveBend As New OffsetLineBendView(netconDataIn, Me, lineBend)
            generictiveBend.SetSegments(last, [next])

            If (last IsNot Nothing) Then
                last.SetEndBend(generictiveBend)
            End If

            If ([next] IsNot Nothing) Then
                [next].SetStartBend(generictiveBend)
            End If

            ' A bend with no outgoing segment is the last in the chain.
            If (lineBend.EndSegment Is Nothing) Then
                _endBend = generictiveBend
            End If

            ' A bend with no incoming segment is the first. On a line with a single bend and no
            ' segments, both fields refer to the same view.
            If (((lineBend.StartSegment Is Nothing))) Then
                _startBend = generictiveBend
            End If

            ' Carries the new segment forward so it becomes the incoming segment of the next bend.
            last = [next]
            ' Advances through the model, not through the views: the next bend is the end bend of
            ' the current model segment.
            If lineBend.EndSegment IsNot Nothing Then
                lineBend = lineBend.EndSegment.EndBend
            Else
                lineBend = Nothing
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Drops the parent and data references. Dispose is called only on the two bend views held in
    ''' fields.
    ''' </summary>
    Protected Overrides Sub ClearReferences()

        _parent = Nothing
        _netconData = Nothing

        If (_startBend IsNot Nothing) Then
            _startBend.Dispose()
        End If
        _startBend = Nothing
        If (_endBend IsNot Nothing) Then
            _endBend.Dispose()
        End If
        _endBend = Nothing

    End Sub

    ''' <summary>
    ''' All segments are rebuilt before any bend, so each bend sees both of its neighbouring
    ''' segments already reconstructed. The Do...Loop While form runs its body before testing, so
    ''' this expects a start bend with at least one outgoing segment.
    ''' </summary>
    Protected Overrides Sub Update()
        Dim genericSegment As NetconSegment = Me.StartBend.EndSegment
        Do
            genericSegment.ReconstructGraphics()
            genericSegment = genericSegment.EndBend.EndSegment
        Loop While genericSegment IsNot Nothing

        ' The second pass restarts at the first segment. It handles the start bend separately,
        ' then the end bend of each segment, so every bend in the chain is visited exactly once.
        genericSegment = Me.StartBend.EndSegment

        Me.StartBend.ReconstructGraphics()
        Do
            genericSegment.EndBend.ReconstructGraphics()
            genericSegment = genericSegment.EndBend.EndSegment
        Loop While genericSegment IsNot Nothing
    End Sub

    ''' <summary>
    ''' Calls Arm on every view, with the same order as Update: all segments first, then the start
    ''' bend, then each segment's end bend in chain order.
    ''' </summary>
    Public Sub UpdateGeometry()
        Dim genericSegment As NetconSegment = Me.StartBend.EndSegment

        Do
            genericSegment.Arm()
            genericSegment = genericSegment.EndBend.EndSegment
        Loop While genericSegment IsNot Nothing

        genericSegment = Me.StartBend.EndSegment

        Me.StartBend.Arm()
        Do
            genericSegment.EndBend.Arm()
            genericSegment = genericSegment.EndBend.EndSegment
        Loop While genericSegment IsNot Nothing
    End Sub

    ''' <summary>
    ''' Renders all segments before any bend, using the same two-pass walk as Update.
    ''' </summary>
    Protected Overrides Sub Draw()
        Dim genericSegment As NetconSegment = Me.StartBend.EndSegment

        Do
            genericSegment.Render()
            genericSegment = genericSegment.EndBend.EndSegment
        Loop While genericSegment IsNot Nothing

        genericSegment = Me.StartBend.EndSegment

        Me.StartBend.Render()
        Do
            genericSegment.EndBend.Render()
            genericSegment = genericSegment.EndBend.EndSegment
        Loop While genericSegment IsNot Nothing
    End Sub

    ''' <summary>
    ''' The line itself keeps no collision bounds here. Collision work for bends and segments is
    ''' reported through the RecalculateCollisionModel events.
    ''' </summary>
    Protected Overrides Sub UpdateCollisionBounds()

    End Sub

    ''' <summary>
    ''' No layout is computed at the line level.
    ''' </summary>
    Protected Overrides Sub ComputeLayout()

    End Sub

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return Me._parent
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    ''' <summary>
    ''' Casts the diagram object held by the base class back to the OffsetLine that was passed to
    ''' the constructor. DirectCast throws if it is any other type.
    ''' </summary>
    Public ReadOnly Property Line() As OffsetLine
        Get
            Return DirectCast(_diagramObject, OffsetLine)
        End Get
    End Property

    Public ReadOnly Property StartBend() As OffsetLineBendView
        Get
            Return _startBend
        End Get
    End Property

    Public ReadOnly Property EndBend() As OffsetLineBendView
        Get
            Return _endBend
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each read by walking the chain from StartBend. The list is empty when
    ''' there is no start bend, and adding to or removing from it does not change the chain.
    ''' </summary>
    Public ReadOnly Property Bends() As List(Of OffsetLineBendView)
        Get
            Dim list As New List(Of OffsetLineBendView)()
            Dim bend As OffsetLineBendView = StartBend
            Do While (bend IsNot Nothing)

                list.Add(bend)
                If bend.EndSegment IsNot Nothing Then
                    bend = bend.EndSegment.EndBend
                Else
                    bend = Nothing
                End If
            Loop
            Return list
        End Get
    End Property


    ''' <summary>
    ''' Visual Basic only allows RaiseEvent inside the declaring class, which is why each event
    ''' below is paired with a public Raise method.
    ''' </summary>
    Public Delegate Sub BendRender2DHandler(ByVal bend As OffsetLineBendView)

    Public Event BendRender2D As BendRender2DHandler


    Public Delegate Sub BendRender3DHandler(ByVal bend As OffsetLineBendView)

    Public Event BendRender3D As BendRender3DHandler


    Public Delegate Sub BendRenderOverlay2DHandler(ByVal bend As OffsetLineBendView)

    Public Event BendRenderOverlay2D As BendRenderOverlay2DHandler


    Public Delegate Sub BendRenderOverlay3DHandler(ByVal bend As OffsetLineBendView)

    Public Event BendRenderOverlay3D As BendRenderOverlay3DHandler


    Public Delegate Sub BendOnMouseUpInternalHandler(ByVal bend As OffsetLineBendView, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)

    Public Event BendOnMouseUpInternal As BendOnMouseUpInternalHandler


    Public Delegate Sub BendOnMouseDragStartHandler(ByVal bend As OffsetLineBendView, ByVal mouseData As PickInput)

    Public Event BendOnMouseDragStart As BendOnMouseDragStartHandler


    Public Delegate Sub BendOnMouseDragEndHandler(ByVal bend As OffsetLineBendView, ByVal mouseData As PickInput)

    Public Event BendOnMouseDragEnd As BendOnMouseDragEndHandler


    Public Delegate Sub BendRecalculateCollisionModelHandler(ByVal bend As OffsetLineBendView, ByVal collisionCircle As BoundingCircle)

    Public Event BendRecalculateCollisionModel As BendRecalculateCollisionModelHandler


    Public Delegate Sub BendGetItemsMovingHandler(ByVal bend As OffsetLineBendView, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput, ByVal movementItems As List(Of MoveRequest))

    Public Event BendGetItemsMoving As BendGetItemsMovingHandler

    Public Sub RaiseBendRender2D(ByVal bend As OffsetLineBendView)
        RaiseEvent BendRender2D(bend)
    End Sub

    Public Sub RaiseBendOnMouseUpInternal(ByVal bend As OffsetLineBendView, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseUpInternal(bend, oldMouseData, mouseData)
    End Sub

    Public Sub RaiseBendOnMouseDragStart(ByVal bend As OffsetLineBendView, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseDragStart(bend, mouseData)
    End Sub

    Public Sub RaiseBendOnMouseDragEnd(ByVal bend As OffsetLineBendView, ByVal mouseData As PickInput)
        RaiseEvent BendOnMouseDragEnd(bend, mouseData)
    End Sub

    Public Sub RaiseBendRecalculateCollisionModel(ByVal bend As OffsetLineBendView, ByVal collisionCircle As BoundingCircle)
        RaiseEvent BendRecalculateCollisionModel(bend, collisionCircle)
    End Sub

    Public Sub RaiseBendRenderOverlay2D(ByVal bend As OffsetLineBendView)
        RaiseEvent BendRenderOverlay2D(bend)
    End Sub

    Public Sub RaiseBendRenderOverlay3D(ByVal bend As OffsetLineBendView)
        RaiseEvent BendRenderOverlay3D(bend)
    End Sub

    ''' <summary>
    ''' Collect the movement items for the given bend from the event handlers.
    ''' </summary>
    Public Function GetBendItemsMoving(ByVal bend As OffsetLineBendView, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput) As List(Of MoveRequest)
        ' get the movement items on the bend.
        Dim movementItems As New List(Of MoveRequest)()
        ' Every handler receives the same list and can append to it. With no handlers attached,
        ' RaiseEvent does nothing and the returned list is empty.
        RaiseEvent BendGetItemsMoving(bend, oldMouseData, mouseData, movementItems)
        Return movementItems
    End Function

    ' Segment events
    Public Delegate Sub SegmentRender2DHandler(ByVal segment As NetconSegment)

    ''' <summary>
    ''' The segment events mirror the bend events but pass a NetconSegment, and their collision
    ''' event carries a BoundingQuad instead of a BoundingCircle.
    ''' </summary>
    Public Event SegmentRender2D As SegmentRender2DHandler


    Public Delegate Sub SegmentRender3DHandler(ByVal segment As NetconSegment)

    Public Event SegmentRender3D As SegmentRender3DHandler


    Public Delegate Sub SegmentRenderOverlay2DHandler(ByVal segment As NetconSegment)

    Public Event SegmentRenderOverlay2D As SegmentRenderOverlay2DHandler


    Public Delegate Sub SegmentRenderOverlay3DHandler(ByVal segment As NetconSegment)

    Public Event SegmentRenderOverlay3D As SegmentRenderOverlay3DHandler


    Public Delegate Sub SegmentOnMouseUpInternalHandler(ByVal segment As NetconSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)

    Public Event SegmentOnMouseUpInternal As SegmentOnMouseUpInternalHandler


    Public Delegate Sub SegmentOnMouseDragStartHandler(ByVal segment As NetconSegment, ByVal mouseData As PickInput)

    Public Event SegmentOnMouseDragStart As SegmentOnMouseDragStartHandler


    Public Delegate Sub SegmentOnMouseDragEndHandler(ByVal segment As NetconSegment, ByVal mouseData As PickInput)

    Public Event SegmentOnMouseDragEnd As SegmentOnMouseDragEndHandler


    Public Delegate Sub SegmentRecalculateCollisionModelHandler(ByVal segment As NetconSegment, ByVal collisionQuad As BoundingQuad)

    Public Event SegmentRecalculateCollisionModel As SegmentRecalculateCollisionModelHandler


    Public Delegate Sub SegmentGetItemsMovingHandler(ByVal segment As NetconSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput, ByVal movementItems As List(Of MoveRequest))

    Public Event SegmentGetItemsMoving As SegmentGetItemsMovingHandler

    Public Sub RaiseSegmentRender2D(ByVal segment As NetconSegment)
        RaiseEvent SegmentRender2D(segment)
    End Sub

    Public Sub RaiseSegmentRender3D(ByVal segment As NetconSegment)
        RaiseEvent SegmentRender3D(segment)
    End Sub

    Public Sub RaiseSegmentRenderOverlay2D(ByVal segment As NetconSegment)
        RaiseEvent SegmentRenderOverlay2D(segment)
    End Sub

    Public Sub RaiseSegmentRenderOverlay3D(ByVal segment As NetconSegment)
        RaiseEvent SegmentRenderOverlay3D(segment)
    End Sub

    Public Sub RaiseSegmentOnMouseUpInternal(ByVal segment As NetconSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseUpInternal(segment, oldMouseData, mouseData)
    End Sub

    Public Sub RaiseSegmentOnMouseDragStart(ByVal segment As NetconSegment, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseDragStart(segment, mouseData)
    End Sub

    Public Sub RaiseSegmentOnMouseDragEnd(ByVal segment As NetconSegment, ByVal mouseData As PickInput)
        RaiseEvent SegmentOnMouseDragEnd(segment, mouseData)
    End Sub

    Public Sub RaiseSegmentRecalculateCollisionModel(ByVal segment As NetconSegment, ByVal collisionQuad As BoundingQuad)
        RaiseEvent SegmentRecalculateCollisionModel(segment, collisionQuad)
    End Sub

    Public Function GetSegmentItemsMoving(ByVal segment As NetconSegment, ByVal oldMouseData As PickInput, ByVal mouseData As PickInput) As List(Of MoveRequest)
        ' get the movement items on the segment.
        Dim movementItems As New List(Of MoveRequest)()
        ' Every handler appends to the same list. The caller gets a new, possibly empty, list on
        ' every call.
        RaiseEvent SegmentGetItemsMoving(segment, oldMouseData, mouseData, movementItems)
        Return movementItems
    End Function

    ' get the segment at the given fraction of the line length.
    Public Function GetSegmentAtPosition(ByVal position As Double) As NetconSegment
        ' Converts the fraction into a distance along the line. For example, 0.25 of a graphical
        ' length of 200 gives 50.
        Dim length As Double = position * Me.Line.GraphicalLength

        Dim currentBend As OffsetLineBendView = Me.StartBend
        ' Scans segments from the start. With bends at 0, 80 and 200 and a distance of 50, the
        ' first segment matches because 0 <= 50 <= 80.
        Do While currentBend IsNot Nothing
            If currentBend.EndSegment IsNot Nothing Then
                Dim startPosition As Double = currentBend.Bend.PositionAlongLine
                Dim nextPosition As Double = currentBend.Bend.EndSegment.EndBend.PositionAlongLine
                ' Both ends are inclusive, so a distance that lands exactly on an inner bend
                ' returns the earlier segment, because that segment is tested first.
                If length >= startPosition And length <= nextPosition Then
                    ' we are in the correct segment. 
                    Return currentBend.EndSegment
                Else
                    currentBend = currentBend.EndSegment.EndBend
                End If
            Else
                currentBend = Nothing
            End If
        Loop

        ' Reached when no segment range contains the distance, or when the line has no start bend.
        Return Nothing

    End Function

    ' get the geometry along the bendling line. 
    Public Function GetLinePoints(ByVal startPosition As Double, ByVal endPosition As Double) As List(Of Vector3D)
        ' Point extraction is handed entirely to the model line. The two positions are passed
        ' through unchanged.
        Return Me.Line.GetPointsBetween(startPosition, endPosition)
    End Function

End Class
End Namespace
