' Draws and edits the stopline of a junction node on the network diagram, built from one or more
' links that share it. ComputeLayout must run first: it works out visibility, the line and box
' corner points, the label position, angle and side, the label text and the colour, all held in
' fields. DrawDisplayList2D and DrawOverlay then draw the 2D marking, label and outlines, and
' DrawDisplayList3D draws a scaled bar next to the label. UpdateCollisionBounds copies four of
' those corner points into the bounding quad used for picking. GetDragItems turns a drag into
' moves of each shared link's end bend.
Imports OpenGL
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports TransytResults
Imports ArrowStyling
Imports App.Utilities
Imports Rendering
Imports TransytDiagram
Imports App.Interaction
Imports AuditTrail
Imports ItemEditors
Imports Localisation

Namespace App.Views
    Public Class StoplineView
        Inherits ViewObjectBase

#Region " Private "

        Private _parentLink As ViewObjectLink
        Private _netconView As TransytNetconView = Nothing

        ''' <summary>
        ''' Keyed by link ID and filled once in the constructor; the links property, dragging,
        ''' layout and the description all read it.
        ''' </summary>
        Private _links As New Dictionary(Of String, ViewObjectLink)

        Private _visible As Boolean = True

        ''' <summary>
        ''' The four line points are the corners of the stopline quad: 0 and 1 on the start side, 2
        ''' and 3 on the end side, each pair separated by the stopline depth.
        ''' </summary>
        Private _linePoint0 As Vector3D = Nothing
        Private _linePoint1 As Vector3D = Nothing
        Private _linePoint2 As Vector3D = Nothing
        Private _linePoint3 As Vector3D = Nothing

        ''' <summary>
        ''' Ten points offset from the line points by half the stopline thickness; DrawBox uses
        ''' 0,1,8,9 and 4,5,6,7, the strips use 1 to 4, and picking uses 0,2,3,5.
        ''' </summary>
        Private _boxPoint0 As Vector3D = Nothing
        Private _boxPoint1 As Vector3D = Nothing
        Private _boxPoint2 As Vector3D = Nothing
        Private _boxPoint3 As Vector3D = Nothing
        Private _boxPoint4 As Vector3D = Nothing
        Private _boxPoint5 As Vector3D = Nothing
        Private _boxPoint6 As Vector3D = Nothing
        Private _boxPoint7 As Vector3D = Nothing
        Private _boxPoint8 As Vector3D = Nothing
        Private _boxPoint9 As Vector3D = Nothing

        Private _labelPosition As Vector3D = Nothing

        Private _outline As List(Of Vector3D)

        ''' <summary>
        ''' Either 1 or -1, set in ComputeLayout from whether the camera faces the stopline's
        ''' perpendicular; it flips the label and 3D bar to the other side.
        ''' </summary>
        Private _labelSide As Integer = 1
        ''' <summary>
        ''' Angle in radians of the label and 3D bar about the z axis.
        ''' </summary>
        Private _angle As Double = 0
        Private _colour As Colour
        Private _contextMenu As ContextMenu = Nothing
        ''' <summary>
        ''' Until ComputeLayout runs, the label shows "N/A" and the 3D bar has a numeric value of 0,
        ''' so its height is zero.
        ''' </summary>
        Private _displayResult As FlowLabelFactory.DisplayResult = New FlowLabelFactory.DisplayResult("N/A", "N/A", Nothing, 0)

        ''' <summary>
        ''' Added to the collision object in the constructor and moved to the box points in
        ''' UpdateCollisionBounds.
        ''' </summary>
        Private _boundingQuad As New BoundingQuad

#End Region ' Private

#Region " Overridden from ViewObjectBase "

        ''' <summary>
        ''' Draws a cuboid beside the label whose height is the display result's numeric value times
        ''' the height scale; nothing is drawn when hidden or when the 3D link text option is off.
        ''' </summary>
        Protected Overrides Sub DrawDisplayList3D()
            If _visible Then
                NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityBarColour3D.Value.ApplyGlColor()

                If NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextE3D.Value Then
                    Dim foregroundSize As Single = CSng(NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineTextSize.Value)

                    GL.GLPushMatrix()
                    GL.GLTranslated(_labelPosition.x, _labelPosition.y, _labelPosition.z)
                    GL.GLRotated(Vector3D.RadiansToDegrees(_angle) + 90, 0, 0, 1)

                    ' The font extents are measured unscaled, so they are multiplied by the text
                    ' size to match the label as it is drawn.
                    Dim extentX As Double = CDbl(NetconData.OpenGLView.FontNormal.ExtentX(_displayResult.DisplayValue) * foregroundSize)
                    Dim labelHeight As Double = NetconData.OpenGLView.FontNormal.ExtentY(_displayResult.DisplayValue) * foregroundSize

                    Dim barWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingBaseSize3D.Value
                    Dim barHeightScale As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.QuantityScalingHeight3D.Value

                    ' Pushes the bar past the label: with label height 1 and bar width 2 the
                    ' offset is 1 + 0.5 + 1 = 2.5, negated when the label side is -1.
                    GL.GLTranslated(0, (labelHeight + 0.5 + barWidth / 2) * _labelSide, 0)
                    ' A value of 0, such as the saturation-flow labels built in ComputeLayout,
                    ' collapses the bar to zero height.
                    GL.GLScaled(barWidth, barWidth, _displayResult.NumericalValue * barHeightScale)

                    NetconDataTransyt.TemplatesTransyt.CuboidDisplayList.Call()

                    GL.GLPopMatrix()
                End If
            End If
        End Sub

        Protected Overrides Sub DrawOverlay3D()
            ' Dont do anything because links are common objects...
        End Sub

        ''' <summary>
        ''' Draws the stopline marking and its text label; the collision object is disabled while
        ''' hidden so it follows visibility.
        ''' </summary>
        Protected Overrides Sub DrawDisplayList2D()
            CollisionObject.IsDisabled = Not _visible

            If _visible Then
                Dim foregroundSize As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineTextSize.Value
                Dim stopLineSize As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineThickness.Value

                Dim stoplineColour As Colour = _colour
                Dim foregroundColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value

                ' Only the GDI red, green and blue parts are tested, so a pure black stopline
                ' colour is replaced by the foreground colour.
                If stoplineColour.RedGdi = 0 And stoplineColour.GreenGdi = 0 And stoplineColour.BlueGdi = 0 Then
                    stoplineColour = foregroundColour
                End If

                If HasState(1) Then
                    stoplineColour = stoplineColour.BlendWithWhite()
                End If

                If HasState(1) Then
                    foregroundColour = foregroundColour.BlendWithWhite()
                End If

                ' Restricted flow adds the DrawBox side bars before the strip, so the strip is
                ' drawn over them.
                If stopline.FirstLink.xDataNodeItemLink.HasRestrictedFlow.Value Then
                    StoplineView.DrawBox(stopLineSize, stoplineColour, New Vector3D() {_boxPoint0, _boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4, _boxPoint5, _boxPoint6, _boxPoint7, _boxPoint8, _boxPoint9}, {_linePoint0, _linePoint1, _linePoint2, _linePoint3})
                End If

                ' The marking style is chosen from the first link only: give-way gives a patterned
                ' band (dashed when also signal controlled), otherwise a solid strip whose fill
                ' appears only when signal controlled.
                If stopline.FirstLink.xDataNodeItemLink.IsGiveWay.Value Then
                    If stopline.FirstLink.xDataNodeItemLink.IsSignalControlled.Value Then
                        If stopline.FirstLink.xDataNodeItemLink.HasRestrictedFlow.Value Then
                            StoplineView.DrawPatternedStrip(True, stoplineColour, New Vector3D() {_boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4}, NetconDataTransyt.Templates)
                        Else
                            StoplineView.DrawPatternedStrip(True, stoplineColour, New Vector3D() {_boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4}, NetconDataTransyt.Templates)
                        End If

                    Else
                        StoplineView.DrawPatternedStrip(False, stoplineColour, New Vector3D() {_boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4}, NetconDataTransyt.Templates)
                    End If
                ElseIf stopline.FirstLink.xDataNodeItemLink.IsSignalControlled.Value Then
                    StoplineView.DrawStrip(True, stopLineSize, New Vector3D() {_boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4}, stoplineColour, stoplineColour)
                Else
                    If stopline.FirstLink.xDataNodeItemLink.HasRestrictedFlow.Value Then
                        StoplineView.DrawStrip(False, stopLineSize, New Vector3D() {_boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4}, stoplineColour, stoplineColour)
                    Else
                        StoplineView.DrawStrip(False, stopLineSize, New Vector3D() {_boxPoint1, _boxPoint2, _boxPoint3, _boxPoint4}, stoplineColour, stoplineColour)
                    End If

                End If

                ' The label text is skipped whenever state 1 is set, even if the option to show it
                ' is on.
                If Not HasState(1) AndAlso NetconDataTransyt.GraphicsOptionsFileTransyt.LinkStoplineTextShow.Value Then
                    foregroundColour.ApplyGlColorWithAlpha(1)

                    GL.GLPushMatrix()

                    GL.GLTranslated(_labelPosition.x, _labelPosition.y, _labelPosition.z)
                    GL.GLRotated(Vector3D.RadiansToDegrees(_angle) + 90, 0, 0, 1)
                    GL.GLScaled(foregroundSize, foregroundSize, 1)

                    ' The vertical position is the negated label side, so flipping the side moves
                    ' the text across the line as well as rotating it.
                    NetconData.OpenGLView.FontNormal.Print(_displayResult.DisplayValue, 0, -1 * _labelSide)

                    GL.GLPopMatrix()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Stream outline is drawn before the selection outline, so when both apply the selection
        ''' colour ends up on top.
        ''' </summary>
        Protected Overrides Sub DrawOverlay()
            If NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value Then
                DrawStreamOutline()

                DrawSelectionOutline()
            End If
        End Sub

        Private Sub DrawSelectionOutline()
            If HasState(0) Then
                Dim stopLineSize As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineThickness.Value
                ' The outline is drawn 2 units wider than the stopline thickness so it shows
                ' around the marking.
                BendArrowRenderer.DrawThickPolyline(_outline, SelectionColour, 2 + stopLineSize, NetconData.Camera)
            End If
        End Sub

        Private Sub DrawStreamOutline()
            If NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplineSignals.Value Then
                Dim stopLineSize As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineThickness.Value
                ' The colour comes from the first link's start phase state; when it is Nothing no
                ' stream outline is drawn.
                Dim streamColour As Colour = ControllerStreamView.GetStatusColour(stopline.FirstLink.GetStartPhaseState(), NetconDataTransyt.DataFileTransyt.TransytData.Options.ModelAndResults)

                If Not streamColour Is Nothing Then
                    If HasState(1) Then
                        streamColour = streamColour.BlendWithWhite()
                    End If

                    BendArrowRenderer.DrawThickPolyline(_outline, streamColour, 2 + stopLineSize, NetconData.Camera)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Needs at least ten stopline points and four line points. With positive thickness it
        ''' fills the two side bars (points 0,1,8,9 and 4,5,6,7) and outlines them unless hidden
        ''' items are shown; otherwise it draws thin lines from line point 0 to 1 and 2 to 3.
        ''' </summary>
        Public Shared Sub DrawBox(ByVal stopLineSize As Double, ByVal fillColour As Colour, ByVal vectorStopLine As Vector3D(), ByVal vectorLine As Vector3D())
            If stopLineSize > 0 Then ' Draw filled rectangle
                fillColour.ApplyGlColorWithAlpha(1)

                GL.GLBegin(GL.gl_QUADS)

                ' With start (0,0,0), end (10,0,0), direction (0,1,0), perpendicular (1,0,0),
                ' offset 0.5, setback 1, depth 2 and thickness 0.4, this quad runs (0.7,0.8),
                ' (0.7,2.8), (0.3,2.8), (0.3,0.8), a 0.4 wide bar around the start edge.
                GL.GLVertex3d([vectorStopLine](0).x, [vectorStopLine](0).y, [vectorStopLine](0).z)
                GL.GLVertex3d([vectorStopLine](1).x, [vectorStopLine](1).y, [vectorStopLine](1).z)
                GL.GLVertex3d([vectorStopLine](8).x, [vectorStopLine](8).y, [vectorStopLine](8).z)
                GL.GLVertex3d([vectorStopLine](9).x, [vectorStopLine](9).y, [vectorStopLine](9).z)

                GL.GLVertex3d([vectorStopLine](4).x, [vectorStopLine](4).y, [vectorStopLine](4).z)
                GL.GLVertex3d([vectorStopLine](5).x, [vectorStopLine](5).y, [vectorStopLine](5).z)
                GL.GLVertex3d([vectorStopLine](6).x, [vectorStopLine](6).y, [vectorStopLine](6).z)
                GL.GLVertex3d([vectorStopLine](7).x, [vectorStopLine](7).y, [vectorStopLine](7).z)
                GL.GLEnd()

                If Not App.Common.AppState.ShowHiddenItems Then
                    ' Draw outline
                    GL.GLBegin(GL.gl_LINE_LOOP)

                    GL.GLVertex3d([vectorStopLine](0).x, [vectorStopLine](0).y, [vectorStopLine](0).z)
                    GL.GLVertex3d([vectorStopLine](1).x, [vectorStopLine](1).y, [vectorStopLine](1).z)
                    GL.GLVertex3d([vectorStopLine](8).x, [vectorStopLine](8).y, [vectorStopLine](8).z)
                    GL.GLVertex3d([vectorStopLine](9).x, [vectorStopLine](9).y, [vectorStopLine](9).z)

                    GL.GLEnd()
                    GL.GLBegin(GL.gl_LINE_LOOP)

                    GL.GLVertex3d([vectorStopLine](4).x, [vectorStopLine](4).y, [vectorStopLine](4).z)
                    GL.GLVertex3d([vectorStopLine](5).x, [vectorStopLine](5).y, [vectorStopLine](5).z)
                    GL.GLVertex3d([vectorStopLine](6).x, [vectorStopLine](6).y, [vectorStopLine](6).z)
                    GL.GLVertex3d([vectorStopLine](7).x, [vectorStopLine](7).y, [vectorStopLine](7).z)
                    GL.GLEnd()
                End If
            Else
                ' GL_LINES pairs the vertices, so two separate segments are drawn: 0 to 1 and 2 to
                ' 3.
                GL.GLBegin(GL.gl_LINES)

                GL.GLVertex3d(vectorLine(0).x, vectorLine(0).y, vectorLine(0).z)
                GL.GLVertex3d(vectorLine(1).x, vectorLine(1).y, vectorLine(1).z)
                GL.GLVertex3d(vectorLine(2).x, vectorLine(2).y, vectorLine(2).z)
                GL.GLVertex3d(vectorLine(3).x, vectorLine(3).y, vectorLine(3).z)

                GL.GLEnd()
            End If
        End Sub

        ''' <summary>
        ''' Draws a patterned band over four points using the fixed pattern string. When dashed both
        ''' pattern colours are the foreground, otherwise the first colour is white.
        ''' </summary>
        Public Shared Sub DrawPatternedStrip(ByVal dashed As Boolean, ByVal foreground As Colour, ByVal vectorStopLine As Vector3D(), ByVal templates As BendArrowRenderer)
            foreground.ApplyGlColorWithAlpha(1)
            Dim vertices As String = "1,0,0,1,1,0,0,1,1,0,0,1,1,0,0,1"

            If dashed Then
                BendArrowRenderer.DrawPatternedBand([vectorStopLine](0), [vectorStopLine](1), [vectorStopLine](2), [vectorStopLine](3), vertices, foreground, foreground)
            Else
                BendArrowRenderer.DrawPatternedBand([vectorStopLine](0), [vectorStopLine](1), [vectorStopLine](2), [vectorStopLine](3), vertices, New Colour(255, 255, 255, 1, Colour.ColourSpace.Gdi), foreground)
            End If
        End Sub

        ''' <summary>
        ''' The fill is drawn only when the thickness is positive and dashed is True; the outline is
        ''' always drawn, in the background colour, over the fill.
        ''' </summary>
        Public Shared Sub DrawStrip(ByVal dashed As Boolean, ByVal stopLineSize As Double, ByVal vectorStopLine As Vector3D(), ByVal foreground As Colour, ByVal background As Colour)
            foreground.ApplyGlColorWithAlpha(1)

            If stopLineSize > 0 And dashed Then ' Draw filled rectangle
                GL.GLBegin(GL.gl_QUADS)

                GL.GLVertex3d([vectorStopLine](0).x, [vectorStopLine](0).y, [vectorStopLine](0).z)
                GL.GLVertex3d([vectorStopLine](1).x, [vectorStopLine](1).y, [vectorStopLine](1).z)
                GL.GLVertex3d([vectorStopLine](2).x, [vectorStopLine](2).y, [vectorStopLine](2).z)
                GL.GLVertex3d([vectorStopLine](3).x, [vectorStopLine](3).y, [vectorStopLine](3).z)
                GL.GLEnd()
            End If

            background.ApplyGlColorWithAlpha(1)

            ' Draw outline
            GL.GLBegin(GL.gl_LINE_LOOP)

            GL.GLVertex3d([vectorStopLine](0).x, [vectorStopLine](0).y, [vectorStopLine](0).z)
            GL.GLVertex3d([vectorStopLine](1).x, [vectorStopLine](1).y, [vectorStopLine](1).z)
            GL.GLVertex3d([vectorStopLine](2).x, [vectorStopLine](2).y, [vectorStopLine](2).z)
            GL.GLVertex3d([vectorStopLine](3).x, [vectorStopLine](3).y, [vectorStopLine](3).z)

            GL.GLEnd()
        End Sub


