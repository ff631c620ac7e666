Imports System.Runtime.InteropServices
Imports FrameworkGui.Forms
Imports App.Managers

Namespace MdiLayout
Public Class Dockable_Form

    Private Size_whenDocked As Size = New System.Drawing.Size

    Private dockingPan As DockPanel = Nothing

    Private motionDisabled As Boolean = False

    Public Property Maximised As Boolean

    <DllImport("user32.dll", EntryPoint:="SendMessage")> _
    Private Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    Public Sub New()

        Me.Maximised = False
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal dockingPanelIn As DockPanel)

        Me.Maximised = False
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.dockingPan = dockingPanelIn

    End Sub

    Public Sub ToggleMdiChild(Optional ByVal SetChildFalse As Boolean = True)
        ' This switches a floating form between an MDI child and an owned top-level window.
        ' Ownership keeps it above the main form. The sizable tool window border is used only
        ' while it is a child.
        If Me.Dock = DockStyle.None Then
            Dim MF As Form = AppManagers.MainForm
            If Me.MdiParent Is MF Then
                Me.MdiParent = Nothing
                Me.Owner = MF
                Me.Location = AppManagers.MainForm.Location
                If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
                    Me.MaximizeBox = True
                    Me.MinimizeBox = False
                    Me.ControlBox = True
                    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                End If
            Else
                Me.MdiParent = MF
                Me.Location = New System.Drawing.Point(0, 0)
                If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable Then Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
            End If
        End If
        If SetChildFalse Then
            Dim mdiChild As frmTemplateMDIChild = TryCast(Me, frmTemplateMDIChild)
            If mdiChild IsNot Nothing Then
                mdiChild.dataFile.RaiseRefresh(False, Me)
            End If
        End If
    End Sub

    Public Sub Maximise()

        If Me.MdiParent Is Nothing And Me.Dock = DockStyle.None Then
            Me.WindowState = FormWindowState.Maximized
        Else
            ' An MDI child or a docked form is maximised by docking it to Fill.
            Me.SetDockState(Me.dockingPan, DockStyle.Fill, -1, True)
        End If

        Me.Maximised = True

    End Sub

    Public Sub Restore()

        If Me.MdiParent Is Nothing And Me.Dock = DockStyle.None Then
            Me.WindowState = FormWindowState.Normal
        Else
            ' This always goes through the panel's undock, even for an MDI child that was never
            ' docked.
            Me.SetDockState(Nothing, DockStyle.None, -1, True)
        End If

        Me.Maximised = False

    End Sub


    Protected Overrides Sub WndProc(ByRef WndMsg As Message)
        ' Overrides the windows procedure for this form.  This is used
        ' to intercept doubleclicking on the title bar  &  dragging whilst undocked.
        Dim WParam As Int64 = WndMsg.WParam.ToInt64
        If WndMsg.Msg = WindowMessages.NcLButtonDblClk And WParam = 2 Then ToggleMdiChild(True)
        If Me.MdiParent IsNot Nothing Or Me.Dock <> DockStyle.None Then
            If WndMsg.Msg = &HA3 AndAlso WParam = 2 AndAlso Me.Dock <> 0 Then ' WM_NCLBUTTONDBLCLK double click title bar
                Me.Restore()
                Return
            ElseIf WndMsg.Msg = &HA1 AndAlso WParam = 2 Then 'WM_NCLBUTTONDOWN dragging
                ' Returning without calling the base procedure means Windows never starts the
                ' drag, so a docked form stays where the panel put it.
                If Me.Dock <> 0 Then    'Prevent movement of Docked Windows...and force any "CLOSED" panels to FOCUS
                    Me.Focus()
                    WndMsg.Result = New System.IntPtr(1)
                    Return
                Else
                    ' This needs the form to have been built with a DockPanel and to hold at least
                    ' one control.
                    If Me.dockingPan.ActiveMDIChild IsNot Me Then Me.Controls.Item(0).Focus()
                    Me.Focus()
                End If
            ElseIf WndMsg.Msg = &HA4 AndAlso WParam = 2 Then ' WM_NCRBUTTONDOWN right click
                Me.dockingPan.ShowDockContextMenu(Me)
            ElseIf WndMsg.Msg = &HA1 AndAlso _
                       (WParam = 12 Or WParam = 15 Or WParam = 10 Or WParam = 11 Or WParam = 13 _
                           Or WParam = 14 Or WParam = 17 Or WParam = 16) AndAlso Me.Dock <> 0 Then ''resizing...unless docked
                Me.dockingPan.RefreshDockLayout()
                WndMsg.Result = New System.IntPtr(1)
                Return
            End If

            ' An activating WM_NCACTIVATE (wParam 1) is dropped while suppression is off.
            If WndMsg.Msg = &H86 And Not motionDisabled And WParam = 1 Then Exit Sub
        End If


        MyBase.WndProc(WndMsg)

    End Sub

    ''' <summary>
    ''' Mono keeps the closed-window handler of a form's former MDI parent after MdiParent is set to
    ''' Nothing, and that handler fails on the missing parent; the window is closed all the same.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        Try
            MyBase.OnClosed(e)
        Catch ex As NullReferenceException When Me.MdiParent Is Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Likewise Mono keeps the former MDI parent's size and position handlers, which fail when
    ''' clearing MdiParent gives the window back its own border, size and place (the diagram's options
    ''' and flythrough windows).
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        Try
            MyBase.OnSizeChanged(e)
        Catch ex As NullReferenceException When Me.MdiParent Is Nothing
        End Try
    End Sub

    Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
        Try
            MyBase.OnLocationChanged(e)
        Catch ex As NullReferenceException When Me.MdiParent Is Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Mono's handling of an MDI child being shown or hidden fails once the main window holding it
    ''' is being disposed (as on exit); the window is hidden all the same. A window that was an MDI
    ''' child keeps the former parent's handler, which fails to activate it there; it shows on its own.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        Try
            MyBase.OnVisibleChanged(e)
        Catch ex As NullReferenceException When Me.MdiParent IsNot Nothing AndAlso Me.MdiParent.Disposing
        Catch ex As InvalidCastException When Me.MdiParent Is Nothing
        End Try
    End Sub

    Public Sub SetSuppressNcActivate(ByVal suppress As Boolean)
        ' Handle cannot be read after disposal.
        If Me.IsDisposed Then Exit Sub
        Me.motionDisabled = suppress
        Dim hWnd As System.IntPtr = Me.Handle
        Dim msg As UInt32 = Convert.ToUInt32(&H86) 'WM_NCACTIVATE
        ' Convert.ToInt32 turns True into 1 and False into 0, so True sends an activate.
        SendMessage(hWnd, msg, New IntPtr(Convert.ToInt32(Me.motionDisabled)), IntPtr.Zero)
    End Sub

    Public Sub SetDockState(ByVal targetPanel As Panel, ByVal style As DockStyle, ByVal index As Integer, ByVal focusForm As Boolean)
        ' Dispose undocks any docked form through this method, so a docked form must always have a
        ' DockPanel.
        If Me.dockingPan Is Nothing Then Throw New Exception("ERROR: Form has not been initialised with a Docking Panel!")
        If style <> DockStyle.None Then   ' when dock=dockstyle.none it is set
            ' Undocking restores whatever size was saved by the most recent docking call. For
            ' example, a 300x200 form docked to Fill comes back at 300x200. Docking again while
            ' already docked keeps the size saved before the form was first docked.
            If Me.Dock = DockStyle.None Then Me.Size_whenDocked = Me.Size
            dockingPan.UpdateDock(Me, targetPanel, style, index)
            If focusForm Then Me.Focus()
        Else                                     'when dock <> dockstyle.none IT IS RESET
            Me.dockingPan.SetUndocked(Me)
            Me.Size = Me.Size_whenDocked
            If focusForm Then Me.Focus()
        End If
    End Sub


    Private Class WindowMessages
        Public Const NcLButtonDown As Long = 161L
        Public Const NcRButtonDown As Long = 164L
        Public Const NcRButtonUp As Long = 165L
        Public Const SetCursor As Long = 32L
        Public Const NcHitTest As Long = 132L
        Public Const NcXButtonDoubleClick As Long = 173L
        Public Const MouseMove As Long = 512L
        Friend Const NcActivate As Long = 134L ' WM_NCACTIVATE =&H86
        Public Const SetFocus As Long = 7L
        Public Const KeyDown As Integer = 256
        Public Const Command As Integer = 273
        Public Const Notify As Integer = 78
        Public Const KillFocus As Integer = 8
        Public Const Activate As Integer = 6
        Public Const Destroy As Integer = 2
        Public Const NcRButtonDoubleClick As Integer = 166
        Friend Const NoTopMost As Integer = -2
        Friend Const ShowMinimized As Integer = 2
        Friend Const ShowNoActivate As Integer = 4
        Public Const NcLButtonDblClk As Integer = 163
        Public Const NcMButtonDblClk As Integer = 169
        Public Const SysCommand As Integer = 274
        Public Const DragMove As Integer = 61458
        Public Const EnterSizeMove As Integer = 561
        Public Const Resize As Integer = 5
        Public Const Sizing As Integer = 532
        Public Const SetText As Integer = 12
        Public Const GetText As Integer = 13
        Public Const Paint As Integer = 15
        Public Const Enable As Integer = 10
        Public Const SetRedraw As Integer = 11
        Public Const Quit As Integer = 17
        Public Const GetTextLength As Integer = 14
        Public Const Close As Integer = 16
        Public Const Create As Integer = 1
        Public Const Shutdown As Integer = 2
        Public Const Move As Integer = 3
    End Class


End Class
End Namespace
