' Provides the base window for views of one data file inside the main MDI frame. A window built
' for a file picks up that file's animator clock and selected-items navigator, and registers
' itself with the file's window manager; ReleaseForm undoes this. Shared helpers find windows of a
' type through that manager, and create new ones by reflection through a constructor that takes
' the file. Overridable no-op handlers and capability flags let derived views react to refresh,
' selection and clock events, and opt in to print, copy and paste. SetTitle works with the refresh
' start and end handlers so that a title requested during a refresh is applied when the refresh
' ends.
Imports Framework.DataFileNS
Imports App.Common
Imports App.Managers
Imports ActiveDataNavigation
Imports Animation
Imports GridControls
Imports MdiLayout
Imports System.Xml

Namespace FrameworkGui.Forms
Partial Public Class frmTemplateMDIChild

    ''' <summary>
    ''' Declared WithEvents so the refresh handlers below fire; it is Nothing until the file
    ''' constructor runs and again after ReleaseForm.
    ''' </summary>
    Private WithEvents _dataFile As DataFile = Nothing
    ''' <summary>
    ''' Taken from the file at construction; its heartbeat and displayed-parameter events route to
    ''' the overridable handlers near the end of the class.
    ''' </summary>
    Private WithEvents _animator As SimulationClock = Nothing
    ''' <summary>
    ''' Taken from the file at construction; ReleaseForm sets it to Nothing, which detaches the
    ''' selection handlers.
    ''' </summary>
    Private WithEvents _selectedItems As ActiveDataFieldNavigator

    Public ReadOnly Property dataFile() As DataFile
        Get
            Return _dataFile
        End Get
    End Property

    Protected ReadOnly Property Animator() As SimulationClock
        Get
            Return _animator
        End Get
    End Property

    ''' <summary>
    ''' The setter ignores the requested value and always stores Manual. Because this property
    ''' shadows rather than overrides, assignments made through a plain Form reference bypass it.
    ''' </summary>
    Protected Shadows Property StartPosition() As System.Windows.Forms.FormStartPosition
        Get
            Return MyBase.StartPosition
        End Get
        Set(ByVal toStartPosition As System.Windows.Forms.FormStartPosition)
            MyBase.StartPosition = System.Windows.Forms.FormStartPosition.Manual 'mdi children always manual
        End Set
    End Property

    ''' <summary>
    ''' Maps any requested style onto one of two tool-window styles. Sizable and SizableToolWindow
    ''' become SizableToolWindow with maximize allowed, and every other value becomes
    ''' FixedToolWindow without maximize. Reading the property back after setting Sizable therefore
    ''' gives SizableToolWindow, which is the value LoadForm tests before it clamps the size. With
    ''' no application host object, the setter changes nothing.
    ''' </summary>
    Protected Shadows Property FormBorderStyle() As System.Windows.Forms.FormBorderStyle
        Get
            Return MyBase.FormBorderStyle
        End Get
        Set(ByVal toStyle As System.Windows.Forms.FormBorderStyle)
            If AppHost.ElvitroApplication IsNot Nothing Then
                Dim sizable As Boolean = False 'sizable=can be resized and moved in MDI
                If toStyle = Windows.Forms.FormBorderStyle.Sizable _
                Or toStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                    sizable = True
                End If
                If sizable Then
                    Me.MaximizeBox = True
                    MyBase.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow  'sizable, cannot be moved when not mdi
                Else
                    Me.MaximizeBox = False
                    MyBase.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow 'not sizable, not moved in mdi
                End If
                Me.MinimizeBox = True 'minimoises to bottom of mdi parent
                Me.ShowIcon = False

            End If
        End Set
    End Property

    Private Sub frmTemplateMDIChild_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
    End Sub

    '! Shared function which closes the open MDI child windows of the given type
    '! of the given data file, or otherwise opens one.
    Public Shared Function OpenOrActivate(ByVal dataFile As DataFile, ByVal type As Type) As frmTemplateMDIChild
        If dataFile Is Nothing Then Throw New Exception("Error, No file")

        ' Acts as a toggle: if the manager holds a window of this type for the file, every such
        ' window is closed and Nothing is returned, so callers must handle a Nothing result.
        If IsFormOpen(dataFile, type) Then
            CloseAllForms(dataFile, type)
            Return Nothing
        End If
        ' No window of the type exists at this point, so LoadForm takes its create path.
        Return LoadForm(dataFile, type, False, True, True)
    End Function

    Public Shared Function IsFormOpen(ByVal dataFile As DataFile, ByVal type As Type) As Boolean
        Return AppManagers.WindowManagerManager.GetWindowManager(dataFile).FindWindow(type) IsNot Nothing
    End Function

    Public Shared Function LoadForm(ByVal dataFile As DataFile, ByVal type As Type, _
             Optional ByVal forceNewTab As Boolean = False, _
                Optional ByVal focusWindow As Boolean = True, _
            Optional ByVal firstUnlockedView As Boolean = True) As frmTemplateMDIChild
        ' Logs every call, whether an existing window is reused or a new one is built.
        AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Load Form: {0}", (type.ToString)), True)
        Dim window As frmTemplateMDIChild = Nothing
        Dim onlyWindow As frmTemplateMDIChild = Nothing
        Dim mngr As DataFileNS.WindowManager = AppManagers.WindowManagerManager.GetWindowManager(dataFile)
        Dim allWindowsOfGivenType As List(Of frmTemplateMDIChild) = mngr.FindWindows(type)
        If allWindowsOfGivenType.Count > 0 Then
            ' window is the first match in manager order; onlyWindow is the first match whose
            ' PadLocked is False.
            window = allWindowsOfGivenType.First 'so at least get an open window of type
            onlyWindow = allWindowsOfGivenType.Where(Function(w) Not w.PadLocked).FirstOrDefault 'get first unlocked view or Nothing
        End If
        ' A new window is forced when none exists. When firstUnlockedView is set, an unlocked
        ' window is preferred; if every match is PadLocked, a new one is made. For example, with
        ' two locked windows a third is created. With firstUnlockedView False, the first match is
        ' reused even if it is locked.
        If window Is Nothing Then
            forceNewTab = True
        ElseIf firstUnlockedView Then
            If onlyWindow IsNot Nothing Then
                window = onlyWindow
            Else
                forceNewTab = True
            End If
        End If
        If forceNewTab = False Then 'load file in existing form tab, give it focus
            ' The reuse path only activates the window; the size clamp below still applies to it.
            If focusWindow Then window.Activate()
        Else 'need a new form (either no form of that type exists, or user demands new form)
            Dim anyOldWindow As frmTemplateMDIChild = Nothing
            ' anyOldWindow ends as the last window in manager order whose runtime type equals type
            ' exactly and which has a ParentForm; it anchors the cascade placement below.
            For Each awindow As frmTemplateMDIChild In mngr.windows
                If awindow.GetType.Equals(type) And Not awindow.ParentForm Is Nothing Then
                    anyOldWindow = awindow
                End If
            Next
            ' Looks up a public constructor taking a single argument of the file's runtime type
            ' and calls it with the file. The new window registers itself with the manager inside
            ' that constructor, so mngr.windows below already includes it.
            Dim constructors(0) As Type
            constructors(0) = dataFile.GetType()
            Dim params(0) As Object
            params(0) = dataFile
            window = CType(type.GetConstructor(constructors).Invoke(params), frmTemplateMDIChild)
            AppManagers.MainForm.OnChildActivated(window)
            If window Is Nothing Then
                Throw New ArgumentException(String.Format("Can't instantiate type {0}", type.Name))
            End If
            ' Every maximised window of this file, the new one included, is undocked to no dock
            ' style and its Maximised flag is cleared.
            For Each existingWindow As Dockable_Form In mngr.windows
                If existingWindow.Maximised Then
                    existingWindow.SetDockState(Nothing, DockStyle.None, -1, True)
                    existingWindow.Maximised = False
                End If
            Next
            If Not anyOldWindow Is Nothing Then
                Dim pos As Drawing.Point = anyOldWindow.Location
                ' Cascades only when the anchor's corner lies in the upper-left quarter of the
                ' main form and its right and bottom edges lie within the main form. Example:
                ' anchor at (100,80), right 600, bottom 500, main form 1200x800, so the new window
                ' goes to (124,104). An offset point beyond parent height minus 250 or width minus
                ' 150 resets to (20,20). Otherwise the location is left as the constructor set it.
                If pos.X < (AppManagers.MainForm.Width / 2) And _
                pos.Y < (AppManagers.MainForm.Height / 2) And _
                anyOldWindow.Right < AppManagers.MainForm.Width And _
                anyOldWindow.Bottom < AppManagers.MainForm.Height Then
                    pos.Offset(24, 24)
                    If pos.Y > anyOldWindow.ParentForm.Height - 250 Or pos.X > anyOldWindow.ParentForm.Width - 150 Then
                        pos = New Drawing.Point(20, 20)
                    End If
                    If focusWindow Then
                        ' Shows the window before moving it; the show step at the end of the
                        ' method runs again for the same window.
                        If Not window.IsDisposed Then window.ShowWindow()
                    End If
                    window.Location = pos
                End If
            End If
        End If
        ' Only SizableToolWindow windows are shrunk so that their right and bottom edges stay 10
        ' pixels inside the MDI client. Example: client width 1000 gives 990; a window with Left
        ' 700 and Width 400 becomes 290 wide.
        Dim clientWidth As Integer = AppManagers.MainForm.DockingPanel.MDIClient.Width - 10
        Dim clientHeight As Integer = AppManagers.MainForm.DockingPanel.MDIClient.Height - 10
        If window.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            If window.Left + window.Width > clientWidth Then window.Width = clientWidth - window.Left
            If window.Top + window.Height > clientHeight Then window.Height = clientHeight - window.Top
        End If
        If focusWindow Then
            If Not window.IsDisposed Then window.ShowWindow()
        End If
        Return window
    End Function

    ''' <summary>
    ''' Throws on a missing file, as FindOpenForm and OpenOrActivate do; IsFormOpen and LoadForm do
    ''' not make this check.
    ''' </summary>
    Public Shared Sub CloseAllForms(ByVal dataFile As DataFile, ByVal type As Type)
        If dataFile Is Nothing Then Throw New Exception("Error, No file")
        Dim mngr As DataFileNS.WindowManager = AppManagers.WindowManagerManager.GetWindowManager(dataFile)
        For Each window As frmTemplateMDIChild In mngr.FindWindows(type)
            window.Close()
        Next
    End Sub


    ''' <summary>
    ''' Returns whatever the manager finds for the type, or Nothing when no such window is open.
    ''' </summary>
    Public Shared Function FindOpenForm(ByVal dataFile As DataFile, ByVal type As Type) As frmTemplateMDIChild
        If dataFile Is Nothing Then Throw New Exception("Error, No file")
        Return AppManagers.WindowManagerManager.GetWindowManager(dataFile).FindWindow(type)
    End Function


    Private Sub frmTemplateMDIChild_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
    End Sub

    Private Sub frmTemplateMDIChild_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    End Sub


    ''' <summary>
    ''' The parameterless constructor binds no file and registers with no manager; it only attaches
    ''' to the main form when an application host object exists.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If AppHost.ElvitroApplication IsNot Nothing Then
            Me.MdiParent = AppManagers.MainForm
        End If
    End Sub

    Public Sub New(ByVal dataFileIn As DataFile)
        ' The window is registered with the file's window manager before InitializeComponent
        ' runs. Managers searched during construction therefore already list it.
        MyBase.New(AppManagers.MainForm.DockingPanel)
        If dataFileIn Is Nothing Then Throw New Exception("No XML File!")
        _dataFile = dataFileIn
        ' These fields are assigned before InitializeComponent, so their WithEvents handlers are
        ' already hooked when designer code runs.
        _animator = _dataFile.Animator
        _selectedItems = _dataFile.SelectedItems
        AppManagers.WindowManagerManager.GetWindowManager(dataFile).AddWindow(Me)
        InitializeComponent()
        If AppHost.ElvitroApplication IsNot Nothing Then
            Try
                Me.MdiParent = AppManagers.MainForm
            Catch ex As ArgumentException
                'error setting MdiParent if StartPosition is Manual. This can happen in Frameworkdb.
            End Try
        End If

        'Start docked in mdi form
        FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable '(sizeable = in mdi)
    End Sub

    '! Virtual method called when the form is released. Used to allow resources 
    'to be released here.
    Protected Overridable Sub OnRelease()
    End Sub

    ''' <summary>
    ''' Does nothing in design mode. OnRelease runs first while the file and animator are still set,
    ''' so overrides can still use them. After that the selection is cleared, the window is hidden
    ''' and unregistered, the file and clock are dropped, and the window is detached from the MDI
    ''' parent. A second call skips unregistering because _dataFile is then Nothing.
    ''' </summary>
    Protected Sub ReleaseForm()
        If Me.DesignMode = False Then
            OnRelease()
            _selectedItems = Nothing
            If Not _dataFile Is Nothing Then
                Me.Visible = False ' APP-757 

                AppManagers.WindowManagerManager.GetWindowManager(dataFile).RemoveWindow(Me)
            End If

            _dataFile = Nothing
            _animator = Nothing

            MdiParent = Nothing

            AppManagers.MainForm.RefreshAllState()
        End If



    End Sub

    ''' <summary>
    ''' _titlewrongsetBefore is True from a refresh start until its end; _trueTitleHold keeps the
    ''' last title SetTitle received in that span.
    ''' </summary>
    Private _titlewrongsetBefore As Boolean = False
    Private _trueTitleHold As String
    ''' <summary>
    ''' The hold starts only once per refresh, on the first start event. Overrides must call
    ''' the base method, or SetTitle keeps writing straight to Text during the refresh.
    ''' </summary>
    Protected Overridable Sub OnRefreshStart(ByVal shouldActivate As Boolean, ByVal sender As Object) Handles _dataFile.RefreshFileDataStart
        ' Repeated start events within one refresh do not discard a title already held.
        If _titlewrongsetBefore = False Then
            _trueTitleHold = Nothing
            _titlewrongsetBefore = True
        End If
    End Sub

    Protected Overridable Sub OnRefreshEnd(ByVal shouldActivate As Boolean, ByVal sender As Object) Handles _dataFile.RefreshFileDataEnd
        ' The held title is applied only if one was set during the refresh, and the flag is always
        ' reset. Example: start, SetTitle("A"), SetTitle("B"), end sets Text to "B" once.
        If _titlewrongsetBefore AndAlso _trueTitleHold IsNot Nothing Then Me.Text = _trueTitleHold
        _titlewrongsetBefore = False ' MLSW#741

    End Sub

    Protected Overridable Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object) Handles _dataFile.RefreshFileData
    End Sub


    ''' <summary>
    ''' Selection hooks for derived views; the base does nothing.
    ''' </summary>
    Protected Overridable Sub OnActiveItemsChanged(ByVal obj As Object) Handles _selectedItems.ActiveDataItemsChanged
    End Sub
    Protected Overridable Sub OnActiveFieldChanged(ByVal obj As Object) Handles _selectedItems.ActiveDataFieldChanged
    End Sub


    'True if the form can be printed
    Public Overridable ReadOnly Property CanPrint() As Boolean
        Get
            ' Each capability flag defaults to False, and each paired operation throws in the base
            ' class, so callers should test the flag before calling the operation.
            Return False
        End Get
    End Property

    'Print the data on the form
    Public Overridable Sub Print()
        Throw New Exception("Error, Printing not supported on this form")
    End Sub

    'True if the form can produce a print preview
    Public Overridable ReadOnly Property CanPrintPreview() As Boolean
        Get
            Return False
        End Get
    End Property

    'Create a print preview
    Public Overridable Sub PrintPreview()
        Throw New Exception("Print Preview not supported on this form")
    End Sub

    'True if the form can synchronise the data outline tree to the form
    Public Overridable ReadOnly Property CanSyncDataOutline() As Boolean
        Get
            Return False
        End Get
    End Property

    'True if the form can appropriately provide a string representation of
    'its data for placing on the clipboard.
    Public Overridable ReadOnly Property CanCopy() As Boolean
        Get
            Return False
        End Get
    End Property

    'True if the form can present it's data for all demand sets.
    Public Overridable ReadOnly Property CanCopyAllDemandSets() As Boolean
        Get
            Return False
        End Get
    End Property

    'Gets string representation of form's data for placing on clipboard. 
    Public Overridable Function CopyData(Optional ByVal copyAllDemandSets As Boolean = False) As String
        ' Derived forms that return True from CanCopy are expected to override this; the base
        ' always throws.
        Throw New Exception("Copy is not supported on this form")
    End Function

    'True if the form can appropriately paste data on the clipboard into it
    Public Overridable ReadOnly Property CanPaste() As Boolean
        Get
            Return False
        End Get
    End Property

    'True if the form can accept pasted commands in the form of for all 
    'demand sets.
    Public Overridable ReadOnly Property CanPasteAllDemandSets() As Boolean
        Get
            Return False
        End Get
    End Property

    'Pastes data into the form 
    Public Overridable Sub PasteData(Optional ByVal pasteAllDemandSets As Boolean = False)
        Throw New Exception("Paste is not supported on this form")
    End Sub

    ''' <summary>
    ''' Time-segment copy and paste are off by default, like the demand-set variants.
    ''' </summary>
    Public Overridable ReadOnly Property CanCopyAllTimeSegments() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property CanPasteAllTimeSegments() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' LoadForm reads this to skip locked windows when it prefers an unlocked view; the base value
    ''' False means a base window can always be reused.
    ''' </summary>
    Public Overridable ReadOnly Property PadLocked() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' LoadForm shows windows through this method, so overrides control how a loaded window
    ''' appears.
    ''' </summary>
    Public Overridable Sub ShowWindow()
        MyBase.Show()
    End Sub


    Public Overridable Sub HideWindow()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Clock hooks driven by the file's animator; the base does nothing.
    ''' </summary>
    Public Overridable Sub OnHeartbeatTimeChanged() Handles _animator.HeartbeatTimeChanged
    End Sub

    Public Overridable Sub OnDisplayedParameterChanged() Handles _animator.DisplayedParameterChanged
    End Sub

    ''' <summary>
    ''' Defaults to True, so every view takes part in window layouts unless it overrides this.
    ''' </summary>
    Public Overridable ReadOnly Property ShouldAllowInWindowLayouts() As Boolean
        Get
            Return True
        End Get
    End Property

    '! Saves the position and size of the window in the given node. The children 
    'node is expected to be an empty node used for data.
    Public Sub SavePosition(ByVal out As XmlNode)
        ' False only when the window has no MDI parent and is not docked; a docked window without
        ' an MDI parent still counts as in the parent.
        Dim inMDIParent As Boolean = Not ((Me.MdiParent Is Nothing) And (Me.Dock = DockStyle.None))
        ' Setting InnerXml replaces any existing children of the node. The Boolean is written as
        ' True or False, which CBool in RestorePosition reads back.
        out.InnerXml = "<Position>" & _
             "<x>" & Me.Left & "</x>" & _
             "<y>" & Me.Top & "</y>" & _
             "<width>" & Me.Width & "</width>" & _
             "<height>" & Me.Height & "</height>" & _
             "<InMDIParent>" & _
                 inMDIParent & _
             "</InMDIParent>" & _
             "</Position>" & _
             "<Data></Data>"
        ' Finds the empty Data element just written so derived forms can fill it.
        SaveFormData(out.SelectSingleNode("Data"))
    End Sub

    Public Overridable Sub SaveFormData(ByVal dataNode As XmlNode)
    End Sub

    '! Loads position and window size and config data from the given 
    'position node.
    Public Sub RestorePosition(ByVal inNode As XmlNode)
        ' InMDIParent may be absent, which leaves the MDI state unchanged; when it is False,
        ' ToggleMdiChild(True) runs before the geometry is applied.
        If Not inNode.SelectSingleNode("Position/InMDIParent") Is Nothing Then
            'Formbuilder#1113: docked views want to remember where they are in MDI parent
            If CBool(inNode.SelectSingleNode("Position/InMDIParent").InnerText) = False Then
                Me.ToggleMdiChild(True)
            End If
        End If
        ' The x, y, width and height nodes are required; a missing node or non-numeric text
        ' throws.
        Me.Left = CInt(inNode.SelectSingleNode("Position/x").InnerText)
        Me.Top = CInt(inNode.SelectSingleNode("Position/y").InnerText)
        Me.Width = CInt(inNode.SelectSingleNode("Position/width").InnerText)
        Me.Height = CInt(inNode.SelectSingleNode("Position/height").InnerText)

        'override core files when they were saved in different screen resolution
        If MdiParent IsNot Nothing Then
            Dim mdi As Windows.Forms.Control = Nothing
            ' Pulls the window back inside the MdiClient, but never to a negative coordinate.
            ' Example: client width 800 with Left 700 and Width 300 gives Right 1000, so Left
            ' becomes 500. With Width 900, Left becomes 0 and the window still overflows.
            For Each ctrl As Windows.Forms.Control In AppManagers.MainForm.Controls
                mdi = ctrl
                If TypeOf mdi Is MdiClient Then
                    If Me.Right > mdi.ClientSize.Width Then Me.Left = Math.Max(0, mdi.ClientSize.Width - Me.Width)
                    If Me.Bottom > mdi.ClientSize.Height Then Me.Top = Math.Max(0, mdi.ClientSize.Height - Me.Height)

                End If
            Next
        End If

        ' The Data node may be Nothing if the saved XML lacks it, and overrides receive it as is.
        RestoreFormData(inNode.SelectSingleNode("Data"))
    End Sub

    Public Overridable Sub RestoreFormData(ByVal inNode As XmlNode)
    End Sub

    ''' <summary>
    ''' A modal variant of LoadForm: it reuses the first window found with no PadLocked check, or
    ''' builds a new window detached from the MDI frame and shows it as a dialog.
    ''' </summary>
    Public Shared Function ShowForm(ByVal dataFile As DataFile, ByVal type As Type, _
                Optional ByVal forceNewTab As Boolean = False, _
                Optional ByVal focusWindow As Boolean = True) As frmTemplateMDIChild
        AppHost.ElvitroApplication.Log.WriteEntry(String.Format("User Load Form: {0}", (type.ToString)), True)

        Dim window As frmTemplateMDIChild = Nothing
        Dim mngr As DataFileNS.WindowManager = AppManagers.WindowManagerManager.GetWindowManager(dataFile)
        window = mngr.FindWindow(type)

        If Not forceNewTab AndAlso window IsNot Nothing Then
            If focusWindow Then window.Focus()
        Else

            Dim anyOldWindow As frmTemplateMDIChild = Nothing

            For Each awindow As frmTemplateMDIChild In mngr.windows
                If awindow.GetType.Equals(type) And Not awindow.ParentForm Is Nothing Then
                    anyOldWindow = awindow
                End If
            Next


            Dim constructors(0) As Type
            constructors(0) = dataFile.GetType()
            Dim params(0) As Object
            params(0) = dataFile
            window = CType(type.GetConstructor(constructors).Invoke(params), frmTemplateMDIChild)

            If window Is Nothing Then
                Throw New ArgumentException(String.Format("Can't instantiate type {0}", type.Name))
            End If


            ' Windows Forms cannot show an MDI child modally, so the new window is detached before
            ' ShowDialog.
            window.MdiParent = Nothing


            window.StartPosition = FormStartPosition.CenterScreen


            For Each existingWindow As Dockable_Form In mngr.windows
                If existingWindow.Maximised Then
                    existingWindow.SetDockState(Nothing, DockStyle.None, -1, True)
                End If
            Next
            ' Unlike LoadForm, this cascades from the anchor with no quarter-of-screen check,
            ' using the same reset to (20,20).
            If Not anyOldWindow Is Nothing Then
                Dim pos As Drawing.Point = anyOldWindow.Location
                pos.Offset(24, 24)
                If pos.Y > anyOldWindow.ParentForm.Height - 250 Or pos.X > anyOldWindow.ParentForm.Width - 150 Then
                    pos = New Drawing.Point(20, 20)
                End If
                window.Location = pos
                ' ShowDialog blocks, so the window is returned only after the user closes it.
                If focusWindow AndAlso Not window.IsDisposed Then window.ShowDialog()
                Return window
            End If
        End If
        If focusWindow AndAlso Not window.IsDisposed Then window.ShowDialog()

        Return window


    End Function



    'APP-749 Tab colour
    Private Sub SetScrollBarSelectionBackColor(ByVal control As Windows.Forms.Control, ByVal color As System.Drawing.Color)
        ' Recurses through nested containers. The children of a NavigatingDataGridView are not
        ' searched; only the grid's cell, row-header and column-header selection colours are set.
        For Each tempControl As Windows.Forms.Control In control.Controls
            If TypeOf tempControl Is NavigatingDataGridView Then
                Dim datagridView As NavigatingDataGridView = DirectCast(tempControl, NavigatingDataGridView)
                datagridView.DefaultCellStyle.SelectionBackColor = color
                datagridView.RowHeadersDefaultCellStyle.SelectionBackColor = color
                datagridView.ColumnHeadersDefaultCellStyle.SelectionBackColor = color
            Else
                ' recursively search all children 
                SetScrollBarSelectionBackColor(tempControl, color)
            End If
        Next
    End Sub

    Private Sub frmTemplateMDIChild_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' While active, grid selections use the system highlight colour; Deactivate switches them
        ' to dark gray, so the active window's selection stands out.
        For Each tempControl As Windows.Forms.Control In MyClass.Controls
            SetScrollBarSelectionBackColor(tempControl, SystemColors.Highlight)
        Next
    End Sub

    Private Sub frmTemplateMDIChild_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        For Each tempControl As Windows.Forms.Control In MyClass.Controls
            SetScrollBarSelectionBackColor(tempControl, Color.DarkGray)
        Next
    End Sub


    ''' <summary>
    ''' During a refresh the title is held and applied by OnRefreshEnd; outside a refresh it is
    ''' written straight to Text.
    ''' </summary>
    Protected Sub SetTitle(ByVal textToSet As String)
        If _titlewrongsetBefore = True Then
            _trueTitleHold = textToSet
        Else
            Me.Text = textToSet
        End If
    End Sub


    Public Overridable Sub ResetFormState()


    End Sub

    ''' <summary>
    ''' Defaults to False; derived forms override it to report that their data has a description.
    ''' </summary>
    Public Overridable ReadOnly Property FormDataHasDescription() As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Defaults to 1; derived forms override it to give the number of items they copy and paste.
    ''' </summary>
    Public Overridable ReadOnly Property NumberOfItemsForCopyPaste() As Integer
        Get

            Return 1

        End Get

    End Property


End Class
End Namespace
