' Handles the network view's display menu and toolbar commands by writing the chosen setting into
' the shared graphics options held by NetconDataTransyt. Each handler then asks a world to
' recalculate or redraw and usually calls RefreshCheckedStates so menu check marks follow the
' stored options. Several groups are exclusive because each group writes one value: the display
' mode, the 2D cell box mode, the 3D cell box mode and the overlay box binding. The form also
' keeps single instances of the network and flow option windows, switches the camera between 2D
' and 3D, derives the value range for the value comparison overlay, and re-targets label paths and
' menus after a data reload.
Imports App.Managers
Imports App.Base
Imports App.FileLoading
Imports App.Common
Imports Utilities
Imports Core
Imports DataEditorFields
Imports FlowOverlay
Imports TransytResults

Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    ''' <summary>
    ''' Each of the five display mode handlers stores one DisplayModeKind value, so choosing one
    ''' replaces the previous mode. RedrawWorld runs before RefreshCheckedStates, so the picture is
    ''' updated first and then the menu checks.
    ''' </summary>
    Private Sub SetDisplayModeOne(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHighBus.Click
        NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option1

        RedrawWorld()
        RefreshCheckedStates()
    End Sub

    Private Sub SetDisplayModeTwo(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHighPed.Click
        NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option2

        RedrawWorld()
        RefreshCheckedStates()
    End Sub

    Private Sub SetDisplayModeThree(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHighTram.Click
        NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option3

        RedrawWorld()
        RefreshCheckedStates()
    End Sub

    Private Sub SetDisplayModeZero(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHighCars.Click
        NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option0

        RedrawWorld()
        RefreshCheckedStates()
    End Sub

    Private Sub SetDisplayModeFour(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHighNone.Click
        NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option4

        RedrawWorld()
        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' Turns the link length labels off. It is shared by the toggle below and by the reset to the
    ''' default view.
    ''' </summary>
    Private Sub ClearFeatureFlagSix()
        NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value = False
    End Sub

    Private Sub ToggleFeatureFlagSix(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLinkLengthToggle.Click
        ' The current state is read before ClearFeatureFlagSix runs, because the clear overwrites
        ' it. The net effect is an inversion: True becomes False and False becomes True.
        Dim wasShown As Boolean = NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value

        ClearFeatureFlagSix()

        NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value = Not wasShown

        ' Label changes recalculate the view world instead of calling RedrawWorld as the display
        ' mode handlers do.
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' Flips the demand arrows option in place and then updates the menu checks.
    ''' </summary>
    Private Sub ToggleFlagFive(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLocalMatrixDemand.Click
        NetconDataTransyt.GraphicsOptionsTransyt.DemandArrows.Value = Not NetconDataTransyt.GraphicsOptionsTransyt.DemandArrows.Value

        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' Copies the Checked state that the clicked item has when Click is raised, rather than
    ''' inverting the stored value. The CType throws InvalidCastException for any sender that is not
    ''' a ToolStripMenuItem. The cell flow arrow and source handlers below use the same pattern and
    ''' also make no RefreshCheckedStates call.
    ''' </summary>
    Private Sub SetFlagNineFromMenu(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMMQQueuesToggle.Click
        NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value = CType(sender, ToolStripMenuItem).Checked

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    ''' <summary>
    ''' Returns the view to no overlays: link length labels, demand arrows, arrow style, flow
    ''' display options, queue and cell displays, and the overlay box binding are all reset.
    ''' </summary>
    Private Sub ResetToDefaultView(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNoQueuesEtc.Click
        ClearFeatureFlagSix()

        NetconDataTransyt.GraphicsOptionsTransyt.DemandArrows.Value = False
        NetconDataTransyt.GraphicsOptionsTransyt.ArrowStyle = ViewSettings.ArrowStyleKind.Option0

        ' A fresh DisplayOptions object replaces the old one. An open flow options window must
        ' reload its controls from it, or it would keep showing the discarded settings. A flow
        ' options window that was never created or is already disposed is skipped.
        NetconDataTransyt.GraphicsOptionsTransyt.Options = New DisplayOptions()

        If (Me._flowOptionsForm IsNot Nothing) Then
            If Not Me._flowOptionsForm.IsDisposed Then
                Me._flowOptionsForm.LoadOptionsIntoControls()
            End If

        End If

        NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value = False
        NetconDataTransyt.GraphicsOptionsTransyt.CtmFlowArrows.Value = False
        NetconDataTransyt.GraphicsOptionsTransyt.CtmSources.Value = False
        ' Setting None clears whichever of the four 2D cell box modes was active.
        NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
        ' Called with Nothing for both arguments because the handler reads neither. It sets the
        ' overlay binding to None and itself recalculates and refreshes; the world is then
        ' recalculated once more below, after all options are in place.
        OnViewModeTwelveSelected(Nothing, Nothing)

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub SetFlagThirteenFromMenu(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCTMCellFlowArrows.Click
        NetconDataTransyt.GraphicsOptionsTransyt.CtmFlowArrows.Value = CType(sender, ToolStripMenuItem).Checked

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    Private Sub SetFlagFourteenFromMenu(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCTMSources.Click
        NetconDataTransyt.GraphicsOptionsTransyt.CtmSources.Value = CType(sender, ToolStripMenuItem).Checked

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    Private Sub ToggleStateThreeFour(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTRAFFIC.Click
        ' The four 2D cell box handlers share one value. Clicking the active mode turns it off
        ' (None), and clicking any other mode replaces it. For example, with Queues active,
        ' clicking Traffic stores Traffic, and clicking Traffic again stores None.
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleStateOneFour(ByVal sender As Object, ByVal e As EventArgs) Handles cmdUniformQueuesToggle.Click
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleStateZeroFour(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCTMCellFlows.Click
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Flow) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Flow
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleStateTwoFour(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCTMCellOccupancy.Click
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Occupancy) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Occupancy
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleSecondStateThreeFour(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowTrafficBlades.Click
        ' The 3D blade handlers follow the same rule on the separate CtmCellBoxes3D value, so a 2D
        ' mode and a 3D mode can be active at the same time.
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Traffic) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Traffic
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleSecondStateZeroFour(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowCellFlowBlades.Click
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Flow) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Flow
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleSecondStateTwoFour(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowCellOccupancyBlades.Click
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Occupancy) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Occupancy
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ToggleSecondStateOneFour(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowCellQueueBlades.Click
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Queues) Then
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Queues
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub SetSecondStateFour(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDisableCellBlades.Click
        ' Sets None unconditionally, unlike the toggles above, so any 3D mode is cleared whatever
        ' was active.
        NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub ApplyShow3DModelsOption(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShow3DModelsAppliesIn2DModeAsWell.Click
        ' Reads the menu item field directly instead of sender, and stores a copy of its Checked
        ' state.
        NetconDataTransyt.GraphicsOptionsTransyt.Show3DModels.Value = Me.mnuShow3DModelsAppliesIn2DModeAsWell.Checked

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    Private Sub ToggleConnectorsOption(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleConnectors.Click
        ' Connector and bend handle options are recalculated on DiagramDataTransyt.WorldTransyt
        ' rather than on ViewWorldTransyt.World, which most other toggles use.
        NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value = Me.cmdToggleConnectors.Checked

        NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Recalculate()
    End Sub

    Private Sub ToggleBendsOption(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleBends.Click
        NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value = Me.cmdToggleBends.Checked

        NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Recalculate()
    End Sub

    Private Sub ToggleConnectorViewOption(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleConnectorView.Click
        NetconDataTransyt.GraphicsOptionsTransyt.AlwaysStraightConnectors.Value = Me.cmdToggleConnectorView.Checked

        ' While straight connectors are forced, the four source context menu commands that add,
        ' delete, straighten or recurve source sections are disabled; clearing the option enables
        ' them again. Items are matched by Name, so an item whose Name no longer matches is left
        ' unchanged.
        For Each menuItem As ToolStripItem In Me.ctxSource.Items

            If (menuItem.Name = "mnuAddSourceSection") Then
                menuItem.Enabled = Not Me.cmdToggleConnectorView.Checked
            End If

            If (menuItem.Name = "mnuDeleteSourceSection") Then
                menuItem.Enabled = Not Me.cmdToggleConnectorView.Checked
            End If

            If (menuItem.Name = "mnuStraightenSource") Then
                menuItem.Enabled = Not Me.cmdToggleConnectorView.Checked
            End If

            If (menuItem.Name = "mnuRecurveSourceBends") Then
                menuItem.Enabled = Not Me.cmdToggleConnectorView.Checked
            End If
        Next

        NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Recalculate()
        ' Unlike the other toggles, this change is also reported through NotifyChanged, with True
        ' and this form as the sender.
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    Private Sub ToggleConnectorBendsOption(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleConnectorBends.Click
        NetconDataTransyt.GraphicsOptionsTransyt.ConnectorBendHandles.Value = Me.cmdToggleConnectorBends.Checked

        NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Recalculate()
    End Sub

    Private Sub ToggleStopLineOption(ByVal sender As Object, ByVal e As EventArgs) Handles cmdToggleStopLine.Click
        ' Stop lines and scale are recalculated on the view world, like the label and cell
        ' toggles.
        NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value = Me.cmdToggleStopLine.Checked

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    Private Sub ToggleScaleOption(ByVal sender As Object, ByVal e As EventArgs) Handles cmdScale.Click
        NetconDataTransyt.GraphicsOptionsTransyt.ScaleSetting.Value = Me.cmdScale.Checked

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    Protected Overrides Sub ApplyMinimalMode()

        ' When minimal mode is checked, quality is requested on the base graphics options and flow
        ' labels, queues, bend handles and links are hidden. Unchecking reverses all five
        ' settings.
        If (Me.cmdToggleMinimal.Checked) Then
            NetconData.GraphicsOptions.QualityRequested = True

            NetconDataTransyt.GraphicsOptionsTransyt.ShowFlowLabels = False
            NetconDataTransyt.GraphicsOptionsTransyt.ShowQueues = False
            NetconDataTransyt.GraphicsOptionsTransyt.ShowBendHandles = False
            NetconDataTransyt.GraphicsOptionsTransyt.ShowLinks = False
        Else
            NetconData.GraphicsOptions.QualityRequested = False
            NetconDataTransyt.GraphicsOptionsTransyt.ShowFlowLabels = True
            NetconDataTransyt.GraphicsOptionsTransyt.ShowQueues = True
            NetconDataTransyt.GraphicsOptionsTransyt.ShowBendHandles = True
            NetconDataTransyt.GraphicsOptionsTransyt.ShowLinks = True
        End If

        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    Protected Overrides Sub ToggleNetconOptionsWindow()

        ' Acts as a toggle: a missing or disposed window is created and shown, and an existing one
        ' is disposed. With no MDI parent and the main form as Owner, it is a top-level window
        ' owned by the main form.
        If (Me._netconOptionsForm Is Nothing OrElse Me._netconOptionsForm.IsDisposed) Then
            Me._netconOptionsForm = New frmNetconOptions(Me.NetconDataTransyt)
            Me._netconOptionsForm.StartPosition = FormStartPosition.CenterScreen
            Me._netconOptionsForm.MdiParent = Nothing
            Me._netconOptionsForm.Owner = AppManagers.MainForm
            Me._netconOptionsForm.Show()
            ' Both handlers are attached after Show and detached again in
            ' OnNetconOptionsFormDisposed. RefreshNetconMenus lets the options window resync this
            ' form's menu checks through RefreshCheckedStates.
            AddHandler Me._netconOptionsForm.Disposed, New EventHandler(AddressOf Me.OnNetconOptionsFormDisposed)
            AddHandler Me._netconOptionsForm.RefreshNetconMenus, New frmNetconOptions.ApplyHandler(AddressOf RefreshCheckedStates)
        Else
            ' Dispose raises Disposed, so OnNetconOptionsFormDisposed runs inside this call while
            ' the field still references the form. The field is cleared only afterwards; the
            ' handler's RemoveHandler calls would fail on a field that is already Nothing.
            Me._netconOptionsForm.Dispose()
            Me._netconOptionsForm = Nothing
        End If

        RefreshCheckedStates()
    End Sub

    Private Sub ShowFlowOptionsWindow(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFlowOverlays.Click
        ' Unlike the network options window, a second click does not close this one. An existing
        ' window is focused, and only a missing or disposed window is recreated.
        If (Me._flowOptionsForm Is Nothing OrElse Me._flowOptionsForm.IsDisposed) Then
            Me._flowOptionsForm = New frmFlowOptions(Me.NetconDataTransyt)
            Me._flowOptionsForm.StartPosition = FormStartPosition.CenterScreen
            Me._flowOptionsForm.MdiParent = Nothing
            Me._flowOptionsForm.Owner = AppManagers.MainForm
            Me._flowOptionsForm.Show()
            AddHandler Me._flowOptionsForm.Disposed, New EventHandler(AddressOf Me.OnFlowOptionsFormDisposed)
        Else
            Me._flowOptionsForm.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Also runs when the user closes the window directly. The field then still holds the disposed
    ''' form, which ToggleNetconOptionsWindow treats as absent through IsDisposed. The texts menu is
    ''' rebuilt and the menu checks refreshed once the window is gone.
    ''' </summary>
    Private Sub OnNetconOptionsFormDisposed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler Me._netconOptionsForm.Disposed, New EventHandler(AddressOf Me.OnNetconOptionsFormDisposed)
        RemoveHandler Me._netconOptionsForm.RefreshNetconMenus, New frmNetconOptions.ApplyHandler(AddressOf RefreshCheckedStates)
        RebuildTextsMenu()
        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' Only detaches the Disposed handler. The field keeps the disposed form, which
    ''' ShowFlowOptionsWindow and ResetToDefaultView detect through IsDisposed.
    ''' </summary>
    Private Sub OnFlowOptionsFormDisposed(ByVal sender As Object, ByVal e As EventArgs)
        RemoveHandler Me._flowOptionsForm.Disposed, New EventHandler(AddressOf Me.OnFlowOptionsFormDisposed)
    End Sub

    ''' <summary>
    ''' Switches the overlay to value comparison and then derives its value range. The binding must
    ''' be set first, because UpdateFlowSourceLink does nothing unless the binding is
    ''' ValueComparison.
    ''' </summary>
    Protected Overrides Sub OnDataViewSelected(ByVal sender As Object, ByVal e As EventArgs)
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ValueComparison

        UpdateFlowSourceLink()

        ' Like every overlay handler below, this recalculates the internal diagram world after the
        ' binding changes and before the menu checks are refreshed.
        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Protected Overrides Sub OnSecondaryViewSelected(ByVal sender As Object, ByVal e As EventArgs)
        ' Each overlay handler writes the one OverlayBoxBinding value, so selecting an overlay
        ' replaces whichever overlay was shown before.
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.FlowConsistency

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' ResetToDefaultView calls this with Nothing for both arguments; neither argument is read.
    ''' </summary>
    Protected Overrides Sub OnViewModeTwelveSelected(ByVal sender As Object, ByVal e As EventArgs)
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.None

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Protected Overrides Sub OnViewModeZeroSelected(ByVal sender As Object, ByVal e As EventArgs)
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ErrorOverlay

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Protected Sub OnViewModeThreeSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayTrafficModelBoxes.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.TrafficModel

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Protected Sub OnViewModeNineSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayUtilisedStorage.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.UtilisedStorage

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Protected Sub OnViewModeFourSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayDOS.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.Dos

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub OnViewModeFiveSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayPRC.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.Prc

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub OnViewModeSixSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayMeanDelay.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.MeanDelay

        UpdateFlowSourceLink()

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub OnViewModeSevenSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayMeanStops.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.MeanStops

        UpdateFlowSourceLink()

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub OnViewModeEightSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayJourneySpeed.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.JourneySpeed

        UpdateFlowSourceLink()

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub OnViewModeTenSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayOptimisationLevel.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.OptimisationLevel

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    Private Sub OnViewModeElevenSelected(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOverlayLevelOfService.Click
        NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.LevelOfService

        NetconDataTransyt.DiagramDataInternal.World.Recalculate()
        RefreshCheckedStates()
    End Sub

    ''' <summary>
    ''' Derives the range of the selected data field across the network for the value comparison
    ''' overlay. It runs only when that overlay is bound and a data field is active; otherwise
    ''' FlowVariable, MaxFlow and MinFlow keep their previous values. The field's owning link,
    ''' traffic stream or crossing is found, the field path is made relative to that owner, and the
    ''' relative path is then looked up under every link, traffic stream, crossing and roundabout
    ''' arm.
    ''' </summary>
    Private Sub UpdateFlowSourceLink()

        If NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ValueComparison AndAlso dataFile.SelectedItems.ActiveDataField IsNot Nothing Then
            Dim kinds As New List(Of DataItemKind)
            kinds.Add(DataItemKind.Link)
            kinds.Add(DataItemKind.TrafficStream)
            kinds.Add(DataItemKind.PedestrianCrossing)
            ' Searches from the field's parent for an owner of one of the three listed kinds. When
            ' no owner is found, nothing is updated.
            Dim owner As IModelObject = DataFileUtilities.UtilItemFinding.FindRequiredItem(Me.dataFile, dataFile.SelectedItems.ActiveDataField.Parent, kinds, False, False)
            If owner IsNot Nothing Then
                Dim ownerPath = DataModelUtilities.UtilDataModelXPathHelper.GetXPath(owner)
                Dim fieldPath = DataModelUtilities.UtilDataModelXPathHelper.GetValueXPath(dataFile.SelectedItems.ActiveDataField)
                ' The field path is mapped to the current time segment. When that mapping returns
                ' Nothing, the unmapped path is used instead.
                Dim path1 = dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(fieldPath)

                If path1 Is Nothing Then path1 = fieldPath

                ' Removes every case-sensitive occurrence of the owner path plus a slash, leaving
                ' the field path relative to its owner. For example, owner path A/B and field path
                ' A/B/C/D give C/D. The relative path is stored as FlowVariable and is also
                ' appended to each collection's item path below.
                Dim path2 = Replace(path1, ownerPath & "/", "", 1, -1, CompareMethod.Binary)
                NetconData.GraphicsOptions.FlowVariable = path2
                Dim objectArray = New List(Of IXmlTextSerializable)()
                ' The same relative path is queried in four collections, so one field is compared
                ' across links, traffic streams, crossings and roundabout arms. The leading * in
                ' each path matches any element name at the first step.
                objectArray.AddRange(DataModelUtilities.UtilDataModelXPathHelper.SelectValues(dataFile.Data, "*/TRANSYTNetwork/Links/Link/" + path2))
                objectArray.AddRange(DataModelUtilities.UtilDataModelXPathHelper.SelectValues(dataFile.Data, "*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/" + path2))
                objectArray.AddRange(DataModelUtilities.UtilDataModelXPathHelper.SelectValues(dataFile.Data, "*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/" + path2))
                objectArray.AddRange(DataModelUtilities.UtilDataModelXPathHelper.SelectValues(dataFile.Data, "*/RoundaboutNetwork/Roundabout/Arms/Arm/" + path2))
                ' min starts at the lower bound and only grows, and max starts at the upper bound
                ' and only shrinks. After the loop, min holds the largest value and max the
                ' smallest, which is why MaxFlow is assigned min and MinFlow is assigned max. For
                ' example, values 12.3456, 40 and 7 round to 12.346, 40 and 7, giving MaxFlow 40
                ' and MinFlow 7. With no values found, MaxFlow stays -999999 and MinFlow stays
                ' 999999.
                Dim min = -999999.0
                Dim max = 999999.0

                For Each element As IXmlTextSerializable In objectArray
                    Dim d1 = min

                    ' A value that GetDouble cannot read leaves d1 at the running largest value,
                    ' so it cannot raise MaxFlow; the exception is discarded. Readable values are
                    ' rounded to three decimal places before comparison, so both ends of the range
                    ' are rounded too.
                    Try
                        d1 = Math.Round(DataModelUtilities.UtilDataModelIO.GetDouble(element), 3)
                    Catch ex As Exception
                    End Try

                    min = Math.Max(d1, min)
                    max = Math.Min(d1, max)
                Next
                NetconData.GraphicsOptions.MaxFlow = min
                NetconData.GraphicsOptions.MinFlow = max
            End If
        End If
    End Sub

    ''' <summary>
    ''' Override hook that re-derives the value comparison range. It has an effect only under the
    ''' same conditions as UpdateFlowSourceLink.
    ''' </summary>
    Protected Overrides Sub RefreshSourceLinkData()
        UpdateFlowSourceLink()
    End Sub

    Private Sub OnSwitchTo3DChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSwitchTo3D.Click
        ' The mode is stored from the menu item's Checked state before any view work, because the
        ' fit step below reads Camera.Is3D.
        NetconDataTransyt.Camera.Is3D = Me.mnuSwitchTo3D.Checked

        ' The viewport is set up and the camera reset to its default before the data refresh.
        ' Viewport and camera are applied again after it, so every switch between 2D and 3D starts
        ' from the default camera; the top-down camera is then fitted to the network.
        NetconDataTransyt.OpenGLView.InitializeView(False)
        NetconDataTransyt.Camera.ResetView()
        NetconDataTransyt.Camera.ApplyCamera()

        DataFileTransyt.RaiseRefresh(False, Me)

        NetconDataTransyt.OpenGLView.InitializeView(False)
        If Not NetconDataTransyt.Camera.Is3D Then NetconDataTransyt.Camera.FitToViewBounds()
        NetconDataTransyt.Camera.ApplyCamera()

        ' An open flythroughs window is closed after each switch; a flythroughs window that was
        ' never created or is already disposed is left alone.
        If (Me._netconFlythroughsForm IsNot Nothing) Then

            If Not Me._netconFlythroughsForm.IsDisposed Then
                Me._netconFlythroughsForm.Close()
            End If

        End If

        RefreshCheckedStates()

        ' A usage event is recorded only when switching into 3D, not when switching back to 2D.
        If (Me.mnuSwitchTo3D.Checked) Then
            UtilityRegistry.UtilUsageTracking.TrackEvent("Netcon 3D mode", Nothing, Nothing)
        End If

    End Sub

    Private Sub OnSettingsEditRequested(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPriorityProperties.Click
        ' Opens the settings framework's default editor on the data node of the first selected
        ' item in the data file.
        UtilityRegistry.UtilFormDisplayer.OpenItem(Me.DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    ''' <summary>
    ''' After the base reload work, re-targets the eleven stored link and arm label paths and
    ''' refreshes the drawing. It then hides every context menu and resets command visibility and
    ''' enablement from the reloaded data.
    ''' </summary>
    Protected Overrides Sub RefreshMetaStringsOnLoad(ByVal fullRefresh As Boolean, ByVal sender As Object)
        MyBase.RefreshMetaStringsOnLoad(fullRefresh, sender)

        Dim linkTextAPath As String = ""
        ' Each label path is mapped to the current time segment, and the stored path is kept when
        ' the mapping returns Nothing. A path that cannot be mapped is therefore never replaced by
        ' Nothing. The same step repeats for every link and arm label path below.
        linkTextAPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAXPath.Value)

        If (linkTextAPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAXPath.Value = linkTextAPath
        End If

        Dim linkTextBPath As String = ""
        linkTextBPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBXPath.Value)

        If (linkTextBPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBXPath.Value = linkTextBPath
        End If

        Dim linkTextCPath As String = ""
        linkTextCPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCXPath.Value)

        If (linkTextCPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCXPath.Value = linkTextCPath
        End If

        Dim linkTextDPath As String = ""
        linkTextDPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDXPath.Value)

        If (linkTextDPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDXPath.Value = linkTextDPath
        End If

        Dim linkTextEPath As String = ""
        linkTextEPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value)

        If (linkTextEPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value = linkTextEPath
        End If

        Dim linkTextConnectorPath As String = ""
        linkTextConnectorPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorXPath.Value)

        If (linkTextConnectorPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorXPath.Value = linkTextConnectorPath
        End If

        Dim armTextAPath As String = ""
        armTextAPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAXPath.Value)

        If (armTextAPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAXPath.Value = armTextAPath
        End If

        Dim armTextBPath As String = ""
        armTextBPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBXPath.Value)

        If (armTextBPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBXPath.Value = armTextBPath
        End If

        Dim armTextCPath As String = ""
        armTextCPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCXPath.Value)

        If (armTextCPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCXPath.Value = armTextCPath
        End If

        Dim armTextEPath As String = ""
        armTextEPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEXPath.Value)

        If (armTextEPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEXPath.Value = armTextEPath
        End If

        Dim armTextConnectorPath As String = ""
        armTextConnectorPath = Me.dataFile.TimeSegmentManager.ToCurrentTimeSegmentPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorXPath.Value)

        If (armTextConnectorPath IsNot Nothing) Then
            NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorXPath.Value = armTextConnectorPath
        End If

        ' The flow unit mapping runs second, on paths that have already been moved to the current
        ' time segment.
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextAXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextBXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextCXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextDXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextEXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.LinkTextConnectorXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextAXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextBXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextCXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextEXPath.Value)
        NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorXPath.Value = Me.ToActiveFlowUnitPath(NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ArmTextConnectorXPath.Value)
        Me.RedrawWorld()
        Me.ApplyFadeIfNeeded()
        ' Each context menu is hidden and its Tag cleared, so no menu stays open or keeps a Tag
        ' value set before the reload.
        Me.ctxLabel.Tag = Nothing
        Me.ctxLabel.Visible = False
        Me.ctxDefault.Tag = Nothing
        Me.ctxDefault.Visible = False
        Me.ctxArmSegment.Tag = Nothing
        Me.ctxArmSegment.Visible = False
        Me.ctxDefaultTransyt.Tag = Nothing
        Me.ctxDefaultTransyt.Visible = False
        Me.ctxLane.Tag = Nothing
        Me.ctxLane.Visible = False
        Me.ctxLinkNode.Tag = Nothing
        Me.ctxLinkNode.Visible = False
        Me.ctxLinkSegment.Tag = Nothing
        Me.ctxLinkSegment.Visible = False
        Me.ctxNode.Tag = Nothing
        Me.ctxNode.Visible = False
        Me.ctxODLocation.Tag = Nothing
        Me.ctxODLocation.Visible = False
        Me.ctxODMatrix.Tag = Nothing
        Me.ctxODMatrix.Visible = False
        Me.ctxPriorityElement.Tag = Nothing
        Me.ctxPriorityElement.Visible = False
        Me.ctxSignalController.Tag = Nothing
        Me.ctxSignalController.Visible = False
        Me.ctxSource.Tag = Nothing
        Me.ctxSource.Visible = False
        Me.ctxSourceBend.Tag = Nothing
        Me.ctxSourceBend.Visible = False
        Me.ctxTrafficStream.Tag = Nothing
        Me.ctxTrafficStream.Visible = False
        Me.SetTrafficModelItemsEnabled()
        ' The link commands (go to link, add link, shared links) are shown only when the
        ' presentation rules make the Links section visible in reports. The traffic stream and
        ' crossing go-to commands follow the Arms and PedestrianCrossings sections in the same
        ' way.
        Dim flag As Boolean = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, Me.DataFileTransyt.TransytData.Network.Links).VisibleInReport
        Me.GoToLinkToolStripMenuItem.Visible = flag
        Me.cmdAddLink.Visible = flag
        Me.cmdSharedLinks.Visible = flag
        Me.GoToTrafficStreamToolStripMenuItem.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, Me.DataFileTransyt.TransytData.Network.Arms).VisibleInReport
        Me.GoToCrossingToolStripMenuItem.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, Me.DataFileTransyt.TransytData.Network.PedestrianCrossings).VisibleInReport
        ' The world rebuild runs after the command states are set. Adding OD or wide area
        ' locations is enabled only when at least one OD matrix or assignment matrix exists, so a
        ' count of zero disables the command.
        NetconDataTransyt.ViewWorldTransyt.WorldTransyt.Rebuild()
        Me.cmdAddODLocation.Enabled = Me.NetconDataTransyt.DataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs.Count > 0
        Me.cmdAddWideAreaLocation.Enabled = Me.NetconDataTransyt.DataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs.Count > 0
        Me.RebuildTextsMenu()
    End Sub
End Class
End Namespace
