' Draws one stage-time line of a timing wheel and lets a left-button drag move a stage start or
' end. The line runs from an inner point on the cycle-time circle to an outer end on the wheel
' radius. OnBeginChange records the stage time and pointer angle, sets the drag flag and writes an
' audit event. Each OnDrag turns the pointer's angle round the centre into whole seconds of the
' cycle, shifts the stage in the controller stream's signal data, saves it and updates the line's
' CurrentStageTime; OnEndChange clears the flag. While dragging, Draw also labels the change in
' seconds.
Imports TransytSignals.Model
Namespace App.Views
Friend Class TimingWheelLineHandle
    Inherits DiagramRendering.DiagramElement
    Private parentWheel As TimingWheelView
    Private netconView As TransytNetconView
    Private hitCircle As ArrowStyling.BoundingCircle
    Private hitQuad As ArrowStyling.BoundingQuad
    ''' <summary>
    ''' Latest pointer angle from OnDrag, in radians after NormaliseAngle. DrawTimeChange compares
    ''' it with startAngle to choose the label's sign.
    ''' </summary>
    Private dragAngle As Double
    ''' <summary>
    ''' CurrentStageTime at the moment the drag began; DrawTimeChange measures the change from it,
    ''' and OnMouseUp sets it back to 0.
    ''' </summary>
    Private dragStartTime As Int32
    Private isDragging As Boolean
    ''' <summary>
    ''' Inner end of the line on the CycleTimeRadius circle. It is recomputed from CurrentStageTime
    ''' in ComputeLayout and in every Draw, and UpdateCollisionBounds reads it.
    ''' </summary>
    Private innerPoint As Framework.GenericClasses.Geometry.Vector3D
    Private startAngle As Double

    Public Sub New(netconDataIn As TransytNetconView, parentIn As TimingWheelView, timingwheelLineIn As TransytDiagram.TimingWheelStageLine)
        MyBase.New(netconDataIn, timingwheelLineIn)
        netconView = Nothing
        hitCircle = New ArrowStyling.BoundingCircle()
        hitQuad = New ArrowStyling.BoundingQuad()
        dragAngle = 0
        dragStartTime = 0
        isDragging = False
        parentWheel = parentIn
        netconView = netconDataIn

        CollisionObject.AddShape(hitCircle)
        CollisionObject.AddShape(hitQuad)

        ' Both ends are computed from CurrentStageTime and differ only in radius:
        ' TimingWheelRadius for the outer end, CycleTimeRadius for the inner point.
        Me.TimingWheelLine.Position = Me.ParentTimingWheel.timingwheel.GetPointOnCircle(ParentTimingWheel.timingwheel.position.Value, timingwheelLineIn.CurrentStageTime, ParentTimingWheel.TimingWheelRadius)
        Me.innerPoint = Me.ParentTimingWheel.timingwheel.GetPointOnCircle(ParentTimingWheel.timingwheel.position.Value, TimingWheelLine.CurrentStageTime, ParentTimingWheel.CycleTimeRadius)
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
    Public ReadOnly Property TimingWheelLine As TransytDiagram.TimingWheelStageLine
        Get
            Return Me._diagramObject
        End Get
    End Property
    Protected Overrides Sub ClearReferences()
        netconView = Nothing
        hitCircle = Nothing
        parentWheel = Nothing
    End Sub
    Protected Overrides Sub UpdateCollisionBounds()
        ' A 0.5-radius circle around the outer end makes the line's tip easy to pick; the quad
        ' below covers the rest of the line.
        hitCircle.Radius = 0.5
        hitCircle.sphereCenter = Me.TimingWheelLine.Position

        ' For a line of (dx, dy, 0), the cross product with +z is (dy, -dx, 0). That vector is at
        ' right angles to the line in the drawing plane and, not being normalised, as long as the
        ' line. With halfWidth 0.1 the quad is 0.2 times the line's length wide, e.g. 1 unit for a
        ' 5-unit line.
        Dim normal As Framework.GenericClasses.Geometry.Vector3D = ((Me.TimingWheelLine.Position - Me.innerPoint).Cross(New Framework.GenericClasses.Geometry.Vector3D(0, 0, 1)))
        Dim halfWidth = 0.1

        hitQuad.Vertex0 = Me.innerPoint - normal * halfWidth
        hitQuad.Vertex1 = Me.innerPoint + normal * halfWidth
        hitQuad.Vertex2 = TimingWheelLine.Position + normal * halfWidth
        hitQuad.Vertex3 = TimingWheelLine.Position - normal * halfWidth
        CollisionObject.RecalculateBounds()
    End Sub
    Public Overrides Sub OnDrag(ByVal startInput As ArrowStyling.PickInput, ByVal currentInput As ArrowStyling.PickInput)
        ' A line whose StageId is Nothing ignores drags, as does any button other than left.
        If currentInput.Button <> Windows.Forms.MouseButtons.Left OrElse Me.TimingWheelLine.StageId Is Nothing Then
            Exit Sub
        Else : NetconData.OpenGLView.OpenGLSurface.Cursor = Windows.Forms.Cursors.Hand
        End If

        ' The outer end follows the pointer's direction from the centre but stays on
        ' TimingWheelRadius.
        Dim position As Framework.GenericClasses.Geometry.Vector3D = (currentInput.IntersectPoint - Me.ParentTimingWheel.timingwheel.position.Value).Normalized() * Me.ParentTimingWheel.TimingWheelRadius
        Dim newPositionVector = Me.ParentTimingWheel.timingwheel.position.Value + position
        Me.TimingWheelLine.Position = newPositionVector

        ''''calcultions
        Dim xOffset = Me.ParentTimingWheel.timingwheel.position.RawValue.x - currentInput.IntersectPoint.x
        Dim yOffset = Me.ParentTimingWheel.timingwheel.position.RawValue.y - currentInput.IntersectPoint.y
        Dim length As Double = 0
        ' Atan2 of centre minus pointer, plus π/2, puts time zero straight above the centre. With
        ' +y up, a pointer right of the centre gives 270°, which NormaliseAngle turns into 90°;
        ' below gives 180°; and left gives 90°, which becomes 270°. Time therefore grows
        ' clockwise.
        Me.dragAngle = Math.Atan2(yOffset, xOffset) + (Math.PI / 2)

        Me.dragAngle = Me.NormaliseAngle(Me.dragAngle)
        ' With a 90-second cycle, 90° gives 22.5 seconds, which CInt's round-half-to-even turns
        ' into 22.
        length = dragAngle * Me.TimingWheelLine.ParentWorld.xControllerstream.CycleTime.Value / (2 * Math.PI)
        ' The model is shifted to the new absolute second first; CurrentStageTime is set
        ' afterwards, so the line's own time follows the value just applied.
        Me.ApplyStageTimeChange(CInt(length))
        'change the xCurrent Stage start time which should change the start time
        Me.TimingWheelLine.CurrentStageTime = CInt(length)

        Me.ParentTimingWheel.Parent.DiagramObject.Recalculate()

    End Sub
    Public Overrides Sub OnEndChange(ByVal pickInput As ArrowStyling.PickInput)
        isDragging = False
    End Sub
    Public Overrides Sub OnBeginChange(pickInput As ArrowStyling.PickInput)
        ' This must run before OnDrag and Draw read dragStartTime and startAngle. The angle goes
        ' through the same conversion as in OnDrag so that the two can be compared.
        Me.dragStartTime = Me.TimingWheelLine.CurrentStageTime
        Dim xOffset = Me.ParentTimingWheel.timingwheel.position.RawValue.x - pickInput.IntersectPoint.x
        Dim yOffset = Me.ParentTimingWheel.timingwheel.position.RawValue.y - pickInput.IntersectPoint.y
        Me.startAngle = Math.Atan2(yOffset, xOffset) + (Math.PI / 2)
        Me.startAngle = Me.NormaliseAngle(Me.startAngle)
        isDragging = True
        ' One audit event is written per drag, not per OnDrag step; dial types other than stage
        ' start and stage end log nothing.
        Select Case Me.TimingWheelLine.DialType

            Case TransytDiagram.DialType.StageStart
                'case start stage
                Dim msg As String = String.Format(Localisation.Translator.Translate("Timing wheel: Stage {0} start time change."), TimingWheelLine.StageId)
                Dim detail As String = String.Format(Localisation.Translator.Translate("Controller Stream: {0}"), TimingWheelLine.ParentWorld.xControllerstream.UniqueID.Value)
                AuditTrail.EventLogHelper.LogEvent(Me.NetconData.DataFile, msg, detail, Framework.DataFileNS.EventLogging.EnumEventType.None)
            Case TransytDiagram.DialType.StageEnd
                Dim msg As String = String.Format(Localisation.Translator.Translate("Timing wheel: Stage {0} end time change."), TimingWheelLine.StageId)
                Dim detail As String = String.Format(Localisation.Translator.Translate("Controller Stream: {0}"), TimingWheelLine.ParentWorld.xControllerstream.UniqueID.Value)
                AuditTrail.EventLogHelper.LogEvent(Me.NetconData.DataFile, msg, detail, Framework.DataFileNS.EventLogging.EnumEventType.None)
        End Select


    End Sub
    Public Overrides Sub OnMouseUp(startInput As ArrowStyling.PickInput, ByVal currentInput As ArrowStyling.PickInput)
        Me.dragStartTime = 0
        ' Releasing the button recalculates the wheel's parent once more after the drag steps.
        Me.ParentTimingWheel.timingwheel.Parent.Recalculate()
        Me.NetconData.OpenGLView.OpenGLSurface.Cursor = Windows.Forms.Cursors.Hand
    End Sub
    Protected Overrides Sub ComputeLayout()
        Me.innerPoint = Me.ParentTimingWheel.timingwheel.GetPointOnCircle(ParentTimingWheel.timingwheel.position.Value, TimingWheelLine.CurrentStageTime, ParentTimingWheel.CycleTimeRadius)

    End Sub
    Protected Overrides Sub Draw()

        ' This branch runs when state 0 is set or the animator is not halted; otherwise the line
        ' is black, lightened toward white under state 1. Whatever colour is current also applies
        ' to the stage-time text and the line drawn after the branch.
        If Me.HasState(0, Nothing) Or Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeState <> Animation.SimulationClock.TimeState.Halted Then

            If Me.TimingWheelLine.DialType = TransytDiagram.DialType.Reference Then
                OpenGL.GL.GLColor3f(0, 0, 1)
            ElseIf Me.HasState(0, Nothing) Then
                OpenGL.GL.GLColor3f(1, 0, 0)

                ' A marker disc sits 0.5 inside TimingWheelRadius at the stage time. The change
                ' label is shown only during a drag of a line that has a StageId.
                DiagramRendering.BendArrowRenderer.DrawDiscWithOutline(Me.ParentTimingWheel.timingwheel.GetPointOnCircle(ParentTimingWheel.timingwheel.position.Value, TimingWheelLine.CurrentStageTime, ParentTimingWheel.TimingWheelRadius - 0.5), ParentTimingWheel.TimingWheelBendSize, 10)
                If isDragging And TimingWheelLine.StageId IsNot Nothing Then
                    DrawTimeChange()


                End If
            ElseIf Me.TimingWheelLine.DialType <> TransytDiagram.DialType.Reference And Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeState = Animation.SimulationClock.TimeState.Suspended Then
                OpenGL.GL.GLColor3f(0, 0, 0)
            End If

        Else
            Dim lineColour As New App.Utilities.Colour(Color.Black)

            If Me.HasState(1, Nothing) Then
                lineColour = lineColour.BlendWithWhite()
            End If
            lineColour.ApplyGlColorWithAlpha(1)
        End If

        DrawStageTime()

        ' innerPoint is refreshed from CurrentStageTime on every frame, so a drag's new time moves
        ' the inner end without waiting for a layout pass.
        Me.innerPoint = Me.ParentTimingWheel.timingwheel.GetPointOnCircle(ParentTimingWheel.timingwheel.position.Value, TimingWheelLine.CurrentStageTime, ParentTimingWheel.CycleTimeRadius)
        DiagramRendering.BendArrowRenderer.DrawLine(Me.innerPoint, Me.TimingWheelLine.Position, Me.HasState(0, Nothing), Me.NetconData.Camera)


    End Sub

    Private Sub ApplyStageTimeChange(secondsIn As Int32)
        Dim signalData = ParentTimingWheel.timingwheel.ControllerStream.SignalData
        ' The resultant stage must match both the line's StageId and its CurrentStageIndex; if
        ' none does, FirstOrDefault yields Nothing and that is passed on unchanged.
        Dim result = signalData.ResultantStages.FirstOrDefault(Function(resultantStage) resultantStage.LibraryStageID = TimingWheelLine.StageId _
                                                               And resultantStage.Index = TimingWheelLine.CurrentStageIndex)

        ' Start lines move the stage start and end lines the stage end to secondsIn; any other
        ' dial type throws, so SaveToModel runs only after a shift.
        Select Case TimingWheelLine.DialType
            Case TransytDiagram.DialType.StageStart
                'case start stage
                App.SignalDefaults.StageTimingTools.ShiftStageStart(signalData, result, 0, secondsIn)

            Case TransytDiagram.DialType.StageEnd
                'case end stage
                App.SignalDefaults.StageTimingTools.ShiftStageEnd(signalData, result, 0, secondsIn)
            Case Else
                Throw New NotImplementedException("Not a valid dial type")
        End Select
        signalData.SaveToModel()
    End Sub
    Private Function GetLineAngle() As Double
        Dim deltaX = Me.ParentTimingWheel.timingwheel.position.Value.x - Me.TimingWheelLine.Position.x
        ' Atan2 of centre minus end, less π, gives the direction from the centre toward the line's
        ' outer end. The result lies in (-2π, 0], which Cos and Sin accept as they are.
        Dim lineAngle = Math.Atan2(Me.ParentTimingWheel.timingwheel.position.Value.y - Me.TimingWheelLine.Position.y, deltaX) - (Math.PI)
        Return lineAngle
    End Function

    Private Sub DrawStageTime()
        Dim num = Me.GetLineAngle()
        ' The current time is printed half a TimingWheelOffset beyond TimingWheelRadius along the
        ' line, at a text scale of half that offset.
        Dim xOffset = Me.ParentTimingWheel.timingwheel.position.Value.x + (ParentTimingWheel.TimingWheelRadius + ParentTimingWheel.TimingWheelOffset / 2) * Math.Cos(num)
        Dim yOffset = Me.ParentTimingWheel.timingwheel.position.Value.y + (ParentTimingWheel.TimingWheelRadius + ParentTimingWheel.TimingWheelOffset / 2) * Math.Sin(num)
        Dim textScale = Me.ParentTimingWheel.TimingWheelOffset / 2

        Me.ParentTimingWheel.DrawText(New Framework.GenericClasses.Geometry.Vector3D(xOffset, yOffset, 0), textScale, CStr(Me.TimingWheelLine.CurrentStageTime))

    End Sub
    Private Sub DrawTimeChange()
        Dim num = Me.GetLineAngle()
        Dim xOffset = Me.ParentTimingWheel.timingwheel.position.Value.x + (Me.ParentTimingWheel.OuterCircleRadius + Me.ParentTimingWheel.TimingWheelOffset / 2) * Math.Cos(num)
        Dim yOffset = Me.ParentTimingWheel.timingwheel.position.Value.y + (Me.ParentTimingWheel.OuterCircleRadius + Me.ParentTimingWheel.TimingWheelOffset / 2) * Math.Sin(num)

        Dim signalData = Me.ParentTimingWheel.timingwheel.ControllerStream.SignalData
        ' Here the stage is found by CurrentStageIndex alone, unlike in ApplyStageTimeChange.
        Dim result = signalData.ResultantStages.Where(Function(resultantStage) resultantStage.Index = TimingWheelLine.CurrentStageIndex).FirstOrDefault
        Dim stateChangeTime As Int32 = 0

        Dim errorSeconds As Int32 = 0

        ' For an end line the change is the stage's EndTime less the time at drag start; for a
        ' start line it is the time at drag start less StartTime. For example, an end moved from
        ' 30 to 42 gives 12, which is then passed to GetDistanceToNearestMultiple with the cycle
        ' time.
        Select Case TimingWheelLine.DialType
            Case TransytDiagram.DialType.StageEnd
                'case end stage =1
                errorSeconds = result.EndTime - dragStartTime
            Case TransytDiagram.DialType.StageStart
                'case start stage=0
                errorSeconds = dragStartTime - result.StartTime
            Case Else
                Throw New NotImplementedException("Not a valid dial type")
        End Select


        stateChangeTime = Me.ParentTimingWheel.timingwheel.GetDistanceToNearestMultiple(errorSeconds, signalData.Cycletime)
        Dim text As String = ""
        ' The sign comes from the angles, not from the seconds: a current angle smaller than the
        ' start angle shows "(-n)", otherwise "(+n)".
        If startAngle > dragAngle Then
            text = String.Format("(-{0})", CStr(stateChangeTime))
        Else
            text = String.Format("(+{0})", CStr(stateChangeTime))
        End If

        OpenGL.GL.GLPushMatrix()
        ' The label is placed half a TimingWheelOffset outside OuterCircleRadius; the push and pop
        ' keep this translate and scale local to the text.
        OpenGL.GL.GLTranslated(xOffset, yOffset, 0)
        OpenGL.GL.GLScaled(Me.ParentTimingWheel.TimingWheelOffset / 2, Me.ParentTimingWheel.TimingWheelOffset / 2, Me.ParentTimingWheel.TimingWheelOffset / 2)

        Me.NetconData.OpenGLView.FontBold.Print(text, 0, 0)
        OpenGL.GL.GLPopMatrix()
    End Sub
    ''' <summary>
    ''' Works in degrees between the two conversions. Values above 180° become 360° minus
    ''' themselves, negatives are negated, and values in (0°, 180°) become 360° minus themselves.
    ''' Exactly 0° and 180° are left alone; for example 120° gives 240° and 200° gives 160°.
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
End Class
End Namespace
