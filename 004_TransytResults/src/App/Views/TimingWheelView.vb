' Draws a signal controller's timing wheel in the 2D network diagram and handles mouse input on
' it. The wheel is a clock face where each resultant stage fills a wedge whose angle is
' proportional to its start and end times within the cycle. The constructor creates child handles
' for the stage lines, the offset stage, the resize bend and the animation dial. ComputeLayout
' then places those handles on the circle from the controller's current resultant stages, and
' DrawDisplayList2D paints the face, wedges, labels and handles in layers. All radii come from one
' scale value stored on the timing wheel model, so changing that value resizes every drawn part
' and the hit area together.
Imports Framework.GenericClasses.Geometry
Imports TransytSignals.Model
Imports TRANSYT.Netcon.DiagramDataNS
Imports DiagramRendering
Imports ArrowStyling
Imports App.Interaction
Imports App.Utilities
Imports TransytDiagram
Imports AppGlobals
Imports AuditTrail
Imports SignalModel
Imports OpenGL

Namespace App.Views
Public Class TimingWheelView
    Inherits ViewObjectBase
#Region "Declarations"
    ''' <summary>
    ''' Returned as Parent, so the controller stream view owns this view in the diagram hierarchy.
    ''' </summary>
    Private parentWheelSegment As ControllerStreamView = Nothing
    Private _netconDataTransyt As TransytNetconView = Nothing
    ''' <summary>
    ''' Registered with CollisionObject in the constructor and resized in UpdateCollisionBounds, so
    ''' mouse picks only hit the inner disc of the wheel.
    ''' </summary>
    Private collisionObjectZoomBox As BoundingCircle = New BoundingCircle()
    'Originals - Radii are before the Timing Wheel is scaled. Offsets are for the text
    Private originalTimingWheelRadius As Double
    ''' <summary>
    ''' Set to 3 in the constructor and used as the base text band width in TimingWheelOffset.
    ''' </summary>
    Private originalTimingWheelOffset As Double
    Private originalTimingWheelDefaultOuterRadiusSize As Double = 10       'Already scaled for zoom of 100%
    ''' <summary>
    ''' One handle per end-of-stage line on the model, filled in the constructor. ComputeLayout
    ''' repositions them and ClearReferences disposes them.
    ''' </summary>
    Private timingWheelEndStageLines As List(Of TimingWheelLineHandle) = New List(Of TimingWheelLineHandle)()
    Private timingWheelStartStageLines As List(Of TimingWheelLineHandle) = New List(Of TimingWheelLineHandle)()
    ''' <summary>
    ''' Handle for the bend that controls the cycle time. The constructor places it 0.8 units above
    ''' the top of the outer circle.
    ''' </summary>
    Private timingWheelResizeBend As TimingWheelBendHandle
    ''' <summary>
    ''' Animation dial handle. It is repositioned and rendered only from UpdateAnimationDial, not
    ''' from DrawDisplayList2D.
    ''' </summary>
    Private timingWheelBegin As TimingWheelLineHandle
    ''' <summary>
    ''' Stays Nothing when the controller has no resultant stages, so every use of it is guarded by
    ''' a null check or by ComputeLayout finding a matching stage.
    ''' </summary>
    Private timingWheelStage As TimingWheelStageHandle
#End Region

