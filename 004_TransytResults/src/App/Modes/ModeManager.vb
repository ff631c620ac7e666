' Keeps a registry of ButtonModes keyed by EnumName, binds each mode to the toolbar, menu and
' context-menu items it names, and tracks which mode is current. RegisterMode finds those items by
' name in the owner form or the default context menu, wraps each one once as a ModeButton cached
' by name, and routes their clicks to ButtonClick. ButtonClick and RemoveMode change CurrentMode,
' whose setter moves the checkmarks, raises UpdateMode and sets the surface cursor. A built-in
' NORMAL mode is registered at construction and serves as the fallback for any unknown name.
Namespace App.Modes
Public Class ModeManager

   Inherits Object

#Region "Members"
   Private netcon As DiagramRendering.NetconDataBase
   ''' <summary>
   ''' Starts as NORMALMode, so the CurrentMode setter always has an old mode whose buttons it can
   ''' uncheck.
   ''' </summary>
   Private CurrentModeField As ButtonMode
   Public Event UpdateMode As ModeChangedHandler
   Private modeDictionary As New Dictionary(Of String, ButtonMode)
   Private DefaultModeName As String = "NORMAL"
   ''' <summary>
   ''' Cache of wrappers by control name, shared across modes so that each control is wrapped only
   ''' once.
   ''' </summary>
   Private ControlNameToButtonDictionary As New Dictionary(Of String, ModeButton)
   ''' <summary>
   ''' Built-in fallback mode; both of its name lists are empty, so registering it looks up no
   ''' controls.
   ''' </summary>
   Private NORMALMode As New ButtonMode("NORMAL", New List(Of String), Level.Segment, Cursors.Arrow, New List(Of String), True)
#End Region

#Region "Properties"
   Public Property DefaultMode() As String
      Get
         Return DefaultModeName
      End Get
      Set(ByVal value As String)
         DefaultModeName = value
         ' Setting the default switches CurrentMode immediately; an unregistered name falls back
         ' to NORMAL through GetMode.
         ApplyDefaultMode()
      End Set
   End Property
   Public Property CurrentMode() As ButtonMode
      Get
         Return CurrentModeField
      End Get
      Set(ByVal value As ButtonMode)
         ' The old mode's buttons are unchecked before the swap and the new mode's buttons are
         ' checked after it. Setting the same mode again unchecks and rechecks it and still raises
         ' UpdateMode with equal arguments.
         Dim oldMode As ButtonMode = CurrentModeField
         If Not CurrentModeField.Controls Is Nothing Then
            For Each button As ModeButton In CurrentModeField.Controls
               button.Checked = False
            Next
         End If
         If Not CurrentModeField.CheckingOnlyControls Is Nothing Then
            For Each button As ModeButton In CurrentModeField.CheckingOnlyControls
               button.Checked = False
            Next
         End If
         CurrentModeField = value
         ' Handlers run when CurrentMode already returns the new mode but its buttons are not yet
         ' checked.
         RaiseEvent UpdateMode(oldMode, CurrentModeField)
         ' The new mode must not be Nothing, because its Cursor is read here.
         netcon.OpenGLView.OpenGLSurface.Cursor = CurrentModeField.Cursor
         If Not CurrentModeField.Controls Is Nothing Then
            For Each button As ModeButton In CurrentModeField.Controls
               button.Checked = True
            Next
         End If
         If Not CurrentModeField.CheckingOnlyControls Is Nothing Then
            For Each button As ModeButton In CurrentModeField.CheckingOnlyControls
               button.Checked = True
            Next
         End If
      End Set
   End Property
#End Region

#Region "Creation and Destruction"

   Public Sub New(ByVal netconDataIn As DiagramRendering.NetconDataBase)
      netcon = netconDataIn
      CurrentModeField = NORMALMode
      RegisterMode(NORMALMode)
   End Sub

   Public Sub Dispose()
      ' The values are copied into a list first because RemoveMode removes entries from
      ' modeDictionary during the loop. NORMAL is removed last so it stays available as the
      ' fallback while the other modes are removed.
      For Each mode As ButtonMode In New List(Of ButtonMode)(modeDictionary.Values)
         If Not mode.Equals(NORMALMode) Then RemoveMode(mode)
      Next
      RemoveMode(NORMALMode)
      modeDictionary.Clear()
      ControlNameToButtonDictionary.Clear()
   End Sub

