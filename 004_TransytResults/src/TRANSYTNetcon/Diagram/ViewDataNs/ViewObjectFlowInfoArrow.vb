' Draws one flow arrow and its text label beside a flow info box, in dark green, using
' immediate-mode OpenGL. All placement comes from the parent box: the frame in _arrowFrame, the
' sizes that LayoutArrows writes, and the VerticalOffset it assigns to this arrow, so LayoutArrows
' must run before Draw. Render skips arrows whose model is hidden, and the label text is chosen by
' the view's display mode. After ClearReferences the element cannot draw, since Draw dereferences
' the cleared parent and model.
Imports DiagramRendering
Imports Framework.GenericClasses.Geometry

Namespace TRANSYTNetcon.Diagram.ViewDataNs
    Public Class ViewObjectFlowInfoArrow
        Inherits DiagramElement
        Public VerticalOffset As Double = 0
        Private _netconData As App.Views.TransytNetconView = Nothing
        Private _parentBox As ViewObjectFlowInfoBox
        Private _boundingQuad As New ArrowStyling.BoundingQuad
        Private _flowInfoArrow As DiagramModel.FlowInfoArrow = Nothing
        Public ReadOnly Property FlowInfoArrow As DiagramModel.FlowInfoArrow
            Get
                Return _flowInfoArrow
            End Get

        End Property
        Public Overrides ReadOnly Property Parent As DiagramElement
            Get
                Return _parentBox
            End Get
        End Property
        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property
        Public Sub New(ByVal netconDataIn As App.Views.TransytNetconView, parentIn As ViewObjectFlowInfoBox, ByVal diagramFlowInfoArrowIn As DiagramModel.FlowInfoArrow)
            MyBase.New(netconDataIn, diagramFlowInfoArrowIn)
            _netconData = netconDataIn
            _parentBox = parentIn
            _flowInfoArrow = diagramFlowInfoArrowIn

            CollisionObject.AddShape(_boundingQuad)
        End Sub
#Region "Manage Framework Class Instances Protected Overrides Sub"
        Protected Overrides Sub ClearReferences()
            _netconData = Nothing
            _parentBox = Nothing
            _boundingQuad = Nothing
            _flowInfoArrow = Nothing
        End Sub
#End Region
#Region "Selection Protected Overrides Sub"
        ''' <summary>
        ''' Called at the start of each Draw. It re-enables picking and runs ComputeLayout, which
        ''' does nothing in this class.
        ''' </summary>
        Public Sub ClearHighlight()
            CollisionObject.IsDisabled = False

            ComputeLayout()
        End Sub
#End Region
        Public Overrides Sub Render()
            If FlowInfoArrow.Visible = True Then
                MyBase.Render()
            End If
        End Sub