#End Region

#Region " Properties "

        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return _parentLink
            End Get
        End Property

        Public ReadOnly Property ParentLink As ViewObjectLink
            Get
                Return _parentLink
            End Get
        End Property

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconView
            End Get
        End Property

        Protected ReadOnly Property NetconDataTransyt As TransytNetconView
            Get
                Return _netconView
            End Get
        End Property

        ''' <summary>
        ''' Casts the base class's diagram object, so it throws InvalidCastException if that object
        ''' is not a JunctionNode.
        ''' </summary>
        Public ReadOnly Property stopline As JunctionNode
            Get
                Return DirectCast(_diagramObject, JunctionNode)
            End Get
        End Property

        Public ReadOnly Property links As ICollection(Of ViewObjectLink)
            Get
                Return Me._links.Values
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList2D As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property HasDisplayList3D As Boolean
            Get
                Return True
            End Get
        End Property

#End Region ' Properties

#Region " Constructor "

        ''' <summary>
        ''' Each of the junction node's links is looked up by ID in the parent link's world;
        ''' Dictionary.Add throws ArgumentException if two links share an ID.
        ''' </summary>
        Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As ViewObjectLink, ByVal stoplineIn As JunctionNode)
            MyBase.New(netconDataIn, stoplineIn)

            _parentLink = parentIn
            _netconView = netconDataIn

            ' The bounding quad is registered here once; later layouts only move its vertices.
            MyBase.CollisionObject.AddShape(_boundingQuad)

            For Each link As DiagramLink In stoplineIn.links
                Me._links.Add(link.ID, parentIn.ParentWorld.FindLink(link.ID))
            Next
        End Sub

