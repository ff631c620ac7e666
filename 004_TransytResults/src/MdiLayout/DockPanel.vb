Imports System.Xml
Imports FrameworkGui.Forms
Imports App.Utilities

Namespace MdiLayout
''' <summary>
''' Hosts the main form's MDI child windows and docks them to the sides of the MDI area. A docked
''' window stays an MDI child with its Dock set, so the MDI area lays it out along its side (or over
''' the whole area for Fill); undocking sets Dock back to None and the window floats again. The
''' index a window was docked with (0 first half of the side, 1 second half, -1 the whole side) is
''' kept with it, for saved layouts; windows sharing a side are laid side by side.
''' </summary>
Public Class DockPanel
    Inherits Panel

    ''' <summary>
    ''' Raised when another MDI child window becomes active.
    ''' </summary>
    Public Event MdiChildActivate As EventHandler

    ''' <summary>
    ''' One docked window as GetDockedWindows found it, for docking it again with AttachAsDocked.
    ''' </summary>
    Public Class DockedPanelInfo
        Public ReadOnly Form As Dockable_Form
        Public ReadOnly Style As DockStyle
        Public ReadOnly Index As Integer
        Public ReadOnly Size As Size

        Public Sub New(ByVal formIn As Dockable_Form, ByVal styleIn As DockStyle, ByVal indexIn As Integer, ByVal sizeIn As Size)
            Form = formIn
            Style = styleIn
            Index = indexIn
            Size = sizeIn
        End Sub
    End Class

    Private WithEvents _mainForm As Form
    Private _mdiClient As MdiClient
    ''' <summary>
    ''' Docked windows in the order they were docked, which is the order the MDI area lays them out.
    ''' </summary>
    Private ReadOnly _docked As New List(Of Dockable_Form)
    Private ReadOnly _dockIndex As New Dictionary(Of Dockable_Form, Integer)
    Private ReadOnly _menusHooked As New HashSet(Of Dockable_Form)
    Private _dragging As Boolean = False

    ''' <summary>
    ''' Makes the form an MDI container and takes over its MDI area. The MDI area stays the form's
    ''' own child, in front of this panel.
    ''' </summary>
    Public Sub Attach(ByVal mainFormIn As Form)
        _mainForm = mainFormIn
        _mainForm.IsMdiContainer = True
        For Each child As System.Windows.Forms.Control In _mainForm.Controls
            If TypeOf child Is MdiClient Then _mdiClient = CType(child, MdiClient)
        Next
        _mdiClient.BringToFront()
    End Sub

    Public ReadOnly Property MDIClient As MdiClient
        Get
            Return _mdiClient
        End Get
    End Property

    Public ReadOnly Property ActiveMDIChild As Form
        Get
            Return _mainForm.ActiveMdiChild
        End Get
    End Property

    ''' <summary>
    ''' True while the main window or a docked window is being moved or resized.
    ''' </summary>
    Public ReadOnly Property Dragging As Boolean
        Get
            Return _dragging
        End Get
    End Property

    Private Sub OnMainFormMdiChildActivate(ByVal sender As Object, ByVal e As EventArgs) Handles _mainForm.MdiChildActivate
        RaiseEvent MdiChildActivate(Me, e)
    End Sub

    Private Sub OnResizeBegin(ByVal sender As Object, ByVal e As EventArgs) Handles _mainForm.ResizeBegin
        _dragging = True
    End Sub

    Private Sub OnResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles _mainForm.ResizeEnd
        _dragging = False
    End Sub

#Region " Docking "

    ''' <summary>
    ''' Docks the window to the style's side of the MDI area (Fill covers the area). A window
    ''' floating outside the main window becomes an MDI child first. targetPanel is the panel docked
    ''' into; windows are always docked into the MDI area of this panel's form.
    ''' </summary>
    Public Sub UpdateDock(ByVal form As Dockable_Form, ByVal targetPanel As Panel, ByVal style As DockStyle, ByVal index As Integer)
        If form.MdiParent Is Nothing Then form.ToggleMdiChild(True)

        If Not _docked.Contains(form) Then
            _docked.Add(form)
            AddHandler form.ResizeBegin, AddressOf OnResizeBegin
            AddHandler form.ResizeEnd, AddressOf OnResizeEnd
        End If
        _dockIndex(form) = index
        form.Dock = style
        RefreshDockLayout()
    End Sub

    Public Sub SetUndocked(ByVal form As Dockable_Form)
        If _docked.Remove(form) Then
            RemoveHandler form.ResizeBegin, AddressOf OnResizeBegin
            RemoveHandler form.ResizeEnd, AddressOf OnResizeEnd
        End If
        _dockIndex.Remove(form)
        form.Dock = DockStyle.None
        RefreshDockLayout()
    End Sub

    Public Sub RefreshDockLayout()
        If _mdiClient IsNot Nothing Then _mdiClient.PerformLayout()
    End Sub

    ''' <summary>
    ''' Offers Undock for a docked window and the dock positions for any other.
    ''' </summary>
    Public Sub ShowDockContextMenu(ByVal form As Dockable_Form)
        If _menusHooked.Add(form) Then HookDockMenu(form)

        If form.Dock <> DockStyle.None Then
            form.ctxUndock.Show(Cursor.Position)
        Else
            form.ctxDock.Show(Cursor.Position)
        End If
    End Sub

    Private Sub HookDockMenu(ByVal form As Dockable_Form)
        AddHandler form.UndockToolStripMenuItem.Click, Sub() form.SetDockState(Nothing, DockStyle.None, -1, True)
        AddHandler form.TopToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Left, 0, True)
        AddHandler form.FillToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Left, -1, True)
        AddHandler form.BottomToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Left, 1, True)
        AddHandler form.TopToolStripMenuItem1.Click, Sub() form.SetDockState(Me, DockStyle.Right, 0, True)
        AddHandler form.FillToolStripMenuItem1.Click, Sub() form.SetDockState(Me, DockStyle.Right, -1, True)
        AddHandler form.BottomToolStripMenuItem1.Click, Sub() form.SetDockState(Me, DockStyle.Right, 1, True)
        AddHandler form.LeftToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Top, 0, True)
        AddHandler form.MiddleToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Top, -1, True)
        AddHandler form.RightToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Top, 1, True)
        AddHandler form.LeftToolStripMenuItem1.Click, Sub() form.SetDockState(Me, DockStyle.Bottom, 0, True)
        AddHandler form.MiddleToolStripMenuItem1.Click, Sub() form.SetDockState(Me, DockStyle.Bottom, -1, True)
        AddHandler form.RightToolStripMenuItem1.Click, Sub() form.SetDockState(Me, DockStyle.Bottom, 1, True)
        AddHandler form.DockFillToolStripMenuItem.Click, Sub() form.SetDockState(Me, DockStyle.Fill, -1, True)
    End Sub

    Public Function GetDockedWindows() As List(Of DockedPanelInfo)
        Dim result As New List(Of DockedPanelInfo)
        For Each form As Dockable_Form In _docked
            result.Add(New DockedPanelInfo(form, form.Dock, _dockIndex(form), form.Size))
        Next
        Return result
    End Function

    Public Sub RemoveAllDocked()
        For Each form As Dockable_Form In New List(Of Dockable_Form)(_docked)
            form.SetDockState(Nothing, DockStyle.None, -1, False)
        Next
    End Sub

    ''' <summary>
    ''' Docks the windows again as GetDockedWindows found them. Windows closed since are skipped.
    ''' </summary>
    Public Sub AttachAsDocked(ByVal dockedWindows As List(Of DockedPanelInfo))
        If dockedWindows Is Nothing Then Return
        For Each info As DockedPanelInfo In dockedWindows
            If Not info.Form.IsDisposed Then
                info.Form.SetDockState(Me, info.Style, info.Index, False)
                info.Form.Size = info.Size
            End If
        Next
    End Sub

