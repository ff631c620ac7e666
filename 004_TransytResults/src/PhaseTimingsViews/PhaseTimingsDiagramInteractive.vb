' An interactive timing diagram for one signal controller. A DiagramPainter draws the stages,
' green periods, delays and controller bar into a bitmap, which becomes the control's background,
' and it publishes pick regions that the mouse handlers hit-test. Hovering picks an object, a drag
' mode and a cursor. Holding the left button then turns each mouse move into an integer change of
' cycle time, applied through StageTimingTools. Releasing the mouse, or choosing a context-menu
' command prepared from the objects under the cursor, edits the painter's Controller and raises
' TimingsChangeFinished. The hover pick, the press flag and the context objects are fields shared
' between these handlers, so the order of events matters.
Imports SignalModel
Imports App.SignalDefaults
Namespace PhaseTimingsViews
''' <summary>
''' ParentControlDesigner lets this control hold child controls on the design surface.
''' </summary>
<System.ComponentModel.Designer("System.Windows.Forms.Design.ParentControlDesigner,System.Design", GetType(System.ComponentModel.Design.IDesigner))> _
Friend Class PhaseTimingsDiagramInteractive

    Public Delegate Sub MousePosChangedHandler(ByVal insideClientRect As Boolean)
    Public Delegate Sub ItemSelectedHandler(ByVal item As Object)
    ''' <summary>
    ''' Every raise in this class passes Nothing for errorList.
    ''' </summary>
    Public Delegate Sub TimingsChangeHandler(ByVal sender As Object, ByVal errorList As List(Of Validation.ValidationIssue))
    ''' <summary>
    ''' Every raise in this class passes True for both flags.
    ''' </summary>
    Public Delegate Sub TimingsChangeFinishedHandler(ByVal sufferedRedefinition As Boolean, ByVal wantToRederiveStages As Boolean)

    ''' <summary>
    ''' Raised after every handled mouse move, whether hovering or dragging.
    ''' </summary>
    Public Event MousePosChanged As MousePosChangedHandler
    Public Event ItemSelected As ItemSelectedHandler

    Public Event TimingsChange As TimingsChangeHandler
    Public Event TimingsChangeFinished As TimingsChangeFinishedHandler

    ''' <summary>
    ''' How a drag changes the picked object: move its end edge, move its start edge, or shift the
    ''' whole object.
    ''' </summary>
    Private Enum DragMode
        ResizeEnd
        ResizeStart
        Move
    End Enum

    ''' <summary>
    ''' Reads and writes the painter's ShowPhaseTypes flag directly; the visible background only
    ''' changes when RefreshDiagram redraws.
    ''' </summary>
    Public Property UsePhaseColours() As Boolean
        Get
            Return Me._timings.ShowPhaseTypes
        End Get
        Set(ByVal value As Boolean)
            Me._timings.ShowPhaseTypes = value
        End Set
    End Property

    ''' <summary>
    ''' Pixels tested on each side of the point during hit tests, so thin regions such as period
    ''' edges can still be picked.
    ''' </summary>
    Const PickTolerance As Integer = 5

    Public _timings As DiagramPainter

    Dim _dragOffset As Double
    ''' <summary>
    ''' Set only by a left press that is not the second press of a double click. While it is set,
    ''' mouse moves drag instead of hover-picking.
    ''' </summary>
    Dim _mouseIsDown As Boolean
    ''' <summary>
    ''' The object picked by the last hover, or Nothing. A drag acts on it, and it is not re-picked
    ''' while the button is down.
    ''' </summary>
    Dim _dragObject As Object
    Dim _dragMode As DragMode

    ' Added to support "Trim Current Stage" option (rightclick)
    Dim _contextTime As Integer = -1
    ''' <summary>
    ''' The context fields are captured by PrepareContextMenu on a mouse release and read later by
    ''' the menu click handlers. Each is Nothing when no region of that exact type was under the
    ''' cursor.
    ''' </summary>
    Dim _contextStage As TransytSignals.Model.GuiResultantStage = Nothing

    Dim _contextGreenPeriod As PhaseGreenPeriod = Nothing
    Dim _contextDelay As GainingDelay = Nothing
    Dim _contextController As SignalControllerModel = Nothing
    Dim _contextPhase As PlanPhase = Nothing

    ''' <summary>
    ''' Client point of the release that prepared the menu. mnuAddStage_Click inserts the new stage
    ''' here rather than at the current cursor.
    ''' </summary>
    Dim _contextPoint As Point

    Public Sub New()
        InitializeComponent()

        ' The painter is created after InitializeComponent, so _timings is still Nothing while
        ' designer initialisation runs.
        Me._timings = New DiagramPainter(DrawStyle.Normal)

    End Sub

    ''' <summary>
    ''' Renders the whole diagram off-screen at the control's current size and shows it as
    ''' BackgroundImage, so the Paint handler has nothing to draw.
    ''' </summary>
    Public Sub RefreshDiagram()

        ' Create a bmp before display, so we can "Copy" it and paste to other applications
        Dim bmp As Bitmap = Nothing
        ' Creating a bitmap throws for a zero width or height, for example before layout. The
        ' failure is swallowed and both old images stay in place.
        Try
            bmp = New Bitmap(Me.Width, Me.Height, Imaging.PixelFormat.Format32bppPArgb)
        Catch

        End Try

        If bmp IsNot Nothing Then

            Using g As Graphics = Graphics.FromImage(bmp)
                _timings.Draw(g, Rectangle.Round(bmp.GetBounds(GraphicsUnit.Display)))
            End Using

            ' Make a copy of this background image for moving around when we move from stage to stage.
            Dim oldCopy As Image = _timings.Bitmap
            ' The painter keeps its own copy, separate from the background, so disposing one never
            ' invalidates the other.
            _timings.Bitmap = New Bitmap(CType(bmp, Image))
            ' Each new image is assigned before the old one is disposed, so neither the painter
            ' nor the control is left holding a disposed image.
            If oldCopy IsNot Nothing Then oldCopy.Dispose()

            Dim oldBackground As Image = Me.BackgroundImage
            Me.BackgroundImage = bmp
            If oldBackground IsNot Nothing Then oldBackground.Dispose()
        End If

    End Sub

    Private Sub PhaseTimingsDiagramInteractive_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

    End Sub

    ''' <summary>
    ''' A double click never starts a drag, because MouseDown ignores its second press. It only
    ''' reports the first region under the cursor, or Nothing.
    ''' </summary>
    Private Sub PhaseTimingsDiagramInteractive_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDoubleClick

        If e.Button = Windows.Forms.MouseButtons.Left Then
            RaiseEvent ItemSelected(Me.GetObjectUnderCursor)
        End If

    End Sub

    ''' <summary>
    ''' A release ends a drag started by a counted left press. A release with no counted press, such
    ''' as a right click, instead stores the point and rebuilds the context menu items for whatever
    ''' lies under the cursor.
    ''' </summary>
    Private Sub PhaseTimingsDiagramInteractive_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        If _mouseIsDown Then
            _mouseIsDown = False

            _dragOffset = 0

            If e.Button = Windows.Forms.MouseButtons.Left Then
                If _dragObject IsNot Nothing Then
                    ' Releasing after a picked object was dragged reports the change as finished.
                    ' A left click on empty space only raises TimingsChange.
                    RaiseEvent TimingsChangeFinished(True, True)
                Else
                    RaiseEvent TimingsChange(Me, Nothing)
                End If
            End If
        Else
            _contextPoint = e.Location
            Me.PrepareContextMenu()
        End If

    End Sub

    Private Sub PhaseTimingsDiagramInteractive_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        ' Check for a mousedoubleclick (2 clicks within the systemwide dbl click time) 
        ' and use an absolute value for the distance that can be between the clicks.
        Static lastClickTime As Integer = 0
        ' Static locals persist between calls for this control. A press counts as new when at
        ' least DoubleClickTime has passed since the last counted press, or when it falls outside
        ' the DoubleClickSize box around it. For example, with a 500 ms time, presses at 1000 and
        ' 1300 ms two pixels apart make the second one ignored, so it neither resets the reference
        ' nor sets _mouseIsDown.
        Static lastClickPosition As Point
        ' Check for a mousedoubleclick (2 clicks within the systemwide dbl click time 
        ' and within the systemwide dbl click rectangle)
        If Environment.TickCount - lastClickTime >= SystemInformation.DoubleClickTime _
        OrElse Not (Math.Abs(e.X - lastClickPosition.X) < SystemInformation.DoubleClickSize.Width _
        And Math.Abs(e.Y - lastClickPosition.Y) < SystemInformation.DoubleClickSize.Height) Then
            lastClickTime = Environment.TickCount
            lastClickPosition = e.Location

            ' Only the left button starts a drag. Other buttons leave _mouseIsDown False, so their
            ' release takes the context-menu path.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                _mouseIsDown = True
            End If
        End If

    End Sub

    Private Sub PhaseTimingsDiagramInteractive_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        Static previous As Point
        ' Repeated MouseMove events at an unchanged position are dropped, so HandleMouseMove sees
        ' only real movement.
        If previous <> e.Location Then
            Me.HandleMouseMove(sender, e, previous, e.Location)
            previous = e.Location
        End If
    End Sub

    ''' <summary>
    ''' The static previous holds the cycle time seen on the last handled move, hover or drag alike.
    ''' It starts at a sentinel below -9999, so the very first move yields a net change of 0.
    ''' </summary>
    Private Sub HandleMouseMove(ByVal source As Object, ByVal mouseArgs As MouseEventArgs, ByVal previousPoint As Point, ByVal currentPoint As Point)

        ' Check for a click with the left mouse button having been done, and treat a move with that button held down as a click.
        Static previous As Integer = -99999

        ' Move the phase changeover/start to the current mouse point.
        Dim dblNewCurChangeoverTime As Integer = Math.Min(Math.Max(_timings.Bounds.Left, currentPoint.X), _timings.Bounds.Right)
        ' X is first clamped to the painter's Bounds, so a drag past either side stops at the
        ' first or last cycle time, and is then converted to cycle time. For example, a previous
        ' time of 20 and a new time of 23 give a net change of +3, which ApplyDrag applies once.
        Dim dblNewCurChangeoverT As Integer = _timings.GetCycleTimeAtX(dblNewCurChangeoverTime)

        Dim dblNetChange As Integer = dblNewCurChangeoverT - previous
        If previous <= -9999 Then
            dblNetChange = 0
        End If
        previous = dblNewCurChangeoverT

        ' While dragging, the object and mode picked during hover are kept. The change is applied
        ' step by step on each move and announced with TimingsChange.
        If _mouseIsDown Then
            Me.ApplyDrag(dblNetChange, dblNewCurChangeoverT)

            RaiseEvent TimingsChange(Me, Nothing)
        Else

            Dim mousePosition As New Point(mouseArgs.X, mouseArgs.Y)

            Dim detail As Tuple(Of PickRegion, DragMode, Cursor) = Me.GetDragDetail(mousePosition, Nothing)

            ' Hovering re-picks on every move. When nothing is under the point, the drag object is
            ' reset to Nothing, the mode to Move and the cursor to the default.
            _dragObject = Nothing
            Me.Cursor = Cursors.Default

            _dragMode = DragMode.Move
            If detail IsNot Nothing Then
                _dragObject = detail.Item1._objectRef
                _dragMode = detail.Item2

                Me.Cursor = detail.Item3
            End If
        End If

        ' Uses the raw mouse point, not the clamped one, so moving off the diagram reports False.
        RaiseEvent MousePosChanged(_timings.Bounds.Contains(mouseArgs.X, mouseArgs.Y))

    End Sub

    ''' <summary>
    ''' Returns every pick region, in the painter's Regions order, that contains the point or the
    ''' points PickTolerance pixels to its left or right. Outside the painter's Bounds the list is
    ''' empty. A non-null objectType matches the exact runtime type only, not subclasses.
    ''' </summary>
    Private Function GetRegionsAtPoint(ByVal location As Point, ByVal objectType As Type) As List(Of PickRegion)

        Dim retVal As New List(Of PickRegion)
        If _timings.Bounds.Contains(location.X, location.Y) Then
            For Each it In _timings.Regions
                If objectType Is Nothing OrElse it._objectRef.GetType.Equals(objectType) Then
                    If it._region.IsVisible(location.X, location.Y) OrElse it._region.IsVisible(location.X + PickTolerance, location.Y) OrElse it._region.IsVisible(location.X - PickTolerance, location.Y) Then
                        retVal.Add(it)
                    End If
                End If
            Next it
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Uses the live cursor position converted to client coordinates, not an event location, and
    ''' returns the first hit in Regions order.
    ''' </summary>
    Private Function GetObjectUnderCursor() As Object
        Dim list As List(Of PickRegion) = Me.GetRegionsAtPoint(Me.PointToClient(Cursor.Position), Nothing)
        If list.Count = 0 Then
            Return Nothing
        End If

        Return list(0)._objectRef
    End Function

    ''' <summary>
    ''' Same as GetObjectUnderCursor, but restricted to regions whose object has exactly the given
    ''' type.
    ''' </summary>
    Private Function GetObjectUnderCursorOfType(ByVal objectType As Type) As Object
        Dim list As List(Of PickRegion) = Me.GetRegionsAtPoint(Me.PointToClient(Cursor.Position), objectType)
        If list.Count = 0 Then
            Return Nothing
        End If

        Return list(0)._objectRef
    End Function

    Const EdgeTolerance As Integer = 5
    ''' <summary>
    ''' Decides what a drag from this point would do. Only the first hit region is examined, since
    ''' every path through the loop body returns. Delays and the controller bar always move whole.
    ''' For green periods and resultant stages, the x positions of both edges are computed and the
    ''' point is tested against them.
    ''' </summary>
    Private Function GetDragDetail(ByVal location As Point, ByVal objectType As Type) As Tuple(Of PickRegion, DragMode, Cursor)
        Dim vList As List(Of PickRegion) = Me.GetRegionsAtPoint(location, objectType)
        For Each vListItem As PickRegion In vList
            Dim iLeft As Integer = -1
            Dim iRight As Integer = -1

            If TypeOf vListItem._objectRef Is PhaseGreenPeriod Then
                Dim oAimsunGreenPeriod As PhaseGreenPeriod = vListItem._objectRef
                iLeft = Me._timings.GetXForCycleTime(oAimsunGreenPeriod.StartTime, False, False)
                iRight = Me._timings.GetXForCycleTime(oAimsunGreenPeriod.EndTime, False, False)
            End If

            If TypeOf vListItem._objectRef Is TransytSignals.Model.GuiResultantStage Then
                Dim oResultantStage As TransytSignals.Model.GuiResultantStage = vListItem._objectRef
                iLeft = Me._timings.GetXForCycleTime(oResultantStage.StartTime, False, False)
                iRight = Me._timings.GetXForCycleTime(oResultantStage.EndTime, False, False)
            End If

            If TypeOf vListItem._objectRef Is PhaseDelayBase Then
                Return New Tuple(Of PickRegion, DragMode, Cursor)(vListItem, DragMode.Move, Cursors.Hand)
            End If

            If TypeOf vListItem._objectRef Is SignalControllerModel Then
                Return New Tuple(Of PickRegion, DragMode, Cursor)(vListItem, DragMode.Move, Cursors.NoMoveHoriz)
            End If

            ' The end edge is tested first, so on a period narrower than the tolerance both edges
            ' can match and ResizeEnd wins. For example, edges at x 100 and 104 with the mouse at
            ' 102 give ResizeEnd.
            If Math.Abs(location.X - iRight) < EdgeTolerance Then
                Return New Tuple(Of PickRegion, DragMode, Cursor)(vListItem, DragMode.ResizeEnd, Cursors.SizeWE)
            End If

            If Math.Abs(location.X - iLeft) < EdgeTolerance Then
                Return New Tuple(Of PickRegion, DragMode, Cursor)(vListItem, DragMode.ResizeStart, Cursors.SizeWE)
            End If

            ' Anywhere else on the region shifts the whole object.
            Return New Tuple(Of PickRegion, DragMode, Cursor)(vListItem, DragMode.Move, Cursors.SizeAll)
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty string when no region is under the cursor.
    ''' </summary>
    Public Function GetItemTextUnderCursor() As String
        Dim obj As Object = Me.GetObjectUnderCursor
        If obj Is Nothing Then
            Return ""
        End If

        Return obj.ToString
    End Function

    Public Function GetCycleTimeUnderCursor() As Integer
        Return Me._timings.GetCycleTimeAtX(Me.PointToClient(Cursor.Position).X)
    End Function

    ''' <summary>
    ''' Applies one move's change according to the hovered object's type and the drag mode.
    ''' netChange is the cycle-time difference since the previous move, and cycleTime is the clamped
    ''' time now under the mouse. A drag is therefore a run of small steps rather than one jump from
    ''' the starting point. Dragging the controller bar shifts every stage by the change.
    ''' </summary>
    Private Sub ApplyDrag(ByVal netChange As Double, ByVal cycleTime As Integer)
        If TypeOf _dragObject Is SignalControllerModel Then
            StageTimingTools.ShiftAllStages(Me._timings.Controller, CInt(netChange))
        End If

        If TypeOf _dragObject Is PhaseGreenPeriod Then
            Dim oTransytGreenPeriod As PhaseGreenPeriod = _dragObject

            ' For green periods, resizing adjusts the stage end or start delay, and Move shifts
            ' the green period itself.
            Select Case Me._dragMode
                Case DragMode.ResizeEnd
                    StageTimingTools.AdjustStageEndDelay(Me._timings.Controller, oTransytGreenPeriod, CInt(netChange), cycleTime)
                Case DragMode.ResizeStart
                    StageTimingTools.AdjustStageStartDelay(Me._timings.Controller, oTransytGreenPeriod, CInt(netChange), cycleTime)
                Case DragMode.Move
                    StageTimingTools.ShiftGreenPeriod(Me._timings.Controller, oTransytGreenPeriod, CInt(netChange), cycleTime)
            End Select
        End If

        If TypeOf _dragObject Is TransytSignals.Model.GuiResultantStage Then
            Dim oResultantStage As TransytSignals.Model.GuiResultantStage = _dragObject

            ' For resultant stages, resizing shifts the stage end or start, and Move goes through
            ' ShiftResultantStageEndAndPrevious.
            Select Case Me._dragMode
                Case DragMode.ResizeEnd
                    StageTimingTools.ShiftStageEnd(Me._timings.Controller, oResultantStage, CInt(netChange), cycleTime)
                Case DragMode.ResizeStart
                    StageTimingTools.ShiftStageStart(Me._timings.Controller, oResultantStage, CInt(netChange), cycleTime)
                Case DragMode.Move
                    StageTimingTools.ShiftResultantStageEndAndPrevious(Me._timings.Controller, oResultantStage, CInt(netChange), cycleTime)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Captures the cycle time and one object of each type under the cursor, each looked up
    ''' independently, so a stage and a phase can both be set at once. Every item is disabled first
    ''' and enabled only for the objects found, so nothing stays enabled from a previous opening.
    ''' </summary>
    Private Sub PrepareContextMenu()

        _contextTime = Me._timings.GetCycleTimeAtX(Me.PointToClient(Cursor.Position).X)
        _contextStage = Me.GetObjectUnderCursorOfType(GetType(TransytSignals.Model.GuiResultantStage))

        _contextGreenPeriod = Me.GetObjectUnderCursorOfType(GetType(PhaseGreenPeriod))
        _contextDelay = Me.GetObjectUnderCursorOfType(GetType(GainingDelay))
        _contextPhase = Me.GetObjectUnderCursorOfType(GetType(PlanPhase))
        _contextController = Me.GetObjectUnderCursorOfType(GetType(SignalControllerModel))

        mnuRemoveGreenPeriod.Enabled = False
        mnuTrimStages.Enabled = False

        mnuLinksOnGreenDuringThisStage.Enabled = False
        mnuTogglePhaseInStage.Enabled = False

        mnuAddStage.Enabled = False
        mnuRemoveStage.Enabled = False

        mnuRemoveDelay.Enabled = False

        ' Trimming is offered for a stage, or for an interstage when only the controller bar is
        ' hit. A stage takes priority in the label.
        If Not _contextStage Is Nothing Or Not _contextController Is Nothing Then
            mnuTrimStages.Enabled = True
            If Not _contextStage Is Nothing Then
                mnuTrimStages.Text = Localisation.Translator.Translate("Trim Stage")
            Else
                mnuTrimStages.Text = Localisation.Translator.Translate("Trim Interstage")
            End If
        End If

        If Not _contextStage Is Nothing Then

            mnuRemoveStage.Enabled = True

            mnuLinksOnGreenDuringThisStage.Enabled = True

            ' Counts up to the original item count while always removing index 0. This empties the
            ' submenu and detaches each old item's handler, so discarded items no longer reference
            ' this control.
            For i As Integer = 0 To Me.mnuLinksOnGreenDuringThisStage.DropDownItems.Count - 1
                RemoveHandler mnuLinksOnGreenDuringThisStage.DropDownItems(0).Click, AddressOf PhaseInStageMenuItem_Click
                Me.mnuLinksOnGreenDuringThisStage.DropDownItems.RemoveAt(0)
            Next i

            ' Adds one item per phase in PhasesSorted order, checked when the stage's library
            ' stage already contains that phase. Its Tag carries both the stage and the phase, so
            ' the click handler needs no other context.
            For Each oPhase As PlanPhase In Me._timings.Controller.PhasesSorted
                ' Tuple! We need the resultantstage and the phase
                Dim oTuple As Tuple(Of TransytSignals.Model.GuiResultantStage, PlanPhase) = New Tuple(Of TransytSignals.Model.GuiResultantStage, PlanPhase)(_contextStage, oPhase)

                Dim oToolStripMenuItem As New ToolStripMenuItem
                oToolStripMenuItem.Text = oPhase.ToString
                oToolStripMenuItem.Checked = _contextStage.LibraryStage.PhaseIds.Contains(oPhase.Id)
                oToolStripMenuItem.Tag = oTuple
                AddHandler oToolStripMenuItem.Click, AddressOf PhaseInStageMenuItem_Click

                Me.mnuLinksOnGreenDuringThisStage.DropDownItems.Add(oToolStripMenuItem)
            Next oPhase

        End If

        If Not _contextStage Is Nothing Or Not _contextController Is Nothing Then
            ' We have an interstage, we can add a stage.
            mnuAddStage.Enabled = True

            ' Clears this submenu the same way as the phase submenu.
            For i As Integer = 0 To Me.mnuAddStage.DropDownItems.Count - 1
                RemoveHandler mnuAddStage.DropDownItems(0).Click, AddressOf mnuAddStage_Click
                Me.mnuAddStage.DropDownItems.RemoveAt(0)
            Next i

            Dim oToolStripMenuItemNewStage As New ToolStripMenuItem
            oToolStripMenuItemNewStage.Text = String.Format(Localisation.Translator.Translate("(New {0})"), Me._timings.Controller.LibraryStageSchema.DisplayName)
            ' A Nothing Tag asks for a brand new stage. The items added below instead carry the
            ' library stage to insert.
            oToolStripMenuItemNewStage.Tag = Nothing
            AddHandler oToolStripMenuItemNewStage.Click, AddressOf mnuAddStage_Click
            Me.mnuAddStage.DropDownItems.Add(oToolStripMenuItemNewStage)

            For Each oLibraryStage As PlanLibraryStage In Me._timings.Controller.LibraryStages.Values
                Dim oToolStripMenuItemCopyStage As New ToolStripMenuItem
                oToolStripMenuItemCopyStage.Text = oLibraryStage.ToString
                oToolStripMenuItemCopyStage.Tag = oLibraryStage
                AddHandler oToolStripMenuItemCopyStage.Click, AddressOf mnuAddStage_Click
                Me.mnuAddStage.DropDownItems.Add(oToolStripMenuItemCopyStage)
            Next oLibraryStage

        End If

        ' Toggling is offered only when both a stage and a phase lie under the cursor. The label
        ' says whether the click will enable or disable the phase in the stage's library stage.
        If Not _contextStage Is Nothing And Not _contextPhase Is Nothing Then
            ' We have a phase within a stage

            If _contextStage.LibraryStage.PhaseIds.Contains(_contextPhase.Id) Then
                mnuTogglePhaseInStage.Text = String.Format(Localisation.Translator.Translate("Disable {0} in {1}"), _contextPhase.ToString, _contextStage.LibraryStage.ToString)
                mnuTogglePhaseInStage.Enabled = True
            Else
                mnuTogglePhaseInStage.Text = String.Format(Localisation.Translator.Translate("Enable {0} in {1}"), _contextPhase.ToString, _contextStage.LibraryStage.ToString)
                mnuTogglePhaseInStage.Enabled = True
            End If

        End If

        If Not _contextGreenPeriod Is Nothing Then
            mnuRemoveGreenPeriod.Enabled = True
        End If

        If Not _contextDelay Is Nothing Then
            mnuRemoveDelay.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Forgets the object picked before the menu opened, so a following press and release without
    ''' movement is not treated as finishing a drag on it.
    ''' </summary>
    Private Sub ctxMenu_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles ctxMenu.Closed
        _dragObject = Nothing
    End Sub

    ''' <summary>
    ''' The stage and phase come from the item's Tag set in PrepareContextMenu, not from the context
    ''' fields.
    ''' </summary>
    Private Sub PhaseInStageMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oTuple As Tuple(Of TransytSignals.Model.GuiResultantStage, PlanPhase) = CType(CType(sender, ToolStripMenuItem).Tag, Tuple(Of TransytSignals.Model.GuiResultantStage, PlanPhase))
        Dim oResultantStage As TransytSignals.Model.GuiResultantStage = oTuple.Item1
        Dim oPhase As PlanPhase = oTuple.Item2

        StageTimingTools.ToggleStagePhase(Me._timings.Controller, oPhase, oResultantStage)

        RaiseEvent TimingsChangeFinished(True, True)

    End Sub

    ''' <summary>
    ''' In demo mode the copy is refused and a message is shown instead.
    ''' </summary>
    Private Sub AsBitmapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AsBitmapToolStripMenuItem.Click
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Return
        End If

        ' Transfer Image to clipboard
        _timings.CopyImageToClipboard()
    End Sub

    Private Sub AsMetafileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AsMetafileToolStripMenuItem.Click
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Return
        End If

        ' Transfer Image to clipboard
        _timings.CopyMetafileToClipboard()
    End Sub

    Private Sub mnuRemoveGreenPeriod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveGreenPeriod.Click
        ' The confirmation appears only when the manipulation mode is Off, since OrElse skips it
        ' otherwise. Any answer other than Cancel proceeds.
        If Me._timings.Controller.SignalsManipulationMode <> App.SignalDefaults.StreamSettingsConverter.ManipulationMode.Off OrElse MsgBox(Localisation.Translator.Translate("Warning, Removing a Green Period will alter your Library Stages and so any other Stage Sequences containing those Library Stages will change. Continue ?"), MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Localisation.Translator.Translate("Remove Green Period")) <> MsgBoxResult.Cancel Then
            StageTimingTools.RemoveGreenPeriod(Me._timings.Controller, Me._contextGreenPeriod)
            RaiseEvent TimingsChangeFinished(True, True)
        End If
    End Sub
    ''' <summary>
    ''' Delays are collected first and removed afterwards, outside the loops that enumerate Delays.
    ''' </summary>
    Private Sub mnuTrimStages_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrimStages.Click

        Dim myPhases As New List(Of PhaseDelayBase)

        ' We trim a Library Stage. Remember we always do this on a Library Stage Basis and so any other stage sequences will be affected, too.
        If Not _contextStage Is Nothing Then
            ' For a stage, it takes the losing delays from this stage to the next and the gaining
            ' delays from the previous stage into this one, matched by library stage IDs.
            Dim prevResultantStage As TransytSignals.Model.GuiResultantStage = _contextStage.FindPreviousStage(_timings.Controller.ResultantStages)
            Dim curLibraryStage As TransytSignals.Model.GuiResultantStage = _contextStage
            Dim nextResultantStage As TransytSignals.Model.GuiResultantStage = _contextStage.FindNextStage(_timings.Controller.ResultantStages)

            ' delays trimming.
            For Each oDelay In _timings.Controller.Delays

                ' Find the delay from the end of this one to the beginning of the next.
                If oDelay.FromStage = curLibraryStage.LibraryStageID AndAlso oDelay.ToStage = nextResultantStage.LibraryStageID Then
                    If TypeOf oDelay Is LosingDelay Then
                        ' o.k. found the delay from the end of this one to the beginning of the next.
                        myPhases.Add(oDelay)
                    End If
                End If

                ' phase trimming.
                If oDelay.FromStage = prevResultantStage.LibraryStageID AndAlso oDelay.ToStage = curLibraryStage.LibraryStageID Then

                    If TypeOf oDelay Is GainingDelay Then
                        ' o.k. found the phase from the previous to current. Ought to trim it to start at the end.
                        myPhases.Add(oDelay)
                    End If
                End If
            Next oDelay
        Else
            ' Without a stage, the right-click cycle time is tested against each gap from a
            ' stage's end to the next stage's start with a wrapping range test. Every delay
            ' between those two stages is taken.
            Dim curTime As Integer = Me._contextTime
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In _timings.Controller.ResultantStages
                Dim resultantStageNext As TransytSignals.Model.GuiResultantStage = resultantStage.FindNextStage(_timings.Controller.ResultantStages)

                ' Check if this is the Interstage Time.
                If App.FileLoading.CircularRangeMath.IsBetweenWrapping(curTime, resultantStage.EndTime, resultantStageNext.StartTime) Then
                    ' We have found the interstage.

                    For Each oDelay In _timings.Controller.Delays
                        If oDelay.FromStage = resultantStage.LibraryStageID AndAlso oDelay.ToStage = resultantStageNext.LibraryStageID Then
                            myPhases.Add(oDelay)
                        End If
                    Next oDelay

                End If
            Next resultantStage
        End If

        For Each oDelay As PhaseDelayBase In myPhases
            StageTimingTools.RemoveDelay(Me._timings.Controller, oDelay)
        Next oDelay


        RaiseEvent TimingsChangeFinished(True, True)
    End Sub

    Private Sub mnuAddStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Uses the release point saved in _contextPoint, because by the time of the click the
        ' cursor is over the menu.
        Dim iInitialPhaseEnd As Integer = _timings.GetCycleTimeAtX(_contextPoint.X)

        Dim oLibraryStage As PlanLibraryStage = CType(CType(sender, ToolStripMenuItem).Tag, PlanLibraryStage)
        StageTimingTools.InsertStageAtTime(_timings.Controller, iInitialPhaseEnd, oLibraryStage)

        RaiseEvent TimingsChangeFinished(True, True)
    End Sub

    Private Sub mnuRemoveStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveStage.Click
        ' Removes the stage captured when the menu was prepared.
        StageTimingTools.RemoveStage(Me._timings.Controller, Me._contextStage)
        RaiseEvent TimingsChangeFinished(True, True)
    End Sub

    Private Sub mnuRemoveDelay_Click(sender As Object, e As EventArgs) Handles mnuRemoveDelay.Click
        ' Remove Delay.
        StageTimingTools.RemoveDelay(Me._timings.Controller, Me._contextDelay)

        RaiseEvent TimingsChangeFinished(True, True)
    End Sub
    Private Sub mnuTogglePhaseInStage_Click(sender As Object, e As EventArgs) Handles mnuTogglePhaseInStage.Click
        StageTimingTools.ToggleStagePhase(Me._timings.Controller, Me._contextPhase, Me._contextStage)

        RaiseEvent TimingsChangeFinished(True, True)
    End Sub

    Private Sub mnuAddPhaseLosingDelays_Click(sender As Object, e As EventArgs) Handles mnuAddPhaseLosingDelays.Click
        ' Works across the whole controller, regardless of what was under the cursor.
        StageTimingTools.ResolveGreenConflicts(Me._timings.Controller)
        RaiseEvent TimingsChangeFinished(True, True)
    End Sub

End Class
End Namespace
