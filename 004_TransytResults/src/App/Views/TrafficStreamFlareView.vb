' Draws and hit-tests one quick flare of a traffic stream as a filled, outlined box in the 2D
' diagram, and builds a text description of its saturation flow and effective storage. The
' constructor registers a bounding quad as the collision shape. ComputeLayout later places the
' quad's four vertices beside the parent arm's end bend, and the fill, outline and selection
' drawing all read those same vertices. The parent stream and the TransytNetconView supply
' geometry, colours and the data file, and ClearReferences drops both.
Imports Framework.GenericClasses.Geometry
Imports Localisation
Imports App.Utilities
Imports App.Interaction
Imports TransytDiagram
Imports Rendering
Imports App.Graphics
Imports ArrowStyling
Imports ItemEditors
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports DiagramRendering
Namespace App.Views
Public Class TrafficStreamFlareView
        Inherits ViewObjectBase
    Private _parentTrafficStream As ViewObjectTrafficStream
    Private _netconDataTransyt As TransytNetconView = Nothing
    ''' <summary>
    ''' Single quad shared by layout, drawing and collision; ComputeLayout overwrites its vertices
    ''' in place.
    ''' </summary>
    Private _boundingQuad As New BoundingQuad
    Private _cornerPoint1 As Vector3D
    Private _cornerPoint2 As Vector3D
    Private _cornerPoint3 As Vector3D
    Private _cornerPoint4 As Vector3D

    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return _parentTrafficStream
        End Get
    End Property

    Public ReadOnly Property ParentTrafficStream() As ViewObjectTrafficStream
        Get
            Return _parentTrafficStream
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property


    Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
        Get
            Return _netconDataTransyt
        End Get
    End Property


    ''' <summary>
    ''' Exposes the base class's diagram object as the flare node, whose xDataFlare values drive
    ''' both the layout and the description.
    ''' </summary>
    Public ReadOnly Property QuickFlare() As TrafficStreamFlareNode
        Get
            Return _diagramObject
        End Get
    End Property
    Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Starts the quad as a 2-by-2 square about the origin until ComputeLayout sets its real
    ''' vertices, and registers it as this object's collision shape.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As ViewObjectTrafficStream, ByVal flareIn As TrafficStreamFlareNode)
                MyBase.New(netconDataIn, flareIn)
        _parentTrafficStream = parentIn
        _netconDataTransyt = netconDataIn
        _boundingQuad.Vertex0 = New Vector3D(-1, -1, 0)
        _boundingQuad.Vertex1 = New Vector3D(-1, 1, 0)
        _boundingQuad.Vertex2 = New Vector3D(1, 1, 0)
        _boundingQuad.Vertex3 = New Vector3D(1, -1, 0)

        CollisionObject.AddShape(_boundingQuad)
    End Sub

    Protected Overrides Sub ClearReferences()
        MyBase.ClearReferences()
        _parentTrafficStream = Nothing
        _netconDataTransyt = Nothing
    End Sub
    Public Overrides Sub OnMouseUp(ByVal previousInput As PickInput, ByVal currentInput As PickInput)
        Dim isRightClickOnSelection = (currentInput.Button = MouseButtons.Right And Me.HitSelected())
    End Sub

    Protected Overrides Sub DrawOverlay3D()
    End Sub

    Protected Overrides Sub UpdateCollisionBounds()
        CollisionObject.RecalculateBounds()
    End Sub

    ''' <summary>
    ''' The box sits at the end bend of the parent arm's line, pushed sideways by this stream's
    ''' offset from GetCachedDistance, and runs one direction vector along the segment. Flares are stacked
    ''' across the stream, each one half-thickness wide.
    ''' </summary>
    Protected Overrides Sub ComputeLayout()

        Dim direction As Vector3D = ParentTrafficStream.ParentArm.line.EndBend.StartSegment.VectorDirection
        Dim perpendicular As Vector3D = ParentTrafficStream.ParentArm.line.EndBend.StartSegment.VectorPerpendicular

        ' Sideways offset of this stream across the arm, looked up by the stream's data node.
        Dim armOffset As Double = Me.ParentTrafficStream.ParentArm.Arm.GetCachedDistance(ParentTrafficStream.Trafficstream.XDataNodeItem, 0.0)
        Dim origin As Vector3D = ParentTrafficStream.ParentArm.line.EndBend.Bend.Position.Value + perpendicular * armOffset

        Dim halfThickness As Double = Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ArmWidth.Value / 2.0
        ' Index is 1-based and is turned into a 0-based slot. Example: ArmWidth = 4 gives a
        ' half-thickness of 2, so flare 1 spans 0 to 2 from the origin and flare 3 spans 4 to 6.
        Dim flareIndex As Integer = Me.QuickFlare.xDataFlare.Index.Value - 1

        ' Vertex0 and Vertex3 lie on the line through the offset origin, and Vertex1 and Vertex2
        ' sit one direction vector further along, so the box's length equals the length of
        ' VectorDirection.
        Me._boundingQuad.Vertex0 = origin + perpendicular * halfThickness * flareIndex
        Me._boundingQuad.Vertex1 = origin + direction * 1 + perpendicular * halfThickness * flareIndex
        Me._boundingQuad.Vertex2 = origin + direction * 1 + perpendicular * halfThickness * (flareIndex + 1)
        Me._boundingQuad.Vertex3 = origin + perpendicular * halfThickness * (flareIndex + 1)

    End Sub

    Protected Overrides Sub DrawDisplayList2D()

        ' The fill is a pale tint of the stream colour, and it is blended further toward white
        ' when HasState(1, Nothing) holds.
        Dim fillColour As Colour = ParentTrafficStream.Trafficstream.Colour.BlendWithWhite(90.0)
        If Me.HasState(1, Nothing) Then
            fillColour = fillColour.BlendWithWhite()
        End If


        fillColour.ApplyGlColor()
        ' Vertices are passed in the order 0, 3, 2, 1 to walk the box's edges; the outline and the
        ' selection polyline use the same order.
        GeometryRenderer.DrawQuad(Me._boundingQuad.Vertex0, Me._boundingQuad.Vertex3, _boundingQuad.Vertex2, _boundingQuad.Vertex1)

        ' The outline uses the graphics options' foreground colour and is drawn after the fill, so
        ' it sits on top.
        Me.NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value.ApplyGlColor()

        GeometryRenderer.DrawLineLoop(Me._boundingQuad.Vertex0, _boundingQuad.Vertex3, _boundingQuad.Vertex2, _boundingQuad.Vertex1)


    End Sub

    Protected Overrides Sub DrawOverlay()
        Me.DrawSelectionOutline()
    End Sub


    Private Sub DrawSelectionOutline()
        ' When HasState(0, Nothing) holds, a 5.0-wide polyline in the selection colour is drawn
        ' through the four vertices using the view's camera.
        If Me.HasState(0, Nothing) Then
            BendArrowRenderer.DrawThickPolyline(New List(Of Vector3D) From {Me._boundingQuad.Vertex0, Me._boundingQuad.Vertex3, Me._boundingQuad.Vertex2, Me._boundingQuad.Vertex1}, Me.SelectionColour, 5.0, Me.NetconData.Camera)
        End If


    End Sub
    ''' <summary>
    ''' Builds translated text: a heading with the 1-based flare index, then a blank line, then
    ''' saturation flow and effective storage. Each value is formatted with its units by an editor
    ''' from DataItemEditorFactory. relatedItem is not read.
    ''' </summary>
    Public Overrides Function GetDescription(Optional ByVal relatedItem As DiagramElement = Nothing) As String
        Dim str As String = ""
        str &= String.Format(Translator.Translate("<b>Quick Flare {0}"), Me.QuickFlare.xDataFlare.Index.Value.ToString) & vbCrLf
        str &= vbCrLf & String.Format(Translator.Translate("Saturation Flow: {0}"), DataItemEditorFactory.Create(NetconDataTransyt.DataFile, QuickFlare.xDataFlare.SaturationFlow).DisplayValueWithUnits)
        str &= vbCrLf & String.Format(Translator.Translate("Effective Storage: {0}"), DataItemEditorFactory.Create(Me.NetconDataTransyt.DataFile, QuickFlare.xDataFlare.EffectiveStorage).DisplayValueWithUnits)

        Return str

    End Function


End Class
End Namespace