#End Region

   ''' <summary>
   ''' Searches depth-first by Name below target: at each container the direct children are tried by
   ''' key before the search descends, and the first match found is wrapped. Returns Nothing if
   ''' nothing matches or if target is none of the handled types, such as a plain ToolStripButton.
   ''' </summary>
   Private Function ControlNameToButton(ByVal target As Object, ByVal newMode As ButtonMode, ByVal controlName As String) As ModeButton
      ' A ToolStrip is also a Control, so for a strip this branch runs first over its Controls
      ' collection, and the ToolStrip branch then searches its Items.
      If TypeOf target Is Windows.Forms.Control Then
         Dim parentControl As Windows.Forms.Control = DirectCast(target, Windows.Forms.Control)
         If parentControl.Controls.ContainsKey(controlName) Then
            Return New ModeButton(netcon, parentControl.Controls(controlName))
         End If
         For Each item As Windows.Forms.Control In parentControl.Controls
            Dim btn As ModeButton = ControlNameToButton(item, newMode, controlName)
            If Not btn Is Nothing Then Return btn
         Next
      End If
      ' ContextMenuStrip is a ToolStrip too, so this branch also searches its items; MenuStrip
      ' has its own branch below.
      If TypeOf target Is ToolStrip AndAlso Not TypeOf target Is MenuStrip Then
         Dim strip As ToolStrip = DirectCast(target, ToolStrip)
         If strip.Items.ContainsKey(controlName) Then
            Return New ModeButton(netcon, strip.Items(controlName))
         End If
         For Each item As ToolStripItem In strip.Items
            Dim btn As ModeButton = ControlNameToButton(item, newMode, controlName)
            If Not btn Is Nothing Then Return btn
         Next
      End If
      ' Menu items, split buttons and drop-down buttons each expose DropDownItems, which are
      ' searched the same way.
      If TypeOf target Is ToolStripMenuItem Then
         Dim menuItem As ToolStripMenuItem = DirectCast(target, ToolStripMenuItem)
         If menuItem.DropDownItems.ContainsKey(controlName) Then
            Return New ModeButton(netcon, menuItem.DropDownItems(controlName))
         End If
         For Each item As ToolStripItem In menuItem.DropDownItems
            Dim btn As ModeButton = ControlNameToButton(item, newMode, controlName)
            If Not btn Is Nothing Then Return btn
         Next
      End If
      If TypeOf target Is ToolStripSplitButton Then
         Dim splitButton As ToolStripSplitButton = DirectCast(target, ToolStripSplitButton)
         If splitButton.DropDownItems.ContainsKey(controlName) Then
            Return New ModeButton(netcon, splitButton.DropDownItems(controlName))
         End If
         For Each item As ToolStripItem In splitButton.DropDownItems
            Dim btn As ModeButton = ControlNameToButton(item, newMode, controlName)
            If Not btn Is Nothing Then Return btn
         Next
      End If
      If TypeOf target Is ToolStripDropDownButton Then
         Dim dropDownButton As ToolStripDropDownButton = DirectCast(target, ToolStripDropDownButton)
         If dropDownButton.DropDownItems.ContainsKey(controlName) Then
            Return New ModeButton(netcon, dropDownButton.DropDownItems(controlName))
         End If
         For Each item As ToolStripItem In dropDownButton.DropDownItems
            Dim btn As ModeButton = ControlNameToButton(item, newMode, controlName)
            If Not btn Is Nothing Then Return btn
         Next
      End If
      If TypeOf target Is MenuStrip Then
         Dim mainMenu As MenuStrip = DirectCast(target, MenuStrip)
         If mainMenu.Items.ContainsKey(controlName) Then
            Return New ModeButton(netcon, mainMenu.Items(controlName))
         End If
         For Each item As ToolStripItem In mainMenu.Items
            Dim btn As ModeButton = ControlNameToButton(item, newMode, controlName)
            If Not btn Is Nothing Then Return btn
         Next
      End If
      Return Nothing
   End Function

   Public Sub RegisterMode(ByVal newMode As ButtonMode)
      ' Registering the same instance again does nothing; a different mode whose name is already
      ' in use throws.
      If  modeDictionary.ContainsKey(newMode.EnumName) Then
         If  Not  modeDictionary(newMode.EnumName).Equals(newMode) Then
            Throw New Exception(String.Format("Mode already exists: {0}", newMode.EnumName))
         End If
      Else
         For Each controlName As String In newMode.ControlNames
            Dim button As ModeButton = Nothing
            ' Buttons are shared through the cache, so one control can serve several modes. Its
            ' ButtonClicked handler is attached at most once per wrapper, so each
            ' click reaches ButtonClick once.
            If ControlNameToButtonDictionary.ContainsKey(controlName) Then
               button = ControlNameToButtonDictionary(controlName)
               RemoveHandler button.ButtonClicked, AddressOf ButtonClick
               AddHandler button.ButtonClicked, AddressOf ButtonClick
            Else
               ' For a name not yet cached, the owner form is searched first and then the default
               ' context menu; names found in neither are skipped without error.
               button = ControlNameToButton(netcon.OwnerForm, newMode, controlName)
               If button Is Nothing Then button = ControlNameToButton(netcon.ContextMenu.DefaultContextMenu, newMode, controlName)
               If Not button Is Nothing Then
                  ControlNameToButtonDictionary.Add(controlName, button)
                  AddHandler button.ButtonClicked, AddressOf ButtonClick
               End If
            End If
            ' The button receives the mode through AddMode, and the mode lists it in Controls, the
            ' list the CurrentMode setter and ButtonClick check and uncheck.
            If Not button Is Nothing Then
               button.AddMode(newMode)
               newMode.Controls.Add(button)
            End If
         Next
         ' Checking-only controls get no click handler when first wrapped, so clicking them does
         ' not reach ButtonClick; they only mirror the checked state. If a later mode names the
         ' same control in its ControlNames, the cached path attaches the handler.
         For Each controlName As String In newMode.CheckingOnlyControlNames
            Dim button As ModeButton = Nothing
            If ControlNameToButtonDictionary.ContainsKey(controlName) Then
               button = ControlNameToButtonDictionary(controlName)
            Else
               button = ControlNameToButton(netcon.OwnerForm, newMode, controlName)
               If button Is Nothing Then button = ControlNameToButton(netcon.ContextMenu.DefaultContextMenu, newMode, controlName)
               If Not button Is Nothing Then
                  ControlNameToButtonDictionary.Add(controlName, button)
               End If
            End If
            If Not button Is Nothing Then
               button.AddMode(newMode)
               newMode.CheckingOnlyControls.Add(button)
            End If
         Next
         ' The mode enters the registry only after its buttons are bound.
         modeDictionary.Add(newMode.EnumName, newMode)
      End If
   End Sub

   ''' <summary>
   ''' Drag starts a drag. Segment in the General category becomes the current mode. Segment in a
   ''' category only moves the checkmarks within that category and leaves CurrentMode alone. A
   ''' Toggle mode flips its buttons. ModeActivatedCallback runs last, after the checked states are settled.
   ''' </summary>
   Private Sub ButtonClick(ByVal sender As ModeButton, ByVal mode As ButtonMode)
      If mode.ButtonType = Level.Point2 Then sender.StartDrag(mode, DragDropEffects.Move)
      If mode.ButtonType = Level.Segment Then
         If mode.Category = ModeCategory.General Then
            CurrentMode = mode
         Else
            ' Every Segment mode in this category is unchecked, the clicked one included, before
            ' the clicked mode's own buttons are checked. As a result, they end up checked
            ' whatever state the category was in before.
            For Each buttonBase As ButtonMode In modeDictionary.Values
               If buttonBase.Category = mode.Category And buttonBase.ButtonType = Level.Segment Then
                  For Each button As ModeButton In buttonBase.Controls
                     button.Checked = False
                  Next
                  For Each button As ModeButton In buttonBase.CheckingOnlyControls
                     button.Checked = False
                  Next
               End If
            Next
            For Each button As ModeButton In mode.Controls
               button.Checked = True
            Next
            For Each button As ModeButton In mode.CheckingOnlyControls
               button.Checked = True
            Next
         End If
      End If
      If mode.ButtonType = Level.Toggle Then
         sender.Checked = Not sender.Checked
         ' Every button of the mode follows the sender's new state; for example, an unchecked
         ' sender becomes checked and checks all of them.
         For Each button As ModeButton In mode.Controls
            button.Checked = sender.Checked
         Next
      End If
      If Not mode.ModeActivatedCallback Is Nothing Then mode.ModeActivatedCallback(sender)
   End Sub

   Public Sub RemoveMode(ByVal modeBase As ButtonMode)
      ' Each button of the mode is detached, hidden and disposed, and the cache entries for its
      ' ControlNames are dropped, so a later registration looks those controls up again.
      For Each button As ModeButton In modeBase.Controls
         RemoveHandler button.ButtonClicked, AddressOf ButtonClick
         button.Visible = False
         button.Dispose()
      Next
      For Each controlName As String In modeBase.ControlNames
         ControlNameToButtonDictionary.Remove(controlName)
      Next
      ' The registry entry is removed only after this check, so GetMode can still find the mode
      ' here. If the mode is also the default, ApplyDefaultMode would pick it again, so NORMAL is
      ' set instead.
      If CurrentMode.EnumName = modeBase.EnumName Then
         If GetMode(DefaultModeName).EnumName = modeBase.EnumName Then
            CurrentMode = NORMALMode
         Else
            ApplyDefaultMode()
         End If
      End If
      modeDictionary.Remove(modeBase.EnumName)
      modeBase.Dispose()
   End Sub

   Public Sub ApplyDefaultMode()
      CurrentMode = GetMode(DefaultModeName)
   End Sub

   Public Sub RaiseModeChanged()
      ' Passes the current mode as both old and new so listeners can refresh without a switch;
      ' checkmarks and cursor are left unchanged.
      RaiseEvent UpdateMode(CurrentModeField, CurrentModeField)
   End Sub

   Public Function GetMode(ByVal modeName As String) As ButtonMode
      Dim out As ButtonMode
      ' An unknown name yields NORMALMode, so callers never receive Nothing.
      If Not modeDictionary.ContainsKey(modeName) Then
         out = NORMALMode
      Else
         out = modeDictionary(modeName)
      End If
      Return out
   End Function

   Public Delegate Sub ModeChangedHandler(ByVal oldMode As ButtonMode, ByVal newMode As ButtonMode)

End Class
End Namespace
