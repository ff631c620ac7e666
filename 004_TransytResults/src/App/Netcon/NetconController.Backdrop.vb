' Two pointer-driven interaction modes for the Netcon diagram view: BackdropSelectionMode, which
' only picks backdrop overlays and their control points, and DiagramSelectionMode, which picks any
' diagram element and becomes the default mode. Each registers a ButtonMode when constructed, and
' each overridden handler does nothing unless that mode is the current one. A press picks the
' nearest octree hit and rebuilds the selection. Later left-button moves apply merged move
' requests from the selected items as a live drag, and the drop recomputes and commits them before
' refreshing the data file. The private _isMouseDown and _isDragging flags carry the drag state
' from OnDragStart through OnMove to OnDrop, and HoverTooltip separately holds either a hovered
' element or fixed text with a time-based visibility.
Imports System.Windows.Forms
Imports App.Base
Imports App.Interaction
Imports App.Modes
Imports ArrowStyling
Imports AuditTrail
Imports Core
Imports DiagramRendering
Imports Framework.GenericClasses.Geometry

Namespace App.Netcon
    ''' <summary>
    ''' Selection mode whose presses only accept BackgroundOverlay and BackgroundControlPoint hits.
    ''' It registers itself under "BACKDROP_SELECTION" but, unlike DiagramSelectionMode, does not
    ''' make itself the default mode.
    ''' </summary>
    Public Class BackdropSelectionMode
        Inherits InteractionBase

        ''' <summary>
        ''' Assigned by the constructor and cleared by Dispose. Every handler reads it through
        ''' NetconData, so no handler may run after Dispose.
        ''' </summary>
        Private _netconData As NetconDataBase = Nothing
        ''' <summary>
        ''' Its EnumName is compared with the current mode's EnumName at the top of every handler,
        ''' which is what switches this mode on or off.
        ''' </summary>
        Private _mode As ButtonMode

        ''' <summary>
        ''' Becomes True on the first left-button move with non-zero displacement after an accepted
        ''' press, and stays True until OnDrop, so later moves keep dragging even after _isMouseDown
        ''' has been cleared.
        ''' </summary>
        Private _isDragging As Boolean = False
        ''' <summary>
        ''' Set by OnDragStart only when the pressed backdrop item ends up in the new selection. It
        ''' is cleared at the end of every OnMove in this mode, so only the first move after a press
        ''' can start a drag.
        ''' </summary>
        Private _isMouseDown As Boolean = False

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        ''' <summary>
        ''' The NetconData property reads _netconData, so the field must be assigned before the
        ''' ButtonMode is built from NetconData.OwnerForm.
        ''' </summary>
        Public Sub New(netconDataIn As NetconDataBase)
            MyBase.New()
            Me._netconData = netconDataIn

            ' The mode is tied to the owner form's cmdSelect button by name, uses a cross cursor,
            ' and passes False as its last argument, where DiagramSelectionMode passes True.
            _mode = New ButtonMode( _
             "BACKDROP_SELECTION", _
             New List(Of String)( _
             New String() {NetconData.OwnerForm.cmdSelect.Name}), _
             Level.Segment, _
             Cursors.Cross, _
             New List(Of String), _
             False)


            netconDataIn.NetconModes.RegisterMode(_mode)
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            Me._netconData = Nothing
        End Sub

        ''' <summary>
        ''' Forwards the drag-leave event to every currently selected item.
        ''' </summary>
        Public Overrides Sub OnDragLeave(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                For Each item In NetconData.SelectionManager.SelectedRenderableItems
                    item.OnDragLeave(previousPick, currentPick)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Delivers the drag-end event to the first selected item only, through its OnDoubleClick
        ''' handler. With an empty selection nothing happens.
        ''' </summary>
        Public Overrides Sub OnDragEnd(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                If NetconData.SelectionManager.SelectedRenderableItems.Count > 0 Then
                    NetconData.SelectionManager.SelectedRenderableItems.First.OnDoubleClick(previousPick, currentPick)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the new selection as a copy of the current one, then edits that copy according to
        ''' the button, the Ctrl key and the hit. The copy is applied in one SetSelection call.
        ''' </summary>
        Public Overrides Sub OnDragStart(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then

                Dim hitObject As IPickable = SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentPick)

                Dim hitItem As DiagramElement = Nothing
                ' Any other kind of element under the pointer is treated as empty space, so a
                ' right click on it clears the selection.
                If hitObject IsNot Nothing AndAlso TypeOf hitObject Is DiagramElement Then
                    If TypeOf hitObject Is BackgroundOverlay OrElse TypeOf hitObject Is BackgroundControlPoint Then
                        hitItem = DirectCast(hitObject, DiagramElement)
                    End If
                End If


                ' Working on a copy means the SelectionManager collection is not changed while its
                ' Contains checks below are still being evaluated against the old selection.
                Dim namesList As New List(Of DiagramElement)
                For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                    namesList.Add(item)
                Next

                ' A middle click leaves the copy untouched, so SetSelection is still called but
                ' with the unchanged selection.
                If currentPick.Button <> MouseButtons.Middle Then
                    ' On empty space only the right button clears the selection. A left click on
                    ' empty space keeps it: with A and B selected, a left click on nothing leaves
                    ' A and B selected.
                    If hitItem Is Nothing Then
                        '//If we click the right mouse button we should always deselect the scene
                        If currentPick.Button = MouseButtons.Right Then
                            namesList.Clear()
                        End If
                    Else
                        '//If we click the right mouse button, select the hit object
                        If currentPick.Button = MouseButtons.Left Or _
                         currentPick.Button = MouseButtons.Right Then
                            ' Without Ctrl, clicking an unselected item replaces the selection
                            ' with that item. Clicking an already selected item keeps the whole
                            ' selection, so a following drag moves the whole group, and the cursor
                            ' changes to SizeAll.
                            If Not DemoMode.IsKeyDown(Keys.ControlKey) Then
                                If Not NetconData.SelectionManager.SelectedRenderableItems.Contains(hitItem) Then
                                    namesList.Clear()
                                    namesList.Add(hitItem)
                                Else
                                    If NetconData.SelectionManager.SelectedRenderableItems.Count > 0 Then
                                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.SizeAll
                                    End If
                                End If
                            Else
                                ' With Ctrl the hit item is toggled. For example, starting from
                                ' {A, B}, a Ctrl-click on B gives {A}, and a Ctrl-click on C gives
                                ' {A, B, C}.
                                If NetconData.SelectionManager.SelectedRenderableItems.Contains(hitItem) Then
                                    namesList.Remove(hitItem)
                                Else
                                    namesList.Add(hitItem)
                                End If
                            End If
                        End If
                    End If
                End If


                NetconData.SelectionManager.SetSelection(namesList, True)

                ' A drag can start only when the pressed backdrop item is in the new selection. A
                ' Ctrl-click that just removed it, or a middle click on an unselected item, leaves
                ' _isMouseDown as it was.
                If Not hitObject Is Nothing Then
                    If TypeOf hitObject Is BackgroundOverlay AndAlso namesList.Contains(DirectCast(hitObject, BackgroundOverlay)) Then
                        Me._isMouseDown = True
                    ElseIf TypeOf hitObject Is BackgroundControlPoint AndAlso namesList.Contains(DirectCast(hitObject, BackgroundControlPoint)) Then
                        Me._isMouseDown = True
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' On each move this clears the hover focus, re-establishes it when no button is held,
        ''' forwards the move to a single selected item, and applies live drag moves while the left
        ''' button is held after an accepted press.
        ''' </summary>
        Public Overrides Sub OnMove(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                ' Clearing first keeps at most one element flagged as hovering. Because the focus
                ' is only re-set when no button is down, nothing is hovered during a drag.
                If NetconData.SelectionManager.FocusItem IsNot Nothing Then
                    NetconData.SelectionManager.FocusItem.HoveringFlag = False
                    NetconData.SelectionManager.FocusItem = Nothing
                End If
                If currentPick.Button = MouseButtons.None Then

                    ' Hover here is not limited to backdrop types. The DirectCast requires every
                    ' hit the octree returns to be a DiagramElement.
                    Dim hoverHit As IPickable = SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentPick)
                    If hoverHit IsNot Nothing Then
                        Me.NetconData.SelectionManager.FocusItem = DirectCast(hoverHit, DiagramElement)
                        Me.NetconData.SelectionManager.FocusItem.HoveringFlag = True
                        NetconData.OpenGLView.OpenGLSurface.Cursor = hoverHit.MouseCursor
                    Else
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Arrow
                    End If
                End If

                ' Items receive their own OnMove only when exactly one item is selected. With
                ' several selected items none of them gets it.
                If Me.NetconData.SelectionManager.SelectedRenderableItems.Count = 1 Then
                    For Each item In NetconData.SelectionManager.SelectedRenderableItems
                        item.OnMove(previousPick, currentPick)
                    Next
                End If

                ' Example: press on a selected overlay, then the first left-button move shifts the
                ' intersect point by 2 units. The length is 2, which is greater than 0, so
                ' _isDragging becomes True and later moves continue through it. If that first move
                ' had zero length, no drag would start and the _isMouseDown reset below would end
                ' the chance.
                If currentPick.Button = MouseButtons.Left And (Me._isMouseDown = True Or Me._isDragging = True) Then
                    If (currentPick.IntersectPoint - previousPick.IntersectPoint).Length() > 0 Then
                        If Me._isDragging = False Then

                            ' The multi-item drag is logged once per drag, at the moment the drag
                            ' starts, and only when more than one item is selected.
                            If NetconData.SelectionManager.SelectedRenderableItems.Count > 1 Then
                                EventLogHelper.LogEvent(Me.NetconData.DataFile, Localisation.Translator.Translate("Netcon Multiple Item drag"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
                            End If

                            Me._isDragging = True
                        End If
                    End If


                    ' Every selected item contributes its own move requests for the same pick
                    ' pair. Merge combines them into one list before ApplyMoves moves the items
                    ' for live feedback, while committing is left to OnDrop.
                    Dim changeList As New List(Of MoveRequest)
                    For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                        changeList.AddRange(item.GetDragItems(False, previousPick, currentPick))
                    Next
                    changeList = MoveRequest.Merge(changeList)

                    MoveRequest.ApplyMoves(changeList)
                End If
                ' This reset runs on every move in this mode, whether or not the left button was
                ' held.
                _isMouseDown = False
            End If
        End Sub

        ''' <summary>
        ''' Ends a drag: it clears the hover focus, commits the last move if a drag was active,
        ''' forwards the drop to every selected item, restores the hover under the pointer, and
        ''' refreshes the data file once if moves were committed.
        ''' </summary>
        Public Overrides Sub OnDrop(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                If NetconData.SelectionManager.FocusItem IsNot Nothing Then
                    NetconData.SelectionManager.FocusItem.HoveringFlag = False
                    NetconData.SelectionManager.FocusItem = Nothing
                End If


                ' Records whether moves were committed, so the refresh is raised once at the very
                ' end, after the items' own OnDrop handlers have run.
                Dim isTimerRunning As Boolean = False
                If Me._isDragging = True Then

                    ' The requests are rebuilt from the final pick pair in the same way OnMove
                    ' builds them, but they go to CommitMoves instead of ApplyMoves.
                    Dim changeList As New List(Of MoveRequest)
                    For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                        changeList.AddRange(item.GetDragItems(False, previousPick, currentPick))

                    Next
                    changeList = MoveRequest.Merge(changeList)

                    MoveRequest.CommitMoves(changeList)
                    isTimerRunning = True
                End If
                ' Reset whether or not a drag happened, so the next press starts from a clean
                ' state.
                Me._isDragging = False


                For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                    item.OnDrop(previousPick, currentPick)
                Next

                ' The hover is restored only when no button is reported, using the same
                ' nearest-hit lookup as OnMove.
                If currentPick.Button = MouseButtons.None Then
                    Dim dropHit As IPickable = SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentPick)
                    If dropHit IsNot Nothing Then
                        Me.NetconData.SelectionManager.FocusItem = DirectCast(dropHit, DiagramElement)
                        Me.NetconData.SelectionManager.FocusItem.HoveringFlag = True
                        NetconData.OpenGLView.OpenGLSurface.Cursor = dropHit.MouseCursor
                    End If
                End If

                ' A plain click with no drag commits nothing, so no refresh is raised.
                If isTimerRunning Then
                    Me.NetconData.DataFile.RaiseRefresh(False, Me)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Forwards the drag-over event to every selected item.
        ''' </summary>
        Public Overrides Sub OnDragOver(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                    item.OnDragOver(previousPick, currentPick)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only the Delete key is handled; every other key is ignored.
        ''' </summary>
        Public Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                If e.KeyCode = Keys.Delete Then

                    Me.DeleteSelected()

                End If
            End If
        End Sub

        ''' <summary>
        ''' This method itself does not check the current mode, so a direct call deletes whatever is
        ''' selected. A selected item that has an IItemVisitor at or above it is refreshed through
        ''' that visitor. Any other item is mapped to its model object and queued for removal when
        ''' it is still attached to the root and the rules allow removing it.
        ''' </summary>
        Public Sub DeleteSelected()
            Dim removeList As New List(Of IModelObject)
            Dim updateList As New List(Of IItemVisitor) 'Need these for refreshing - there is no datamodelmodification with the relevant setting for backdrop object content


            For Each item As DiagramElement In Me.NetconData.SelectionManager.SelectedRenderableItems
                ' Items owned by a visitor are never removed from the model here. A visitor that
                ' owns several selected items is added once per item, so it is visited once per
                ' item.
                Dim visitor = Me.FindOwningVisitor(item)
                If visitor IsNot Nothing Then
                    updateList.Add(visitor)
                Else
                    ' The diagram element is first mapped to its data node, and
                    ' ResolveSelectionTarget then decides which model object actually stands for
                    ' that selection.
                    Dim modelObject = Me.NetconData.FindXDataNodeItem(item)
                    modelObject = Me.NetconData.ResolveSelectionTarget(modelObject)
                    If Not Global.Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(Me.NetconData.DataFile, modelObject) AndAlso DataFileRules.RuleRegistry.AddRemoveRules.CanRemove(Me.NetconData.DataFile, modelObject) Then

                        removeList.Add(modelObject)
                    End If
                End If
            Next



            ' With nothing to remove and no visitor to refresh, the method neither logs nor
            ' refreshes.
            If removeList.Count <> 0 Or updateList.Count <> 0 Then

                '//Event logging
                Dim listOfnames As New List(Of String)
                ' The log lists only the removed objects' display paths; items refreshed through
                ' visitors are not named.
                For Each modelObject In removeList
                    listOfnames.Add(Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me.NetconData.DataFile, modelObject, True, False))
                Next

                EventLogHelper.LogEvent(Me.NetconData.DataFile,
                                                       Localisation.Translator.Translate("Delete items in NetCon"),
                                                       String.Join(",", listOfnames),
                                                       Framework.DataFileNS.EventLogging.EnumEventType.None)


                '//Call methods for refreshing first
                '//Important: it is necessary to update the NetCon links and backdrops before the networks, as
                '//the networks will update their reference of which links/backdrops are inside them.
                '//To do this they need to know what the link/backdrop selection is at the time the network is updated
                For Each visitor As IItemVisitor In updateList
                    visitor.Visit(Nothing)
                Next

                For Each modelObject In removeList
                    ' The attachment and rule checks are repeated immediately before each removal.
                    ' Objects that became detached or unremovable after collection, for example
                    ' through the visitor refresh or an earlier removal in this loop, are skipped.
                    If Not Global.Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(Me.NetconData.DataFile, modelObject) AndAlso DataFileRules.RuleRegistry.AddRemoveRules.CanRemove(Me.NetconData.DataFile, modelObject) Then
                        ' Objects are removed one at a time with True as the last argument,
                        ' whereas DiagramSelectionMode removes its whole list in one RemoveNodes
                        ' call with False.
                        Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me.NetconData.DataFile, modelObject, True)
                    End If
                Next

                ' The selection is not cleared here, unlike in
                ' DiagramSelectionMode.DeleteSelected.
                Me.NetconData.DataFile.RaiseRefresh(True, Me)
            End If

        End Sub

        ''' <summary>
        ''' Walks the Parent chain starting with the item itself and returns the nearest
        ''' IItemVisitor before a WorldOverlay; the WorldOverlay itself is never tested. Every
        ''' element passed in must have a WorldOverlay among its ancestors, because reaching a
        ''' Nothing parent first would dereference Nothing. An item that is itself a WorldOverlay
        ''' returns Nothing at once.
        ''' </summary>
        Private Function FindOwningVisitor(startItem As DiagramElement) As IItemVisitor
            Dim treeObject As DiagramElement = startItem
            Dim visitor As IItemVisitor

            Do Until TypeOf treeObject Is WorldOverlay
                visitor = TryCast(treeObject, IItemVisitor)
                If visitor IsNot Nothing Then
                    Return visitor
                End If
                treeObject = treeObject.Parent
            Loop
            Return Nothing
        End Function

    End Class


    ''' <summary>
    ''' Holds either a diagram element, whose description is read each time the text is asked for,
    ''' or a fixed text. The constructor used decides which of the two is filled.
    ''' </summary>
    Friend Class HoverTooltip
        Private _hitItem As DiagramElement = Nothing
        Private _tooltip As String

        ''' <summary>
        ''' The field initializer runs for both constructors, so the display delay is measured from
        ''' the moment the tooltip is created.
        ''' </summary>
        Private _startTimestamp As Long = Stopwatch.GetTimestamp
        ''' <summary>
        ''' A text-only tooltip never reports itself as disposed. An element tooltip reports
        ''' whatever its element reports.
        ''' </summary>
        Public ReadOnly Property Disposed As Boolean
            Get
                If Me._hitItem Is Nothing Then
                    Return False
                Else
                    Return Me._hitItem.Disposed
                End If
            End Get
        End Property

        ''' <summary>
        ''' A step rather than a fade. Elapsed seconds are the timestamp difference divided by
        ''' Stopwatch.Frequency, so at 0.3 s this returns 0 and at 0.6 s it returns 1.
        ''' </summary>
        Public ReadOnly Property Alpha As Double
            Get
                Dim displayseconds As Double = 0.5
                Dim secondsPassed As Double = (Stopwatch.GetTimestamp - Me._startTimestamp) / System.Diagnostics.Stopwatch.Frequency

                If secondsPassed <= displayseconds Then
                    Return 0
                Else
                    Return 1
                End If
            End Get
        End Property

        ''' <summary>
        ''' A live element supplies a fresh description on every read. After the element is
        ''' disposed, an element tooltip falls back to _tooltip, which its constructor never set.
        ''' </summary>
        Public ReadOnly Property Tooltip As String
            Get
                If Me._hitItem IsNot Nothing AndAlso Not Me._hitItem.Disposed Then
                    Return Me._hitItem.GetDescription(Nothing)
                Else
                    Return Me._tooltip
                End If
            End Get
        End Property

        Public Sub New(hitItemIn As DiagramElement)
            Me._hitItem = hitItemIn
        End Sub

        Public Sub New(tooltipIn As String)
            Me._tooltip = tooltipIn
        End Sub

        ''' <summary>
        ''' A text-only tooltip or a Nothing argument always gives False. Otherwise the stored
        ''' element decides through Equals.
        ''' </summary>
        Public Function IsSameItem(
         itemIn As DiagramElement) As Boolean
            If Me._hitItem Is Nothing Then
                Return False
            End If
            If itemIn Is Nothing Then
                Return False
            End If
            If Not itemIn.Equals(Me._hitItem) Then
                Return False
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The general selection mode, which accepts any DiagramElement hit and makes "SELECTION" the
    ''' registry's default mode.
    ''' </summary>
    Public Class DiagramSelectionMode
        Inherits InteractionBase

        Private _netconData As NetconDataBase = Nothing
        Private _mode As ButtonMode


        Private _isDragging As Boolean = False       'Is the user currently dragging the objects
        ''' <summary>
        ''' Unlike in BackdropSelectionMode, this is set on every press in this mode, including
        ''' presses on empty space and middle clicks. A later move only acts on it when the left
        ''' button is held.
        ''' </summary>
        Private _isMouseDown As Boolean = False        'mousedown on an object

        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return _netconData
            End Get
        End Property

        Public Sub New(netconDataIn As NetconDataBase)
            MyBase.New()
            Me._netconData = netconDataIn

            ' It shares the cmdSelect button with BackdropSelectionMode but passes True as its
            ' last ButtonMode argument.
            _mode = New ButtonMode( _
             "SELECTION", _
             New List(Of String)( _
             New String() {NetconData.OwnerForm.cmdSelect.Name}), _
             Level.Segment, _
             Cursors.Cross, _
             New List(Of String), _
             True)


            netconDataIn.NetconModes.RegisterMode(_mode)        'Add the default object mode
            ' The default is given by name, so this string must match the name registered above.
            netconDataIn.NetconModes.DefaultMode = "SELECTION"
        End Sub


        Public Overrides Sub Dispose()
            MyBase.Dispose()
            Me._netconData = Nothing
        End Sub

        Public Overrides Sub OnDragLeave(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                For Each item In NetconData.SelectionManager.SelectedRenderableItems
                    item.OnDragLeave(previousPick, currentPick)
                Next
            End If
        End Sub

        ''' <summary>
        ''' As in BackdropSelectionMode, only the first selected item receives the drag end, through
        ''' its OnDoubleClick.
        ''' </summary>
        Public Overrides Sub OnDragEnd(previousPick As PickInput, currentPick As PickInput)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                If NetconData.SelectionManager.SelectedRenderableItems.Count > 0 Then
                    NetconData.SelectionManager.SelectedRenderableItems.First.OnDoubleClick(previousPick, currentPick)
                End If
            End If
        End Sub

        Public Overrides Sub OnDragStart(previousPick As PickInput, currentPick As PickInput)
            '//Over-ridden method - these are selection methods - do not pass through when is not user selection mode 
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then

                Dim hitObject As IPickable = SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentPick)

                Dim hitItem As DiagramElement = Nothing
                ' Any DiagramElement counts as a hit here, whether a link, a node or a backdrop
                ' item.
                If hitObject IsNot Nothing AndAlso TypeOf hitObject Is DiagramElement Then
                    hitItem = DirectCast(hitObject, DiagramElement)
                End If

                Dim namesList As New List(Of DiagramElement)
                For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                    namesList.Add(item)
                Next

                If currentPick.Button <> MouseButtons.Middle Then

                    '//If an item is clicked and no ctrl, all others are deleselected leaving only the clicked item.
                    '//If an item is clicked and ctrl, the hit item is toggled in its seleciton state
                    '//If no item is clicked and no ctrl is down, all others are deselected, if ctrl is down, the included are retained
                    If hitItem Is Nothing And Not DemoMode.IsKeyDown(Keys.ControlKey) Then
                        ' Unlike in BackdropSelectionMode, a left click on empty space also
                        ' clears: with A and B selected, a plain left click on nothing leaves an
                        ' empty selection.
                        namesList.Clear()
                    Else

                        '//If we click the right mouse button, select the hit object
                        '//Now alterations if a right click is performed
                        If currentPick.Button = MouseButtons.Left Or _
                         currentPick.Button = MouseButtons.Right Then
                            ' Keeping an already selected item's whole selection is what lets a
                            ' following drag move several items at once.
                            If Not DemoMode.IsKeyDown(Keys.ControlKey) Then
                                If Not NetconData.SelectionManager.SelectedRenderableItems.Contains(hitItem) Then
                                    namesList.Clear()
                                    namesList.Add(hitItem)
                                Else
                                    If NetconData.SelectionManager.SelectedRenderableItems.Count > 0 Then
                                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.SizeAll
                                    End If
                                End If
                            Else
                                If NetconData.SelectionManager.SelectedRenderableItems.Contains(hitItem) Then
                                    namesList.Remove(hitItem)
                                Else
                                    namesList.Add(hitItem)
                                End If
                            End If
                        End If
                    End If
                End If

                '//Set the selection as appropriate.
                NetconData.SelectionManager.SetSelection(namesList, True)
                ' Set after every press so that the first left-button move can start a drag. With
                ' an empty selection that drag has no moves to apply.
                Me._isMouseDown = True
            End If
        End Sub

        Public Overrides Sub OnMove(previousPick As PickInput, currentPick As PickInput)
            '//Over-ridden method - these are selection methods - do not pass through when is not user selection mode 
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                '//Change the mouse cursor over items

                If NetconData.SelectionManager.FocusItem IsNot Nothing Then
                    NetconData.SelectionManager.FocusItem.HoveringFlag = False
                    NetconData.SelectionManager.FocusItem = Nothing
                End If

                If currentPick.Button = MouseButtons.None Then

                    Dim hoverHit As IPickable = SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentPick)
                    If hoverHit IsNot Nothing Then
                        Me.NetconData.SelectionManager.FocusItem = DirectCast(hoverHit, DiagramElement)
                        Me.NetconData.SelectionManager.FocusItem.HoveringFlag = True
                        NetconData.OpenGLView.OpenGLSurface.Cursor = hoverHit.MouseCursor
                    Else
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Arrow
                    End If
                End If

                '//Pass it on the the item itself
                If Me.NetconData.SelectionManager.SelectedRenderableItems.Count = 1 Then
                    For Each item In NetconData.SelectionManager.SelectedRenderableItems
                        item.OnMove(previousPick, currentPick)
                    Next
                End If


                ' The same drag rules apply as in BackdropSelectionMode: only a first move with
                ' non-zero displacement starts the drag, and later moves continue through
                ' _isDragging alone.
                If currentPick.Button = MouseButtons.Left And (Me._isMouseDown = True Or Me._isDragging = True) Then
                    If (currentPick.IntersectPoint - previousPick.IntersectPoint).Length() > 0 Then

                        If Me._isDragging = False Then

                            If NetconData.SelectionManager.SelectedRenderableItems.Count > 1 Then
                                ' Logged once per drag, when it starts with more than one item
                                ' selected.
                                EventLogHelper.LogEvent(Me.NetconData.DataFile, Localisation.Translator.Translate("Netcon Multiple Item drag"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
                            End If

                            Me._isDragging = True
                        End If
                    End If


                    Dim changeList As New List(Of MoveRequest)
                    For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                        changeList.AddRange(item.GetDragItems(False, previousPick, currentPick))
                    Next
                    changeList = MoveRequest.Merge(changeList)

                    ' Live preview only; the final positions are committed in OnDrop.
                    MoveRequest.ApplyMoves(changeList)
                End If

                ' Cleared on every move, so a press followed by a zero-length first move cannot
                ' start a drag later.
                Me._isMouseDown = False
            End If
        End Sub

        Public Overrides Sub OnDrop(previousPick As PickInput, currentPick As PickInput)
            '//Over-ridden method - these are selection methods - do not pass through when is not user selection mode 
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then

                '//Change the mouse cursor over items
                If NetconData.SelectionManager.FocusItem IsNot Nothing Then
                    NetconData.SelectionManager.FocusItem.HoveringFlag = False
                    NetconData.SelectionManager.FocusItem = Nothing
                End If

                Dim isTimerRunning As Boolean = False
                ' The final requests are rebuilt from the last pick pair and committed, which also
                ' triggers the single refresh at the end of this method.
                If Me._isDragging = True Then
                    Dim changeList As New List(Of MoveRequest)
                    For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                        changeList.AddRange(item.GetDragItems(False, previousPick, currentPick))

                    Next
                    changeList = MoveRequest.Merge(changeList)

                    MoveRequest.CommitMoves(changeList)
                    isTimerRunning = True
                End If

                Me._isDragging = False

                ' The drop is forwarded to every selected item after any commit has been made.
                For Each item As DiagramElement In NetconData.SelectionManager.SelectedRenderableItems
                    item.OnDrop(previousPick, currentPick)
                Next

                If currentPick.Button = MouseButtons.None Then
                    Dim dropHit As IPickable = SpatialQueries.FindNearestHit(Me.NetconData.Octree, currentPick)
                    If dropHit IsNot Nothing Then
                        Me.NetconData.SelectionManager.FocusItem = DirectCast(dropHit, DiagramElement)
                        Me.NetconData.SelectionManager.FocusItem.HoveringFlag = True
                        NetconData.OpenGLView.OpenGLSurface.Cursor = dropHit.MouseCursor
                    End If
                End If

                ' Refreshes only after a committed drag; a plain click raises nothing.
                If isTimerRunning Then
                    Me.NetconData.DataFile.RaiseRefresh(False, Me)
                End If
            End If
        End Sub

        Public Overrides Sub OnDragOver(previousPick As PickInput, currentPick As PickInput)
            '//Over-ridden method - these are selection methods - do not pass through when is not user selection mode 
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then
                For Each item In NetconData.SelectionManager.SelectedRenderableItems
                    item.OnDragOver(previousPick, currentPick)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Only the Delete key is handled; every other key is ignored.
        ''' </summary>
        Public Overrides Sub OnPreviewKeyDown(e As PreviewKeyDownEventArgs)
            If NetconData.NetconModes.CurrentMode.EnumName = Me._mode.EnumName Then

                If e.KeyCode = Keys.Delete Then

                    Me.DeleteSelected()

                End If
            End If
        End Sub

        ''' <summary>
        ''' Collects visitors and removable model objects exactly as BackdropSelectionMode does. It
        ''' then removes the whole list in one call, without re-checking each object, refreshes the
        ''' data file, and clears the selection.
        ''' </summary>
        Public Sub DeleteSelected()
            Dim removeList As New List(Of IModelObject)
            Dim updateList As New List(Of IItemVisitor) 'Need these for refreshing - there is no datamodelmodification with the relevant setting for backdrop object content


            For Each item As DiagramElement In Me.NetconData.SelectionManager.SelectedRenderableItems
                ' Items owned by a visitor are refreshed through that visitor rather than removed,
                ' and a shared visitor is added once per selected item it owns.
                Dim visitor = Me.FindOwningVisitor(item)
                If visitor IsNot Nothing Then
                    updateList.Add(visitor)
                Else
                    Dim modelObject = Me.NetconData.FindXDataNodeItem(item)
                    ' The same mapping from diagram element to data node to selection target is
                    ' used as in BackdropSelectionMode.
                    modelObject = Me.NetconData.ResolveSelectionTarget(modelObject)
                    If Not Global.Utilities.DataModelUtilities.UtilDataModel.IsDetachedFromRoot(Me.NetconData.DataFile, modelObject) AndAlso DataFileRules.RuleRegistry.AddRemoveRules.CanRemove(Me.NetconData.DataFile, modelObject) Then

                        removeList.Add(modelObject)
                    End If
                End If
            Next

            If removeList.Count <> 0 Or updateList.Count <> 0 Then

                '//Event logging
                Dim listOfnames As New List(Of String)
                For Each modelObject In removeList
                    listOfnames.Add(Global.Utilities.DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(Me.NetconData.DataFile, modelObject, True, False))
                Next

                '//Call methods for refreshing first
                '//Important: it is necessary to update the NetCon links and backdrops before the networks, as
                '//the networks will update their reference of which links/backdrops are inside them.
                '//To do this they need to know what the link/backdrop selection is at the time the network is updated
                For Each visitor As IItemVisitor In updateList
                    visitor.Visit(Nothing)
                Next


                ' The attachment and rule checks made while collecting are the only ones; the
                ' removal itself is done as one batch.
                Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNodes(Me.NetconData.DataFile, removeList, False)

                ' The refresh runs before the selection is cleared, so the refresh handlers still
                ' see the deleted items as selected.
                Me.NetconData.DataFile.RaiseRefresh(True, Me)
                Me.NetconData.SelectionManager.ClearSelection()

            End If

        End Sub

        ''' <summary>
        ''' Returns the nearest IItemVisitor at or above the item and below the first WorldOverlay.
        ''' Every element passed must have a WorldOverlay ancestor, because a Nothing parent would
        ''' be dereferenced.
        ''' </summary>
        Private Function FindOwningVisitor(startItem As DiagramElement) As IItemVisitor
            Dim treeObject As DiagramElement = startItem
            Dim visitor As IItemVisitor

            Do Until TypeOf treeObject Is WorldOverlay
                visitor = TryCast(treeObject, IItemVisitor)
                If visitor IsNot Nothing Then
                    Return visitor
                End If
                treeObject = treeObject.Parent
            Loop
            Return Nothing
        End Function

    End Class
End Namespace
