' Draws a disc on a timing wheel's outer circle at a stage's start time and lets a left-button
' drag rotate the whole stage plan round the cycle. OnBeginChange records the start time, sets the
' drag flag and writes one audit event. Each OnDrag moves the disc along the outer circle, turns
' the pointer angle into seconds and shifts every resultant stage by the difference from the
' current start time. It then asks the parent's diagram to recalculate, and OnEndChange clears the
' flag. While dragging, Draw labels the total offset since the drag began.
Imports SignalModel
Namespace App.Views
Friend Class TimingWheelStageHandle
    Inherits DiagramRendering.DiagramElement
    Private netconView As TransytNetconView
    Private parentWheel As TimingWheelView
    Private hitCircle As ArrowStyling.BoundingCircle
    Private dragStartTime As Int32
    Private isDragging As Boolean
    Public Sub New(netconDataIn As TransytNetconView, parentIn As TimingWheelView, timinghweelStageIn As TransytDiagram.TimingWheelBend)
        MyBase.New(netconDataIn, timinghweelStageIn)
        hitCircle = New ArrowStyling.BoundingCircle()
        dragStartTime = 0
        isDragging = False
        parentWheel = parentIn
        netconView = netconDataIn
        CollisionObject.AddShape(hitCircle)
        Me.TimingWheelStage.position = Me.ParentTimingWheel.timingwheel.GetPointOnCircle(ParentTimingWheel.timingwheel.position.Value, TimingWheelStage.StageStartTime, ParentTimingWheel.OuterCircleRadius)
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
    Public ReadOnly Property TimingWheelStage As TransytDiagram.TimingWheelBend
        Get
            Return Me._diagramObject
        End Get
    End Property
    Protected Overrides Sub ClearReferences()
        netconView = Nothing
        parentWheel = Nothing
    End Sub
    Protected Overrides Sub UpdateCollisionBounds()
        ' The hit circle matches the drawn disc's radius, TimingWheelBendSize.
        hitCircle.Radius = Me.ParentTimingWheel.TimingWheelBendSize
        hitCircle.sphereCenter = Me.TimingWheelStage.position
        CollisionObject.RecalculateBounds()
    End Sub
    ''' <summary>
    ''' Empty: the disc's position is set only in the constructor and in OnDrag.
    ''' </summary>
    Protected Overrides Sub ComputeLayout()
    End Sub
    Protected Overrides Sub Draw()
        OpenGL.GL.GLPushMatrix()


        ' Under state 0 the disc is red and, during a drag, labelled with the offset; otherwise it
        ' is black, lightened toward white under state 1.
        If Me.HasState(0, Nothing) Then
            OpenGL.GL.GLColor3f(1, 0, 0)
            If isDragging Then
                Me.DrawOffsetChange()
            End If
        Else
            Dim wheelColour As New App.Utilities.Colour(Color.Black)
            If Me.HasState(1, Nothing) Then
                wheelColour = wheelColour.BlendWithWhite()
            End If
            wheelColour.ApplyGlColorWithAlpha(1)
        End If

        DiagramRendering.BendArrowRenderer.DrawDiscWithOutline(Me.TimingWheelStage.position, Me.ParentTimingWheel.TimingWheelBendSize, 10)


        OpenGL.GL.GLPopMatrix()
    End Sub

    Public Overrides Sub OnBeginChange(pickInput As ArrowStyling.PickInput)
        dragStartTime = TimingWheelStage.StageStartTime
        isDragging = True

        Dim msg As String = Localisation.Translator.Translate("Timing wheel: Stage offset changed.")
        Dim detail As String = String.Format(Localisation.Translator.Translate("Controller Stream: {0}"), TimingWheelStage.ParentTimingWheel.xControllerstream.UniqueID.Value)
        AuditTrail.EventLogHelper.LogEvent(Me.NetconData.DataFile, msg, detail, Framework.DataFileNS.EventLogging.EnumEventType.None)
    End Sub
    Public Overrides Sub OnEndChange(pickInput As ArrowStyling.PickInput)
        isDragging = False
    End Sub
    Public Overrides Sub OnDrag(ByVal startInput As ArrowStyling.PickInput, ByVal currentInput As ArrowStyling.PickInput)
        If currentInput.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        Else : System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Hand
        End If

        ' The disc keeps to OuterCircleRadius, in the pointer's direction from the centre.
        Dim position As Framework.GenericClasses.Geometry.Vector3D = (currentInput.IntersectPoint - Me.ParentTimingWheel.timingwheel.position.Value).Normalized() * Me.ParentTimingWheel.OuterCircleRadius
        Dim newPositionVector = Me.ParentTimingWheel.timingwheel.position.Value + position
        Me.TimingWheelStage.position = newPositionVector

        ''''calcultions
        Dim xOffset = Me.ParentTimingWheel.timingwheel.position.Value.x - currentInput.IntersectPoint.x
        ' The angle follows the line handle's convention: zero straight above the centre, growing
        ' clockwise with +y up, and brought into [0°, 360°) by NormaliseAngle.
        Dim angle = Math.Atan2(Me.ParentTimingWheel.timingwheel.position.Value.y - currentInput.IntersectPoint.y, xOffset) + (Math.PI / 2)
        angle = Me.NormaliseAngle(angle)
        ' For example, a 100-second cycle and a pointer straight below the centre give 180°, so
        ' seconds is 50.
        Dim seconds As Int32 = CInt(angle * Me.ParentTimingWheel.timingwheel.xControllerstream.CycleTime.Value / (2 * Math.PI))

        ' The shift is relative to the current start time, which ShiftStages updates. A start of
        ' 10 dragged to 50 shifts all stages by 40, and a further OnDrag at the same point shifts
        ' them by 0.
        Me.ShiftStages(seconds - TimingWheelStage.StageStartTime)
        ParentTimingWheel.Parent.DiagramObject.Recalculate()

    End Sub
    Private Sub ShiftStages(secondsChange As Int32)
        Dim signalData = ParentTimingWheel.timingwheel.ControllerStream.SignalData

        For Each stage In signalData.ResultantStages
            ' Every resultant stage moves by the same number of seconds, end before start, each
            ' wrapped by WrapToCycle.
            stage.EndTime = signalData.WrapToCycle(stage.EndTime + secondsChange)
            stage.StartTime = signalData.WrapToCycle(stage.StartTime + secondsChange)

            ' The handle's own StageStartTime is taken from the stage with the matching index,
            ' after wrapping, so the next OnDrag measures from it.
            If stage.Index = TimingWheelStage.CurrentStageIndex Then
                TimingWheelStage.StageStartTime = stage.StartTime
            End If
        Next
        ' Start times are updated before the model is saved.
        signalData.UpdateStartTimes()
        signalData.SaveToModel()

    End Sub
    ''' <summary>
    ''' Converts radians to degrees, remaps them, and converts back. For the Atan2 + π/2 input range
    ''' (-90°, 270°], the result lies in [0°, 360°). Exact values of 0° and 180° pass through
    ''' unchanged. For example, 57.3° becomes 302.7° and -30° becomes 30°.
    ''' </summary>
    Private Function NormaliseAngle(angleIn As Double) As Double
        angleIn *= 57.29577951308232

        If angleIn > 180 Then
            angleIn = 360 - angleIn
        ElseIf angleIn < 0 Then
            angleIn = -angleIn
        ElseIf (angleIn < 180 And angleIn >= 90) Then
            angleIn = 360 - angleIn
        ElseIf (angleIn < 90 And angleIn > 0) Then
            angleIn = 360 - angleIn
        End If


        Return angleIn * Math.PI / 180.0
    End Function
    Private Sub DrawOffsetChange()
        ' The label shows the raw difference from the start time recorded in OnBeginChange, and
        ' positive values get no plus sign; 10 dragged to 50 shows "(40)".
        Dim offsetChange = Me.TimingWheelStage.StageStartTime - dragStartTime
        Dim angle = Me.GetStageAngle()
        ' The offset text sits half a TimingWheelOffset outside OuterCircleRadius, in the disc's
        ' direction from the centre.
        Dim X = Me.ParentTimingWheel.timingwheel.position.Value.x + (Me.ParentTimingWheel.OuterCircleRadius + Me.ParentTimingWheel.TimingWheelOffset / 2) * Math.Cos(angle)
        Dim Y = Me.ParentTimingWheel.timingwheel.position.Value.y + (Me.ParentTimingWheel.OuterCircleRadius + Me.ParentTimingWheel.TimingWheelOffset / 2) * Math.Sin(angle)
        Dim change = String.Format("({0})", CStr(offsetChange))

        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(X, Y, 0)
        OpenGL.GL.GLScaled(Me.ParentTimingWheel.TimingWheelOffset / 2, Me.ParentTimingWheel.TimingWheelOffset / 2, Me.ParentTimingWheel.TimingWheelOffset / 2)

        Me.NetconData.OpenGLView.FontBold.Print(change, 0, 0)
        OpenGL.GL.GLPopMatrix()

    End Sub

    Private Function GetStageAngle() As Double
        Dim xOffset = Me.ParentTimingWheel.timingwheel.position.Value.x - Me.TimingWheelStage.position.x
        ' Atan2 of centre minus disc, less π, gives the direction from the centre to the disc, in
        ' (-2π, 0].
        Dim angle = Math.Atan2(Me.ParentTimingWheel.timingwheel.position.Value.y - Me.TimingWheelStage.position.y, xOffset) - (Math.PI)
        Return angle
    End Function


End Class
End Namespace
