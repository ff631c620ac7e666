' Draws a give-way marking at the end of each link and traffic stream entering a priority
' junction, and makes those markings pickable. EnteringEnds gives each entry's end point,
' direction and half width, and MarkingCorners turns each one into a four-corner rectangle.
' UpdateCollisionBounds, DrawDisplayList2D and DrawOverlay each call EnteringEnds again, so all
' three follow the junction's current links. The pick quads are kept in _markings across calls and
' registered with the collision object once each.
Imports Framework.GenericClasses.Geometry
Imports App.Interaction
Imports App.Utilities
Imports ArrowStyling
Imports DiagramRendering
Imports Localisation
Imports TransytDiagram

Namespace App.Views
''' <summary>
''' Base view of a priority junction (T-junction, roundabout or crossroads): a give-way marking
''' across the end of every link and traffic stream entering it. A marking is picked to select the
''' junction and open its menu.
''' </summary>
Public MustInherit Class PriorityElementView
    Inherits ViewObjectBase

    Private _parentWorld As NetworkViewModel
    Private _netconDataTransyt As TransytNetconView
    ''' <summary>
    ''' Quads are reused by position and their vertices are overwritten in place on each update.
    ''' </summary>
    Private ReadOnly _markings As New List(Of BoundingQuad)

    Public Overrides ReadOnly Property Parent As DiagramElement
        Get
            Return _parentWorld
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Public ReadOnly Property PriorityElement As JunctionNodeBase
        Get
            ' DirectCast throws InvalidCastException if the diagram object is not a
            ' JunctionNodeBase.
            Return DirectCast(_diagramObject, JunctionNodeBase)
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As NetworkViewModel, ByVal junctionIn As JunctionNodeBase)
        MyBase.New(netconDataIn, junctionIn)
        _parentWorld = parentIn
        _netconDataTransyt = netconDataIn
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        _parentWorld = Nothing
        _netconDataTransyt = Nothing
    End Sub

    ''' <summary>
    ''' The ends of the entering links and streams: the end vertex and the direction of the last
    ''' segment, with the half width of the marking.
    ''' </summary>
    Private Iterator Function EnteringEnds() As IEnumerable(Of Tuple(Of Vector3D, Vector3D, Double))
        ' A link with no last segment yields nothing and so draws no marking.
        For Each link As DiagramLink In PriorityElement.EnteringLinks
            Dim lastSegment As DiagramNodes.Segment = link.line.EndBend.StartSegment
            If lastSegment IsNot Nothing Then
                Yield New Tuple(Of Vector3D, Vector3D, Double)(lastSegment.VertexEnd, lastSegment.VectorDirection, 2.0)
            End If
        Next
        For Each stream As TrafficstreamDiagramItem In PriorityElement.EnteringTrafficstreams
            Dim lastSegment As DiagramNodes.Segment = stream.ParentArm.Line.EndBend.StartSegment
            If lastSegment IsNot Nothing Then
                ' For a stream, the point is taken at offset 1.0 along the stream itself, but the
                ' direction comes from the last segment of its parent arm's line.
                Yield New Tuple(Of Vector3D, Vector3D, Double)(stream.GetPointAtOffset(1.0), lastSegment.VectorDirection, 2.0)
            End If
        Next
    End Function

    Private Shared Function MarkingCorners(ByVal ending As Tuple(Of Vector3D, Vector3D, Double)) As List(Of Vector3D)
        ' Crossing with +Z turns the direction a quarter-turn in the XY plane. For example, an end
        ' at (10,0,0) running along (1,0,0) gives across (0,-1,0) and corners (10,2,0), (10,-2,0),
        ' (9,-2,0), (9,2,0): a band 4 wide and 1 deep.
        Dim across As Vector3D = ending.Item2.Cross(New Vector3D(0, 0, 1)).Normalized()
        ' The direction is normalised first, so the band is always 1 unit deep, whatever the
        ' length of the segment.
        Dim back As Vector3D = ending.Item1 - ending.Item2.Normalized()
        Return New List(Of Vector3D) From {
            (ending.Item1 - across * ending.Item3),
            (ending.Item1 + across * ending.Item3),
            (back + across * ending.Item3),
            (back - across * ending.Item3)}
    End Function

    Protected Overrides Sub UpdateCollisionBounds()
        Dim index As Integer = 0
        For Each ending In EnteringEnds()
            ' A quad is created and added to the collision object only when there are more ends
            ' than stored quads.
            If index >= _markings.Count Then
                Dim quad As New BoundingQuad
                _markings.Add(quad)
                CollisionObject.AddShape(quad)
            End If
            Dim corners As List(Of Vector3D) = MarkingCorners(ending)
            _markings(index).Vertex0 = corners(0)
            _markings(index).Vertex1 = corners(1)
            _markings(index).Vertex2 = corners(2)
            _markings(index).Vertex3 = corners(3)
            index += 1
        Next
        ' Bounds are recalculated after all quads are written, because the quads are changed in
        ' place.
        CollisionObject.RecalculateBounds()
    End Sub

    ''' <summary>
    ''' Each marking is a band of dashes across the entry.
    ''' </summary>
    Protected Overrides Sub DrawDisplayList2D()
        Dim foreColour As Colour = _netconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        If HasState(1, Nothing) Then
            foreColour = foreColour.BlendWithWhite()
        End If
        foreColour.ApplyGlColorWithAlpha(1)
        For Each ending In EnteringEnds()
            Dim corners As List(Of Vector3D) = MarkingCorners(ending)
            ' With i at 0, 2 and 4, three dashes fill the fractions 0 to 0.2, 0.4 to 0.6 and 0.8
            ' to 1 of the width. On a 4-wide band, each dash and each gap is 0.8 wide.
            Const dashes As Integer = 5
            For i As Integer = 0 To dashes - 1 Step 2
                Dim from As Double = i / dashes
                Dim [to] As Double = (i + 1) / dashes
                Rendering.GeometryRenderer.DrawQuad(
                    (corners(0) + (corners(1) - corners(0)) * from),
                    (corners(0) + (corners(1) - corners(0)) * [to]),
                    (corners(3) + (corners(2) - corners(3)) * [to]),
                    (corners(3) + (corners(2) - corners(3)) * from))
            Next
        Next
    End Sub

    Protected Overrides Sub DrawOverlay()
        If HasState(0, Nothing) Then
            For Each ending In EnteringEnds()
                BendArrowRenderer.DrawThickPolyline(MarkingCorners(ending), SelectionColour, 2, NetconData.Camera)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a right button read from the second argument, and only when this object was
    ''' hit. DirectCast throws if the owner form is not frmNetcon.
    ''' </summary>
    Public Overrides Sub OnMouseUp(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        If currentInput.Button = MouseButtons.Right AndAlso HitSelected Then
            Dim form As TRANSYTNetcon.Netcon.frmNetcon = DirectCast(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)
            ' The shared menu items are relabelled with this junction's ID, and the menu's Tag is
            ' set to this view before the menu is queued, so its handlers act on this junction.
            form.mnuAddCopyPriority.Text = String.Format(Translator.Translate("Copy Priority Element {0}"), PriorityElement.ID)
            form.mnuDeletePriority.Text = String.Format(Translator.Translate("Delete Priority Element {0}"), PriorityElement.ID)
            form.ctxPriorityElement.Tag = Me
            NetconData.ContextMenu.SetPendingContextMenu(form.ctxPriorityElement)
        End If
    End Sub

    Public Overrides Function GetDescription(Optional ByVal element As DiagramElement = Nothing) As String
        ' The count covers every entering link and stream, including any with no last segment. For
        ' example, 3 links and 1 stream give 4.
        Return String.Format(Translator.Translate("<b>Priority junction: {0} entries"), PriorityElement.EnteringLinks.Count + PriorityElement.EnteringTrafficstreams.Count)
    End Function

End Class
End Namespace
