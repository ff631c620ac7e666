' Sets up and drives the TRANSYT network diagram form: both constructors hand the data file to the
' base form, build the controls and then run the view setup. That setup installs the Transyt view
' strategy, rearranges the toolstrips and registers the arrow modes, lays out and fits the camera,
' and loads default link and arm texts. The graphics options object is the state everything
' shares. RefreshCheckedStates copies option values onto menu ticks, and the click handlers and
' mode callbacks write values back, then recalculate the world or call RefreshCheckedStates again.
' Each arrow mode callback sets LinkDisplayMode first, then applies fading, then refreshes the
' ticks, and the fade check depends on that order.
Imports Framework.DataFileNS

Imports TRANSYTDataModel.TRANSYTData

Imports Localisation
Imports FlowOverlay
Imports TransytResults
Imports BendContracts
Imports App.Modes
Imports App.Views
Imports App.Utilities
Imports TransytDiagram

Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    ''' <summary>
    ''' Passes False for forceSoftwareMode to the base form. The base form is built first, then the
    ''' controls, then the view setup, which uses those controls.
    ''' </summary>
    Public Sub New(ByVal datafileIn As DataFile)
        MyBase.New(datafileIn, False)
        InitializeControls()
        InitialiseNetconView()

    End Sub

    ''' <summary>
    ''' Same order as the other constructor, but the caller chooses the forceSoftwareMode value
    ''' passed to the base form.
    ''' </summary>
    Public Sub New(ByVal datafileIn As DataFile, ByVal forceSoftwareMode As Boolean)
        MyBase.New(datafileIn, forceSoftwareMode)
        InitializeControls()
        InitialiseNetconView()
    End Sub

    ''' <summary>
    ''' Runs once at construction, after InitializeControls. The order of its steps matters:
    ''' toolstrips are arranged before translation, the layout runs before the camera fit, and texts
    ''' are loaded before the diagrams are notified and the meta strings refreshed.
    ''' </summary>
    Private Sub InitialiseNetconView()

        ' The strategy is built from this form, the Transyt data file and the OpenGL control,
        ' before any of the setup below reads NetconDataTransyt.
        SetCommandStrategy(New TransytNetconView(Me, DataFileTransyt, OpenGlControl))

        ' A non-empty status text is shown as a modal warning box, so the setup pauses here until
        ' the user dismisses it.
        If NetconDataTransyt.StatusText <> "" Then MsgBox(NetconDataTransyt.StatusText, MsgBoxStyle.Exclamation)

        ' Runs before translation, so items moved or recaptioned in ConfigureToolStrips are
        ' already in place when the form and its components are translated.
        ConfigureToolStrips()

        Translator.TranslateFormAndComponents(Me, _components)

        'dont want it in minimal cos it takes up too much space
        StatusStrip1.Visible = False

        ' Drop shadows are turned off on each of these drop-downs in turn.
        mnuView.DropDown.DropShadowEnabled = False
        mnuTools.DropDown.DropShadowEnabled = False
        mnuCopy.DropDown.DropShadowEnabled = False
        mnuExport.DropDown.DropShadowEnabled = False
        mnuLinkControlType.DropDown.DropShadowEnabled = False
        cmdSignalStates.DropDown.DropShadowEnabled = False
        cmdDataOverlays.DropDown.DropShadowEnabled = False
        cmdArrows.DropDown.DropShadowEnabled = False


        ' A file flagged as waiting for conversion to the new format gets one layout pass and is
        ' then marked as converted, which clears the flag. The normal layout below then runs on
        ' the converted diagram, the same way the auto-arrange handler does it.
        If DiagramStateHelper.IsWaitingForUserInteractionToConvertOLDFilesToNewFormat(NetconDataTransyt.DiagramDataTransyt) Then
            NetconDataTransyt.OpenGLView.InitializeView(False)
            DiagramStateHelper.SetConvertOldFileToNewFormatAsConvertedAndClearInterrupt(NetconDataTransyt.DiagramDataTransyt)

        End If

        ' The camera z is set to 1 before the layout. FitToViewBounds comes after InitializeView,
        ' so it fits the laid-out diagram rather than the old one.
        NetconDataTransyt.Camera.Position.z = 1
        NetconDataTransyt.OpenGLView.InitializeView(False)
        NetconDataTransyt.Camera.FitToViewBounds()

        'add 3D camera as viewpoint for zoom out
        ViewManager.SetZoomoutViewpoint(NetconDataTransyt.Camera)



        'load link and arm text states
        If DataFileTransyt.TransytData.Netcon.Settings.Texts.LinkText.LinkTextAXPath.Value = "" Then

            ' Runs only when the link text path setting is empty. It scans every registered layout
            ' and reads each one marked as default into the Netcon text settings, in the order the
            ' layouts are listed.
            For Each layout As String In NetconTextsRegistry.NetconTextsManager.AllLayouts
                If NetconTextsRegistry.NetconTextsManager.IsDefaultLayout(layout) Then
                    NetconTextsRegistry.NetconTextsManager.ReadLayoutTexts(layout, DataFileTransyt.TransytData.Netcon.Settings.Texts)
                End If

            Next

        End If

        ' Both diagram data objects are notified, internal first and then Transyt, with this form
        ' as the source, after the texts have been loaded.
        NetconDataTransyt.DiagramDataInternal.NotifyChanged(True, Me)
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)

        RefreshMetaStringsOnLoad(False, Me)

    End Sub

    ''' <summary>
    ''' Does nothing until NetconDataTransyt exists. Otherwise the base ticks are refreshed first,
    ''' then every Transyt-specific item is set from the current option values, so the ticks always
    ''' follow the stored options and never the other way round.
    ''' </summary>
    Public Overrides Sub RefreshCheckedStates()
        If NetconDataTransyt IsNot Nothing Then
            MyBase.RefreshCheckedStates()
            cmdTrafficCones.Checked = NetconDataTransyt.GraphicsOptionsTransyt.NodeTrafficCones.Value
            cmdSignalsCones.Checked = NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsCones.Value
            cmdSignalsBoxes.Checked = NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsBoxes.Value
            cmdFlowCones.Checked = NetconDataTransyt.GraphicsOptionsTransyt.ConnectorFlowCones.Value
            cmdLinkSignalStates.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkSegmentSignals.Value
            cmdStoplineSignalStates.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplineSignals.Value
            cmdPhaseSignalStates.Checked = NetconDataTransyt.GraphicsOptionsTransyt.PhaseSignals.Value
            cmdConnectorSignalStates.Checked = NetconDataTransyt.GraphicsOptionsTransyt.ConnectorSignals.Value
            cmdControllerSignalStates.Checked = NetconDataTransyt.GraphicsOptionsTransyt.NodeCurrentStages.Value
            ' With entry lane simulation, an effective-greens arrow mode (Option2) is replaced by
            ' no arrows (Option3) here. This runs before cmdEffectiveGreens is ticked, so in that
            ' case the tick always comes out False. Note that refreshing the ticks also changes
            ' the setting itself.
            If DataFileTransyt.UseEntryLaneSimulation() AndAlso NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option2 Then
                NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option3
            End If
            cmdEffectiveGreens.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option2
            cmdHighBus.Checked = NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option1
            cmdHighTram.Checked = NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option3
            cmdHighNone.Checked = NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option4
            cmdHighCars.Checked = NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option0
            cmdHighPed.Checked = NetconDataTransyt.GraphicsOptionsTransyt.DisplayMode = ViewSettings.DisplayModeKind.Option2
            cmdLinkLengthToggle.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value
            cmdLocalMatrixDemand.Checked = NetconDataTransyt.GraphicsOptionsTransyt.DemandArrows.Value
            cmdMMQQueuesToggle.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value
            cmdQueuesTransparency.Checked = NetconDataTransyt.GraphicsOptionsTransyt.TransparentQueues.Value
            ' Each CtmCellBoxes2D value ticks at most one of these four items. A value outside
            ' these four leaves all four unticked.
            mnuTRAFFIC.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic
            cmdUniformQueuesToggle.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues
            cmdCTMCellOccupancy.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Occupancy
            cmdCTMCellFlows.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Flow
            cmdCTMCellFlowArrows.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmFlowArrows.Value
            cmdCTMSources.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmSources.Value
            cmdToggleConnectorView.Checked = NetconDataTransyt.GraphicsOptionsTransyt.AlwaysStraightConnectors.Value
            cmdToggleBends.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value
            cmdToggleConnectors.Checked = NetconDataTransyt.GraphicsOptionsTransyt.ConnectorVisibility.Value
            cmdToggleConnectorBends.Checked = NetconDataTransyt.GraphicsOptionsTransyt.ConnectorBendHandles.Value
            cmdToggleStopLine.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplines.Value
            cmdScale.Checked = NetconDataTransyt.GraphicsOptionsTransyt.ScaleSetting.Value
            ' The overlay box binding ticks at most one overlay item. cmdNoOverlayBoxes is always
            ' left unticked here, whatever the binding is.
            cmdValueComparisonTool.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ValueComparison
            cmdFlowConsistencyChecker.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.FlowConsistency
            cmdErrorOverlayTool.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ErrorOverlay
            cmdNoOverlayBoxes.Checked = False
            cmdOverlayTrafficModelBoxes.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.TrafficModel
            cmdOverlayDOS.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.Dos
            cmdOverlayPRC.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.Prc
            cmdOverlayMeanDelay.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.MeanDelay
            cmdOverlayMeanStops.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.MeanStops
            cmdOverlayJourneySpeed.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.JourneySpeed
            cmdOverlayUtilisedStorage.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.UtilisedStorage
            cmdOverlayOptimisationLevel.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.OptimisationLevel
            cmdOverlayLevelOfService.Checked = NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.LevelOfService
            ' The 3D cell blade setting works the same way as the 2D one, except that None ticks
            ' mnuDisableCellBlades.
            mnuShowTrafficBlades.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Traffic
            mnuShowCellOccupancyBlades.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Occupancy
            mnuShowCellFlowBlades.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Flow
            mnuShowCellQueueBlades.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.Queues
            mnuDisableCellBlades.Checked = NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None
            mnuShow3DModelsAppliesIn2DModeAsWell.Checked = NetconDataTransyt.GraphicsOptionsTransyt.Show3DModels.Value
            mnuShow3DMMQ.Checked = NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq3D.Value
            ' Options is ticked only while its form exists and is neither disposed nor being disposed.
            cmdOptions.Checked = _netconOptionsForm IsNot Nothing AndAlso Not _netconOptionsForm.IsDisposed AndAlso Not _netconOptionsForm.Disposing
            ' Flythroughs can only be chosen while the camera is in 3D. The 3D switch tick and
            ' this enabled state always change together.
            mnuSwitchTo3D.Checked = NetconDataTransyt.Camera.Is3D
            mnuFlythroughs.Enabled = NetconDataTransyt.Camera.Is3D
            cmdFollowDataOutline.Checked = NetconDataTransyt.Camera.AlwaysSyncWithSelectedDataItem
        End If
    End Sub

    ''' <summary>
    ''' The base form closes its own child forms first. Each of the three forms here is closed only
    ''' if it still exists and is not disposed, and its field is cleared either way. After that,
    ''' RefreshCheckedStates leaves cmdOptions unticked. The texts menu is cleared last.
    ''' </summary>
    Protected Overrides Sub CloseChildForms()
        MyBase.CloseChildForms()
        If _netconOptionsForm IsNot Nothing AndAlso Not _netconOptionsForm.IsDisposed Then
            _netconOptionsForm.Close()
        End If
        _netconOptionsForm = Nothing
        If _netconFlythroughsForm IsNot Nothing AndAlso Not _netconFlythroughsForm.IsDisposed Then
            _netconFlythroughsForm.Close()
        End If
        _netconFlythroughsForm = Nothing
        If _flowOptionsForm IsNot Nothing AndAlso Not _flowOptionsForm.IsDisposed Then
            _flowOptionsForm.Close()
        End If
        _flowOptionsForm = Nothing
        ClearTextsMenu()
    End Sub

#Region "Special non standard strategies "

    Private Sub OnToolButtonClick(sender As Object, e As EventArgs)
        Dim tsb As ToolStripButton = sender
        Dim viewStyle As DocumentFile = tsb.Tag

    End Sub

    ''' <summary>
    ''' Steps through the background styles in a fixed cycle: All, then BackgroundOnly, then
    ''' BackgroundAndNumbersOnly, then DiagramOnly, then back to All. For example, a current style
    ''' of DiagramOnly returns All. Any other current value throws.
    ''' </summary>
    Protected Overrides Function NextBackgroundMode() As BackgroundStyle.BackgroundStyleValue

        Select Case NetconData.GraphicsOptions.OptShowBackground
            Case BackgroundStyle.BackgroundStyleValue.All
                Return BackgroundStyle.BackgroundStyleValue.BackgroundOnly
            Case BackgroundStyle.BackgroundStyleValue.BackgroundOnly
                Return BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly
            Case BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly
                Return BackgroundStyle.BackgroundStyleValue.DiagramOnly
            Case BackgroundStyle.BackgroundStyleValue.DiagramOnly
                Return BackgroundStyle.BackgroundStyleValue.All
            Case Else
                Throw New NotImplementedException("Unknown Diagram Mode")
        End Select

    End Function

    ''' <summary>
    ''' Recalculates the world held by ViewWorld, not by ViewWorldTransyt, which the click handlers
    ''' use.
    ''' </summary>
    Private Sub RedrawWorld()
        NetconDataTransyt.ViewWorld.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Sets fade level 4 only when links show no arrows (Option3). In every other display mode the
    ''' current fade level is left as it is.
    ''' </summary>
    Private Sub ApplyFadeIfNeeded()


        If NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option3 Then
            NetconDataTransyt.FadeManager.SetFadeLevel(4)
        End If

    End Sub

    ''' <summary>
    ''' Returns the matrix paths in their original order, keeping only those whose flows, looked up
    ''' through the caller's function, have an allocation type other than Disabled and a permitted
    ''' flow type of True. The And evaluates both tests for every path. A matrix with no paths gives
    ''' an empty list.
    ''' </summary>
    Private Function GetPermittedPaths(odmatrix As ODMatrix, getPathFlowFunc As Func(Of ODMatrixPathsPath, IOdpathFlows)) As IEnumerable(Of ODMatrixPathsPath)
        Dim paths As New List(Of ODMatrixPathsPath)

        For Each path In odmatrix.Paths.Paths
            Dim pathFlows As IOdpathFlows = getPathFlowFunc(path)
            If (pathFlows.AllocationType.Value <> MetaEnumerationAllocationType.MetaEnumAllocationType.Disabled) And pathFlows.PermittedFlowType.Value Then
                paths.Add(path)
            End If
        Next

        Return paths

    End Function

    ''' <summary>
    ''' Rearranges the menus and toolstrips and registers the arrow, effective-green and text-cycle
    ''' modes. It must run before translation and before any mode button is used.
    ''' </summary>
    Private Sub ConfigureToolStrips()
        cmdValueComparisonTool.Visible = True
        cmdFlowConsistencyChecker.Visible = True
        ' Each LinkRibbonButton call passes a ribbon item together with the toolstrip item it is
        ' paired with.
        LinkRibbonButton(cmdFitToScreenR, cmdFitToScreen)
        LinkRibbonButton(cmdPrintZoneR, cmdPrintZone)
        LinkRibbonButton(cmdSelectModeR, cmdSelect)
        LinkRibbonButton(cmdPanModeR, cmdPan)
        LinkRibbonButton(cmdZoomModeR, cmdZoom)
        LinkRibbonButton(cmdZoomModeRectR, cmdZoomRect)
        LinkRibbonButton(mnuHideToolbarsR, mnuHideToolbars)
        ' Inserting at the separator's index places the item directly before that separator.
        cmdArrows.DropDownItems.Insert(cmdArrows.DropDownItems.IndexOf(ToolStripSeparator54), mnuUnderCursor)
        cmdOverlays.Text = "Other overlays"
        cmdDataOverlays.DropDownItems.Insert(cmdDataOverlays.DropDownItems.IndexOf(ToolStripSeparator42), cmdOverlayR)
        LinkRibbonButton(cmdRotateModeR, cmdRotateView)
        LinkRibbonButton(cmdOverlayR, cmdOverlays)
        ' Each item is removed first, so the separator's index is looked up without the item's old
        ' position in the list. It is then inserted directly before cmdBarsSeparator. Because each
        ' insert lands just before the separator, the items end up in call order: traffic model,
        ' separator, DOS, utilised storage, PRC, level of service, mean delay, mean stops, journey
        ' speed, optimisation level.
        cmdOverlays.DropDownItems.Remove(cmdOverlayTrafficModelBoxes)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayTrafficModelBoxes)
        cmdOverlays.DropDownItems.Remove(ToolStripSeparator49)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), ToolStripSeparator49)
        cmdOverlays.DropDownItems.Remove(cmdOverlayDOS)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayDOS)
        cmdOverlays.DropDownItems.Remove(cmdOverlayUtilisedStorage)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayUtilisedStorage)
        cmdOverlays.DropDownItems.Remove(cmdOverlayPRC)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayPRC)
        cmdOverlays.DropDownItems.Remove(cmdOverlayLevelOfService)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayLevelOfService)
        cmdOverlays.DropDownItems.Remove(cmdOverlayMeanDelay)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayMeanDelay)
        cmdOverlays.DropDownItems.Remove(cmdOverlayMeanStops)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayMeanStops)
        cmdOverlays.DropDownItems.Remove(cmdOverlayJourneySpeed)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayJourneySpeed)
        cmdOverlays.DropDownItems.Remove(cmdOverlayOptimisationLevel)
        cmdOverlays.DropDownItems.Insert(cmdOverlays.DropDownItems.IndexOf(cmdBarsSeparator), cmdOverlayOptimisationLevel)
        cmdToggleMinimal.Visible = True
        cmdToggleMinimal.CheckOnClick = True
        LinkRibbonButton(cmdToggleMinimalR, cmdToggleMinimal)
        LinkRibbonButton(cmdToggleGridR, cmdToggleGrid)
        LinkRibbonButton(cmdBackgroundsR, cmdBackgrounds)
        LinkRibbonButton(cmdOptionsR, cmdOptions)
        LinkRibbonButton(cmdAddLabelR, cmdAddLabel)
        LinkRibbonButton(mnuNorthIndicatorR, mnuNorthIndicator)
        LinkRibbonButton(mnuShowKeyR, mnuShowKey)
        LinkRibbonButton(mnuFloatingInfoR, mnuFloatingInfo)
        LinkRibbonButton(mnuALignNowR, mnuAlignNow)
        LinkRibbonButton(mnuCopyR, mnuCopy)
        LinkRibbonButton(mnuExportR, mnuExport)
        LinkRibbonButton(mnuMaximiseR, mnuMaximise)
        LinkRibbonButton(mnuStoreViewR, StoreViewToolStripMenuItem)
        LinkRibbonButton(mnuViewsR, mnuViews)
        mnuViews.DropDownItems.Add(mnuManageViews)

        ' The effective-green mode is a toggle tied to cmdEffectiveGreens. Its callback receives
        ' the button, so it can read whether the button was ticked or unticked.
        Dim effectiveGreenMode As New ButtonMode("EFFECTIVE_GREEN", New List(Of String)(New String() {cmdEffectiveGreens.Name}), Level.Toggle)
        effectiveGreenMode.ModeActivatedCallback = AddressOf SelectEffectiveGreens
        NetconData.NetconModes.RegisterMode(effectiveGreenMode)

        ' No-arrows, downstream and upstream highlighting are registered as Segment-level modes in
        ' the Arrows category, each with its own callback that sets LinkDisplayMode.
        Dim noArrowsMode As New ButtonMode("NO_ARROWS", New List(Of String)(New String() {cmdNoArrows.Name}), Level.Segment)
        noArrowsMode.Category = ModeCategory.Arrows
        noArrowsMode.ModeActivatedCallback = AddressOf SelectNoArrows
        NetconData.NetconModes.RegisterMode(noArrowsMode)

        Dim downstreamsMode As New ButtonMode("HIGHLIGHT_DOWNSTREAMS", New List(Of String)(New String() {cmdDownstreams.Name}), Level.Segment, Cursors.Arrow)
        downstreamsMode.Category = ModeCategory.Arrows
        downstreamsMode.ModeActivatedCallback = AddressOf SelectHighlightDownstreams
        NetconData.NetconModes.RegisterMode(downstreamsMode)

        Dim upstreamsMode As New ButtonMode("HIGHLIGHT_UPSTREAMS", New List(Of String)(New String() {cmdUpstreams.Name}), Level.Segment, Cursors.Arrow)
        upstreamsMode.Category = ModeCategory.Arrows
        upstreamsMode.ModeActivatedCallback = AddressOf SelectHighlightUpstreams
        NetconData.NetconModes.RegisterMode(upstreamsMode)

        ' The transparency item is hidden here, but it is still ticked by RefreshCheckedStates and
        ' enabled or disabled by SetTrafficModelItemsEnabled.
        cmdQueuesTransparency.Visible = False

        ' The text cycle mode is registered at Cycle level with no activation callback set here.
        Dim textCycleMode As New ButtonMode("LINKARM_TEXT_CYCLE", New List(Of String)(New String() {cmdTexts.Name}), Level.Cycle)
        NetconData.NetconModes.RegisterMode(textCycleMode)

        ' The 3D MMQ item and the separator next to it are hidden. mnuShow3DMMQ is still ticked
        ' from LinkMmq3D.
        mnuShow3DMMQ.Visible = False
        ToolStripSeparator47.Visible = False
    End Sub

