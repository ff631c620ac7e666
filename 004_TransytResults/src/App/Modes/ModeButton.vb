' Wraps one WinForms Control, ToolStripItem or MenuItem behind a single set of Tag, Visible,
' Checked and drag calls. It turns that object's mouse events into ButtonClicked events, one per
' ButtonMode in the list held in the object's Tag. A press then release raises the event for each
' mode whose ButtonType is not Level.Point2, while a press on a tool strip item then leaving it
' raises it for the Point2 modes. A menu click raises it for every mode. While the pointer is over
' the button, its tooltip text is shown through the owner form's hover tooltip and status label.
Imports DiagramRendering
Imports App.Controls

Namespace App.Modes
Public Class ModeButton
    Public Delegate Sub ButtonClickHandler(ByVal sender As ModeButton, ByVal mode As ButtonMode)
    Public Event ButtonClicked As ButtonClickHandler
    Private WithEvents _control As Windows.Forms.Control = Nothing
    Private WithEvents _tspitem As ToolStripItem = Nothing
    Private WithEvents _mnuitem As MenuItem = Nothing
    ''' <summary>
    ''' Records every mode passed to AddMode; the click handlers iterate the Tag list instead, which
    ''' can also hold modes added through other wrappers of the same object.
    ''' </summary>
    Private _modes As New List(Of ButtonMode)
    Public ReadOnly Property Modes As ICollection(Of ButtonMode)
        Get
            Return _modes
        End Get
    End Property
    Public Property Tag As Object
        Get
            ' The constructor sets at most one of the three references, so the first non-Nothing
            ' one decides; with none wrapped the getter returns Nothing and the setter does
            ' nothing.
            If _control IsNot Nothing Then Return _control.Tag
            If _tspitem IsNot Nothing Then Return _tspitem.Tag
            If _mnuitem IsNot Nothing Then Return _mnuitem.Tag
            Return Nothing
        End Get
        Set(value As Object)
            If _control IsNot Nothing Then _control.Tag = value
            If _tspitem IsNot Nothing Then _tspitem.Tag = value
            If _mnuitem IsNot Nothing Then _mnuitem.Tag = value
        End Set
    End Property
    Public Property Visible As Boolean
        Get
            If _control IsNot Nothing Then Return _control.Visible
            If _tspitem IsNot Nothing Then Return _tspitem.Visible
            If _mnuitem IsNot Nothing Then Return _mnuitem.Visible
            Return False
        End Get
        Set(value As Boolean)
            If _control IsNot Nothing Then _control.Visible = value
            If _tspitem IsNot Nothing Then _tspitem.Visible = value
            If _mnuitem IsNot Nothing Then _mnuitem.Visible = value
        End Set
    End Property
    Public ReadOnly Property Tooltip As String
        Get
            Return _tooltip
        End Get
    End Property
    Public ReadOnly Property Image As Image
        Get
            ' Only tool strip items expose an image; for controls and menu items this is Nothing.
            If (_tspitem Is Nothing) OrElse (_tspitem.Image Is Nothing) Then Return Nothing
            Return _tspitem.Image
        End Get
    End Property
    Public Property Checked As Boolean
        Get
            If _tspitem IsNot Nothing Then
                ' Standard buttons and menu items report CheckState, while the two checked button
                ' classes report IsChecked; any other item type, and a plain control, reads as
                ' False and ignores writes.
                If TypeOf _tspitem Is ToolStripButton Then Return DirectCast(_tspitem, ToolStripButton).CheckState = CheckState.Checked
                If TypeOf _tspitem Is ToolStripMenuItem Then Return DirectCast(_tspitem, ToolStripMenuItem).CheckState = CheckState.Checked
                If TypeOf _tspitem Is CheckedSplitButton Then Return DirectCast(_tspitem, CheckedSplitButton).IsChecked
                If TypeOf _tspitem Is CheckedDropDownButton Then Return DirectCast(_tspitem, CheckedDropDownButton).IsChecked
            End If
            If _mnuitem IsNot Nothing Then Return _mnuitem.Checked
            Return False
        End Get
        Set(value As Boolean)
            If _tspitem IsNot Nothing Then
                If TypeOf _tspitem Is ToolStripButton Then
                    Dim cstate As CheckState = CheckState.Unchecked
                    If value Then cstate = CheckState.Checked
                    DirectCast(_tspitem, ToolStripButton).CheckState = cstate
                End If
                If TypeOf _tspitem Is ToolStripMenuItem Then
                    Dim cstate As CheckState = CheckState.Unchecked
                    If value Then cstate = CheckState.Checked
                    DirectCast(_tspitem, ToolStripMenuItem).CheckState = cstate
                End If
                If TypeOf _tspitem Is CheckedSplitButton Then DirectCast(_tspitem, CheckedSplitButton).IsChecked = value
                If TypeOf _tspitem Is CheckedDropDownButton Then DirectCast(_tspitem, CheckedDropDownButton).IsChecked = value
            End If
            If _mnuitem IsNot Nothing Then _mnuitem.Checked = value
        End Set
    End Property
    Public Sub StartDrag(ByVal data As Object, ByVal allowed As DragDropEffects)
        If _control IsNot Nothing Then _control.DoDragDrop(data, allowed)
        If _tspitem IsNot Nothing Then _tspitem.DoDragDrop(data, allowed)
        If _mnuitem IsNot Nothing Then
            'Nothing to do here - need a class to mimic a MenuItem first.
        End If
        'Take equivalent action depending on what _control is: drag image to cursor...
        If _control IsNot Nothing Then
            ' The drag cursor comes from the control's BackgroundImage or the item's Image,
            ' through the same conversion ButtonMode uses for mode cursors.
            Cursor.Current = ButtonMode.CursorFromImage(_control.BackgroundImage)
        End If
        If _tspitem IsNot Nothing Then
            Cursor.Current = ButtonMode.CursorFromImage(_tspitem.Image)
        End If
    End Sub
    Public Sub AddMode(ByVal newmode As ButtonMode)
        _modes.Add(newmode)
        ' Tag must hold the List(Of ButtonMode) set up by the constructor; the Contains check
        ' keeps each mode once in that list even if it is added again, while _modes keeps every
        ' call.
        If Not DirectCast(Tag, List(Of ButtonMode)).Contains(newmode) Then DirectCast(Tag, List(Of ButtonMode)).Add(newmode)
    End Sub
    'This has to handle control, toolstripitem, or menuitem.
    Private ReadOnly _netconData As NetconDataBase = Nothing
    Private Shared _instanceCount As Integer = 0
    Public Sub New(ByVal netconDataIn As NetconDataBase, ByVal ctlIn As Object)
        _netconData = netconDataIn
        _instanceCount += 1
        ' Only these three kinds are wrapped; for any other object all references stay Nothing and
        ' Tag stays Nothing, leaving AddMode and the click handlers no list.
        If TypeOf (ctlIn) Is Windows.Forms.Control Then
            _control = DirectCast(ctlIn, Windows.Forms.Control)
        ElseIf TypeOf (ctlIn) Is ToolStripItem Then
            _tspitem = DirectCast(ctlIn, ToolStripItem)
        ElseIf TypeOf (ctlIn) Is MenuItem Then
            _mnuitem = DirectCast(ctlIn, MenuItem)
        End If
        'Depending on what the control actually is, things have to change...
        If Tag Is Nothing Then Tag = New List(Of ButtonMode)
        If _tspitem IsNot Nothing Then
            _tooltip = _tspitem.ToolTipText
            ' The item's own tooltip is switched off and its text kept in _tooltip, so it appears
            ' only through the hover tooltip and status label.
            _tspitem.ToolTipText = ""
            _tspitem.AutoToolTip = False
        End If
        Visible = True
    End Sub
    ''' <summary>
    ''' Tag and Visible are cleared first, because their setters reach the wrapped object only while
    ''' its reference is still set; setting the WithEvents fields to Nothing also detaches the
    ''' handlers below.
    ''' </summary>
    Public Sub Dispose()
        Tag = Nothing
        Visible = False
        _control = Nothing
        _tspitem = Nothing
        _mnuitem = Nothing
    End Sub
    Private _tooltip As String = "" ':Used to hold tooltip(s)
    Private Sub button_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles _control.MouseEnter, _tspitem.MouseEnter
        With _netconData.OwnerForm
            ' The hover tooltip is placed in OpenGlControl client coordinates, converted from the
            ' screen position of the pointer.
            Dim pos As Point = .OpenGlControl.PointToClient(Cursor.Position)
            _netconData.HoverModeTT.SetHoverTooltip(_tooltip, pos.X, pos.Y)
            .ToolStripStatusLabel1.Text = _tooltip
        End With
    End Sub
    Private Sub button_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _control.MouseMove, _tspitem.MouseMove
        With _netconData.OwnerForm
            Dim pos As Point = .OpenGlControl.PointToClient(Cursor.Position)
            ' Repeated on every move so the tooltip follows the pointer.
            _netconData.HoverModeTT.SetHoverTooltip(_tooltip, pos.X, pos.Y)
            .ToolStripStatusLabel1.Text = _tooltip
        End With
    End Sub
    Private Sub button_mouseEnd(ByVal sender As Object, ByVal e As EventArgs) Handles _control.MouseLeave, _tspitem.MouseLeave
        ' Only tool strip items clear the hover and raise Point2 modes on leave; MouseLeave on a
        ' plain control does nothing.
        If _tspitem IsNot Nothing Then
            With _netconData.OwnerForm
                .NetconData.HoverModeTT.ClearHover()
                .ToolStripStatusLabel1.Text = ""
                ' Still pressed when leaving means the pointer was pressed on the item and dragged
                ' out; clearing the flag makes a later MouseUp raise nothing.
                If _inButton Then
                    _inButton = False
                    For Each mode As ButtonMode In DirectCast(Tag, List(Of ButtonMode))
                        If mode.ButtonType = Level.Point2 Then RaiseEvent ButtonClicked(Me, mode)
                    Next
                End If
            End With
        End If
    End Sub
    Private Sub button_mouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _control.MouseUp, _tspitem.MouseUp
        ' Down then up over the button raises each non-Point2 mode once and clears the flag, so a
        ' following leave raises no Point2 mode.
        If _inButton Then
            _inButton = False
            For Each mode As ButtonMode In DirectCast(Tag, List(Of ButtonMode))
                If mode.ButtonType <> Level.Point2 Then RaiseEvent ButtonClicked(Me, mode)
            Next
        End If
    End Sub
    Private _inButton As Boolean = False
    Private Sub button_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles _control.MouseDown, _tspitem.MouseDown
        _inButton = True
    End Sub

    ' The following subroutine handles the Click event for _mnuitem
    Private Sub menuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _mnuitem.Click
        ' Menu items have no press and release tracking, so a click raises every mode in the list
        ' regardless of ButtonType.
        For Each mode As ButtonMode In DirectCast(Tag, List(Of ButtonMode))
            RaiseEvent ButtonClicked(Me, mode)
        Next
    End Sub
End Class
End Namespace
