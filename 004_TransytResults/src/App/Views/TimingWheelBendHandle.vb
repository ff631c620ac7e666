' Draws a green knob just above a timing wheel and lets a left-button drag on it resize the wheel.
' Layout puts the knob on the wheel's upward axis, 0.8 beyond the outer circle, and
' UpdateCollisionBounds recentres the single hit circle on it. During a drag the handle writes a
' new TimingWheelScale to the parent TimingWheelView and moves itself to the resulting outer
' radius. It then asks the parent's diagram object to recalculate, so the wheel and the knob
' change size together.
Namespace App.Views
Friend Class TimingWheelBendHandle
    Inherits DiagramRendering.DiagramElement
    Private netconView As TransytNetconView
    Private parentWheel As TimingWheelView
    Private hitCircle As ArrowStyling.BoundingCircle

    Public Sub New(netconDataIn As TransytNetconView, parentIn As TimingWheelView, timingWheelStageIn As TransytDiagram.TimingWheelBend)
        MyBase.New(netconDataIn, timingWheelStageIn)
        hitCircle = New ArrowStyling.BoundingCircle()


        netconView = netconDataIn
        parentWheel = parentIn
        CollisionObject.AddShape(hitCircle)
    End Sub
    Protected Overrides ReadOnly Property NetconData As DiagramRendering.NetconDataBase
        Get
            Return Me.netconView
        End Get
    End Property
    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return TryCast(Me.netconView, TransytNetconView)
        End Get
    End Property
    Public Overrides ReadOnly Property Parent As DiagramRendering.DiagramElement
        Get
            Return Me.parentWheel
        End Get
    End Property
    Public ReadOnly Property ParentTimingWheel As TimingWheelView
        Get
            Return Me.parentWheel
        End Get
    End Property
    Public ReadOnly Property TimingWheelBend As TransytDiagram.TimingWheelBend
        Get
            Return Me._diagramObject
        End Get
    End Property
    Protected Overrides Sub ClearReferences()
        netconView = Nothing
        parentWheel = Nothing
    End Sub
    Protected Overrides Sub UpdateCollisionBounds()

        hitCircle.sphereCenter = Me.TimingWheelBend.position
        ' The hit radius of 1.0 is wider than the 0.8 disc drawn in Draw, so the knob can be
        ' picked slightly outside its visible edge.
        hitCircle.Radius = 1.0
        CollisionObject.RecalculateBounds()
    End Sub
    Protected Overrides Sub ComputeLayout()

        ' For a wheel centred at (5, 5, 0) with outer radius 10 the knob lands at (5, 15.8, 0);
        ' its x always equals the centre's x.
        Me.TimingWheelBend.position = Me.ParentTimingWheel.timingwheel.position.Value + New Framework.GenericClasses.Geometry.Vector3D(0, 1, 0) * (ParentTimingWheel.OuterCircleRadius + 0.8)
    End Sub
    Protected Overrides Sub Draw()
        OpenGL.GL.GLPushMatrix()
        ' The selection ring is drawn only when state 0 is set and the handle is hit-selected; the
        ' disc below is drawn in every case.
        If Me.HasState(0, Nothing) And Me.HitSelected Then
            DiagramRendering.BendArrowRenderer.DrawRingStrip(Me.TimingWheelBend.position, Me.SelectionColour, 0.8, 2, 0, Me.NetconData.Camera)
        End If

        Dim knobColour As New App.Utilities.Colour(Color.Green)
        ' State 1 lightens the green knob toward white.
        If Me.HasState(1, Nothing) Then
            knobColour = knobColour.BlendWithWhite()
        End If
        knobColour.ApplyGlColorWithAlpha(1)
        DiagramRendering.BendArrowRenderer.DrawDiscWithOutline(Me.TimingWheelBend.position, 0.8, 10)


        OpenGL.GL.GLPopMatrix()

    End Sub
    Public Overrides Sub OnDrag(ByVal startInput As ArrowStyling.PickInput, ByVal currentInput As ArrowStyling.PickInput)
        If currentInput.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        Else : Me.NetconData.OpenGLView.OpenGLSurface.Cursor = Windows.Forms.Cursors.SizeNS
        End If

        ' Both pick points come from the same drag, so dragDelta is the whole distance since the
        ' drag began, not since the previous OnDrag call; each call applies that full distance to
        ' the scale again.
        Dim dragDelta As Framework.GenericClasses.Geometry.Vector3D = currentInput.IntersectPoint - startInput.IntersectPoint
        Dim currentOffset As Framework.GenericClasses.Geometry.Vector3D = Me.TimingWheelBend.position - Me.ParentTimingWheel.timingwheel.position.RawValue
        Dim mouseOffset As Framework.GenericClasses.Geometry.Vector3D = currentInput.IntersectPoint - Me.ParentTimingWheel.timingwheel.position.RawValue


        ' CInt rounds the pointer's height above the centre. A height of 13.4 becomes 13 and
        ' resets the wheel to its default radius at scale 1.0, while 13.6 becomes 14 and takes the
        ' resize branch. A pointer below the centre always resets.
        If CInt(mouseOffset.y) < 14 Then
            Me.TimingWheelBend.position = Me.ParentTimingWheel.timingwheel.position.RawValue + New Framework.GenericClasses.Geometry.Vector3D(0, 1, 0) * (ParentTimingWheel.TimingWheelDefaultOuterRadiusSize + 0.8)
            Me.ParentTimingWheel.TimingWheelScale = 1.0
        Else
            ' The wheel shrinks when the pointer is nearer the centre than the knob, no lower than
            ' the reset scale 1.0, and grows otherwise.
            If (currentOffset.Length() > mouseOffset.Length()) Then
                Me.ParentTimingWheel.TimingWheelScale = Math.Max(1.0, Me.ParentTimingWheel.TimingWheelScale - dragDelta.Length())
            Else
                Me.ParentTimingWheel.TimingWheelScale += dragDelta.Length()
            End If
            ' OuterCircleRadius is read after the scale was written, so the knob follows the
            ' wheel's new size.
            Me.TimingWheelBend.position = Me.ParentTimingWheel.timingwheel.position.RawValue + New Framework.GenericClasses.Geometry.Vector3D(0, 1, 0) * (ParentTimingWheel.OuterCircleRadius + 0.8)

        End If

        ' Writes the knob's x, which was computed from the wheel's RawValue, into the wheel's
        ' Value position.
        Me.ParentTimingWheel.timingwheel.position.Value.x = Me.TimingWheelBend.position.x

        ' The parent view's diagram object is recalculated after every drag step, including a
        ' reset.
        Me.ParentTimingWheel.Parent.DiagramObject.Recalculate()


    End Sub
End Class
End Namespace
