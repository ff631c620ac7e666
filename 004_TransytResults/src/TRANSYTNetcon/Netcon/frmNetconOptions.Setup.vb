' Shows and edits a network diagram's drawing-style settings in a separate options window tied to
' one diagram view. The constructor attaches change handlers to every slider, colour picker and
' checkbox in the control tree, and OnRelease removes them by the same walk. PopulateControls
' copies each value from the view's DrawingStyleSettings into its control on load and on every
' refresh. It also fills sample labels for the configured text paths from the first link, arm and
' source in the network data. The link and arm text tabs appear only when the network has links or
' arms to sample from.
Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetconOptions
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Exposes the data file held by the base form, which PopulateControls reads to find sample
    ''' links and arms.
    ''' </summary>
    Public ReadOnly Property DataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return dataFile
        End Get
    End Property

    ''' <summary>
    ''' Returns the diagram view passed to the constructor; PopulateControls reads the drawing
    ''' settings from it and does nothing while it is Nothing.
    ''' </summary>
    Public ReadOnly Property NetconDataTransyt As App.Views.TransytNetconView
        Get
            Return _diagramData
        End Get
    End Property

    Dim _isDirty As Boolean = False

    ''' <summary>
    ''' Raised after a display option is changed here, so the diagram window can bring its menu
    ''' check marks in line.
    ''' </summary>
    Public Event RefreshNetconMenus As ApplyHandler


    ''' <summary>
    ''' The base form is built on the view's data file, and the view is stored before any controls
    ''' are created, so later fills can reach both.
    ''' </summary>
    Public Sub New(netconDataIn As App.Views.TransytNetconView)
        MyBase.New(netconDataIn.DataFile)
        Me._diagramData = netconDataIn
        ' This call is required by the Windows Form Designer.
        InitializeOptionsControls()

        ' Each drop button next to a link text path gets a down-pointing triangle glyph (U+25BC)
        ' as its caption, set in code and not in the designer.
        Me.cmdDropLinkTextAXpath.Text = ChrW(&H25BC)
        Me.cmdDropLinkTextBXpath.Text = ChrW(&H25BC)
        Me.cmdDropLinkTextCXpath.Text = ChrW(&H25BC)
        Me.cmdDropLinkTextDXpath.Text = ChrW(&H25BC)
        Me.cmdDropLinkTextEXpath.Text = ChrW(&H25BC)
        Me.cmdDropLinkTextConnectorXpath.Text = ChrW(&H25BC)

        ' The arm buttons get the same glyph; the arm set has no D text, so there is no button for
        ' it.
        Me.cmdDropArmTextAXpath.Text = ChrW(&H25BC)
        Me.cmdDropArmTextBXpath.Text = ChrW(&H25BC)
        Me.cmdDropArmTextCXpath.Text = ChrW(&H25BC)
        Me.cmdDropArmTextEXpath.Text = ChrW(&H25BC)
        Me.cmdDropArmTextConnectorXpath.Text = ChrW(&H25BC)

        ' tabJunk stays in the designer layout but is dropped from the tab control before the form
        ' is shown.
        TabControlMain.TabPages.Remove(tabJunk)

        ' Translation runs before the tooltip walk below, so child parts receive each parent's
        ' tooltip text as it stands after translation.
        Localisation.Translator.TranslateFormAndComponents(Me, _components)


        'Add handlers for all controls
        AttachValueHandlers(Me)
        ' Tooltips are copied once here, so a later change to a parent control's tooltip does not
        ' reach its child parts.
        ApplyTooltipsRecursive(Me)

        ' Clearing MdiParent lets the form appear as its own window even though it derives from
        ' the MDI child template.
        MdiParent = Nothing
    End Sub

    ''' <summary>
    ''' The handlers are removed with the same tree walk that added them, after the base release has
    ''' run.
    ''' </summary>
    Protected Overrides Sub OnRelease()
        MyBase.OnRelease()
        DetachValueHandlers(Me)
    End Sub

    ''' <summary>
    ''' The first fill happens on Load, after the constructor has attached the value handlers.
    ''' </summary>
    Private Sub frmNetconOptions_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        PopulateControls()
    End Sub

    ''' <summary>
    ''' A checkbox, slider or colour picker is treated as one unit: its own tooltip is copied onto
    ''' each direct child, and the walk goes no deeper. For example, a slider with a tooltip and
    ''' three inner parts gives all three the slider's text. Any other control is searched
    ''' recursively.
    ''' </summary>
    Private Sub ApplyTooltipsRecursive(ctrl As Windows.Forms.Control)
        If TypeOf (ctrl) Is CheckBox Or TypeOf (ctrl) Is FrameworkGui.Controls.AdvancedSlider Or TypeOf (ctrl) Is FrameworkGui.Controls.AdvancedColour Then

            For Each subcontrol As Windows.Forms.Control In ctrl.Controls
                Me.ToolTip1.SetToolTip(subcontrol, Me.ToolTip1.GetToolTip(ctrl))
            Next

        Else
            ' Containers such as tab pages and group boxes carry no tooltip of their own, so only
            ' their children are visited.
            For Each subcontrol As Windows.Forms.Control In ctrl.Controls
                ApplyTooltipsRecursive(subcontrol)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Recursion stops at the first slider, colour picker or checkbox on each branch, so their
    ''' inner child controls get no handler of their own. Each value control is wired to one of
    ''' three handlers by its type.
    ''' </summary>
    Private Sub AttachValueHandlers(controlIn As Windows.Forms.Control)

        For Each childControl As Windows.Forms.Control In controlIn.Controls
            If TypeOf (childControl) Is FrameworkGui.Controls.AdvancedSlider Then
                AddHandler CType(childControl, FrameworkGui.Controls.AdvancedSlider).ValueChanged, AddressOf OnSliderOptionChanged
            ElseIf TypeOf (childControl) Is FrameworkGui.Controls.AdvancedColour Then
                AddHandler CType(childControl, FrameworkGui.Controls.AdvancedColour).ValueChanged, AddressOf OnColourOptionChanged
            ElseIf TypeOf (childControl) Is CheckBox Then
                AddHandler CType(childControl, CheckBox).CheckedChanged, AddressOf OnCheckboxOptionChanged
            Else
                AttachValueHandlers(childControl)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Mirrors AttachValueHandlers branch for branch; a change to the type tests in one must be
    ''' made in the other, or handlers will stay attached after release.
    ''' </summary>
    Private Sub DetachValueHandlers(controlIn As Windows.Forms.Control)

        For Each childControl As Windows.Forms.Control In controlIn.Controls
            If TypeOf (childControl) Is FrameworkGui.Controls.AdvancedSlider Then
                RemoveHandler CType(childControl, FrameworkGui.Controls.AdvancedSlider).ValueChanged, AddressOf OnSliderOptionChanged
            ElseIf TypeOf (childControl) Is FrameworkGui.Controls.AdvancedColour Then
                RemoveHandler CType(childControl, FrameworkGui.Controls.AdvancedColour).ValueChanged, AddressOf OnColourOptionChanged
            ElseIf TypeOf (childControl) Is CheckBox Then
                RemoveHandler CType(childControl, CheckBox).CheckedChanged, AddressOf OnCheckboxOptionChanged
            Else
                DetachValueHandlers(childControl)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The base refresh runs first, and then every control is refilled. This lets the form pick up
    ''' changed settings or a network whose links and arms have been added or removed.
    ''' </summary>
    Protected Overrides Sub OnRefresh(closedType As Boolean, obj As Object)
        MyBase.OnRefresh(closedType, obj)
        PopulateControls()
    End Sub

    ''' <summary>
    ''' Writes every setting into its control, rebuilds the sample label texts and shows or hides
    ''' the text tabs. It can run any number of times.
    ''' </summary>
    Private Sub PopulateControls()
        If NetconDataTransyt Is Nothing Then
            Return
        End If

        ' _isInitialized is True for the whole fill and False again at the end. Assigning Checked
        ' below raises CheckedChanged into the handlers attached in the constructor, which run
        ' while the flag is set.
        _isInitialized = True

        ' Every control value below is read from this one settings object, via each setting's
        ' Value.
        Dim gr As SimulationSettings.DrawingStyleSettings = Me.NetconDataTransyt.GraphicsOptionsFileTransyt

        FillBackgroundList()
        FillModelList()

        sldLinkWidth.ValueIn = gr.LinkWidth.Value
        sldLinkIDSize.ValueIn = gr.LinkIdSize.Value
        sldLinkArrowSize.ValueIn = gr.LinkArrowSize.Value

        sldArmWidth.ValueIn = gr.ArmWidth.Value
        sldArmIDSize.ValueIn = gr.ArmIdSize.Value
        sldArmArrowSize.ValueIn = gr.ArmArrowSize.Value

        clrLinkID.ValueIn = gr.LinkIdColour.Value
        clrLinkNormalArrow.ValueIn = gr.LinkStdArrowsColour.Value
        clrLinkPedArrow.ValueIn = gr.LinkPedArrowsColour.Value

        clrArmID.ValueIn = gr.ArmIdColour.Value
        clrArmArrow.ValueIn = gr.ArmStdArrowsColour.Value
        clrArmPedArrow.ValueIn = gr.ArmPedArrowsColour.Value

        sldStoplineSize.ValueIn = gr.StoplineThickness.Value
        sldLinkConArrowSize.ValueIn = gr.LinkConnectorArrowSize.Value
        sldLinkConTailSize.ValueIn = gr.LinkConnectorTailSize.Value
        sldLinkConWidth.ValueIn = gr.LinkConnectorWidth.Value
        clrLinkConnector.ValueIn = gr.LinkConnectorColour.Value

        clrLinkConnectorStub.ValueIn = gr.LinkConnectorStubColour.Value
        clrLinkConFlowCone.ValueIn = gr.LinkConnectorFlowConeColour.Value

        sldLinkTextSizeA.ValueIn = gr.LinkTextASize.Value
        sldLinkTextSizeB.ValueIn = gr.LinkTextBSize.Value
        sldLinkTextSizeC.ValueIn = gr.LinkTextCSize.Value
        sldLinkTextSizeD.ValueIn = gr.LinkTextDSize.Value
        sldLinkTextSizeE.ValueIn = gr.LinkTextESize.Value
        sldLinkTextSizeName.ValueIn = gr.LinkTextNameSize.Value

        sldConnectorTextSize.ValueIn = gr.ConnectorTextSize.Value

        sldArmTextSizeA.ValueIn = gr.ArmTextASize.Value
        sldArmTextSizeB.ValueIn = gr.ArmTextBSize.Value
        sldArmTextSizeC.ValueIn = gr.ArmTextCSize.Value
        sldArmTextSizeE.ValueIn = gr.ArmTextESize.Value

        sldLocationConArrowSize.ValueIn = gr.LocationConnectorArrowSize.Value
        sldLocationConWidth.ValueIn = gr.LocationConnectorWidth.Value
        clrLocationConnector.ValueIn = gr.LocationConnectorColour.Value

        sldNodeSize.ValueIn = gr.NodeSize.Value
        sldNodeIDSize.ValueIn = gr.NodeIdSize.Value

        clrNodeTrafficCone.ValueIn = gr.NodeTrafficConeColour.Value
        clrNodeSignalsCone.ValueIn = gr.NodeSignalsConeColour.Value

        ' The checkbox states follow the slider and colour values; the order of these assignments
        ' carries no dependency.
        chkLinkIdShow.Checked = gr.LinkIdShow.Value
        chkLinkNameShow.Checked = gr.LinkTextNameShow.Value
        chkLinkArrowsShow.Checked = gr.LinkArrowsShow.Value

        chkArmShowID.Checked = gr.ArmIdShow.Value
        chkArmShowName.Checked = gr.ArmTextNameShow.Value
        chkArmShowArrows.Checked = gr.ArmArrowsShow.Value

        chkShowUserArrows.Checked = gr.LinkUserArrowsShow.Value

        sldLocationSize.ValueIn = gr.LocationSize.Value
        sldLocationIDSize.ValueIn = gr.LocationIdSize.Value

        sldOverlayBoxAlpha.ValueIn = gr.OverlayBoxAlpha.Value
        sldOverlayBoxWidth.ValueIn = gr.OverlayBoxWidth.Value
        sldOverlayBoxPowscaler.ValueIn = gr.OverlayBoxPowScaler.Value

        clrOtherOverlays.ValueIn = gr.OverlayBoxRootColour.Value

        chkLinkTextAEnabled.Checked = gr.LinkTextAShow.Value
        chkLinkTextBEnabled.Checked = gr.LinkTextBShow.Value
        chkLinkTextCEnabled.Checked = gr.LinkTextCShow.Value
        chkLinkTextDEnabled.Checked = gr.LinkTextDShow.Value
        chkLinkTextEEnabled.Checked = gr.LinkTextEShow.Value
        chkLinkTextConnectorEnabled.Checked = gr.LinkTextConnectorShow.Value

        chk3DLinkA.Checked = gr.LinkTextA3D.Value
        chk3DLinkB.Checked = gr.LinkTextB3D.Value
        chk3DLinkC.Checked = gr.LinkTextC3D.Value
        chk3DLinkD.Checked = gr.LinkTextD3D.Value
        chk3DLinkE.Checked = gr.LinkTextE3D.Value

        chkArmTextAEnabled.Checked = gr.ArmTextAShow.Value
        chkArmTextBEnabled.Checked = gr.ArmTextBShow.Value
        chkArmTextCEnabled.Checked = gr.ArmTextCShow.Value
        chkArmTextEEnabled.Checked = gr.ArmTextEShow.Value
        chkArmTextConnectorEnabled.Checked = gr.ArmTextConnectorShow.Value

        chk3DStreamA.Checked = gr.ArmTextA3D.Value
        chk3DStreamB.Checked = gr.ArmTextB3D.Value
        chk3DStreamC.Checked = gr.ArmTextC3D.Value
        chk3DStreamE.Checked = gr.ArmTextE3D.Value

        chkLinkTextAUnits.Checked = gr.LinkTextAUnits.Value
        chkLinkTextBUnits.Checked = gr.LinkTextBUnits.Value
        chkLinkTextDUnits.Checked = gr.LinkTextDUnits.Value
        chkLinkTextCUnits.Checked = gr.LinkTextCUnits.Value
        chkLinkTextEUnits.Checked = gr.LinkTextEUnits.Value
        chkLinkTextConnectorUnits.Checked = gr.LinkTextConnectorUnits.Value

        chkArmTextAUnits.Checked = gr.ArmTextAUnits.Value
        chkArmTextBUnits.Checked = gr.ArmTextBUnits.Value
        chkArmTextCUnits.Checked = gr.ArmTextCUnits.Value
        chkArmTextEUnits.Checked = gr.ArmTextEUnits.Value
        chkArmTextConnectorUnits.Checked = gr.ArmTextConnectorUnits.Value

        sldBladeWidth.ValueIn = gr.CtmBladeWidth.Value

        sld3dQuantityScalingHeight.ValueIn = gr.QuantityScalingHeight3D.Value

        sld3dQuantityScalingBasesize.ValueIn = gr.QuantityScalingBaseSize3D.Value


        clr3dBars.ValueIn = gr.QuantityBarColour3D.Value

        ' The first link serves only as a sample, so the user can see what each configured path
        ' shows on a real link.
        Dim firstLink As TRANSYTDataModel.TRANSYTData.Link = DataFileTransyt.TransytData.Network.Links.Links.FirstOrDefault

        If firstLink IsNot Nothing Then
            ' Each label shows the display value of its configured path evaluated on the sample
            ' link, in the same way a diagram label would be built.
            strLinkTextAName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstLink, gr.LinkTextAXPath.Value)
            strLinkTextBName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstLink, gr.LinkTextBXPath.Value)
            strLinkTextDName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstLink, gr.LinkTextDXPath.Value)
            strLinkTextCName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstLink, gr.LinkTextCXPath.Value)
            strLinkTextEName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstLink, gr.LinkTextEXPath.Value)
        Else
            ' "N/A" is shown when the network has no links, since there is nothing to evaluate the
            ' paths on.
            strLinkTextAName.Text = "N/A"
            strLinkTextBName.Text = "N/A"
            strLinkTextDName.Text = "N/A"
            strLinkTextCName.Text = "N/A"
            strLinkTextEName.Text = "N/A"
        End If

        ' With no links, the link text tab is removed and the connector group disabled. Once links
        ' exist, the tab is added back if missing, at the end of the tab list.
        If firstLink Is Nothing Then
            tabTextSets.TabPages.Remove(tabLinkTexts)
            grpLinkTextConnector.Enabled = False
        Else
            If Not tabTextSets.TabPages.Contains(tabLinkTexts) Then
                tabTextSets.TabPages.Add(tabLinkTexts)
            End If
            grpLinkTextConnector.Enabled = True
        End If

        ' The connector sample must come from a link that has at least one source, so links
        ' without sources are skipped. The first source of the first such link is used.
        Dim firstLinkwitsource As TRANSYTDataModel.TRANSYTData.Link = DataFileTransyt.TransytData.Network.Links.Links.Where(Function(x) x.Sources.Sources.Count <> 0).FirstOrDefault()

        If firstLinkwitsource IsNot Nothing Then
            Dim sf = firstLinkwitsource.Sources.Sources.FirstOrDefault()
            strLinkTextConnectorName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, sf, gr.LinkTextConnectorXPath.Value)
        Else
            strLinkTextConnectorName.Text = "N/A"
        End If

        ' Arm samples use the first traffic stream of the first arm only. An arm with zero streams
        ' leaves firstTrafficStream as Nothing.
        Dim firstArm As TRANSYTDataModel.TRANSYTData.Arm = DataFileTransyt.TransytData.Network.Arms.Arms.FirstOrDefault

        Dim firstTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing

        If firstArm IsNot Nothing Then
            firstTrafficStream = firstArm.TrafficStreams.TrafficStreams.FirstOrDefault

        End If

        ' For example, if the first arm has no traffic streams, all four arm labels read "N/A",
        ' but the arm tab below stays visible because an arm exists.
        If firstTrafficStream IsNot Nothing Then
            strArmTextAName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstTrafficStream, gr.ArmTextAXPath.Value)
            strArmTextBName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstTrafficStream, gr.ArmTextBXPath.Value)
            strArmTextCName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstTrafficStream, gr.ArmTextCXPath.Value)
            strArmTextEName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, firstTrafficStream, gr.ArmTextEXPath.Value)
        Else
            strArmTextAName.Text = "N/A"
            strArmTextBName.Text = "N/A"
            strArmTextCName.Text = "N/A"
            strArmTextEName.Text = "N/A"
        End If

        ' The arm tab is removed only when there are no arms. When arms exist and the tab is
        ' missing, it is added back at the end of the tab list and its connector group is enabled.
        If firstArm Is Nothing Then
            tabTextSets.TabPages.Remove(tabArmTexts)
            grpArmTextConnector.Enabled = False
        ElseIf Not tabTextSets.TabPages.Contains(tabArmTexts) Then
            tabTextSets.TabPages.Add(tabArmTexts)
            grpArmTextConnector.Enabled = True
        End If

        ' An arm counts as having sources when its first traffic stream has a source, the source
        ' the connector text is read from below.
        Dim firstArmwithsrcs As TRANSYTDataModel.TRANSYTData.Arm = DataFileTransyt.TransytData.Network.Arms.Arms.Where(Function(x) x.TrafficStreams.TrafficStreams.Count <> 0 AndAlso x.TrafficStreams.TrafficStreams.First().Sources.Sources.Count <> 0).FirstOrDefault()


        ' The arm connector sample is the first source of the first traffic stream on the chosen
        ' arm, the same stream the filter above tested.
        If firstArmwithsrcs IsNot Nothing Then
            Dim sf = firstArmwithsrcs.TrafficStreams.TrafficStreams.FirstOrDefault().Sources.Sources.FirstOrDefault()

            strArmTextConnectorName.Text = Rendering.FlowLabelFactory.GetDisplayValueForPath(dataFile, sf, gr.ArmTextConnectorXPath.Value)
        Else
            strArmTextConnectorName.Text = "N/A"
        End If

        sldLinkQueueWidth.ValueIn = gr.LinkQueueWidth.Value

        sldLinkCtmOccupancyScaler.ValueIn = gr.LinkCtmOccupancyScaler.Value
        sldLinkCtmFlowScaler.ValueIn = gr.LinkCtmFlowScaler.Value

        clrBackground.ValueIn = gr.BackgroundColour.Value
        clrForeground.ValueIn = gr.ForegroundColour.Value

        ' The same stored setting also drives the 3D model checkbox below, so after a fill the two
        ' boxes always show the same state.
        chkScaleBackgroundWithDiagram.Checked = gr.ScaleBackgroundWithDrawing2.Value

        'Common setting for 3d scaling
        chkScale3DModelsWithDiagram.Checked = gr.ScaleBackgroundWithDrawing2.Value


        chkShowLanesOpaque.Checked = gr.ArmLaneOpaque.Value
        chkShowLanesWhite.Checked = gr.ArmLaneColourWhite.Value


        chkStoplineColourOverride.Checked = gr.OverrideStoplineColour.Value
        clrStoplineOverride.ValueIn = gr.StoplineColour.Value
        chkInterpolateValues.Checked = gr.InterpolateValues.Value

        sldSelectionHighlightAlpha.ValueIn = gr.SelectionHighlightAlpha.Value

        ' The text sets are filled last, after both sample passes and inside the same flagged
        ' window as the other controls.
        PopulateTextSets()

        ' The flag is cleared only after every control, including the text sets, has been filled.
        _isInitialized = False
    End Sub


End Class
End Namespace