#Region "Properties"
    Protected Overrides ReadOnly Property HasDisplayList2D As Boolean   'Is the display list still valid?
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D As Boolean   'Is the display list still valid?
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Typed access to the same object that NetconData returns as its base type.
    ''' </summary>
    Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    ''' <summary>
    ''' Casts the diagram object passed to the constructor. It is valid only because the constructor
    ''' always receives a DiagramObjectTimingWheel.
    ''' </summary>
    Public ReadOnly Property timingwheel() As DiagramObjectTimingWheel
        Get
            Return DirectCast(_diagramObject, DiagramObjectTimingWheel)
        End Get
    End Property

    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return parentWheelSegment
        End Get
    End Property

    Public ReadOnly Property TimingWheelDefaultOuterRadiusSize() As Double
        Get
            ' With the default of 10 this returns 14: the base radius plus the base text offset of
            ' 3 plus 1.
            Return originalTimingWheelDefaultOuterRadiusSize + 3 + 1
        End Get
    End Property
    'Already zoom dependent
    Public ReadOnly Property TimingWheelRadius() As Double
        Get
            ' The base radius of 10 grows linearly with the scale, so a scale of 8 gives an inner
            ' radius of 18.
            Return originalTimingWheelRadius + TimingWheelScale
        End Get
    End Property
    Public ReadOnly Property TimingWheelOffset() As Double
        Get
            ' The text band widens by the scale divided by 4 when the base offset is 3, so a scale
            ' of 8 gives an offset of 5.
            Return originalTimingWheelOffset + TimingWheelScale / (originalTimingWheelOffset + 1)
        End Get
    End Property
    'Already zoom dependent
    Public ReadOnly Property OuterCircleRadius() As Double
        Get
            ' Inner radius plus text band plus scale again. At scale 8 this is 10 + 5 + 8 = 23, so
            ' the outer ring grows about twice as fast as the inner circle.
            Return originalTimingWheelRadius + TimingWheelOffset + TimingWheelScale
        End Get
    End Property
    Public ReadOnly Property CycleTimeRadius() As Double
        Get
            ' Used for the cycle time disc and, through UpdateCollisionBounds, for the hit circle.
            ' At scale 8 this is 9.
            Return TimingWheelRadius / 2
        End Get
    End Property
    Public ReadOnly Property TimingWheelBendSize() As Double
        Get
            ' Grows by one unit per 30 steps of scale. At scale 8 it is about 0.567.
            Return 0.3 + TimingWheelScale / 30
        End Get
    End Property

    Public Property TimingWheelScale() As Double
        Get
            ' Every radius property reads this value, so a change here moves all drawn parts at
            ' once.
            Return timingwheel.xTimingwheel.TimingWheelRadiusScale.Value
        End Get
        Set(ByVal value As Double)
            ' CInt rounds the value to a whole number before it is stored, so fractional scales
            ' are not kept.
            timingwheel.xTimingwheel.TimingWheelRadiusScale.Value = CInt(value)
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' The construction order matters. The radius fields must be set before OuterCircleRadius is
    ''' read to place the resize bend, and the model collections must already hold their stage
    ''' lines, because handles are only created for lines that exist at this point.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As ControllerStreamView, ByVal timingdialIn As DiagramObjectTimingWheel)
        MyBase.New(netconDataIn, timingdialIn)
        Me._netconDataTransyt = netconDataIn
        Me.parentWheelSegment = parentIn
        ' Copies the default of 10 as the unscaled inner radius. TimingWheelScale is then added on
        ' top by the radius properties.
        Me.originalTimingWheelRadius = originalTimingWheelDefaultOuterRadiusSize
        Me.originalTimingWheelOffset = 3
        CollisionObject.AddShape(Me.collisionObjectZoomBox)
        'End of current timed stage lines
        For Each timingWheelEndStageLine As TimingWheelStageLine In timingwheel.TimingWheelEndStageLines
            Me.timingWheelEndStageLines.Add(New TimingWheelLineHandle(netconDataIn, Me, timingWheelEndStageLine))
        Next
        'Start of current timed stage lines
        For Each timingWheelStartStageLine As TimingWheelStageLine In timingwheel.TimingWheelStartStageLines
            Me.timingWheelStartStageLines.Add(New TimingWheelLineHandle(netconDataIn, Me, timingWheelStartStageLine))
        Next
        ' The offset stage handle is only created when resultant stages exist. Otherwise it
        ' remains Nothing and the draw and drag code skip it.
        If timingwheel.ControllerStream.SignalData.ResultantStages.Count > 0 Then
            timingWheelStage = New TimingWheelStageHandle(netconDataIn, Me, timingwheel.TimingWheelOffsetBend)
        End If


        'Bend point to control the cycle time
        timingWheelResizeBend = New TimingWheelBendHandle(netconDataIn, Me, timingwheel.TimingWheelResizeBend)
        Dim pos As Vector3D = New Vector3D()
        pos.x = timingwheel.position.Value.x
        ' Places the resize bend directly above the centre, 0.8 beyond the outer circle, so it
        ' sits outside the ring at the twelve o'clock position.
        pos.y = timingwheel.position.Value.y + OuterCircleRadius + 0.8
        pos.z = timingwheel.position.Value.z
        timingWheelResizeBend.TimingWheelBend.position = pos
        'Animation current point
        timingWheelBegin = New TimingWheelLineHandle(netconDataIn, Me, timingwheel.TimingWheelAnimationDial)
    End Sub
#End Region

#Region "Methods"

#Region "Instance"
    ''' <summary>
    ''' Centres the hit circle on the wheel with radius TimingWheelRadius / 2, which equals
    ''' CycleTimeRadius. Clicks on the stage wedges outside that disc therefore do not hit this
    ''' view.
    ''' </summary>
    Protected Overrides Sub UpdateCollisionBounds()   'Define the object that will detect mouse collision for the 2D display
        Me.collisionObjectZoomBox.sphereCenter = Me.timingwheel.position.Value
        Me.collisionObjectZoomBox.Radius = Me.TimingWheelRadius / 2
        CollisionObject.RecalculateBounds()
    End Sub

    ''' <summary>
    ''' Moves every handle onto the circle from the current resultant stage times. Each line's
    ''' stored stage index is matched to a resultant stage by Index, and the matched time is turned
    ''' into a point by GetPointOnCircle.
    ''' </summary>
    Protected Overrides Sub ComputeLayout()
        Dim resultantStageData As SignalControllerModel = Me.timingwheel.ControllerStream.SignalData
        For Each timingWheelEndStageLine As TimingWheelLineHandle In timingWheelEndStageLines                'Adjust positions of lines on the timing wheel.
            Dim currentStageIndex As Integer = timingWheelEndStageLine.TimingWheelLine.CurrentStageIndex
            ' End lines take the matched stage's EndTime, placed on the inner circle of radius
            ' TimingWheelRadius.
            timingWheelEndStageLine.TimingWheelLine.CurrentStageTime = (From lrstage As GuiResultantStage In resultantStageData.ResultantStages
                                                                        Where lrstage.Index = currentStageIndex).FirstOrDefault.EndTime
            timingWheelEndStageLine.TimingWheelLine.Position = Me.timingwheel.GetPointOnCircle(Me.timingwheel.position.Value, timingWheelEndStageLine.TimingWheelLine.CurrentStageTime, Me.TimingWheelRadius)
        Next
        For Each timingWheelStartStageLine As TimingWheelLineHandle In timingWheelStartStageLines
            Dim currentStageIndex As Integer = timingWheelStartStageLine.TimingWheelLine.CurrentStageIndex
            ' Start lines use the matched stage's StartTime instead.
            timingWheelStartStageLine.TimingWheelLine.CurrentStageTime = (From lrstage As GuiResultantStage In resultantStageData.ResultantStages
                                                                          Where lrstage.Index = currentStageIndex).FirstOrDefault.StartTime
            timingWheelStartStageLine.TimingWheelLine.Position = Me.timingwheel.GetPointOnCircle(Me.timingwheel.position.Value, timingWheelStartStageLine.TimingWheelLine.CurrentStageTime, Me.TimingWheelRadius)
        Next
        ' The offset handle follows the start of whichever stage the model's offset bend refers
        ' to, and it sits on the outer circle rather than the inner one.
        Dim offsetStage As GuiResultantStage = (From resstage As GuiResultantStage In resultantStageData.ResultantStages
                                                Where resstage.Index = Me.timingwheel.TimingWheelOffsetBend.CurrentStageIndex).FirstOrDefault

        ' If no stage matches, including when there are no stages and the handle was never
        ' created, the handle keeps its previous position.
        If offsetStage IsNot Nothing Then
            timingWheelStage.TimingWheelStage.StageStartTime = offsetStage.StartTime
            timingWheelStage.TimingWheelStage.position = Me.timingwheel.GetPointOnCircle(timingwheel.position.Value, offsetStage.StartTime, Me.OuterCircleRadius)
        End If

    End Sub

    ''' <summary>
    ''' The layers are drawn in order: selection ring, white face, stage wedges with labels, circles
    ''' and cycle time disc, animator triangle, then the handles on top. The circles and disc are
    ''' drawn around the origin, so they sit inside a translation to the wheel centre that is popped
    ''' straight afterwards.
    ''' </summary>
    Protected Overrides Sub DrawDisplayList2D()
        Me.DisplayOuterCircle()
        Me.DisplayOuterCircleBackground()
        Me.DisplayTimingWheelTextAndLines()
        GL.GLPushMatrix()
        GL.GLTranslated(Me.timingwheel.position.Value.x, Me.timingwheel.position.Value.y, Me.timingwheel.position.Value.z)
        Me.DisplayTimingWheelBend()
        Me.DisplayCycleTime()
        GL.GLPopMatrix()

        ' The animator triangle appears when the cones option is on, or when this wheel is
        ' selected and the boxes option is off.
        If Me.NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsCones.Value Or (Me.HitSelected And Not Me.NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsBoxes.Value) Then
            Me.DisplayAnimatorCycleTimeLine(Me.timingwheel.ControllerStream.Position.Value, Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value, Me.NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSignalsConeColour.Value)
        End If
        If Not timingWheelStage Is Nothing Then
            timingWheelStage.Render()
        End If
        timingWheelResizeBend.Render()
    End Sub

    Protected Overrides Sub DrawOverlay()

    End Sub

    Protected Overrides Sub DrawOverlay3D()
    End Sub

    ''' <summary>
    ''' Only the wheel position is returned as a MoveRequest. The stage lines, offset stage handle
    ''' and resize bend are shifted here by the same mouse delta, so they keep their place relative
    ''' to the centre.
    ''' </summary>
    Public Overrides Function GetDragItems(ByVal continuousMove As Boolean, ByVal startMousePosition As PickInput, ByVal mousePosition As PickInput) As List(Of MoveRequest)      'Must move tracking objects as well
        Dim timingWheelMoveList As New List(Of MoveRequest)
        If (Me.HitSelected Or continuousMove) Then
            Dim moveVector As Vector3D = mousePosition.IntersectPoint - startMousePosition.IntersectPoint
            timingWheelMoveList.Add(New MoveRequest(Me.timingwheel.position, Me, moveVector, Grade.Medium))
            ' These are the model's stage lines, not the handle list, so the change affects the
            ' underlying data.
            For Each TimingWheelLine As TimingWheelStageLine In Me.timingwheel.TimingWheelEndStageLines
                TimingWheelLine.Position = TimingWheelLine.Position + moveVector
            Next
            For Each TimingWheelLine As TimingWheelStageLine In Me.timingwheel.TimingWheelStartStageLines
                TimingWheelLine.Position = TimingWheelLine.Position + moveVector
            Next
            If timingWheelStage IsNot Nothing Then
                timingWheelStage.TimingWheelStage.position = timingWheelStage.TimingWheelStage.position + moveVector
            End If
            Me.timingWheelResizeBend.TimingWheelBend.position = Me.timingWheelResizeBend.TimingWheelBend.position + moveVector
        End If
        ' Runs on every call, including when the wheel is neither selected nor moved continuously
        ' and the list stays empty.
        Me.timingwheel.ControllerStream.Recalculate()
        Return timingWheelMoveList
    End Function

    ''' <summary>
    ''' Returns the point at the angular midpoint of a stage, on a circle of the given radius around
    ''' the wheel centre. The first time is the stage start and the second is the stage end, as
    ''' called from DisplayTimingWheelText. Angles start at twelve o'clock and run clockwise,
    ''' because x uses Sin and y uses Cos.
    ''' </summary>
    Private Function GetTimingLinePostion(ByVal linePosition As Double, ByVal endStageInt As Double, ByVal cycleTimeRadius As Double, ByVal totalCycleTime As Double) As Vector3D
        Dim x As Double
        Dim y As Double

        'Convert to radians
        Dim bendAngle As Double = 0
        Dim lineAngle As Double = linePosition * Math.PI * 2 / totalCycleTime
        Dim endStageAngle As Double = endStageInt * Math.PI * 2 / totalCycleTime

        'Calculation below identifies when the cycle time moves/rotates past the zero marker on the Clock face.
        If endStageInt > linePosition Then
            bendAngle = (endStageAngle - lineAngle) / 2
            bendAngle = endStageAngle - bendAngle
        Else
            ' When the stage wraps past zero, the average of the two angles lands on the opposite
            ' side of the wheel, so it is turned half a turn. For example, with a cycle of 100,
            ' start 80 and end 20, the angles are 1.6π and 0.4π. Their average is π, which becomes
            ' 2π, the top of the wheel and halfway between 80 and 120.
            bendAngle = (lineAngle - endStageAngle) / 2
            bendAngle = endStageAngle + bendAngle
            bendAngle = Me.AddOffsetOrZeroPosition(bendAngle)
        End If

        x = Me.timingwheel.position.Value.x + cycleTimeRadius * Math.Sin(bendAngle)       ' Calculates the intersection point of the line and the arc for the x and y coordinates
        y = Me.timingwheel.position.Value.y + cycleTimeRadius * Math.Cos(bendAngle)

        Dim ArcLineIntersectPoint As Vector3D = New Vector3D(x, y, 0) ' Stores x and y coordinates in a vector.

        Return ArcLineIntersectPoint        'Return the x and y coordinates
    End Function

    ''' <summary>
    ''' Every angle greater than 0 and at most 2π gets π added in each of the four branches. Exactly
    ''' 0, negative angles and angles above 2π pass through unchanged. An input of π/4 returns 5π/4.
    ''' </summary>
    Private Function AddOffsetOrZeroPosition(ByVal TimingStageAngle As Double) As Double

        Dim TimingStageAngleOut As Double
        Dim EndStage1 As Double

        If (TimingStageAngle > 0) And (TimingStageAngle <= (0.5 * Math.PI)) Then      ' If angle is between 0 and 90 degrees.

            EndStage1 = TimingStageAngle + Math.PI   ' Adds 180 degrees.

            TimingStageAngleOut = EndStage1

        ElseIf (TimingStageAngle > (0.5 * Math.PI)) And (TimingStageAngle <= Math.PI) Then       ' If angle is between 90 and 180 degrees.

            EndStage1 = TimingStageAngle + Math.PI    ' Adds 180 degrees.

            TimingStageAngleOut = EndStage1

        ElseIf (TimingStageAngle > Math.PI) And (TimingStageAngle <= (1.5 * Math.PI)) Then     ' If angle is between 180 and 270 degrees.

            EndStage1 = TimingStageAngle + Math.PI    ' Adds 180 degrees.

            TimingStageAngleOut = EndStage1

        ElseIf (TimingStageAngle > (1.5 * Math.PI)) And (TimingStageAngle <= (2 * Math.PI)) Then      ' If angle is between 270 and 360 degrees.

            EndStage1 = TimingStageAngle + Math.PI     ' Adds 180 degrees.

            TimingStageAngleOut = EndStage1

        Else    ' If TimingStageAngle is not between 0 and 360 degrees.

            TimingStageAngleOut = TimingStageAngle


        End If

        Return TimingStageAngleOut

    End Function

    Public Overrides Function GetDescription(Optional ByVal parentNA As DiagramElement = Nothing) As String    'Must describe the object for tooltips
        ' Builds the tooltip from the controller stream's ID and the counts of its phases and
        ' stages, passing each format string through the translator first.
        Return String.Format(Localisation.Translator.Translate("<b>Controller Stream {0}"), Me.timingwheel.xControllerstream.UniqueID.Value) & vbNewLine &
                                 String.Format(Localisation.Translator.Translate("Number of Phases: {0}"), Me.timingwheel.xControllerstream.Phases.Phases.Count) & vbCrLf &
                                 String.Format(Localisation.Translator.Translate("Number of Stages: {0}"), Me.timingwheel.xControllerstream.Stages.Stages.Count)

    End Function

    Public Overrides Sub OnDragLeave(ByVal mouseDownPoint As PickInput, ByVal mouseUpPoint As PickInput)
        ' Runs the model-side recalculation once the drag ends.
        Me.timingwheel.Parent.Recalculate()
    End Sub

    Public Overrides Sub LogMove(ByVal selectedPart As PickInput)    'Write the positional information to the event log
        EventLogHelper.LogEvent(Me.NetconData.DataFile, Localisation.Translator.Translate("Netcon-Timing wheel moved."), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
    End Sub

    Public Overrides Sub OnMouseUp(ByVal mouseDownPoint As PickInput, ByVal mouseUpPoint As PickInput)  'this is called as a mouseup event
        ' A context menu opens only on a right click while this wheel is hit-selected, and only
        ' when the controller stream's ShowTimingWheel flag is set.
        If mouseUpPoint.Button = Windows.Forms.MouseButtons.Right And Me.HitSelected Then

            If Me.timingwheel.xControllerstream.TimingWheel.ShowTimingWheel.Value = True Then
                Me.ShowContextMenu(mouseUpPoint)
            End If
        End If
    End Sub

    Private Sub ShowContextMenu(ByVal mouseUpPoint As PickInput)
        ' The cast assumes the owner form is the netcon form that holds the timing wheel menu. Tag
        ' carries this view, so the menu handlers can find the wheel that was clicked.
        Dim ctxtimingwheel As ContextMenuStrip = DirectCast(Me.NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon).ctxTimingWheel
        ctxtimingwheel.Tag = Me
        Me.NetconData.ContextMenu.SetPendingContextMenu(ctxtimingwheel)
    End Sub

    ''' <summary>
    ''' Disposes every child handle and clears the fields. The null checks let this run more than
    ''' once, and handles that were never created, such as the offset stage handle, are skipped.
    ''' </summary>
    Protected Overrides Sub ClearReferences()
        If Not Me.timingWheelEndStageLines Is Nothing Then                      'Dispose child objects.
            For Each TimingWheelLine As TimingWheelLineHandle In Me.timingWheelEndStageLines
                TimingWheelLine.Dispose()
            Next
        End If
        Me.timingWheelEndStageLines = Nothing

        If Not Me.timingWheelStartStageLines Is Nothing Then                      'Dispose child objects.
            For Each TimingWheelLine As TimingWheelLineHandle In Me.timingWheelStartStageLines
                TimingWheelLine.Dispose()
            Next
        End If
        Me.timingWheelStartStageLines = Nothing

        If Not Me.timingWheelResizeBend Is Nothing Then
            Me.timingWheelResizeBend.Dispose()
        End If
        Me.timingWheelResizeBend = Nothing

        If Not Me.timingWheelBegin Is Nothing Then
            Me.timingWheelBegin.Dispose()
        End If
        Me.timingWheelBegin = Nothing

        If Not Me.timingWheelStage Is Nothing Then
            Me.timingWheelStage.Dispose()
        End If
        Me.timingWheelStage = Nothing
    End Sub

#End Region

#Region "Events"

    Public Overrides Sub OnDoubleClick(ByVal mouseDownPoint As PickInput, ByVal mouseUpPoint As PickInput)
        Me._netconDataTransyt.OnRedrawRequested.Invoke()
    End Sub

#End Region

    ''' <summary>
    ''' Draws a filled triangle from the controller stream position to a point near the bottom of
    ''' the wheel. The base is 2 × lineWidth wide and perpendicular to the stream-to-tip direction,
    ''' which comes from a cross product with the z axis.
    ''' </summary>
    Private Sub DisplayAnimatorCycleTimeLine(ByVal streamPosition As Vector3D, ByVal lineWidth As Double, ByVal lineColour As Colour)        ' Draws the animator line that appears when the user clicks on the cycle time line.
        GL.GLBlendFunc(GL.gl_SRC_ALPHA, GL.gl_ONE_MINUS_SRC_ALPHA)
        If Me.HasState(1) Then lineColour = lineColour.BlendWithWhite()
        Dim diagramCoordinates As Vector3D = Me.timingwheel.position.Value
        ' The tip is the wheel centre moved down by OuterCircleRadius − 1 and then moved back by
        ' one unit along the centre's own direction from the origin.
        Dim offsetPoint As Vector3D = Me.timingwheel.position.Value.Normalized()
        offsetPoint.y += Me.OuterCircleRadius - 1
        Dim animatorCycleTimeDiagramCoordinates As Vector3D = Me.timingwheel.position.Value - offsetPoint
        Dim lineEnd As Vector3D = animatorCycleTimeDiagramCoordinates
        Dim sideDirection As Vector3D = (lineEnd - streamPosition).Normalized().Cross(New Vector3D(0.0, 0.0, 1.0)).Normalized()
        Dim baseLeft As Vector3D = streamPosition - sideDirection * lineWidth
        Dim baseRight As Vector3D = streamPosition + sideDirection * lineWidth
        Dim tipPoint As Vector3D = lineEnd
        ' The base vertices get alpha 0 and the tip gets alpha 0.4, so the triangle fades in
        ' toward the wheel.
        lineColour.ApplyGlColorWithAlpha(0.0)
        GL.GLBegin(GL.gl_TRIANGLES)
        GL.GLVertex3d(baseLeft.x, baseLeft.y, baseLeft.z)
        GL.GLVertex3d(baseRight.x, baseRight.y, baseRight.z)
        lineColour.ApplyGlColorWithAlpha(0.4)
        GL.GLVertex3d(tipPoint.x, tipPoint.y, tipPoint.z)
        GL.GLEnd()
    End Sub

    Private Sub DisplayOuterCircle()
        If Me.HasState(0) Or Me.HitSelected() Then
            ' Draws a selection-coloured band 2 units wide just outside the outer circle, so the
            ' white face drawn afterwards does not cover it.
            BendArrowRenderer.DrawRingStrip(Me.timingwheel.position.Value, Me.SelectionColour, Me.OuterCircleRadius, Me.OuterCircleRadius + 2, 0, Me.NetconData.Camera)
        End If
    End Sub

    ''' <summary>
    ''' Called from outside the normal draw pass to move the current-time hand. It does nothing when
    ''' entry lane simulation is in use.
    ''' </summary>
    Public Sub UpdateAnimationDial()
        If Not Me.NetconDataTransyt.DataFileTransyt.UseEntryLaneSimulation() Then
            GL.GLPushMatrix()
            GL.GLLineWidth(3)

            ' The animator's current signal time for this controller's cycle time is rounded to a
            ' whole value and placed on the inner circle.
            Me.timingWheelBegin.TimingWheelLine.CurrentStageTime = CInt(Me.NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeSignals(timingwheel.xControllerstream.CycleTime.Value).second)
            Me.timingWheelBegin.TimingWheelLine.Position = Me.timingwheel.GetPointOnCircle(Me.timingwheel.position.Value, Me.timingWheelBegin.TimingWheelLine.CurrentStageTime, TimingWheelRadius)
            DirectCast(Me.timingWheelBegin, DiagramElement).Render()
            GL.GLPopMatrix()
            ' Restores the camera's normal line width after the 3-pixel dial line.
            GL.GLLineWidth(CType(Me._netconDataTransyt.Camera.NormalLineWidth, Single))
        End If
    End Sub

    ''' <summary>
    ''' Runs inside the caller's translation to the wheel centre, so the disc and text are drawn
    ''' around the origin.
    ''' </summary>
    Private Sub DisplayCycleTime()
        ' When HasState(1) is True, the disc and cycle time text are left out entirely, whereas
        ' other parts are only blended with white.
        If Me.HasState(1) = False Then
            GL.GLPushMatrix()
            Dim ctr As Double = Me.CycleTimeRadius()
            Dim cycleTimeInitialColour As Colour = New Colour(Color.LightYellow)
            cycleTimeInitialColour.ApplyGlColorWithAlpha(1.0)
            BendArrowRenderer.DrawDisc(ctr, 30)               '30 is the resolution.
            ' Scaling by the disc radius makes the cycle time text grow with the wheel.
            GL.GLScaled(ctr, ctr, 1)
            GL.GLColor3d(0.0, 0.0, 0.0)
            Call Me.NetconData.OpenGLView.FontBold.Print(CStr(Me.timingwheel.ControllerStream.XDataNodeItemControllerStream.CycleTime.Value), 0, 0)
            GL.GLPopMatrix()
        End If
    End Sub

    ''' <summary>
    ''' Each end line stands for one stage. Its wedge is drawn, then two labels: the stage length or
    ''' percentage in the band outside the inner circle, and the library stage ID inside it.
    ''' </summary>
    Private Sub DisplayTimingWheelTextAndLines()
        Dim stageCountBaseYellow As Integer = 0
        For Each timingdialendline As TimingWheelLineHandle In timingWheelEndStageLines    'Timing wheel end stage lines
            timingdialendline.Render()
            Dim currentStageIndex As Integer = timingdialendline.TimingWheelLine.CurrentStageIndex
            Dim resultantStage As GuiResultantStage = (From lrstage As GuiResultantStage In Me.timingwheel.ControllerStream.SignalData.ResultantStages
                                                       Where lrstage.Index = currentStageIndex).FirstOrDefault
            If resultantStage.IsBaseStage Then
                ' Base stages alternate between two blues in the order of the end line list, so
                ' neighbouring base stages stay visually distinct. Other stages are light cyan.
                If stageCountBaseYellow Mod 2 = 0 Then
                    Me.DisplayStage(resultantStage, Me.timingwheel.position.Value, Me.TimingWheelRadius, New Colour(Color.RoyalBlue))
                Else
                    Me.DisplayStage(resultantStage, Me.timingwheel.position.Value, Me.TimingWheelRadius, New Colour(Color.DarkBlue))
                End If
                stageCountBaseYellow += 1
            Else
                Me.DisplayStage(resultantStage, Me.timingwheel.position.Value, Me.TimingWheelRadius, New Colour(Color.LightCyan))
            End If

            Call GL.GLPushMatrix()
            Call GL.GLColor3d(0.0, 0.0, 0.0)
            Dim text As String = String.Format("({0})", resultantStage.Length)
            ' When the split time setting is on, the bracketed length is replaced by the length as
            ' a percentage of the cycle.
            If GlobalSettings.settings.SCATSSplitTime Then
                text = String.Format("{0}%", resultantStage.LengthAsPercentage)
            End If
            ' Places the length label halfway into the text band and scales it to half the band
            ' width.
            Dim textPosition As Double = Me.TimingWheelRadius + Me.TimingWheelOffset / 2
            Me.DisplayTimingWheelText(resultantStage.StartTime, resultantStage.EndTime, Me.timingwheel.ControllerStream.SignalData.Cycletime, textPosition, text, Me.TimingWheelOffset / 2)
            text = String.Format("{0}", resultantStage.LibraryStageID)
            ' Places the stage ID just inside the inner circle, scaled to a quarter of the inner
            ' radius.
            textPosition = Me.TimingWheelRadius - Me.TimingWheelOffset
            Me.DisplayTimingWheelText(resultantStage.StartTime, resultantStage.EndTime, Me.timingwheel.ControllerStream.SignalData.Cycletime, textPosition, text, TimingWheelRadius / 4)

            Call GL.GLPopMatrix()
        Next
        For Each timingstartline As TimingWheelLineHandle In timingWheelStartStageLines   'Timing wheel start stage lines
            Dim currentStageIndex As Integer = timingstartline.TimingWheelLine.CurrentStageIndex
            Dim resultantStage As GuiResultantStage = (From lrstage As GuiResultantStage In Me.timingwheel.ControllerStream.SignalData.ResultantStages
                                                       Where lrstage.Index = currentStageIndex).FirstOrDefault
            ' A start line is drawn only when the stage found as next ends at a different time
            ' from this stage's start. When the two times coincide, no start line is needed.
            If resultantStage.FindNextStage(Me.timingwheel.ControllerStream.SignalData.ResultantStages).EndTime <> resultantStage.StartTime Then  'To resolve the issue of a rotated stream when selected.
                timingstartline.Render()       'Only displays if there is a leading barrier boundary.
            End If
        Next

    End Sub

    Private Sub DisplayTimingWheelBend()
        Dim resultantBoundaryStagestylePenWidth As Integer
        ' The value passed to both circle draws is 30 normally and 15 in low quality mode.
        If Me.NetconDataTransyt.GraphicsOptionsTransyt.LowQuality = False Then
            resultantBoundaryStagestylePenWidth = 30
        Else
            resultantBoundaryStagestylePenWidth = 15
        End If
        GL.GLPushMatrix()
        Dim timingWheelLine As Colour = New Colour(Color.Black)
        If Me.HasState(1) Then timingWheelLine = timingWheelLine.BlendWithWhite()
        timingWheelLine.ApplyGlColorWithAlpha(1.0)
        ' Both circles are drawn around the origin, so this must run inside the caller's
        ' translation to the wheel centre.
        Call BendArrowRenderer.DrawCircle(Me.OuterCircleRadius, resultantBoundaryStagestylePenWidth)
        Call BendArrowRenderer.DrawCircle(Me.TimingWheelRadius, resultantBoundaryStagestylePenWidth)
        GL.GLPopMatrix()
    End Sub

    ''' <summary>
    ''' Converts the stage's start and end times into angles and fills the arc between them in 20
    ''' steps. A stage that wraps past zero is split into two fans.
    ''' </summary>
    Private Sub DisplayStage(ByVal resultantStage As GuiResultantStage, ByVal centrePoint As Vector3D, ByVal radius As Double, ByVal stageColour As Colour)
        Dim cycleTime As Double = Me.timingwheel.xControllerstream.CycleTime.Value
        Dim startAngle As Double = resultantStage.StartTime * Math.PI * 2 / cycleTime
        Dim endAngle As Double = resultantStage.EndTime * Math.PI * 2 / cycleTime
        ' The step is taken before the angles are rounded to 4 decimals, and it is recomputed in
        ' the wrapping case.
        Dim angleStep As Double = (endAngle - startAngle) / 20
        startAngle = Math.Round(startAngle, 4)
        endAngle = Math.Round(endAngle, 4)
        If resultantStage.EndTime > resultantStage.StartTime Then
            Me.DisplayStageSegment(startAngle, endAngle, angleStep, stageColour)
        Else
            ' For a wrapping stage the first fan runs from the start angle to 2π, then a second
            ' fan runs from 0 to the original end. With a cycle of 90, start 80 and end 10, the
            ' fans cover 5.585 to 6.2832 and 0 to 0.698. Both use the first fan's step of about
            ' 0.0349.
            Dim originalEndAngle As Double = endAngle
            endAngle = Math.Round(2 * Math.PI, 4)
            angleStep = (endAngle - startAngle) / 20
            Me.DisplayStageSegment(startAngle, endAngle, angleStep, stageColour)
            ' An end angle of 0 means the stage ends exactly at the cycle boundary, so no second
            ' fan is drawn.
            If originalEndAngle > 0 Then
                endAngle = originalEndAngle
                Me.DisplayStageSegment(0, originalEndAngle, angleStep, stageColour)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws one translucent wedge on the inner circle as a triangle fan. The centre vertex has
    ''' alpha 0 and the rim vertices have alpha 0.25.
    ''' </summary>
    Private Sub DisplayStageSegment(ByVal startAngle As Double, ByVal endAngle As Double, ByVal angleStep As Double, ByVal stageColour As Colour)
        ' A zero step would never advance the loop, and equal angles leave nothing to draw, so
        ' both cases are skipped.
        If Not (startAngle = endAngle Or angleStep = 0) Then
            Dim centrePoint As Vector3D = Me.timingwheel.position.Value
            Dim radius As Double = Me.TimingWheelRadius
            angleStep = Math.Round(angleStep, 4)
            GL.GLPushMatrix()
            GL.GLBegin(GL.gl_TRIANGLE_FAN)
            If Me.HasState(1) Then stageColour = stageColour.BlendWithWhite()
            stageColour.ApplyGlColorWithAlpha(0.0)
            GL.GLVertex3d(centrePoint.x, centrePoint.y, centrePoint.z)
            ' Each pass emits the next rim point and then the current one. The next point is
            ' clamped to endAngle, so the last slice never goes past the stage end.
            For angle As Double = startAngle To endAngle Step angleStep
                Dim nextAngle As Double = 0
                If angle + angleStep > endAngle Then
                    nextAngle = endAngle
                Else
                    nextAngle = angle + angleStep
                End If
                Dim nextX As Double = centrePoint.x + radius * Math.Sin(nextAngle)
                Dim nextY As Double = centrePoint.y + radius * Math.Cos(nextAngle)
                stageColour.ApplyGlColorWithAlpha(0.25)
                GL.GLVertex3d(nextX, nextY, 0)
                Dim currentX As Double = centrePoint.x + radius * Math.Sin(angle)
                Dim currentY As Double = centrePoint.y + radius * Math.Cos(angle)
                stageColour.ApplyGlColorWithAlpha(0.25)
                GL.GLVertex3d(currentX, currentY, 0)
            Next
            GL.GLEnd()
            GL.GLPopMatrix()
        End If
    End Sub

    ''' <summary>
    ''' Puts a label at the angular middle of the stage on a circle of the given radius. The
    ''' parameter named OuterCircleRadius hides the property of the same name, so the caller's
    ''' radius is the one used.
    ''' </summary>
    Private Sub DisplayTimingWheelText(ByVal stageStartTime As Double, ByVal stageEndTime As Double, ByVal cycleTotalTime As Double, ByVal OuterCircleRadius As Double, ByVal stageName As String, ByVal timingWheelBendToTextOffset As Double)
        Dim textCentrepoint As Vector3D = Me.GetTimingLinePostion(stageStartTime, stageEndTime, OuterCircleRadius, cycleTotalTime)       'Not zoom dependent
        Me.DrawText(textCentrepoint, timingWheelBendToTextOffset, stageName)     'Not zoom dependent
    End Sub

    ''' <summary>
    ''' The font prints at the origin, so the translation and uniform scale here decide where the
    ''' label goes and how big it is.
    ''' </summary>
    Public Sub DrawText(ByVal textCentrePosition As Vector3D, ByVal textScale As Double, ByVal text As String)
        GL.GLPushMatrix()             'Save the current state of the Model Matrix.
        GL.GLTranslated(textCentrePosition.x, textCentrePosition.y, textCentrePosition.z)
        GL.GLScaled(textScale, textScale, textScale)
        Me.NetconData.OpenGLView.FontBold.Print(text, 0, 0)
        GL.GLPopMatrix()  'Returns model view matrix back to its original state.
    End Sub

    Private Sub DisplayOuterCircleBackground()          'Draws the White background for the Clock face
        Dim OuterCircleRadius As Double = Me.OuterCircleRadius
        Dim circleCentrepoint As New Vector3D()

        GL.GLPushMatrix()                                           ' Saves the current state of the model view matrix onto the stack

        GL.GLBegin(GL.gl_TRIANGLE_FAN)

        Dim whiteFillColour As Colour = New Colour(Color.White)
        If Me.HasState(1) Then whiteFillColour = whiteFillColour.BlendWithWhite()
        whiteFillColour.ApplyGlColorWithAlpha(1.0)

        GL.GLVertex3d(Me.timingwheel.position.Value.x, Me.timingwheel.position.Value.y, Me.timingwheel.position.Value.z)            ' This line sets the centre of the fan, which is the centrepoint of the clock.

        Dim TAngle As Double = 0                        ' Sets the angle variable for the clock face loop equal to zero.
        ' The steps are 0.17 radians, so TAngle runs to 36 × 0.17 ≈ 6.12. Each pass also emits the
        ' point 0.17 further on, which takes the last vertex past 2π and closes the face. Here x
        ' uses Cos and y uses Sin, unlike the stage wedges, which does not matter for a full
        ' circle.
        Do While TAngle <= 2 * Math.PI                      ' Loops until the angle passes 2 * Pi.

            Dim outerCircleX As Double = Me.timingwheel.position.Value.x + OuterCircleRadius * Math.Cos(TAngle)                      'Creates a series of vertices around the centre point, which when joined together by the triangle fan create the clock face.
            Dim outerCircleY As Double = Me.timingwheel.position.Value.y + OuterCircleRadius * Math.Sin(TAngle)
            GL.GLVertex3d(outerCircleX, outerCircleY, 0)

            Dim outerCircleNextAngleX As Double = Me.timingwheel.position.Value.x + OuterCircleRadius * Math.Cos(TAngle + 0.17)
            Dim outerCircleNextAngleY As Double = Me.timingwheel.position.Value.y + OuterCircleRadius * Math.Sin(TAngle + 0.17)
            GL.GLVertex3d(outerCircleNextAngleX, outerCircleNextAngleY, 0)

            TAngle += 0.17                      ' Increments the angle
        Loop

        GL.GLEnd()                      ' Ends the triangle fan function

        GL.GLPopMatrix()
    End Sub

#End Region


End Class
End Namespace