#Region "Render Protected Overrides Sub"


        Protected Overrides Sub Draw()
            ClearHighlight()
            ' The local names do not match the sizes they hold: box_textHeight is ArrowHeadSize,
            ' box_borderWidth is ArrowLength, box_borderheight is BoxWidth and
            ' box_ScaleWorldToView is ArrowWidth.
            Dim vectorBox As Vector3D = _parentBox._arrowFrame.Position
            Dim flowBoxDirection As Vector3D = _parentBox._arrowFrame.DirectionVector
            Dim flowBoxYVector As Vector3D = _parentBox._arrowFrame.PerpendicularVector
            Dim box_textHeight As Double = _parentBox.ArrowHeadSize
            Dim box_borderWidth As Double = _parentBox.ArrowLength
            Dim box_borderheight As Double = _parentBox.BoxWidth

            Dim box_ScaleWorldToView As Double = _parentBox.ArrowWidth


            ' The arrow direction crossed with +Z, a vector at right angles to the arrow in the
            ' drawing plane. It is used to spread the base of the head.
            Dim flowArrowDirection As Vector3D = _flowInfoArrow.Direction.Cross(New Vector3D(0, 0, 1))
            OpenGL.GL.GLPushMatrix()
            Dim vertexFillColour As New App.Utilities.Colour(Color.FromArgb(0, 100, 0))
            vertexFillColour.ApplyGlColorWithAlpha(1)

            ' With the sizes LayoutArrows sets, the stem runs 11.6 units along the box direction
            ' from pt1, then bends 2.9 units along the arrow direction to pt4. pt3 equals pt2, so
            ' the middle segment has zero length.
            Dim arrowPt1 As Vector3D = vectorBox + flowBoxYVector * VerticalOffset
            Dim arrowPt2 As Vector3D = vectorBox + flowBoxYVector * VerticalOffset + flowBoxDirection * box_borderheight
            Dim arrowPt3 As Vector3D = arrowPt2
            Dim arrowPt4 As Vector3D = arrowPt2 + _flowInfoArrow.Direction * box_borderWidth

            Dim arrowHead1 As Vector3D = Nothing
            Dim arrowHead2 As Vector3D = Nothing
            Dim arrowHead3 As Vector3D = Nothing
            ' The head's base spans 1.45 on either side of pt4 and its tip lies 1.45 beyond pt4,
            ' giving a head 2.9 wide and 1.45 long.
            arrowHead1 = arrowPt4 - flowArrowDirection * box_textHeight
            arrowHead2 = arrowPt4 + flowArrowDirection * box_textHeight
            arrowHead3 = arrowPt4 + _flowInfoArrow.Direction * box_textHeight

            ' The filled head is drawn first, then an outline pass. GL_LINES joins vertices in
            ' pairs, which is why each inner point is sent twice.
            OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
            OpenGL.GL.GLVertex2d(arrowHead1.x, arrowHead1.y)
            OpenGL.GL.GLVertex2d(arrowHead2.x, arrowHead2.y)
            OpenGL.GL.GLVertex2d(arrowHead3.x, arrowHead3.y)
            OpenGL.GL.GLEnd()

            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
            OpenGL.GL.GLVertex2d(arrowPt1.x, arrowPt1.y)
            OpenGL.GL.GLVertex2d(arrowPt2.x, arrowPt2.y)
            OpenGL.GL.GLVertex2d(arrowPt2.x, arrowPt2.y)
            OpenGL.GL.GLVertex2d(arrowPt3.x, arrowPt3.y)
            OpenGL.GL.GLVertex2d(arrowPt3.x, arrowPt3.y)
            OpenGL.GL.GLVertex2d(arrowPt4.x, arrowPt4.y)

            OpenGL.GL.GLVertex2d(arrowHead1.x, arrowHead1.y)
            OpenGL.GL.GLVertex2d(arrowHead2.x, arrowHead2.y)
            OpenGL.GL.GLVertex2d(arrowHead2.x, arrowHead2.y)
            OpenGL.GL.GLVertex2d(arrowHead3.x, arrowHead3.y)
            OpenGL.GL.GLVertex2d(arrowHead3.x, arrowHead3.y)
            OpenGL.GL.GLVertex2d(arrowHead1.x, arrowHead1.y)
            OpenGL.GL.GLEnd()
            OpenGL.GL.GLPopMatrix()

            OpenGL.GL.GLPushMatrix()
            Dim flowBoxDirectionInvert As Vector3D = Nothing
            flowBoxDirectionInvert = _parentBox._arrowFrame.DirectionVector

            ' SignedAngleX measures the label angle between the box direction and +Y. The rotation
            ' applied below is this angle in degrees minus 90, so an angle of pi/2 gives no
            ' rotation.
            Dim box_textDirectionAngle As Double = flowBoxDirectionInvert.SignedAngleX(New Vector3D(0, 1, 0))
            Dim arrowText_boxSpace As Double = 1.8
            Dim arrowText_rotationFlip As Integer = 1

            ' The label starts half a unit along the box direction from the stem's start.
            Dim textBox As Vector3D = arrowPt1 + flowBoxDirectionInvert * 0.5
            ' When IsFacing returns True, the label turns a further 180 degrees and prints with
            ' flip -1.
            If NetconData.Camera.IsFacing(flowBoxDirectionInvert) = True Then
                arrowText_rotationFlip = -1
                box_textDirectionAngle += Math.PI
            Else
                arrowText_rotationFlip = 1
            End If
            OpenGL.GL.GLTranslated(textBox.x, textBox.y, 0)

            OpenGL.GL.GLRotated(-90 + ((box_textDirectionAngle * 180) / Math.PI), 0, 0, 1)
            ' The two scalings compound: with ArrowWidth at 2.9 and the 1.8 factor, the text is
            ' drawn at 5.22 times its unscaled size.
            OpenGL.GL.GLScaled(box_ScaleWorldToView, box_ScaleWorldToView, box_ScaleWorldToView)
            OpenGL.GL.GLScaled(arrowText_boxSpace, arrowText_boxSpace, arrowText_boxSpace)

            Dim flowInfoArrowInfoString As String = ""
            ' Option2 and any unmatched mode leave the string empty, so only the trailing space is
            ' printed. The other modes read the model arrow's value through its default indexed
            ' property, for the Normal, Bus, Tram or Total kind.
            Select Case _netconData.GraphicsOptionsTransyt.DisplayMode
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option0
                    flowInfoArrowInfoString = _flowInfoArrow(DiagramModel.FlowInfoArrow.ValidatorKind.Normal)
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option1
                    flowInfoArrowInfoString = _flowInfoArrow(DiagramModel.FlowInfoArrow.ValidatorKind.Bus)
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option2
                    flowInfoArrowInfoString = ""
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option3
                    flowInfoArrowInfoString = _flowInfoArrow(DiagramModel.FlowInfoArrow.ValidatorKind.Tram)
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option4
                    flowInfoArrowInfoString = _flowInfoArrow(DiagramModel.FlowInfoArrow.ValidatorKind.Total)
            End Select


            NetconData.OpenGLView.FontNormal.Print(flowInfoArrowInfoString & " ", arrowText_rotationFlip, -1)


            OpenGL.GL.GLPopMatrix()

        End Sub

#End Region
#Region "Pick Protected Overrides Sub"

        Protected Overrides Sub UpdateCollisionBounds()

        End Sub
#End Region
#Region "Select Protected Overrides Sub"
        Protected Overrides Sub ComputeLayout()
        End Sub

#End Region
    End Class
End Namespace