#End Region ' Constructor

#Region " Overridden from GenericScreenObjects "

        ''' <summary>
        ''' After this runs _links is Nothing, so the links property and anything using it, such as
        ''' layout, dragging and the description, must not be called.
        ''' </summary>
        Protected Overrides Sub ClearReferences()
            MyBase.ClearReferences()

            _parentLink = Nothing
            _netconView = Nothing

            Me._links = Nothing
        End Sub

#End Region ' Overridden from GenericScreenObjects

#Region " Implement IModifiableObject "
        Public Overrides Sub LogMove(ByVal dragterminator As PickInput)
            EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Stopline Move"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        End Sub

        ''' <summary>
        ''' Returns an empty list unless the stopline was hit while selected or ctrl is held.
        ''' Otherwise each shared link's end bend gets the same delta: mouse down at (1,1,0) and up
        ''' at (3,2,0) moves every end bend by (2,1,0).
        ''' </summary>
        Public Overrides Function GetDragItems(ByVal ctrl As Boolean, ByVal mouseDownLocationIn As PickInput, ByVal mouseUp As PickInput) As List(Of MoveRequest)
            Dim changeObjectCommands As New List(Of MoveRequest)

            If HitSelected Or ctrl Then
                Dim deltaMovement As Vector3D = mouseUp.IntersectPoint - mouseDownLocationIn.IntersectPoint

                For Each viewObjectLink As ViewObjectLink In Me.links
                    changeObjectCommands.Add(TransytNetconView.CreateMovableItem(viewObjectLink.line.EndBend, deltaMovement, Grade.Medium))
                Next
            End If

            Return changeObjectCommands
        End Function

#End Region ' Implement IModifiableObject

#Region " Implement I2DModifiableObject "

        ''' <summary>
        ''' Uses the outer corners of the strip and side bars; in the example from DrawBox this is
        ''' (0.7,0.8), (0.7,3.2), (9.3,3.2), (9.3,0.8).
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()
            _boundingQuad.Vertex0 = _boxPoint0
            _boundingQuad.Vertex1 = _boxPoint2
            _boundingQuad.Vertex2 = _boxPoint3
            _boundingQuad.Vertex3 = _boxPoint5
            CollisionObject.RecalculateBounds()
        End Sub


        ''' <summary>
        ''' Must run before drawing and before UpdateCollisionBounds, since both read the points,
        ''' label and colour computed here.
        ''' </summary>
        Protected Overrides Sub ComputeLayout()
            Me._visible = NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value

            ' Starts True, so a stopline with no links is hidden too.
            Dim allPedestrian As Boolean = True

            For Each viewObjectLink As ViewObjectLink In Me.links
                ' A link keeps the stopline visible unless it is pedestrian and also shows the
                ' pedestrian double head; only when every link meets both is the stopline hidden.
                If Not (viewObjectLink.link.xDataNodeItemLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian And viewObjectLink.link.xDataNodeItemLink.Netcon.ShowPedDoubleHead.Value) Then
                    allPedestrian = False
                End If
            Next

            If allPedestrian Then
                Me._visible = False
            End If

            Dim perpendicularOffset As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineOffset
            Dim stoplineDepth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineDepth
            Dim stoplineSetback As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineSetback

            ' Start-side points move inward along the perpendicular by the offset and end-side
            ' points move back by it. Both are pushed along the direction by the setback, and the
            ' far pair by the depth as well: with the DrawBox example values they come to (0.5,1),
            ' (0.5,3), (9.5,3), (9.5,1).
            _linePoint0 = stopline.VertexStart + stopline.VectorPerpendicular * perpendicularOffset + stopline.VectorDirection * stoplineSetback
            _linePoint1 = stopline.VertexStart + stopline.VectorPerpendicular * perpendicularOffset + stopline.VectorDirection * (stoplineDepth + stoplineSetback)
            _linePoint2 = stopline.VertexEnd - stopline.VectorPerpendicular * perpendicularOffset + stopline.VectorDirection * (stoplineDepth + stoplineSetback)
            _linePoint3 = stopline.VertexEnd - stopline.VectorPerpendicular * perpendicularOffset + stopline.VectorDirection * stoplineSetback

            Dim stopLineSize As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineThickness.Value
            ' Halved so that each box point sits half the thickness either side of the line
            ' points, giving a total width equal to the thickness.
            stopLineSize /= 2

            _boxPoint0 = _linePoint0 - stopline.VectorDirection * stopLineSize + stopline.VectorPerpendicular * stopLineSize
            _boxPoint1 = _linePoint1 - stopline.VectorDirection * stopLineSize + stopline.VectorPerpendicular * stopLineSize

            _boxPoint2 = _linePoint1 + stopline.VectorDirection * stopLineSize + stopline.VectorPerpendicular * stopLineSize
            _boxPoint3 = _linePoint2 + stopline.VectorDirection * stopLineSize - stopline.VectorPerpendicular * stopLineSize

            _boxPoint4 = _linePoint2 - stopline.VectorDirection * stopLineSize - stopline.VectorPerpendicular * stopLineSize
            _boxPoint5 = _linePoint3 - stopline.VectorDirection * stopLineSize - stopline.VectorPerpendicular * stopLineSize

            _boxPoint6 = _linePoint3 - stopline.VectorDirection * stopLineSize + stopline.VectorPerpendicular * stopLineSize
            _boxPoint7 = _linePoint2 - stopline.VectorDirection * stopLineSize + stopline.VectorPerpendicular * stopLineSize

            _boxPoint8 = _linePoint1 - stopline.VectorDirection * stopLineSize - stopline.VectorPerpendicular * stopLineSize

            _boxPoint9 = _linePoint0 - stopline.VectorDirection * stopLineSize - stopline.VectorPerpendicular * stopLineSize
            ' Halfway along the far edge of the strip and 0.2 further along the direction: (5,3.2)
            ' + (0,0.2) = (5,3.4) in the example.
            _labelPosition = _boxPoint2 + (_boxPoint3 - _boxPoint2) / 2 + stopline.VectorDirection * 0.2

            ' The polyline goes line point 0, 1, 2, 3 and then back through 2 and 1, with points 0
            ' and 3 repeated, and is used for both the stream and the selection outline.
            _outline = New List(Of Vector3D)
            _outline.Add(_linePoint0)
            _outline.Add(_linePoint0)
            _outline.Add(_linePoint1)
            _outline.Add(_linePoint2)
            _outline.Add(_linePoint3)
            _outline.Add(_linePoint3)
            _outline.Add(_linePoint2)
            _outline.Add(_linePoint1)

            _angle = stopline.VectorPerpendicular.SignedAngleX(New Vector3D(0, 1, 0))

            ' When the camera faces away from the perpendicular, the label turns by pi and moves
            ' to the other side so it stays readable.
            If Not NetconData.Camera.IsFacing(stopline.VectorPerpendicular) Then
                _labelSide = -1
                _angle += Math.PI
            Else
                _labelSide = 1
            End If

            ' For a saturation-flow path on a give-way link, the label is built here instead of by
            ' GetDisplayResult: "<max flow at give-way>g", plus "/<saturation flow>" when flow is
            ' restricted. Its numeric value is 0.
            If NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value.EndsWith("SaturationFlow") Then
                If ParentLink.link.xDataNodeItemLink.IsGiveWay.Value Then
                    If Not ParentLink.link.xDataNodeItemLink.HasRestrictedFlow.Value Then
                        _displayResult = New FlowLabelFactory.DisplayResult(Translator.Translate("Saturation Flow"), String.Format("{0}g", FlowLabelFactory.BuildDisplayResult(ParentLink.link.xDataNodeItemLink.GiveWayData.MaxFlowAtGiveWay, False, NetconData.DataFile, Nothing).DisplayValue), Nothing, 0)
                    Else
                        _displayResult = New FlowLabelFactory.DisplayResult(Translator.Translate("Saturation Flow"), String.Format("{0}g/{1}", FlowLabelFactory.BuildDisplayResult(ParentLink.link.xDataNodeItemLink.GiveWayData.MaxFlowAtGiveWay, False, NetconData.DataFile, Nothing).DisplayValue, FlowLabelFactory.BuildDisplayResult(ParentLink.link.xDataNodeItemLink.SaturationFlow, False, NetconData.DataFile, Nothing).DisplayValue), Nothing, 0)
                    End If

                Else
                    _displayResult = FlowLabelFactory.GetDisplayResult(ParentLink.link.XDataNodeItem, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextEUnits.Value, NetconData.DataFile.TimeSegmentManager.CurrentTimeSegment, NetconData.DataFile, Nothing)
                End If

            Else
                _displayResult = FlowLabelFactory.GetDisplayResult(ParentLink.link.XDataNodeItem, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextEUnits.Value, NetconData.DataFile.TimeSegmentManager.CurrentTimeSegment, NetconData.DataFile, Nothing)
            End If

            ' Without the override the stopline takes the parent link's colour, which
            ' DrawDisplayList2D replaces with the foreground colour when it is black.
            If NetconDataTransyt.GraphicsOptionsFileTransyt.OverrideStoplineColour.Value Then
                _colour = NetconDataTransyt.GraphicsOptionsFileTransyt.StoplineColour.Value
            Else
                _colour = ParentLink.link.colour
            End If
        End Sub