#End Region

#Region "Autoarrange"

    ''' <summary>
    ''' Clears the old-format conversion flag before re-laying out the diagram, so a pending
    ''' conversion is treated as done. It then fits the camera to the new layout.
    ''' </summary>
    Private Sub OnRefreshView(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAutoArrange.Click
        DiagramStateHelper.SetConvertOldFileToNewFormatAsConvertedAndClearInterrupt(NetconDataTransyt.DiagramDataTransyt)
        NetconData.OpenGLView.InitializeView(False)
        NetconData.Camera.FitToViewBounds()
    End Sub

#End Region

#Region "Graphics strategies"

    ''' <summary>
    ''' Builds the list of editing and display items and sets them all enabled or all disabled. They
    ''' are disabled only when the traffic model is VISSIM or AIMSUN, and enabled for any other
    ''' model.
    ''' </summary>
    Private Sub SetTrafficModelItemsEnabled()
        Dim items As New List(Of ToolStripItem)
        items.Add(cmdRotateView)
        items.Add(cmdUpstreams)
        items.Add(cmdDownstreams)
        items.Add(cmdEffectiveGreens)
        items.Add(cmdNoArrows)
        items.Add(cmdTrafficCones)
        items.Add(cmdFlowCones)
        items.Add(cmdValueComparisonTool)
        items.Add(cmdFlowConsistencyChecker)

        items.Add(cmdFading)
        items.Add(cmdHighNone)
        items.Add(cmdHighCars)
        items.Add(cmdHighBus)
        items.Add(cmdHighPed)
        items.Add(cmdHighTram)
        items.Add(cmdLinkLengthToggle)

        items.Add(cmdMMQQueuesToggle)
        items.Add(cmdUniformQueuesToggle)
        items.Add(cmdCTMCellOccupancy)
        items.Add(cmdCTMCellFlowArrows)
        items.Add(cmdCTMCellFlows)
        items.Add(cmdNoQueuesEtc)
        items.Add(cmdCTMSources)
        items.Add(cmdQueuesTransparency)

        items.Add(cmdToggleConnectors)
        items.Add(cmdSharedLinks)
        items.Add(cmdConnectItems)

        items.Add(cmdAddBottleNode)
        items.Add(cmdAddSignalNode)
        items.Add(cmdAddLinkBottleneck)
        items.Add(cmdAddLinkBottleneckGiveway)
        items.Add(cmdAddLinkGiveway)
        items.Add(cmdAddLinkSignal)
        items.Add(cmdAddLinkSignalGiveway)
        items.Add(cmdAddLinkUnrestricted)
        items.Add(cmdAddPedLink)
        items.Add(cmdAddArmBottleneck)
        items.Add(cmdAddArmBottleneckGiveway)
        items.Add(cmdAddArmGiveway)
        items.Add(cmdAddArmSignal)
        items.Add(cmdAddArmUnrestricted)
        items.Add(mnuLinkControlType)
        items.Add(cmdAddODMatrix)
        items.Add(cmdAddODLocation)
        items.Add(cmdAddWideAreaMatrix)
        items.Add(cmdAddWideAreaLocation)

        ' Or evaluates both comparisons, and either match disables the whole list.
        If DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM Or DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN Then
            For Each item In items
                item.Enabled = False
            Next
        Else
            For Each item In items
                item.Enabled = True
            Next

        End If
    End Sub

#End Region

#Region "Graphics mode strategies "

    ''' <summary>
    ''' Copies the item's Checked state, as it stands after the click, into the option, then
    ''' recalculates the world so the diagram shows the change. The cast assumes the sender is a
    ''' ToolStripMenuItem.
    ''' </summary>
    Private Sub OnLinkSignalStatesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLinkSignalStates.Click
        NetconDataTransyt.GraphicsOptionsTransyt.LinkSegmentSignals.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Same pattern as the link signal handler, for stop-line signal states.
    ''' </summary>
    Private Sub OnStoplineSignalStatesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStoplineSignalStates.Click
        NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplineSignals.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Same pattern, for phase signal states.
    ''' </summary>
    Private Sub OnPhaseSignalStatesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPhaseSignalStates.Click
        NetconDataTransyt.GraphicsOptionsTransyt.PhaseSignals.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Same pattern, for connector signal states.
    ''' </summary>
    Private Sub OnConnectorSignalStatesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConnectorSignalStates.Click
        NetconDataTransyt.GraphicsOptionsTransyt.ConnectorSignals.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Same pattern, for the controller's current stages.
    ''' </summary>
    Private Sub OnControllerSignalStatesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdControllerSignalStates.Click
        NetconDataTransyt.GraphicsOptionsTransyt.NodeCurrentStages.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Option3 is the no-arrows mode, so ApplyFadeIfNeeded always sets fade level 4 here before the
    ''' ticks are refreshed.
    ''' </summary>
    Private Sub SelectNoArrows(ByVal modeButton As ModeButton)

        NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option3

        ApplyFadeIfNeeded()
        RefreshCheckedStates()

    End Sub

    ''' <summary>
    ''' A ticked button sets Option2 and an unticked one sets Option3, and only the unticked case
    ''' gets the fade. For example, with entry lane simulation on and the button ticked, Option2 is
    ''' stored and no fade is applied. RefreshCheckedStates then turns it into Option3 and unticks
    ''' cmdEffectiveGreens.
    ''' </summary>
    Private Sub SelectEffectiveGreens(ByVal modeButton As ModeButton)

        If modeButton.Checked Then
            NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option2
        Else
            NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option3
        End If

        ' Whichever way the toggle went, No-arrows is ticked and both highlight buttons are
        ' unticked before the refresh.
        cmdNoArrows.Checked = True

        cmdDownstreams.Checked = False
        cmdUpstreams.Checked = False

        Me.ApplyFadeIfNeeded()
        RefreshCheckedStates()

    End Sub

    ''' <summary>
    ''' Option1 is stored for downstream highlighting. It is not Option3, so no fade is applied.
    ''' </summary>
    Private Sub SelectHighlightDownstreams(ByVal modeButton As ModeButton)
        NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option1

        Me.ApplyFadeIfNeeded()
        RefreshCheckedStates()

    End Sub

    ''' <summary>
    ''' Option0 is stored for upstream highlighting. Like the downstream case, it is not Option3 and
    ''' gets no fade.
    ''' </summary>
    Private Sub SelectHighlightUpstreams(ByVal modeButton As ModeButton)
        NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = ViewSettings.LinkDisplayModeKind.Option0

        Me.ApplyFadeIfNeeded()
        RefreshCheckedStates()

    End Sub

#End Region


#Region "Comparison Tool Strategies"

    ''' <summary>
    ''' Same pattern as the signal state handlers: the item's Checked state is copied into the
    ''' option, then the world is recalculated.
    ''' </summary>
    Private Sub OnTrafficConesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTrafficCones.Click
        NetconDataTransyt.GraphicsOptionsTransyt.NodeTrafficCones.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Same pattern, for signal cones.
    ''' </summary>
    Private Sub OnSignalConesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSignalsCones.Click
        NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsCones.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub

    ''' <summary>
    ''' Same pattern, for signal boxes.
    ''' </summary>
    Private Sub OnSignalBoxesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSignalsBoxes.Click
        NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsBoxes.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

    ''' <summary>
    ''' Same pattern, for connector flow cones.
    ''' </summary>
    Private Sub OnFlowConesClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFlowCones.Click
        NetconDataTransyt.GraphicsOptionsTransyt.ConnectorFlowCones.Value = CType(sender, ToolStripMenuItem).Checked
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()

    End Sub

#End Region

End Class
End Namespace
