' Shows a context menu over the OpenGL surface when a right-button drag ends, if the current mode
' allows it. A caller can queue a menu with SetPendingContextMenu; the next drop consumes it and
' shows it instead of the owner form's default menu. Whether a menu may appear is decided at drag
' start from the move input and read at drop, so those two callbacks must come in that order.
Namespace App.Interaction
Public Class ContextMenuTool
   Inherits DiagramRendering.InteractionBase
#Region "members"

   Private netcon As DiagramRendering.NetconDataBase = Nothing
   Private myContextMenu As ContextMenuStrip = Nothing
   Private menuToDraw As ContextMenuStrip = Nothing

#End Region

#Region "properties"

   Protected Overrides ReadOnly Property NetconData() As DiagramRendering.NetconDataBase
      Get
         Return netcon
      End Get
   End Property

   Protected _allowContextMenu As Boolean = False

#End Region

   ''' <summary>
   ''' Constructor
   ''' </summary>
   Public Sub New(ByVal netconDataIn As DiagramRendering.NetconDataBase)
      netcon = netconDataIn
   End Sub

   ''' <summary>
   ''' Dispose of current object
   ''' </summary>
   Public Overrides Sub Dispose()
      MyBase.Dispose()
      ' After this, NetconData returns Nothing, so DefaultContextMenu and the drag callbacks must
      ' not be used.
      netcon = Nothing
   End Sub

   Public ReadOnly Property DefaultContextMenu() As ContextMenuStrip
      Get
         Return NetconData.OwnerForm.GetDefaultContextMenu
      End Get
   End Property

   ''' <summary>
   ''' The menu the last right click showed: the pending menu it took, or else the default menu.
   ''' </summary>
   Public ReadOnly Property ShownContextMenu() As ContextMenuStrip
      Get
         Return If(menuToDraw, DefaultContextMenu)
      End Get
   End Property

   Public Sub SetPendingContextMenu(ByVal contextMenuIn As ContextMenuStrip)
      ' The menu waits here until the next drop; setting another one before then replaces it.
      myContextMenu = contextMenuIn
   End Sub

   Private Sub contextMenuClick(ByVal args As ArrowStyling.PickInput)
      ' Clears the menu left over from the previous drop and detaches any menu assigned to the
      ' surface's ContextMenu property.
      If  Not  menuToDraw Is Nothing Then
         menuToDraw = Nothing
         NetconData.OpenGLView.OpenGLSurface.ContextMenu = Nothing
      End If

      ' The pending menu is taken and cleared on every drop, even when no menu ends up shown, so
      ' it applies to one drop at most.
      menuToDraw = myContextMenu
      myContextMenu = Nothing

      If _allowContextMenu Then
         If  Not  menuToDraw Is Nothing Then
            ' The menu opens at the screen position carried by the drop input.
            menuToDraw.Show(NetconData.OpenGLView.OpenGLSurface, CType(args, ArrowStyling.PickInput).ScreenPosition.getIPoint)
         Else
            DefaultContextMenu.Show(NetconData.OpenGLView.OpenGLSurface, CType(args, ArrowStyling.PickInput).ScreenPosition.getIPoint)
         End If
      End If
   End Sub

   Protected Overridable Sub OnToolReset()
   End Sub

   Protected Overridable Sub UpdateContextMenuAllowed(args As ArrowStyling.PickInput)
      ' Both the mode's AllowDefaultContextMenu flag and the right button must hold; if either
      ' fails, the flag stays False.
      _allowContextMenu = True
      If  Not  NetconData.NetconModes.CurrentMode.AllowDefaultContextMenu Then
         _allowContextMenu = False
      End If
      If args.Button <> System.Windows.Forms.MouseButtons.Right Then
         _allowContextMenu = False
      End If
   End Sub

   Public Overrides Sub OnDragLeave(ByVal args As ArrowStyling.PickInput, ByVal moveArgs As ArrowStyling.PickInput)
   End Sub

   Public Overrides Sub OnDragEnd(ByVal args As ArrowStyling.PickInput, ByVal moveArgs As ArrowStyling.PickInput)
   End Sub

   Public Overrides Sub OnDragStart(ByVal args As ArrowStyling.PickInput, ByVal moveArgs As ArrowStyling.PickInput)
      UpdateContextMenuAllowed(moveArgs)
   End Sub

   Public Overrides Sub OnMove(ByVal args As ArrowStyling.PickInput, ByVal moveArgs As ArrowStyling.PickInput)
   End Sub

   Public Overrides Sub OnDrop(ByVal args As ArrowStyling.PickInput, ByVal moveArgs As ArrowStyling.PickInput)
      contextMenuClick(moveArgs)
   End Sub

   Public Overrides Sub OnDragOver(ByVal args As ArrowStyling.PickInput, ByVal moveArgs As ArrowStyling.PickInput)
   End Sub

End Class
End Namespace