#End Region ' Implement I2DModifiableObject

#Region " Implement ISelectableObject "

        ''' <summary>
        ''' Builds a prefix chosen by link count, the link IDs joined by ", ", a blank line, and
        ''' then the first link's saturation flow with units. For example, two links A and B give
        ''' "Stopline for Links: A, B". With no links the singular prefix is used with no IDs.
        ''' </summary>
        Public Overrides Function GetDescription(Optional ByVal contextMenuObject As DiagramElement = Nothing) As String
            Dim returnValue As String = ""

            If links.Count > 1 Then
                returnValue = Translator.Translate("Stopline for Links: ")
            Else
                returnValue = Translator.Translate("Stopline for Link: ")
            End If

            Dim first As Boolean = True

            For Each link As ViewObjectLink In links
                If Not first Then
                    returnValue &= ", "
                End If

                returnValue &= link.link.ID

                first = False
            Next

            returnValue &= vbCrLf & vbCrLf

            returnValue &= String.Format(Translator.Translate("Saturation Flow: {0}"), DataItemEditorFactory.Create(NetconDataTransyt.DataFile, stopline.FirstLink.xDataNodeItemLink.SaturationFlow).DisplayValueWithUnits)

            Return returnValue
        End Function

#End Region ' Implement ISelectableObject


    End Class
End Namespace