#End Region

#Region " Saved layouts "

    ''' <summary>
    ''' Writes one &lt;Window Index="" Style="" Position="" Width="" Height=""/&gt; per docked window
    ''' that has a layout index, in docking order.
    ''' </summary>
    Public Sub MakeDocking(ByVal dockingNode As XmlNode, ByVal windowIndices As TwoWayMap(Of Integer, frmTemplateMDIChild))
        For Each form As Dockable_Form In _docked
            Dim child As frmTemplateMDIChild = TryCast(form, frmTemplateMDIChild)
            If child Is Nothing Then Continue For

            Dim windowIndex As Integer
            Try
                windowIndex = windowIndices.backwards(child)
            Catch ex As KeyNotFoundException
                ' Windows left out of layouts are not docked again either.
                Continue For
            End Try

            Dim windowNode As XmlElement = dockingNode.OwnerDocument.CreateElement("Window")
            windowNode.SetAttribute("Index", windowIndex.ToString())
            windowNode.SetAttribute("Style", form.Dock.ToString())
            windowNode.SetAttribute("Position", _dockIndex(form).ToString())
            windowNode.SetAttribute("Width", form.Width.ToString())
            windowNode.SetAttribute("Height", form.Height.ToString())
            dockingNode.AppendChild(windowNode)
        Next
    End Sub

    ''' <summary>
    ''' Docks the windows of a loaded layout as MakeDocking wrote them.
    ''' </summary>
    Public Sub RestoreDocking(ByVal dockingNode As XmlNode, ByVal openedWindows As TwoWayMap(Of Integer, frmTemplateMDIChild))
        For Each windowNode As XmlElement In dockingNode.SelectNodes("Window")
            Dim form As frmTemplateMDIChild = openedWindows(CInt(windowNode.GetAttribute("Index")))
            Dim style As DockStyle = CType([Enum].Parse(GetType(DockStyle), windowNode.GetAttribute("Style")), DockStyle)
            form.SetDockState(Me, style, CInt(windowNode.GetAttribute("Position")), False)
            form.Size = New Size(CInt(windowNode.GetAttribute("Width")), CInt(windowNode.GetAttribute("Height")))
        Next
    End Sub

#End Region

End Class
End Namespace
