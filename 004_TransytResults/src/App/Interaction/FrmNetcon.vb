Imports DiagramRendering
Imports InteractionEvents
Imports App.Export

Namespace App.Interaction
''' <summary>
''' Base form of a diagram window. It holds the OpenGL control with the view data the derived
''' form gives it (SetCommandStrategy), the status strip, a tool strip with the mode buttons
''' (select, rectangle select, pan, zoom, rectangle zoom, rotate, explode, fit, print zone, grid,
''' backgrounds, options, label, overlays, minimal mode), a menu strip with the View, Tools, Copy,
''' Export and Views menus, which stays when the toolbars are hidden, and it runs the copy, export and
''' print jobs. The derived form adds its own strips to Panel1 and fills the hooks.
''' </summary>
Public Class FrmNetcon
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private _netconData As NetconDataBase
    Private ReadOnly _baseComponents As New System.ComponentModel.Container()
    Private _printPage As Bitmap

    Friend WithEvents Panel1 As Panel
    Public WithEvents OpenGlControl As OpenGLControl
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents tspNetcon As ToolStrip
    Friend WithEvents mnuNetcon As MenuStrip

    Public WithEvents cmdSelect As ToolStripButton
    Public WithEvents cmdSelectRect As ToolStripButton
    Public WithEvents cmdPan As ToolStripButton
    Public WithEvents cmdZoom As ToolStripButton
    Public WithEvents cmdZoomRect As ToolStripButton
    Public WithEvents cmdRotateView As ToolStripButton
    ' The derived form's designer makes this button (Spacing) and lays it out in its own strip.
    Public WithEvents cmdExplodeView As ToolStripButton
    Friend WithEvents cmdFitToScreen As ToolStripButton
    Friend WithEvents cmdPrintZone As ToolStripButton
    Friend WithEvents cmdToggleGrid As ToolStripButton
    Friend WithEvents cmdBackgrounds As ToolStripButton
    Friend WithEvents cmdOptions As ToolStripButton
    Friend WithEvents cmdAddLabel As ToolStripButton
    Friend WithEvents cmdToggleMinimal As ToolStripButton
    Friend WithEvents cmdOverlays As ToolStripDropDownButton
    Friend WithEvents cmdNoOverlayBoxes As ToolStripMenuItem
    Friend WithEvents cmdErrorOverlayTool As ToolStripMenuItem
    Friend WithEvents cmdFlowConsistencyChecker As ToolStripMenuItem
    Friend WithEvents cmdValueComparisonTool As ToolStripMenuItem
    Friend WithEvents cmdBarsSeparator As ToolStripSeparator

    Friend WithEvents mnuView As ToolStripMenuItem
    Friend WithEvents mnuShowKey As ToolStripMenuItem
    Friend WithEvents mnuNorthIndicator As ToolStripMenuItem
    Friend WithEvents mnuFloatingInfo As ToolStripMenuItem
    Friend WithEvents mnuAlignNow As ToolStripMenuItem
    Friend WithEvents mnuMaximise As ToolStripMenuItem
    Friend WithEvents mnuHideToolbars As ToolStripMenuItem
    Friend WithEvents mnuTools As ToolStripMenuItem
    Friend WithEvents mnuPrint As ToolStripMenuItem
    Friend WithEvents mnuPrintPreview As ToolStripMenuItem
    Friend WithEvents mnuCopy As ToolStripMenuItem
    Friend WithEvents mnuCopyPicture As ToolStripMenuItem
    Friend WithEvents mnuExport As ToolStripMenuItem
    Friend WithEvents mnuExportDxf As ToolStripMenuItem
    Friend WithEvents mnuExportSvg As ToolStripMenuItem
    Friend WithEvents mnuExportPicture As ToolStripMenuItem
    Friend WithEvents mnuViews As ToolStripMenuItem
    Friend WithEvents StoreViewToolStripMenuItem As ToolStripMenuItem

    Friend WithEvents ctxDefault As ContextMenuStrip
    Friend WithEvents ctxLabel As ContextMenuStrip
    Friend WithEvents mnuLabelEdit As ToolStripMenuItem
    Friend WithEvents mnuLabelDelete As ToolStripMenuItem

#Region "Construction"

    ''' <summary>
    ''' For the designer only.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        BuildControls(False)
    End Sub

    ''' <summary>
    ''' forceSoftwareMode asks the OpenGL control for a software pixel format.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal forceSoftwareMode As Boolean)
        MyBase.New(dataFileIn)
        BuildControls(forceSoftwareMode)
    End Sub

    Private Function NewButton(ByVal name As String, ByVal text As String) As ToolStripButton
        Dim button As New ToolStripButton(text)
        button.Name = name
        button.DisplayStyle = ToolStripItemDisplayStyle.Text
        Return button
    End Function

    Private Function NewItem(ByVal name As String, ByVal text As String) As ToolStripMenuItem
        Dim item As New ToolStripMenuItem(text)
        item.Name = name
        Return item
    End Function

    Private Function NewDropDown(ByVal name As String, ByVal text As String) As ToolStripDropDownButton
        Dim dropDown As New ToolStripDropDownButton(text)
        dropDown.Name = name
        dropDown.DisplayStyle = ToolStripItemDisplayStyle.Text
        Return dropDown
    End Function

    ''' <summary>
    ''' The derived form's designer code lays its strips out in Panel1 round the OpenGL control, so
    ''' both exist before it runs.
    ''' </summary>
    Private Sub BuildControls(ByVal forceSoftwareMode As Boolean)
        Me.SuspendLayout()

        Panel1 = New Panel With {.Name = "Panel1", .Dock = DockStyle.Fill}
        OpenGlControl = New OpenGLControl With {.Name = "OpenGlControl", .Dock = DockStyle.Fill}
        OpenGlControl.UseSoftwareMode = forceSoftwareMode

        cmdSelect = NewButton("cmdSelect", "Select")
        cmdSelectRect = NewButton("cmdSelectRect", "Select area")
        cmdPan = NewButton("cmdPan", "Pan")
        cmdZoom = NewButton("cmdZoom", "Zoom")
        cmdZoomRect = NewButton("cmdZoomRect", "Zoom area")
        cmdRotateView = NewButton("cmdRotateView", "Rotate")
        cmdFitToScreen = NewButton("cmdFitToScreen", "Fit")
        cmdPrintZone = NewButton("cmdPrintZone", "Print zone")
        cmdPrintZone.CheckOnClick = True
        cmdToggleGrid = NewButton("cmdToggleGrid", "Grid")
        cmdToggleGrid.CheckOnClick = True
        cmdBackgrounds = NewButton("cmdBackgrounds", "Backgrounds")
        cmdOptions = NewButton("cmdOptions", "Options")
        cmdAddLabel = NewButton("cmdAddLabel", "Label")
        cmdToggleMinimal = NewButton("cmdToggleMinimal", "Minimal")
        cmdToggleMinimal.Visible = False

        cmdOverlays = NewDropDown("cmdOverlays", "Overlays")
        cmdNoOverlayBoxes = NewItem("cmdNoOverlayBoxes", "No overlay")
        cmdErrorOverlayTool = NewItem("cmdErrorOverlayTool", "Errors and warnings")
        cmdFlowConsistencyChecker = NewItem("cmdFlowConsistencyChecker", "Flow consistency")
        cmdFlowConsistencyChecker.Visible = False
        cmdValueComparisonTool = NewItem("cmdValueComparisonTool", "Value comparison")
        cmdValueComparisonTool.Visible = False
        cmdBarsSeparator = New ToolStripSeparator With {.Name = "cmdBarsSeparator"}
        cmdOverlays.DropDownItems.AddRange(New ToolStripItem() {cmdNoOverlayBoxes, cmdErrorOverlayTool, cmdFlowConsistencyChecker, cmdValueComparisonTool, cmdBarsSeparator})

        mnuView = NewItem("mnuView", "View")
        mnuShowKey = NewItem("mnuShowKey", "Key")
        mnuNorthIndicator = NewItem("mnuNorthIndicator", "North indicator")
        mnuFloatingInfo = NewItem("mnuFloatingInfo", "Floating information")
        mnuAlignNow = NewItem("mnuAlignNow", "Align to north")
        mnuMaximise = NewItem("mnuMaximise", "Maximise")
        mnuHideToolbars = NewItem("mnuHideToolbars", "Hide toolbars")
        mnuView.DropDownItems.AddRange(New ToolStripItem() {mnuShowKey, mnuNorthIndicator, mnuFloatingInfo, New ToolStripSeparator, mnuAlignNow, mnuMaximise, mnuHideToolbars})

        mnuTools = NewItem("mnuTools", "Tools")
        mnuPrint = NewItem("mnuPrint", "Print...")
        mnuPrintPreview = NewItem("mnuPrintPreview", "Print preview...")
        mnuTools.DropDownItems.AddRange(New ToolStripItem() {mnuPrint, mnuPrintPreview})

        mnuCopy = NewItem("mnuCopy", "Copy")
        mnuCopyPicture = NewItem("mnuCopyPicture", "Copy picture")
        mnuCopy.DropDownItems.Add(mnuCopyPicture)

        mnuExport = NewItem("mnuExport", "Export")
        mnuExportDxf = NewItem("mnuExportDxf", "DXF...")
        mnuExportSvg = NewItem("mnuExportSvg", "SVG...")
        mnuExportPicture = NewItem("mnuExportPicture", "Picture...")
        mnuExport.DropDownItems.AddRange(New ToolStripItem() {mnuExportDxf, mnuExportSvg, mnuExportPicture})

        mnuViews = NewItem("mnuViews", "Views")
        StoreViewToolStripMenuItem = NewItem("StoreViewToolStripMenuItem", "Store view...")
        mnuViews.DropDownItems.Add(StoreViewToolStripMenuItem)

        tspNetcon = New ToolStrip With {.Name = "tspNetcon", .Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        tspNetcon.Items.AddRange(New ToolStripItem() {cmdSelect, cmdSelectRect, cmdPan, cmdZoom, cmdZoomRect, cmdRotateView, cmdFitToScreen, New ToolStripSeparator,
                                                      cmdPrintZone, cmdToggleGrid, cmdBackgrounds, cmdAddLabel, cmdOverlays, cmdToggleMinimal, cmdOptions})
        ' The child's menu strip is not merged into the main window's menu.
        mnuNetcon = New MenuStrip With {.Name = "mnuNetcon", .Dock = DockStyle.Top, .AllowMerge = False}
        mnuNetcon.Items.AddRange(New ToolStripItem() {mnuView, mnuTools, mnuCopy, mnuExport, mnuViews})

        StatusStrip1 = New StatusStrip With {.Name = "StatusStrip1"}
        ToolStripStatusLabel1 = New ToolStripStatusLabel With {.Name = "ToolStripStatusLabel1"}
        StatusStrip1.Items.Add(ToolStripStatusLabel1)

        ctxDefault = New ContextMenuStrip(_baseComponents) With {.Name = "ctxDefault"}
        ctxLabel = New ContextMenuStrip(_baseComponents) With {.Name = "ctxLabel"}
        mnuLabelEdit = NewItem("mnuLabelEdit", "Edit text...")
        mnuLabelDelete = NewItem("mnuLabelDelete", "Delete label")
        ctxLabel.Items.AddRange(New ToolStripItem() {mnuLabelEdit, mnuLabelDelete})

        Panel1.Controls.Add(OpenGlControl)
        Panel1.Controls.Add(tspNetcon)
        Panel1.Controls.Add(mnuNetcon)
        Me.Controls.Add(Panel1)
        Me.Controls.Add(StatusStrip1)
        Me.ClientSize = New Size(860, 600)
        Me.Text = "Network Diagram"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Gives the form its view data once the derived form has built it, and lets the OpenGL control
    ''' create its context.
    ''' </summary>
    Protected Sub SetCommandStrategy(ByVal netconDataIn As NetconDataBase)
        _netconData = netconDataIn
        OpenGlControl.AllowContextCreation = True
        RefreshCheckedStates()
    End Sub

    Public ReadOnly Property NetconData As NetconDataBase
        Get
            Return _netconData
        End Get
    End Property

    ''' <summary>
    ''' The stored views of the diagram.
    ''' </summary>
    Protected ReadOnly Property ViewManager As Framework.Netcon.ViewsManager
        Get
            Return _netconData.DiagramDataInternal.ViewManager
        End Get
    End Property

#End Region

#Region "Hooks"

    ''' <summary>
    ''' The menu shown on a right click over empty space.
    ''' </summary>
    Public Overridable Function GetDefaultContextMenu() As ContextMenuStrip
        Return ctxDefault
    End Function

    Protected Overridable Sub ShowBackgroundOptions()
    End Sub

    Protected Overridable Sub ToggleNetconOptionsWindow()
    End Sub

    Protected Overridable Sub ApplyMinimalMode()
    End Sub

    Protected Overridable Sub OnDataObjectSet(ByVal dataObject As Object)
    End Sub

    Protected Overridable Sub OnDataViewSelected(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub OnSecondaryViewSelected(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub OnViewModeTwelveSelected(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub OnViewModeZeroSelected(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub RefreshSourceLinkData()
    End Sub

    Protected Overridable Sub RefreshMetaStringsOnLoad(ByVal fullRefresh As Boolean, ByVal sender As Object)
    End Sub

    Protected Overridable Sub CloseChildForms()
    End Sub

    ''' <summary>
    ''' The background display the Backgrounds button steps to next: both, background only,
    ''' diagram only, and round again.
    ''' </summary>
    Protected Overridable Function NextBackgroundMode() As BendContracts.BackgroundStyle.BackgroundStyleValue
        Select Case _netconData.GraphicsOptions.OptShowBackground
            Case BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundOnly
                Return BendContracts.BackgroundStyle.BackgroundStyleValue.DiagramOnly
            Case BendContracts.BackgroundStyle.BackgroundStyleValue.DiagramOnly
                Return BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly
            Case BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly
                Return CType(0, BendContracts.BackgroundStyle.BackgroundStyleValue)
            Case Else
                Return BendContracts.BackgroundStyle.BackgroundStyleValue.BackgroundOnly
        End Select
    End Function

    ''' <summary>
    ''' Sets the ticks of the display buttons and menu items from the view's settings.
    ''' </summary>
    Public Overridable Sub RefreshCheckedStates()
        If _netconData Is Nothing Then
            Return
        End If
        cmdToggleGrid.Checked = _netconData.GraphicsOptions.GridSetting.Value
        mnuShowKey.Checked = _netconData.GraphicsOptions.KeySetting.Value
        mnuNorthIndicator.Checked = _netconData.GraphicsOptions.CompassSetting.Value
        mnuFloatingInfo.Checked = _netconData.GraphicsOptions.TooltipsSetting.Value
        ' The strip's own Visible reads False until the window is shown, though the strip is not hidden.
        mnuHideToolbars.Checked = Me.Visible AndAlso Not tspNetcon.Visible
    End Sub

    Public Overridable Sub RefreshOpenGLView()
        If _netconData IsNot Nothing Then
            _netconData.OpenGLView.RefreshSurface(True)
        End If
    End Sub

    Public Overridable Sub RefreshOpenGLOnActivate()
        RefreshOpenGLView()
    End Sub

    Public Overridable Sub ShowToolStrips()
        tspNetcon.Show()
        RefreshCheckedStates()
    End Sub

    Public Overridable Sub HideToolStrips()
        tspNetcon.Hide()
        RefreshCheckedStates()
    End Sub

#End Region

#Region "Form events"

    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        If _netconData Is Nothing Then
            Return
        End If
        RefreshMetaStringsOnLoad(shouldActivate, sender)
        RefreshSourceLinkData()
        RefreshCheckedStates()
        RefreshOpenGLView()
    End Sub

    Private Sub FrmNetcon_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If _netconData IsNot Nothing Then
            RefreshOpenGLOnActivate()
        End If
    End Sub

    ''' <summary>
    ''' The data file's heartbeat (every 30 ms while the file is active) draws the next frame, so
    ''' camera moves, flythroughs and the views' animations show.
    ''' </summary>
    Public Overrides Sub OnHeartbeatTimeChanged()
        If _netconData IsNot Nothing Then
            _netconData.OpenGLView.RefreshSurface(True)
        End If
    End Sub

    ''' <summary>
    ''' A choice from a strip's menu closes the strip's overflow menu too; Mono closes a choice's menus only up to the
    ''' strip, which left the overflow menu open, out of reach of Escape and of a click elsewhere.
    ''' </summary>
    Private Sub FrmNetcon_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        For Each strip As ToolStrip In Panel1.Controls.OfType(Of ToolStrip)()
            For Each dropDownItem As ToolStripDropDownItem In strip.Items.OfType(Of ToolStripDropDownItem)()
                AddHandler dropDownItem.DropDown.Closed,
                    Sub(menu As Object, closed As ToolStripDropDownClosedEventArgs)
                        If closed.CloseReason = ToolStripDropDownCloseReason.ItemClicked Then strip.OverflowButton.HideDropDown()
                    End Sub
            Next
        Next
    End Sub

    ''' <summary>
    ''' The menus of a strip, each open one before the menu or strip it opened from.
    ''' </summary>
    Private Shared Function OpenMenus(ByVal items As ToolStripItemCollection) As IEnumerable(Of ToolStrip)
        Return items.OfType(Of ToolStripDropDownItem)().Where(Function(item) item.HasDropDownItems AndAlso item.DropDown.Visible).
            SelectMany(Function(item) OpenMenus(item.DropDownItems).Concat({item.DropDown}))
    End Function

    ''' <summary>
    ''' Closing the window closes its open menus, as Escape pressed in each, and then in its strip, does. Mono's close
    ''' button leaves them open, and Mono's message loop sends every key and click to the last menu opened until Escape,
    ''' a click elsewhere or a choice dismisses it (hiding it does not), so once that menu was disposed with the window
    ''' the next click or key press raised ObjectDisposedException and ended the program. Under Mono the window's
    ''' controls are gone by FormClosed. The diagram's open right-click menu, which is not the window's own, is closed
    ''' the same way, so no item of a closed diagram can be chosen.
    ''' </summary>
    Private Sub FrmNetcon_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Dim menus As New List(Of ToolStrip)
        If _netconData IsNot Nothing Then
            Dim contextMenu As ContextMenuStrip = _netconData.ContextMenu.ShownContextMenu
            menus.AddRange(OpenMenus(contextMenu.Items).Concat({contextMenu}).Where(Function(m) m.Visible))
        End If
        For Each strip As ToolStrip In Panel1.Controls.OfType(Of ToolStrip)()
            menus.AddRange(OpenMenus(strip.Items).Concat({strip.OverflowButton.DropDown}).Where(Function(m) m.Visible).Concat({strip}))
        Next
        For Each menu As ToolStrip In menus
            ' &H100 is WM_KEYDOWN.
            Dim escape As Message = Message.Create(menu.Handle, &H100, New IntPtr(Keys.Escape), IntPtr.Zero)
            menu.PreProcessMessage(escape)
        Next
    End Sub

    Private Sub FrmNetcon_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        CloseChildForms()
        If _netconData IsNot Nothing Then
            _netconData.Dispose()
            _netconData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Mono lays a strip's overflow menu out with its old items when an item moves back onto the
    ''' strip, which leaves that item at the menu's first place, drawn over the strip's first
    ''' buttons; the strip's own layout, run again, puts the item back in its place.
    ''' </summary>
    Private Sub tspNetcon_LayoutCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles tspNetcon.LayoutCompleted
        tspNetcon.LayoutEngine.Layout(tspNetcon, New LayoutEventArgs(tspNetcon, Nothing))
    End Sub

    ''' <summary>
    ''' Lets a second item (such as a ribbon button) act as the item it is linked to: a click runs
    ''' the target, and the two keep the same tick.
    ''' </summary>
    Protected Sub LinkRibbonButton(ByVal ribbonItem As ToolStripItem, ByVal targetItem As ToolStripItem)
        AddHandler ribbonItem.Click, Sub(sender As Object, e As EventArgs) targetItem.PerformClick()
        Dim targetButton As ToolStripButton = TryCast(targetItem, ToolStripButton)
        Dim targetMenuItem As ToolStripMenuItem = TryCast(targetItem, ToolStripMenuItem)
        Dim ribbonButton As ToolStripButton = TryCast(ribbonItem, ToolStripButton)
        Dim ribbonMenuItem As ToolStripMenuItem = TryCast(ribbonItem, ToolStripMenuItem)
        Dim setChecked As Action(Of Boolean) =
            Sub(isChecked As Boolean)
                If ribbonButton IsNot Nothing Then ribbonButton.Checked = isChecked
                If ribbonMenuItem IsNot Nothing Then ribbonMenuItem.Checked = isChecked
            End Sub
        If targetButton IsNot Nothing Then
            AddHandler targetButton.CheckedChanged, Sub(sender As Object, e As EventArgs) setChecked(targetButton.Checked)
        ElseIf targetMenuItem IsNot Nothing Then
            AddHandler targetMenuItem.CheckedChanged, Sub(sender As Object, e As EventArgs) setChecked(targetMenuItem.Checked)
        End If
    End Sub

#End Region

#Region "Buttons"

    Private Sub FitToScreenClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFitToScreen.Click
        _netconData.Camera.FitToViewBounds()
        RefreshOpenGLView()
    End Sub

    Private Sub PrintZoneClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrintZone.Click
        _netconData.GraphicsOptions.ShowPrintZone = cmdPrintZone.Checked
        RefreshOpenGLView()
    End Sub

    Private Sub ToggleGridClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleGrid.Click
        _netconData.GraphicsOptions.GridSetting.Value = cmdToggleGrid.Checked
        RefreshOpenGLView()
    End Sub

    Private Sub BackgroundsClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBackgrounds.Click
        _netconData.GraphicsOptions.OptShowBackground = NextBackgroundMode()
        RefreshOpenGLView()
    End Sub

    Private Sub OptionsClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOptions.Click
        ToggleNetconOptionsWindow()
    End Sub

    Private Sub ToggleMinimalClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleMinimal.Click
        ApplyMinimalMode()
        RefreshOpenGLView()
    End Sub

    Private Sub NoOverlayBoxesClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNoOverlayBoxes.Click
        OnViewModeTwelveSelected(sender, e)
    End Sub

    Private Sub ErrorOverlayClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdErrorOverlayTool.Click
        OnViewModeZeroSelected(sender, e)
    End Sub

    Private Sub FlowConsistencyClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFlowConsistencyChecker.Click
        OnSecondaryViewSelected(sender, e)
    End Sub

    Private Sub ValueComparisonClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdValueComparisonTool.Click
        OnDataViewSelected(sender, e)
    End Sub

    Private Sub ShowKeyClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowKey.Click
        _netconData.GraphicsOptions.KeySetting.Value = Not _netconData.GraphicsOptions.KeySetting.Value
        RefreshCheckedStates()
        RefreshOpenGLView()
    End Sub

    Private Sub NorthIndicatorClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuNorthIndicator.Click
        _netconData.GraphicsOptions.CompassSetting.Value = Not _netconData.GraphicsOptions.CompassSetting.Value
        RefreshCheckedStates()
        RefreshOpenGLView()
    End Sub

    Private Sub FloatingInfoClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFloatingInfo.Click
        _netconData.GraphicsOptions.TooltipsSetting.Value = Not _netconData.GraphicsOptions.TooltipsSetting.Value
        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' Turns the camera back to north up and fits the diagram.
    ''' </summary>
    Private Sub AlignNowClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAlignNow.Click
        _netconData.Camera.ResetView()
        _netconData.OpenGLView.InitializeView(False)
        _netconData.Camera.FitToViewBounds()
        RefreshOpenGLView()
    End Sub

    Private Sub MaximiseClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMaximise.Click
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.WindowState = FormWindowState.Maximized
        End If
    End Sub

    Private Sub HideToolbarsClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHideToolbars.Click
        If tspNetcon.Visible Then
            HideToolStrips()
        Else
            ShowToolStrips()
        End If
    End Sub

    ''' <summary>
    ''' Lists the stored views above the menu's own items; choosing one loads it onto the camera.
    ''' </summary>
    Private Sub ViewsOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuViews.DropDownOpening
        For Each item As ToolStripItem In mnuViews.DropDownItems.OfType(Of ToolStripItem)().Where(Function(viewItem) TypeOf viewItem.Tag Is String).ToList()
            mnuViews.DropDownItems.Remove(item)
        Next
        Dim index As Integer = 0
        For Each viewName As String In ViewManager.AllViews
            Dim item As New ToolStripMenuItem(viewName) With {.Tag = viewName}
            AddHandler item.Click, AddressOf LoadViewClick
            mnuViews.DropDownItems.Insert(index, item)
            index += 1
        Next
    End Sub

    Private Sub LoadViewClick(ByVal sender As Object, ByVal e As EventArgs)
        ViewManager.LoadView(_netconData.Camera, CStr(DirectCast(sender, ToolStripItem).Tag))
        RefreshCheckedStates()
        RefreshOpenGLView()
    End Sub

    Private Sub StoreViewClick(ByVal sender As Object, ByVal e As EventArgs) Handles StoreViewToolStripMenuItem.Click
        Dim viewName As String = InputBox(Localisation.Translator.Translate("Enter a name for this view."), Localisation.Translator.Translate("Store View"))
        If viewName <> "" Then
            ViewManager.AddView(viewName, _netconData.Camera)
        End If
    End Sub

#End Region

#Region "Labels"

    ''' <summary>
    ''' Opens the label menu for a label.
    ''' </summary>
    Public Sub ShowLabelContextMenu(ByVal label As NetconLabel)
        ctxLabel.Tag = label
        _netconData.ContextMenu.SetPendingContextMenu(ctxLabel)
    End Sub

    ''' <summary>
    ''' Opens the label menu for the scale bar, whose only job is to set its length.
    ''' </summary>
    Public Sub ShowScaleContextMenu(ByVal scale As NetconScale)
        scale.PromptScaleLength()
    End Sub

    Private Sub LabelEditClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLabelEdit.Click
        Dim label As NetconLabel = TryCast(ctxLabel.Tag, NetconLabel)
        If label IsNot Nothing Then
            label.EditText()
        End If
    End Sub

    Private Sub LabelDeleteClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLabelDelete.Click
        Dim label As NetconLabel = TryCast(ctxLabel.Tag, NetconLabel)
        If label IsNot Nothing Then
            Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(_netconData.DataFile, label.Label.XDataNodeItem, True)
            _netconData.DataFile.RaiseRefresh(True, Me)
        End If
    End Sub

#End Region

#Region "Copy, export and print"

    ''' <summary>
    ''' Draws the diagram through OpenGL feedback into drawer, at the size of the window.
    ''' </summary>
    Private Sub ExportTo(ByVal drawer As IGeometryDrawer)
        Dim exporter As New FeedbackExporter()
        exporter.Export(drawer, OpenGlControl, Math.Max(OpenGlControl.Width, 1), Math.Max(OpenGlControl.Height, 1))
    End Sub

    ''' <summary>
    ''' A picture of the diagram at the size of the window, drawn with GDI from the feedback.
    ''' </summary>
    Public Function CreatePicture() As Bitmap
        Dim picture As New Bitmap(Math.Max(OpenGlControl.Width, 1), Math.Max(OpenGlControl.Height, 1))
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture)
            g.Clear(Color.White)
            Dim renderer As New GdiRenderer(g)
            ExportTo(renderer)
            renderer.Flush()
        End Using
        Return picture
    End Function

    ''' <summary>
    ''' A picture of the diagram drawn at the given size, independent of the window's size.
    ''' Used for windows that are never shown, such as the template thumbnail.
    ''' </summary>
    Public Function GetImageForCanvas(ByVal canvasSize As Size) As Bitmap
        Dim width As Integer = Math.Max(canvasSize.Width, 1)
        Dim height As Integer = Math.Max(canvasSize.Height, 1)
        Dim picture As New Bitmap(width, height)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture)
            g.Clear(Color.White)
            Dim renderer As New GdiRenderer(g)
            Dim exporter As New FeedbackExporter()
            exporter.Export(renderer, OpenGlControl, width, height)
            renderer.Flush()
        End Using
        Return picture
    End Function

    ''' <summary>
    ''' Saves the diagram at imageSize to fileName. fitWholeNetwork first fits the camera to the
    ''' whole network in a picture of that size; otherwise the current camera (for example a saved
    ''' view) is kept. EMF is drawn into a metafile so it stays a vector picture; every other
    ''' format is a bitmap.
    ''' </summary>
    Public Sub SaveImage(ByVal format As Imaging.ImageFormat, ByVal fileName As String, ByVal imageSize As Size, ByVal fitWholeNetwork As Boolean)
        Dim width As Integer = Math.Max(imageSize.Width, 1)
        Dim height As Integer = Math.Max(imageSize.Height, 1)
        If fitWholeNetwork Then
            ' The fit reads the items' bounds and the view of the last frame drawn, so a frame is
            ' drawn at the picture's size first (the export below lays the control out at it too).
            OpenGlControl.Dock = DockStyle.None
            OpenGlControl.Bounds = New Rectangle(0, 0, width, height)
            _netconData.OpenGLView.InitializeView(False)
            _netconData.Camera.FitToViewBounds()
        End If
        If format.Equals(Imaging.ImageFormat.Emf) Then
            Using reference As System.Drawing.Graphics = CreateGraphics()
                Dim hdc As IntPtr = reference.GetHdc()
                Try
                    Using metafile As New Imaging.Metafile(fileName, hdc, New Rectangle(0, 0, width, height), Imaging.MetafileFrameUnit.Pixel)
                        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(metafile)
                            Dim renderer As New GdiRenderer(g)
                            Dim exporter As New FeedbackExporter()
                            exporter.Export(renderer, OpenGlControl, width, height)
                            renderer.Flush()
                        End Using
                    End Using
                Finally
                    reference.ReleaseHdc(hdc)
                End Try
            End Using
        Else
            Using picture As Bitmap = GetImageForCanvas(New Size(width, height))
                picture.Save(fileName, format)
            End Using
        End If
    End Sub

    Public Sub ExportDxf(ByVal filename As String)
        Dim writer As New DxfWriter(filename)
        ExportTo(writer)
        writer.Finish()
    End Sub

    Public Sub ExportSvg(ByVal filename As String)
        Dim writer As New SvgWriter(filename)
        ExportTo(writer)
        writer.Close()
    End Sub

    ''' <summary>
    ''' The demo edition copies, exports and prints nothing; it shows the demo message instead.
    ''' </summary>
    Private Shared Function IsDemoRefused() As Boolean
        If App.Common.AppHost.ElvitroApplication.Demo Then
            App.Base.DemoMode.ShowDemoMessage()
            Return True
        End If
        Return False
    End Function

    Private Function AskSaveFile(ByVal filter As String, ByVal extension As String) As String
        Using dialog As New SaveFileDialog()
            dialog.Filter = filter
            dialog.DefaultExt = extension
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                Return dialog.FileName
            End If
        End Using
        Return Nothing
    End Function

    Private Sub CopyPictureClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCopyPicture.Click
        If IsDemoRefused() Then
            Return
        End If
        Clipboard.SetImage(CreatePicture())
    End Sub

    Private Sub ExportDxfClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportDxf.Click
        If IsDemoRefused() Then
            Return
        End If
        Dim filename As String = AskSaveFile("DXF files (*.dxf)|*.dxf", "dxf")
        If filename IsNot Nothing Then
            ExportDxf(filename)
        End If
    End Sub

    Private Sub ExportSvgClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportSvg.Click
        If IsDemoRefused() Then
            Return
        End If
        Dim filename As String = AskSaveFile("SVG files (*.svg)|*.svg", "svg")
        If filename IsNot Nothing Then
            ExportSvg(filename)
        End If
    End Sub

    Private Sub ExportPictureClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuExportPicture.Click
        If IsDemoRefused() Then
            Return
        End If
        Dim filename As String = AskSaveFile("PNG pictures (*.png)|*.png", "png")
        If filename IsNot Nothing Then
            CreatePicture().Save(filename, Imaging.ImageFormat.Png)
        End If
    End Sub

    Public Overrides ReadOnly Property CanPrint As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanPrintPreview As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The printed page: the diagram picture scaled to fit inside the margins.
    ''' </summary>
    Private Function CreatePrintDocument() As Printing.PrintDocument
        Dim document As New Printing.PrintDocument()
        document.DefaultPageSettings.Landscape = App.Common.AppState.PrintLandscape
        AddHandler document.BeginPrint, Sub(sender As Object, e As Printing.PrintEventArgs) _printPage = CreatePicture()
        AddHandler document.PrintPage,
            Sub(sender As Object, e As Printing.PrintPageEventArgs)
                Dim area As Rectangle = e.MarginBounds
                Dim scale As Double = Math.Min(area.Width / _printPage.Width, area.Height / _printPage.Height)
                e.Graphics.DrawImage(_printPage, area.X, area.Y, CInt(_printPage.Width * scale), CInt(_printPage.Height * scale))
                e.HasMorePages = False
            End Sub
        Return document
    End Function

    Public Overrides Sub Print()
        Using dialog As New PrintDialog()
            dialog.Document = CreatePrintDocument()
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                dialog.Document.Print()
            End If
        End Using
    End Sub

    Public Overrides Sub PrintPreview()
        Using preview As New PrintPreviewDialog()
            preview.Document = CreatePrintDocument()
            preview.ShowDialog(Me)
        End Using
    End Sub

    Private Sub PrintClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrint.Click
        If IsDemoRefused() Then
            Return
        End If
        Print()
    End Sub

    Private Sub PrintPreviewClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrintPreview.Click
        If IsDemoRefused() Then
            Return
        End If
        PrintPreview()
    End Sub

#End Region

End Class
End Namespace
