' Lays out the diagram options window: a fixed-size tool window whose only direct child is a
' five-page tab control, with further tab controls nested inside the Appearance, Text Sets and
' junk pages. The pages hold several kinds of control. Sliders and colour pickers set sizes,
' widths, opacities and colours. Field pickers with 2D, 3D and Units checkboxes cover link, arm
' and connector texts. Lists hold background images and 3D models. One method builds everything in
' a fixed order: construct every control, suspend layout on every container, set properties and
' parent links block by block, then resume layout and end initialisation of the picture boxes.
' Tooltip text is held by ToolTip1, keyed by control, and the container _components owns ToolTip1
' and ctxFieldSelector.
Namespace TRANSYTNetcon.Netcon
Partial Class frmNetconOptions
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    ''' <summary>
    ''' Builds the whole options window in three phases. First every control is constructed. Then
    ''' each container's layout is suspended and the properties and parent links are set block by
    ''' block. Finally layout resumes from the inner containers outwards. DebuggerStepThrough makes
    ''' a debugger step over this body when stepping into a call to it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeOptionsControls()
        ' The container tracks only the components constructed with it as their argument: ToolTip1
        ' and ctxFieldSelector. Disposing the container disposes both of them.
        Me._components = New System.ComponentModel.Container()
        ' The ContextMenuStrip constructor that takes a container registers the strip with it,
        ' which is why _components is created on the line before. The strip's ImageScalingSize and
        ' Size are set later, in the ctxFieldSelector block, once every container has been
        ' suspended.
        Me.ctxFieldSelector = New System.Windows.Forms.ContextMenuStrip(Me._components)
        ' ToolTip is an extender. Each SetToolTip call below stores text against one control
        ' inside ToolTip1 itself, not in the control. ShowAlways is True, so tips appear even
        ' while this window is not the active one.
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        ' Every control is constructed here before any property is set or any control is given a
        ' parent. That lets a block refer to a control whose own block comes later: TabControlMain
        ' adds tabAppearance before tabAppearance's properties are set. Moving a constructor below
        ' the first use of its control would pass Nothing to Controls.Add.
        Me.chkInterpolateValues = New System.Windows.Forms.CheckBox()
        ' The first few constructions do not follow page order. This slider and
        ' chkInterpolateValues sit on the Data overlays page, the two stopline controls in
        ' GroupBox8, and the two main colour pickers on the General page. Construction order has
        ' no effect on where a control appears, because parents are assigned only further down.
        Me.sldOverlayBoxPowscaler = New FrameworkGui.Controls.AdvancedSlider()
        Me.clrStoplineOverride = New FrameworkGui.Controls.AdvancedColour()
        Me.chkStoplineColourOverride = New System.Windows.Forms.CheckBox()
        Me.clrBackground = New FrameworkGui.Controls.AdvancedColour()
        Me.clrForeground = New FrameworkGui.Controls.AdvancedColour()
        ' TabControlMain is the one control the form adds to its own Controls collection. Every
        ' other visible control reaches the form through it and the containers below it.
        Me.TabControlMain = New System.Windows.Forms.TabControl()
        ' From tabAppearance down to the first Defaults button, the constructions make up the
        ' Appearance tab. It is a nested tab control whose General page holds nine group boxes,
        ' two loose colour pickers and a Defaults button.
        Me.tabAppearance = New System.Windows.Forms.TabPage()
        Me.tabControlAppearance = New System.Windows.Forms.TabControl()
        Me.tabLinkGeneral = New System.Windows.Forms.TabPage()
        ' Group boxes are numbered rather than named, and the numbers follow neither position nor
        ' tab order: GroupBox18 sits bottom-right, GroupBox11 runs along the top. Find a group by
        ' the Text assigned to it in its block further down.
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.sldSelectionHighlightAlpha = New FrameworkGui.Controls.AdvancedSlider()
        Me.GroupBox17 = New System.Windows.Forms.GroupBox()
        Me.sldLocationIDSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLocationSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.sldNodeSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldNodeIDSize = New FrameworkGui.Controls.AdvancedSlider()
        ' The two node cone pickers are built as a pair and share the right half of GroupBox12; of
        ' the two, only the signals picker starts hidden.
        Me.clrNodeSignalsCone = New FrameworkGui.Controls.AdvancedColour()
        Me.clrNodeTrafficCone = New FrameworkGui.Controls.AdvancedColour()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.sldLinkTextSizeName = New FrameworkGui.Controls.AdvancedSlider()
        Me.chkLinkNameShow = New System.Windows.Forms.CheckBox()
        Me.sldLinkIDSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.chkLinkIdShow = New System.Windows.Forms.CheckBox()
        Me.clrLinkID = New FrameworkGui.Controls.AdvancedColour()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.sldLinkWidth = New FrameworkGui.Controls.AdvancedSlider()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.sldArmWidth = New FrameworkGui.Controls.AdvancedSlider()
        Me.chkShowLanesOpaque = New System.Windows.Forms.CheckBox()
        Me.chkShowLanesWhite = New System.Windows.Forms.CheckBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.sldStoplineSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.clrLinkPedArrow = New FrameworkGui.Controls.AdvancedColour()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.chkShowUserArrows = New System.Windows.Forms.CheckBox()
        ' Each of the four Appearance pages gets a Defaults button built the same way, with the
        ' reset image above the caption; this one belongs to the General page.
        Me.cmdDefaultsAPPEARANCEGENERAL = New System.Windows.Forms.Button()
        ' tabLinkStreamConnectors is captioned Connectors. It holds GroupBox15 for link and
        ' traffic stream connectors, GroupBox16 for location connectors, and its own Defaults
        ' button.
        Me.tabLinkStreamConnectors = New System.Windows.Forms.TabPage()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.clrLocationConnector = New FrameworkGui.Controls.AdvancedColour()
        Me.sldLocationConArrowSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLocationConWidth = New FrameworkGui.Controls.AdvancedSlider()
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS = New System.Windows.Forms.Button()
        Me.GroupBox15 = New System.Windows.Forms.GroupBox()
        Me.clrLinkConnector = New FrameworkGui.Controls.AdvancedColour()
        Me.clrLinkConnectorStub = New FrameworkGui.Controls.AdvancedColour()
        Me.sldLinkConArrowSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkConTailSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkConWidth = New FrameworkGui.Controls.AdvancedSlider()
        ' The Data overlays page places everything directly on the page, with no group boxes. It
        ' holds nine sliders (counting sldOverlayBoxPowscaler above), the colour pickers
        ' clrOtherOverlays and clr3dBars, chkInterpolateValues and a Defaults button, thirteen
        ' controls in all.
        Me.tabDataOverlays = New System.Windows.Forms.TabPage()
        Me.clrOtherOverlays = New FrameworkGui.Controls.AdvancedColour()
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS = New System.Windows.Forms.Button()
        Me.clr3dBars = New FrameworkGui.Controls.AdvancedColour()
        Me.sldLinkCtmFlowScaler = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldOverlayBoxAlpha = New FrameworkGui.Controls.AdvancedSlider()
        Me.sld3dQuantityScalingHeight = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldOverlayBoxWidth = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldBladeWidth = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkCtmOccupancyScaler = New FrameworkGui.Controls.AdvancedSlider()
        Me.sld3dQuantityScalingBasesize = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkQueueWidth = New FrameworkGui.Controls.AdvancedSlider()
        ' The Text sizes page holds GroupBox14 with four arm text sliders and a picture,
        ' GroupBox13 with five link text sliders and a picture, and one connector text slider
        ' standing on the page itself.
        Me.tbLinkTextSize = New System.Windows.Forms.TabPage()
        Me.cmdDefaultsTEXTSIZES = New System.Windows.Forms.Button()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        ' PictureBox5 and PictureBox1 are illustrations placed among the letter sliders of their
        ' groups. Neither takes input.
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.sldArmTextSizeB = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldArmTextSizeE = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldArmTextSizeC = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldArmTextSizeA = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldConnectorTextSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.sldLinkTextSizeA = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkTextSizeB = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkTextSizeD = New FrameworkGui.Controls.AdvancedSlider()
        Me.sldLinkTextSizeC = New FrameworkGui.Controls.AdvancedSlider()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.sldLinkTextSizeE = New FrameworkGui.Controls.AdvancedSlider()
        ' tabTexts, captioned Text Sets, stacks a selector strip (grpTextSet, holding a combo
        ' inside Panel1 and two link labels) above a second nested tab control, tabTextSets.
        Me.tabTexts = New System.Windows.Forms.TabPage()
        Me.grpTextSet = New System.Windows.Forms.GroupBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmbTextSet = New System.Windows.Forms.ComboBox()
        ' cmdTextManage and cmdTextSetAdd are LinkLabels despite the cmd prefix. They draw as
        ' underlined link text rather than as push buttons.
        Me.cmdTextManage = New System.Windows.Forms.LinkLabel()
        Me.cmdTextSetAdd = New System.Windows.Forms.LinkLabel()
        ' tabTextSets has three pages: Link Texts, Arm Texts and Connector Texts, added in that
        ' order further down.
        Me.tabTextSets = New System.Windows.Forms.TabControl()
        Me.tabLinkTexts = New System.Windows.Forms.TabPage()
        ' GroupBox1 starts the Link Texts groups. Each link and arm text letter gets six controls:
        ' a Select field button, a narrow companion button captioned with a full stop, a read-only
        ' name box, and 2D, 3D and Units checkboxes. Only the construction order within each group
        ' varies.
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chk3DLinkB = New System.Windows.Forms.CheckBox()
        Me.cmdDropLinkTextBXpath = New System.Windows.Forms.Button()
        Me.cmdLinkTextBXpath = New System.Windows.Forms.Button()
        Me.strLinkTextBName = New System.Windows.Forms.TextBox()
        Me.chkLinkTextBEnabled = New System.Windows.Forms.CheckBox()
        Me.chkLinkTextBUnits = New System.Windows.Forms.CheckBox()
        Me.grpTextE = New System.Windows.Forms.GroupBox()
        ' Text E on the Link Texts page is the only link letter whose controls are placed by a
        ' FlowLayoutPanel rather than by fixed Locations.
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdLinkTextEXpath = New System.Windows.Forms.Button()
        Me.cmdDropLinkTextEXpath = New System.Windows.Forms.Button()
        Me.strLinkTextEName = New System.Windows.Forms.TextBox()
        Me.chkLinkTextEEnabled = New System.Windows.Forms.CheckBox()
        Me.chk3DLinkE = New System.Windows.Forms.CheckBox()
        Me.chkLinkTextEUnits = New System.Windows.Forms.CheckBox()
        Me.grpTextC = New System.Windows.Forms.GroupBox()
        Me.chk3DLinkC = New System.Windows.Forms.CheckBox()
        Me.cmdDropLinkTextCXpath = New System.Windows.Forms.Button()
        Me.cmdLinkTextCXpath = New System.Windows.Forms.Button()
        Me.strLinkTextCName = New System.Windows.Forms.TextBox()
        Me.chkLinkTextCEnabled = New System.Windows.Forms.CheckBox()
        Me.chkLinkTextCUnits = New System.Windows.Forms.CheckBox()
        ' PictureBoxLinkTexts sits in the middle of the Link Texts page, framed by the letter
        ' groups above and below it.
        Me.PictureBoxLinkTexts = New System.Windows.Forms.PictureBox()
        Me.grpTextA = New System.Windows.Forms.GroupBox()
        Me.chk3DLinkA = New System.Windows.Forms.CheckBox()
        Me.cmdDropLinkTextAXpath = New System.Windows.Forms.Button()
        Me.cmdLinkTextAXpath = New System.Windows.Forms.Button()
        Me.strLinkTextAName = New System.Windows.Forms.TextBox()
        Me.chkLinkTextAEnabled = New System.Windows.Forms.CheckBox()
        Me.chkLinkTextAUnits = New System.Windows.Forms.CheckBox()
        Me.grpTextD = New System.Windows.Forms.GroupBox()
        Me.chk3DLinkD = New System.Windows.Forms.CheckBox()
        Me.cmdDropLinkTextDXpath = New System.Windows.Forms.Button()
        Me.cmdLinkTextDXpath = New System.Windows.Forms.Button()
        Me.chkLinkTextDEnabled = New System.Windows.Forms.CheckBox()
        Me.chkLinkTextDUnits = New System.Windows.Forms.CheckBox()
        Me.strLinkTextDName = New System.Windows.Forms.TextBox()
        ' tabArmTexts holds four letter groups shaped like the link ones, plus a picture. None of
        ' its groups uses a flow panel, so every control there is placed by its Location.
        Me.tabArmTexts = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chk3DStreamC = New System.Windows.Forms.CheckBox()
        Me.cmdDropArmTextCXpath = New System.Windows.Forms.Button()
        Me.cmdArmTextCXpath = New System.Windows.Forms.Button()
        Me.strArmTextCName = New System.Windows.Forms.TextBox()
        Me.chkArmTextCEnabled = New System.Windows.Forms.CheckBox()
        Me.chkArmTextCUnits = New System.Windows.Forms.CheckBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chk3DStreamA = New System.Windows.Forms.CheckBox()
        Me.cmdDropArmTextAXpath = New System.Windows.Forms.Button()
        Me.cmdArmTextAXpath = New System.Windows.Forms.Button()
        Me.chkArmTextAEnabled = New System.Windows.Forms.CheckBox()
        Me.chkArmTextAUnits = New System.Windows.Forms.CheckBox()
        Me.strArmTextAName = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chk3DStreamB = New System.Windows.Forms.CheckBox()
        Me.cmdDropArmTextBXpath = New System.Windows.Forms.Button()
        Me.cmdArmTextBXpath = New System.Windows.Forms.Button()
        Me.strArmTextBName = New System.Windows.Forms.TextBox()
        Me.chkArmTextBEnabled = New System.Windows.Forms.CheckBox()
        Me.chkArmTextBUnits = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.chk3DStreamE = New System.Windows.Forms.CheckBox()
        Me.cmdDropArmTextEXpath = New System.Windows.Forms.Button()
        Me.cmdArmTextEXpath = New System.Windows.Forms.Button()
        Me.strArmTextEName = New System.Windows.Forms.TextBox()
        Me.chkArmTextEEnabled = New System.Windows.Forms.CheckBox()
        Me.chkArmTextEUnits = New System.Windows.Forms.CheckBox()
        ' tabConnectorTexts holds one group for link connectors and one for arm connectors. Each
        ' wraps a FlowLayoutPanel with five controls: Select field, its companion button, the name
        ' box, 2D and Units.
        Me.tabConnectorTexts = New System.Windows.Forms.TabPage()
        Me.grpArmTextConnector = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel3 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdArmTextConnectorXpath = New System.Windows.Forms.Button()
        Me.cmdDropArmTextConnectorXpath = New System.Windows.Forms.Button()
        Me.strArmTextConnectorName = New System.Windows.Forms.TextBox()
        Me.chkArmTextConnectorEnabled = New System.Windows.Forms.CheckBox()
        Me.chkArmTextConnectorUnits = New System.Windows.Forms.CheckBox()
        Me.grpLinkTextConnector = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.cmdLinkTextConnectorXpath = New System.Windows.Forms.Button()
        Me.cmdDropLinkTextConnectorXpath = New System.Windows.Forms.Button()
        Me.strLinkTextConnectorName = New System.Windows.Forms.TextBox()
        Me.chkLinkTextConnectorEnabled = New System.Windows.Forms.CheckBox()
        Me.chkLinkTextConnectorUnits = New System.Windows.Forms.CheckBox()
        ' The Backgrounds page has these parts: a list of images with Add, Remove, Remove all and
        ' Export buttons, a preview box, an opacity slider, a tint picker, a scale checkbox, and
        ' an information icon with a text line.
        Me.tabBackgrounds = New System.Windows.Forms.TabPage()
        Me.cmdRemAllBkGnd = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmdExportBkGnd = New System.Windows.Forms.Button()
        Me.clrBackgroundTint = New FrameworkGui.Controls.AdvancedColour()
        Me.chkScaleBackgroundWithDiagram = New System.Windows.Forms.CheckBox()
        Me.sldBackgroundAlpha = New FrameworkGui.Controls.AdvancedSlider()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pictPrevBkGnd = New System.Windows.Forms.PictureBox()
        Me.cmdRemBkGnd = New System.Windows.Forms.Button()
        Me.cmdAddBkGnd = New System.Windows.Forms.Button()
        Me.listBkGnd = New System.Windows.Forms.ListBox()
        ' tbModels is the 3D Models page. It holds an information line, a read-only folder path
        ' with a folder button, a scale checkbox, and a list of models with Add and Remove
        ' buttons.
        Me.tbModels = New System.Windows.Forms.TabPage()
        Me.chkScale3DModelsWithDiagram = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmdSet3DModelsFolder = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txt3DModelsFolder = New System.Windows.Forms.TextBox()
        Me.listModels = New System.Windows.Forms.ListBox()
        Me.cmdAddModel = New System.Windows.Forms.Button()
        Me.cmdRemModel = New System.Windows.Forms.Button()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        ' tabJunk, captioned (JUNK), holds TabControlJunk with a single page, tbArmGeneral.
        Me.tabJunk = New System.Windows.Forms.TabPage()
        Me.TabControlJunk = New System.Windows.Forms.TabControl()
        Me.tbArmGeneral = New System.Windows.Forms.TabPage()
        ' clrArmArrow and the eleven constructions after it all become children of tbArmGeneral.
        Me.clrArmArrow = New FrameworkGui.Controls.AdvancedColour()
        Me.chkArmShowName = New System.Windows.Forms.CheckBox()
        Me.sldArmIDSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.chkLinkArrowsShow = New System.Windows.Forms.CheckBox()
        Me.clrLinkConFlowCone = New FrameworkGui.Controls.AdvancedColour()
        Me.clrLinkNormalArrow = New FrameworkGui.Controls.AdvancedColour()
        Me.clrArmPedArrow = New FrameworkGui.Controls.AdvancedColour()
        Me.sldLinkArrowSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.clrArmID = New FrameworkGui.Controls.AdvancedColour()
        Me.chkArmShowArrows = New System.Windows.Forms.CheckBox()
        Me.chkArmShowID = New System.Windows.Forms.CheckBox()
        Me.sldArmArrowSize = New FrameworkGui.Controls.AdvancedSlider()
        Me.clrArmFlowConeColour = New FrameworkGui.Controls.AdvancedColour()
        ' FieldSelectContextMenu1 is constructed without the _components argument, unlike
        ' ctxFieldSelector, so the container does not track it.
        Me.FieldSelectContextMenu1 = New Global.Diagram.Menus.FieldSelectionMenu()
        ' Each SuspendLayout here holds back layout on one container while its children are added,
        ' moved and sized further down. Every container suspended in this list has a matching
        ' ResumeLayout in the block at the end of the method. A container left suspended without
        ' its match would not lay out again, so a new panel or group box needs an entry in both
        ' lists.
        Me.TabControlMain.SuspendLayout()
        ' Suspends run down the tree: each tab control, then its pages, then the group boxes on
        ' those pages. The resumes at the end walk the same list in the same sequence.
        Me.tabAppearance.SuspendLayout()
        Me.tabControlAppearance.SuspendLayout()
        Me.tabLinkGeneral.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.GroupBox12.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        ' These are the Connectors page and both its group boxes. The Defaults button beside them
        ' is not a container and needs no suspend.
        Me.tabLinkStreamConnectors.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        ' The Data overlays page holds no containers of its own, so this one call covers all
        ' thirteen controls on it.
        Me.tabDataOverlays.SuspendLayout()
        ' The Text sizes page and its two group boxes, with the BeginInit for each group's picture
        ' placed next to that group's suspend.
        Me.tbLinkTextSize.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        ' PictureBox implements ISupportInitialize. BeginInit holds the box's own initialisation
        ' until the matching EndInit near the end of the method. All seven picture boxes are
        ' bracketed this way, and the two lists must stay in step when a picture box is added or
        ' removed.
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox13.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        ' The Text Sets tab nests deepest. It runs tabTexts, grpTextSet, Panel1, then tabTextSets,
        ' its three pages, their group boxes and the flow panels inside them.
        Me.tabTexts.SuspendLayout()
        Me.grpTextSet.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tabTextSets.SuspendLayout()
        Me.tabLinkTexts.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpTextE.SuspendLayout()
        ' FlowLayoutPanel1 is suspended separately from grpTextE around it. Suspending a parent
        ' does not hold back layout inside its child containers, so each container needs its own
        ' call.
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.grpTextC.SuspendLayout()
        CType(Me.PictureBoxLinkTexts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTextA.SuspendLayout()
        Me.grpTextD.SuspendLayout()
        Me.tabArmTexts.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tabConnectorTexts.SuspendLayout()
        Me.grpArmTextConnector.SuspendLayout()
        Me.FlowLayoutPanel3.SuspendLayout()
        Me.grpLinkTextConnector.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        ' Two picture boxes sit on the Backgrounds page, the info icon and the preview, so two
        ' BeginInit calls follow its suspend.
        Me.tabBackgrounds.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictPrevBkGnd, System.ComponentModel.ISupportInitialize).BeginInit()
        ' The 3D Models page has one picture box, the info icon, bracketed by BeginInit in the
        ' same way.
        Me.tbModels.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        ' The junk tab nests a page, a tab control and another page, each suspended in turn.
        Me.tabJunk.SuspendLayout()
        Me.TabControlJunk.SuspendLayout()
        Me.tbArmGeneral.SuspendLayout()
        ' The form itself is suspended after all its containers and resumed last. Nothing on the
        ' form lays out until every block above has run.
        Me.SuspendLayout()
        '
        'ctxFieldSelector
        '
        Me.ctxFieldSelector.ImageScalingSize = New System.Drawing.Size(20, 20)
        ' Name is a string stored on the component, separate from the field of the same name.
        ' Every block below pairs a field with a matching Name string, so renaming a control means
        ' changing both.
        Me.ctxFieldSelector.Name = "ctxFieldSelector"
        ' 61 x 4 is the size of the strip with no items. A ContextMenuStrip resizes itself to its
        ' items when it is shown.
        Me.ctxFieldSelector.Size = New System.Drawing.Size(61, 4)
        '
        'ToolTip1
        '
        Me.ToolTip1.ShowAlways = True
        '
        'chkInterpolateValues
        '
        Me.chkInterpolateValues.Location = New System.Drawing.Point(29, 22)
        ' A Margin is read by layout engines such as the flow panels further down. On a page where
        ' controls have fixed Locations it does not move the checkbox.
        Me.chkInterpolateValues.Margin = New System.Windows.Forms.Padding(4)
        Me.chkInterpolateValues.Name = "chkInterpolateValues"
        ' No AutoSize is set, so the box keeps this 304 x 26 area whatever the caption length,
        ' spanning x 29 to 333.
        Me.chkInterpolateValues.Size = New System.Drawing.Size(304, 26)
        ' Keyboard order on the Data overlays page: Basesize 0, Height 1, QueueWidth 22, Occupancy
        ' 23, FlowScaler 25, Blade 72, Alpha 122, Powscaler 123, OverlayBoxWidth 124, this
        ' checkbox 125, clr3dBars 126, Defaults 127, clrOtherOverlays 128. The checkbox at the top
        ' of the page is therefore reached tenth.
        Me.chkInterpolateValues.TabIndex = 125
        Me.chkInterpolateValues.Text = "Interpolate between timesteps during animations"
        ' The tip text lives in ToolTip1 keyed by this checkbox. Renaming or replacing the
        ' checkbox needs this call updated with it.
        Me.ToolTip1.SetToolTip(Me.chkInterpolateValues, "Gives smoother animations by interpolating between timestep values")
        '
        'sldOverlayBoxPowscaler
        '
        Me.sldOverlayBoxPowscaler.Caption = "Value Comparison Ramp"
        ' Every slider on the data overlays page uses LabelWidth 180, x 20 and width 340, so their
        ' tracks start at the same x and form one column. A new slider on that page needs the same
        ' three values to line up.
        Me.sldOverlayBoxPowscaler.LabelWidth = 180
        ' This is the sixth row of the slider column, 24 px below sldOverlayBoxAlpha at 171. The
        ' larger gap down to sld3dQuantityScalingBasesize at 241 separates the overlay sliders
        ' from the 3D bar sliders.
        Me.sldOverlayBoxPowscaler.Location = New System.Drawing.Point(20, 195)
        Me.sldOverlayBoxPowscaler.Margin = New System.Windows.Forms.Padding(4)
        ' Max 5 is shared with sldBladeWidth and sld3dQuantityScalingBasesize on the same page.
        Me.sldOverlayBoxPowscaler.Max = 5.0R
        ' The range is 0.001 to 5. The lower bound sits above zero, so zero can never be chosen
        ' for this setting. ValueIn starts at that lower bound.
        Me.sldOverlayBoxPowscaler.Min = 0.001R
        Me.sldOverlayBoxPowscaler.Name = "sldOverlayBoxPowscaler"
        ' Scaler is 100 on this slider, as on most sliders on the form. Only sldArmWidth,
        ' sldStoplineSize, sldArmIDSize and sldArmArrowSize use 200.
        Me.sldOverlayBoxPowscaler.Scaler = 100
        Me.sldOverlayBoxPowscaler.Size = New System.Drawing.Size(340, 28)
        ' TabIndex 123 puts this slider right after sldOverlayBoxAlpha (122) and before
        ' sldOverlayBoxWidth (124), although Width sits above both on screen.
        Me.sldOverlayBoxPowscaler.TabIndex = 123
        Me.ToolTip1.SetToolTip(Me.sldOverlayBoxPowscaler, "Controls sensitivity of value comparison overlay")
        Me.sldOverlayBoxPowscaler.ValueIn = 0.001R
        ' Every slider in this method sets ValueLabelVisible False, so a new slider that leaves it
        ' out would look different from the rest.
        Me.sldOverlayBoxPowscaler.ValueLabelVisible = False
        '
        'clrStoplineOverride
        '
        Me.clrStoplineOverride.AutoSize = True
        ' The caption is empty because this picker is labelled by chkStoplineColourOverride to its
        ' left. That checkbox runs from x 10 to 116 (10 + 106), and the picker starts at 125.
        Me.clrStoplineOverride.Caption = ""
        ' Font is an ambient property in Windows Forms, so a control without its own Font takes
        ' its parent's. GroupBox8 is bold, so the controls inside it set Tahoma 8.25 Regular
        ' explicitly. Without that line this control's text would turn bold. Every control inside
        ' a bold group box on this form follows the same pattern.
        Me.clrStoplineOverride.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y 53 lines the picker up with chkStoplineColourOverride at 54. At 25 px tall it ends at
        ' 78, one pixel inside GroupBox8's 79 px height.
        Me.clrStoplineOverride.Location = New System.Drawing.Point(125, 53)
        Me.clrStoplineOverride.Margin = New System.Windows.Forms.Padding(4)
        Me.clrStoplineOverride.Name = "clrStoplineOverride"
        ' 36 x 25 holds only the swatch, because the caption is empty. Compare 147 x 28 for
        ' clrBackground, which carries a caption.
        Me.clrStoplineOverride.Size = New System.Drawing.Size(36, 25)
        ' TabIndex 121 follows the checkbox's 120, so Tab goes from the override checkbox straight
        ' to its colour.
        Me.clrStoplineOverride.TabIndex = 121
        ' This tip and the tip on chkStoplineColourOverride describe the same setting; edit them
        ' together.
        Me.ToolTip1.SetToolTip(Me.clrStoplineOverride, "Colour to use for all stoplines, regardless of link/stream type")
        '
        'chkStoplineColourOverride
        '
        Me.chkStoplineColourOverride.AutoSize = True
        Me.chkStoplineColourOverride.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y 54 puts the checkbox 3 px below sldStoplineSize, which spans y 18 to 51 (18 + 33).
        Me.chkStoplineColourOverride.Location = New System.Drawing.Point(10, 54)
        Me.chkStoplineColourOverride.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkStoplineColourOverride.Name = "chkStoplineColourOverride"
        Me.chkStoplineColourOverride.Size = New System.Drawing.Size(106, 17)
        Me.chkStoplineColourOverride.TabIndex = 120
        ' The trailing colon leads into clrStoplineOverride on the same row, which has no caption
        ' of its own.
        Me.chkStoplineColourOverride.Text = "Override Colour:"
        Me.ToolTip1.SetToolTip(Me.chkStoplineColourOverride, "Tick to use a single colour for all stoplines, regardless of link/stream type")
        '
        'clrBackground
        '
        Me.clrBackground.AutoSize = True
        ' AutoSize is True on every AdvancedColour in this method. Each container holding one is
        ' among those given a PerformLayout when layout resumes at the end.
        Me.clrBackground.Caption = "Background Colour"
        ' The two main colour pickers stand on the General page itself, below GroupBox12 (which
        ' ends at y 289) and left of GroupBox17 at x 166. At width 147 they end at x 156.
        Me.clrBackground.Location = New System.Drawing.Point(9, 296)
        Me.clrBackground.Margin = New System.Windows.Forms.Padding(4)
        Me.clrBackground.Name = "clrBackground"
        Me.clrBackground.Size = New System.Drawing.Size(147, 28)
        ' Keyboard order on the General page: clrBackground 26, Defaults 117, clrForeground 119,
        ' then GroupBox6 127, GroupBox7 128, GroupBox8 129, GroupBox9 130, GroupBox10 131,
        ' GroupBox11 132, GroupBox12 133, GroupBox17 134 and GroupBox18 135. The background picker
        ' at the bottom-left is the first stop.
        Me.clrBackground.TabIndex = 26
        ' Six controls get tooltips in this method: chkInterpolateValues, sldOverlayBoxPowscaler,
        ' the stopline checkbox and picker, and the background and foreground pickers.
        Me.ToolTip1.SetToolTip(Me.clrBackground, "Main background colour")
        '
        'clrForeground
        '
        Me.clrForeground.AutoSize = True
        Me.clrForeground.Caption = "Foreground Colour"
        ' The picker sits 26 px below clrBackground, making a two-row stack at y 296 and 322. The
        ' upper row starts level with the top of GroupBox17 at 296.
        Me.clrForeground.Location = New System.Drawing.Point(9, 322)
        Me.clrForeground.Margin = New System.Windows.Forms.Padding(4)
        Me.clrForeground.Name = "clrForeground"
        Me.clrForeground.Size = New System.Drawing.Size(147, 28)
        ' TabIndex 119 places this picker after the Defaults button (117) in keyboard order, even
        ' though the button sits at the far right of the page.
        Me.clrForeground.TabIndex = 119
        Me.ToolTip1.SetToolTip(Me.clrForeground, "Colour of any items that cannot be set individually")
        '
        'TabControlMain
        '
        Me.TabControlMain.Controls.Add(Me.tabAppearance)
        ' The order of these Controls.Add calls sets the order of the tabs: Appearance, Text Sets,
        ' Backgrounds, 3D Models, then (JUNK). TabIndex on a TabPage does not reorder tabs. That
        ' is why tabTexts can carry 13 and tabBackgrounds 2 while Text Sets still comes second.
        Me.TabControlMain.Controls.Add(Me.tabTexts)
        Me.TabControlMain.Controls.Add(Me.tabBackgrounds)
        Me.TabControlMain.Controls.Add(Me.tbModels)
        Me.TabControlMain.Controls.Add(Me.tabJunk)
        ' At (12, 6) the tab control leaves a 12 px margin on the left of the client area and 6 px
        ' above.
        Me.TabControlMain.Location = New System.Drawing.Point(12, 6)
        ' Multiline lets the headers wrap onto a second row if the five tabs no longer fit in 546
        ' px. A second row would push every page down and shrink it by that row's height.
        Me.TabControlMain.Multiline = True
        Me.TabControlMain.Name = "TabControlMain"
        ' For a TabControl, Padding is a Point giving the space around each tab's text. With (6,
        ' 5) these headers are taller than those of the inner tab controls, which use the default.
        ' As a result, pages here start at y 26, while pages in tabControlAppearance, tabTextSets
        ' and TabControlJunk start at y 22.
        Me.TabControlMain.Padding = New System.Drawing.Point(6, 5)
        ' SelectedIndex 0 opens the window on Appearance, the first page added. Code that selects
        ' another tab has to run after this method, or it is overwritten here.
        Me.TabControlMain.SelectedIndex = 0
        ' The window's ClientSize is 564 x 442. With this control at (12, 6) and sized 546 x 430,
        ' its right edge is at 558 and its bottom at 436, leaving 6 px clear on the right and
        ' below.
        Me.TabControlMain.Size = New System.Drawing.Size(546, 430)
        ' As the form's only direct child, TabControlMain has no siblings to be ordered against,
        ' so its TabIndex of 1 decides nothing on this form.
        Me.TabControlMain.TabIndex = 1
        '
        'tabAppearance
        '
        Me.tabAppearance.Controls.Add(Me.tabControlAppearance)
        ' A TabControl sets each page's bounds to its own display area, so this Location and the
        ' Size below follow from TabControlMain rather than choosing anything. The width is 538 =
        ' 546 - 4 - 4, and the height is 400 = 430 - 26 - 4 after the taller headers.
        Me.tabAppearance.Location = New System.Drawing.Point(4, 26)
        Me.tabAppearance.Name = "tabAppearance"
        ' Padding on a page reserves space only for docked children. tabControlAppearance is
        ' placed at a fixed point, so this padding does not shift it.
        Me.tabAppearance.Padding = New System.Windows.Forms.Padding(3)
        Me.tabAppearance.Size = New System.Drawing.Size(538, 400)
        Me.tabAppearance.TabIndex = 0
        Me.tabAppearance.Text = "Appearance"
        ' With visual styles on, the page paints the themed tab-page background instead of its
        ' BackColor. Every TabPage in this method sets the same flag.
        Me.tabAppearance.UseVisualStyleBackColor = True
        '
        'tabControlAppearance
        '
        Me.tabControlAppearance.Controls.Add(Me.tabLinkGeneral)
        ' The same rule as for the main tabs applies here. The add order gives General,
        ' Connectors, Data overlays, Text sizes, even though those pages carry TabIndex 0, 4, 5
        ' and 2.
        Me.tabControlAppearance.Controls.Add(Me.tabLinkStreamConnectors)
        Me.tabControlAppearance.Controls.Add(Me.tabDataOverlays)
        Me.tabControlAppearance.Controls.Add(Me.tbLinkTextSize)
        ' At (3, 18) and width 529, the nested tab control ends at x 532, leaving 6 px free on the
        ' right of the 538 px page.
        Me.tabControlAppearance.Location = New System.Drawing.Point(3, 18)
        Me.tabControlAppearance.Name = "tabControlAppearance"
        ' SelectedIndex 0 makes General the page shown first inside Appearance.
        Me.tabControlAppearance.SelectedIndex = 0
        ' Pages in this control come out at 521 x 360: 521 = 529 - 8 and 360 = 386 - 22 - 4.
        Me.tabControlAppearance.Size = New System.Drawing.Size(529, 386)
        Me.tabControlAppearance.TabIndex = 3
        '
        'tabLinkGeneral
        '
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox18)
        Me.tabLinkGeneral.Controls.Add(Me.clrForeground)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox17)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox12)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox11)
        Me.tabLinkGeneral.Controls.Add(Me.clrBackground)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox10)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox9)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox8)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox7)
        Me.tabLinkGeneral.Controls.Add(Me.GroupBox6)
        Me.tabLinkGeneral.Controls.Add(Me.cmdDefaultsAPPEARANCEGENERAL)
        ' Right edges on this page line up at x 510. GroupBox11 ends there (17 + 493), as do
        ' GroupBox8, GroupBox6 and GroupBox18 (340 + 170) and the Defaults button (440 + 70).
        Me.tabLinkGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabLinkGeneral.Name = "tabLinkGeneral"
        ' Padding matters only for docked children, and nothing on this page is docked.
        Me.tabLinkGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLinkGeneral.Size = New System.Drawing.Size(521, 360)
        Me.tabLinkGeneral.TabIndex = 0
        Me.tabLinkGeneral.Text = "General"
        Me.tabLinkGeneral.UseVisualStyleBackColor = True
        '
        'GroupBox18
        '
        Me.GroupBox18.Controls.Add(Me.sldSelectionHighlightAlpha)
        ' GroupBox18's heading uses Tahoma 7.8 pt, while the other group headings on this page use
        ' 8.25 pt. Its slider sets 8.25 Regular itself, so only the heading is smaller.
        Me.GroupBox18.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox18 sits 7 px below GroupBox6, which ends at y 231 (184 + 47). At 50 px tall it
        ' ends at y 288, one pixel above GroupBox12's bottom edge at 289 across the page.
        Me.GroupBox18.Location = New System.Drawing.Point(340, 238)
        ' Margin 2 and Padding 2 appear on this group box only; the other group boxes keep the
        ' defaults. Its slider is placed at a fixed point, so the padding does not move it.
        Me.GroupBox18.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Padding = New System.Windows.Forms.Padding(2)
        ' The same 170 px width as GroupBox8 and GroupBox6 above makes a right-hand column of
        ' three stacked groups.
        Me.GroupBox18.Size = New System.Drawing.Size(170, 50)
        ' TabIndex 135 is the highest on the General page, so this group's slider is the last
        ' keyboard stop there.
        Me.GroupBox18.TabIndex = 135
        ' TabStop False keeps the group box itself out of the Tab sequence, and focus passes to
        ' the controls inside it. Every group box in this method sets it.
        Me.GroupBox18.TabStop = False
        Me.GroupBox18.Text = "Selected item highlighting"
        '
        'sldSelectionHighlightAlpha
        '
        Me.sldSelectionHighlightAlpha.AllowDrop = True
        ' Only this slider and sldStoplineSize set AutoSize among all the sliders. Both are
        ' recorded 33 px tall, against 25 or 28 for the others.
        Me.sldSelectionHighlightAlpha.AutoSize = True
        Me.sldSelectionHighlightAlpha.Caption = "Opacity"
        Me.sldSelectionHighlightAlpha.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldSelectionHighlightAlpha.LabelWidth = 70
        ' x 0 with width 170 makes the slider span the full group box. y 14 puts it below the
        ' heading, and it ends at 47 inside the 50 px height.
        Me.sldSelectionHighlightAlpha.Location = New System.Drawing.Point(0, 14)
        Me.sldSelectionHighlightAlpha.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldSelectionHighlightAlpha.Max = 255.0R
        ' 255 is the largest value an 8-bit alpha channel holds. The floor of 80 keeps this slider
        ' from going below about 31 percent opacity (80 / 255 is roughly 0.31). ValueIn starts at
        ' that floor.
        Me.sldSelectionHighlightAlpha.Min = 80.0R
        Me.sldSelectionHighlightAlpha.Name = "sldSelectionHighlightAlpha"
        Me.sldSelectionHighlightAlpha.Scaler = 100
        Me.sldSelectionHighlightAlpha.Size = New System.Drawing.Size(170, 33)
        Me.sldSelectionHighlightAlpha.TabIndex = 119
        Me.sldSelectionHighlightAlpha.ValueIn = 80.0R
        Me.sldSelectionHighlightAlpha.ValueLabelVisible = False
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.sldLocationIDSize)
        Me.GroupBox17.Controls.Add(Me.sldLocationSize)
        Me.GroupBox17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox17 ends at y 350 (296 + 54), level with the bottom of the Defaults button (310 +
        ' 40).
        Me.GroupBox17.Location = New System.Drawing.Point(166, 296)
        Me.GroupBox17.Name = "GroupBox17"
        ' At 257 wide, GroupBox17 ends at x 423, 17 px short of the Defaults button at 440 on the
        ' same rows.
        Me.GroupBox17.Size = New System.Drawing.Size(257, 54)
        ' TabIndex 134 makes Matrix Locations the second-to-last group reached from the keyboard,
        ' just before Selected item highlighting.
        Me.GroupBox17.TabIndex = 134
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Matrix Locations"
        '
        'sldLocationIDSize
        '
        Me.sldLocationIDSize.Caption = "ID Size"
        ' Set Regular so that it does not inherit the bold font of GroupBox17.
        Me.sldLocationIDSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 45 here and 30 on sldLocationSize follow the lengths of their captions, ID
        ' Size and Size.
        Me.sldLocationIDSize.LabelWidth = 45
        ' x 122 starts this slider 6 px after sldLocationSize, which ends at 116 (9 + 107). At
        ' width 127 it ends at 249, inside the 257 px group.
        Me.sldLocationIDSize.Location = New System.Drawing.Point(122, 18)
        Me.sldLocationIDSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        ' The range is 4 to 50, against 4 to 60 for sldLocationSize beside it. Both start at 4.
        Me.sldLocationIDSize.Max = 50.0R
        Me.sldLocationIDSize.Min = 4.0R
        Me.sldLocationIDSize.Name = "sldLocationIDSize"
        Me.sldLocationIDSize.Scaler = 100
        Me.sldLocationIDSize.Size = New System.Drawing.Size(127, 28)
        ' TabIndex 4 against 3 on sldLocationSize means the keyboard visits Size and then ID Size,
        ' left to right.
        Me.sldLocationIDSize.TabIndex = 4
        Me.sldLocationIDSize.ValueIn = 4.0R
        Me.sldLocationIDSize.ValueLabelVisible = False
        '
        'sldLocationSize
        '
        Me.sldLocationSize.Caption = "Size"
        Me.sldLocationSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLocationSize.LabelWidth = 30
        ' Both location sliders share y 18, forming one row inside the 54 px group that ends at 46
        ' (18 + 28).
        Me.sldLocationSize.Location = New System.Drawing.Point(9, 18)
        Me.sldLocationSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLocationSize.Max = 60.0R
        Me.sldLocationSize.Min = 4.0R
        Me.sldLocationSize.Name = "sldLocationSize"
        Me.sldLocationSize.Scaler = 100
        Me.sldLocationSize.Size = New System.Drawing.Size(107, 28)
        Me.sldLocationSize.TabIndex = 3
        Me.sldLocationSize.ValueIn = 4.0R
        Me.sldLocationSize.ValueLabelVisible = False
        '
        'GroupBox12
        '
        Me.GroupBox12.Controls.Add(Me.sldNodeSize)
        Me.GroupBox12.Controls.Add(Me.sldNodeIDSize)
        Me.GroupBox12.Controls.Add(Me.clrNodeSignalsCone)
        Me.GroupBox12.Controls.Add(Me.clrNodeTrafficCone)
        Me.GroupBox12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The left column ends at x 334: GroupBox12 (17 + 317) and GroupBox9 (170 + 164). The
        ' narrower GroupBox10 and GroupBox7 end at 164 (17 + 147).
        Me.GroupBox12.Location = New System.Drawing.Point(17, 211)
        Me.GroupBox12.Name = "GroupBox12"
        ' GroupBox12 spans x 17 to 334 and y 211 to 289. clrBackground starts 7 px below it at y
        ' 296.
        Me.GroupBox12.Size = New System.Drawing.Size(317, 78)
        ' TabIndex 133 comes just before GroupBox17 (134) and GroupBox18 (135), the other groups
        ' in the lower part of the page.
        Me.GroupBox12.TabIndex = 133
        Me.GroupBox12.TabStop = False
        Me.GroupBox12.Text = "Nodes"
        '
        'sldNodeSize
        '
        Me.sldNodeSize.Caption = "Size"
        Me.sldNodeSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 50 is shared by both node sliders in the left half of the group.
        Me.sldNodeSize.LabelWidth = 50
        ' The node sliders stack at y 20 and 45 in the left half of the group, each 150 wide.
        Me.sldNodeSize.Location = New System.Drawing.Point(0, 20)
        Me.sldNodeSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldNodeSize.Max = 30.0R
        Me.sldNodeSize.Min = 2.0R
        Me.sldNodeSize.Name = "sldNodeSize"
        Me.sldNodeSize.Scaler = 100
        Me.sldNodeSize.Size = New System.Drawing.Size(150, 28)
        ' TabIndex 8 against 7 on sldNodeIDSize means ID Size is reached before Size, although
        ' Size sits above it. The two pickers follow at 10 and 11.
        Me.sldNodeSize.TabIndex = 8
        Me.sldNodeSize.ValueIn = 2.0R
        Me.sldNodeSize.ValueLabelVisible = False
        '
        'sldNodeIDSize
        '
        Me.sldNodeIDSize.Caption = "ID Size"
        Me.sldNodeIDSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldNodeIDSize.LabelWidth = 50
        Me.sldNodeIDSize.Location = New System.Drawing.Point(0, 45)
        Me.sldNodeIDSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        ' The ID size runs 0.2 to 1, ten times smaller at the low end than sldNodeSize's 2 to 30.
        ' It is the only size slider on the page whose whole range lies below 1, so a value cannot
        ' be carried from one node slider to the other unchanged.
        Me.sldNodeIDSize.Max = 1.0R
        Me.sldNodeIDSize.Min = 0.2R
        Me.sldNodeIDSize.Name = "sldNodeIDSize"
        Me.sldNodeIDSize.Scaler = 100
        Me.sldNodeIDSize.Size = New System.Drawing.Size(150, 28)
        Me.sldNodeIDSize.TabIndex = 7
        Me.sldNodeIDSize.ValueIn = 0.2R
        Me.sldNodeIDSize.ValueLabelVisible = False
        '
        'clrNodeSignalsCone
        '
        Me.clrNodeSignalsCone.AutoSize = True
        Me.clrNodeSignalsCone.Caption = "Controller Cones colour"
        Me.clrNodeSignalsCone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clrNodeSignalsCone.Location = New System.Drawing.Point(148, 45)
        Me.clrNodeSignalsCone.Margin = New System.Windows.Forms.Padding(4)
        Me.clrNodeSignalsCone.Name = "clrNodeSignalsCone"
        Me.clrNodeSignalsCone.Size = New System.Drawing.Size(169, 28)
        ' TabIndex 11 follows the traffic picker's 10. A hidden control cannot take focus, so Tab
        ' passes this picker while Visible is False.
        Me.clrNodeSignalsCone.TabIndex = 11
        ' Starts hidden. If shown, it sits directly below clrNodeTrafficCone (y 45 against 20).
        ' Both span x 148 to 317 (148 + 169), the full width of GroupBox12.
        Me.clrNodeSignalsCone.Visible = False
        '
        'clrNodeTrafficCone
        '
        Me.clrNodeTrafficCone.AutoSize = True
        Me.clrNodeTrafficCone.Caption = "Nodes Cones colour"
        Me.clrNodeTrafficCone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y 20 puts the traffic cone picker on the same row as sldNodeSize, with the signals
        ' picker reserved for the row below.
        Me.clrNodeTrafficCone.Location = New System.Drawing.Point(148, 20)
        Me.clrNodeTrafficCone.Margin = New System.Windows.Forms.Padding(4)
        Me.clrNodeTrafficCone.Name = "clrNodeTrafficCone"
        Me.clrNodeTrafficCone.Size = New System.Drawing.Size(169, 28)
        Me.clrNodeTrafficCone.TabIndex = 10
        '
        'GroupBox11
        '
        Me.GroupBox11.Controls.Add(Me.sldLinkTextSizeName)
        Me.GroupBox11.Controls.Add(Me.chkLinkNameShow)
        Me.GroupBox11.Controls.Add(Me.sldLinkIDSize)
        Me.GroupBox11.Controls.Add(Me.chkLinkIdShow)
        Me.GroupBox11.Controls.Add(Me.clrLinkID)
        Me.GroupBox11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox11 is the top band of the page, from y 16 to 92 (16 + 76). GroupBox10 and
        ' GroupBox9 start 6 px below it at 98.
        Me.GroupBox11.Location = New System.Drawing.Point(17, 16)
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.Size = New System.Drawing.Size(493, 76)
        Me.GroupBox11.TabIndex = 132
        Me.GroupBox11.TabStop = False
        Me.GroupBox11.Text = "Links and arms"
        '
        'sldLinkTextSizeName
        '
        Me.sldLinkTextSizeName.Caption = "Name Size"
        Me.sldLinkTextSizeName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 80 matches sldLinkIDSize on the row above, although the two sliders are 177
        ' and 181 wide.
        Me.sldLinkTextSizeName.LabelWidth = 80
        ' The name row sits at y 43, 21 px below the ID row at 22. The Show Names checkbox to its
        ' left is at 45.
        Me.sldLinkTextSizeName.Location = New System.Drawing.Point(119, 43)
        Me.sldLinkTextSizeName.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        ' The name size runs 1 to 20, while the link ID size slider beside it stops at 15. Both
        ' start at or near 1.
        Me.sldLinkTextSizeName.Max = 20.0R
        Me.sldLinkTextSizeName.Min = 1.0R
        Me.sldLinkTextSizeName.Name = "sldLinkTextSizeName"
        Me.sldLinkTextSizeName.Scaler = 100
        Me.sldLinkTextSizeName.Size = New System.Drawing.Size(177, 25)
        ' Keyboard order in this group: sldLinkIDSize 4, this slider 14, clrLinkID 26,
        ' chkLinkIdShow 28, chkLinkNameShow 118. Both sliders come before the checkboxes on their
        ' left.
        Me.sldLinkTextSizeName.TabIndex = 14
        Me.sldLinkTextSizeName.ValueIn = 1.0R
        Me.sldLinkTextSizeName.ValueLabelVisible = False
        '
        'chkLinkNameShow
        '
        Me.chkLinkNameShow.AutoSize = True
        Me.chkLinkNameShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkNameShow.Location = New System.Drawing.Point(8, 45)
        Me.chkLinkNameShow.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkNameShow.Name = "chkLinkNameShow"
        ' AutoSize gives the measured 87 x 17, so the box ends at x 95, before the sliders at 119.
        Me.chkLinkNameShow.Size = New System.Drawing.Size(87, 17)
        Me.chkLinkNameShow.TabIndex = 118
        Me.chkLinkNameShow.Text = "Show Names"
        '
        'sldLinkIDSize
        '
        Me.sldLinkIDSize.Caption = "Link ID Size"
        Me.sldLinkIDSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkIDSize.LabelWidth = 80
        Me.sldLinkIDSize.Location = New System.Drawing.Point(119, 22)
        Me.sldLinkIDSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLinkIDSize.Max = 15.0R
        Me.sldLinkIDSize.Min = 1.0R
        Me.sldLinkIDSize.Name = "sldLinkIDSize"
        Me.sldLinkIDSize.Scaler = 100
        Me.sldLinkIDSize.Size = New System.Drawing.Size(181, 28)
        Me.sldLinkIDSize.TabIndex = 4
        ' ValueIn 1.98 lies inside 1 to 15 and is not the minimum. Only this slider,
        ' sld3dQuantityScalingHeight, sld3dQuantityScalingBasesize and sldArmIDSize start away
        ' from their Min. Every other slider starts at its lower bound.
        Me.sldLinkIDSize.ValueIn = 1.98R
        Me.sldLinkIDSize.ValueLabelVisible = False
        '
        'chkLinkIdShow
        '
        Me.chkLinkIdShow.AutoSize = True
        Me.chkLinkIdShow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkIdShow.Location = New System.Drawing.Point(8, 22)
        Me.chkLinkIdShow.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkIdShow.Name = "chkLinkIdShow"
        Me.chkLinkIdShow.Size = New System.Drawing.Size(71, 17)
        Me.chkLinkIdShow.TabIndex = 28
        Me.chkLinkIdShow.Text = "Show IDs"
        '
        'clrLinkID
        '
        Me.clrLinkID.AutoSize = True
        Me.clrLinkID.Caption = "ID Colour"
        Me.clrLinkID.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x 298 puts the picker on the ID row, right of the ID slider. At width 111 it ends at
        ' 409, leaving the right end of the 493 px group empty.
        Me.clrLinkID.Location = New System.Drawing.Point(298, 22)
        Me.clrLinkID.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLinkID.Name = "clrLinkID"
        Me.clrLinkID.Size = New System.Drawing.Size(111, 28)
        Me.clrLinkID.TabIndex = 26
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.sldLinkWidth)
        Me.GroupBox10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox10 occupies the left column's second band, y 98 to 152, above GroupBox7 at 158.
        Me.GroupBox10.Location = New System.Drawing.Point(17, 98)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(147, 54)
        Me.GroupBox10.TabIndex = 131
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "Links"
        '
        'sldLinkWidth
        '
        Me.sldLinkWidth.Caption = "Width"
        Me.sldLinkWidth.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkWidth.LabelWidth = 50
        ' x 0 with width 130 leaves 17 px spare on the right of the 147 px group.
        Me.sldLinkWidth.Location = New System.Drawing.Point(0, 20)
        Me.sldLinkWidth.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        ' The link width tops out at 2, against 20 for sldArmWidth in the Lanes group beside it.
        Me.sldLinkWidth.Max = 2.0R
        ' Min 0 allows a link width of zero. The lane width slider next to it starts at 1.
        Me.sldLinkWidth.Min = 0.0R
        Me.sldLinkWidth.Name = "sldLinkWidth"
        Me.sldLinkWidth.Scaler = 100
        Me.sldLinkWidth.Size = New System.Drawing.Size(130, 28)
        Me.sldLinkWidth.TabIndex = 3
        Me.sldLinkWidth.ValueIn = 0.0R
        Me.sldLinkWidth.ValueLabelVisible = False
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.sldArmWidth)
        Me.GroupBox9.Controls.Add(Me.chkShowLanesOpaque)
        Me.GroupBox9.Controls.Add(Me.chkShowLanesWhite)
        Me.GroupBox9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox9 spans y 98 to 205 (98 + 107), ending level with GroupBox7's bottom edge on its
        ' left.
        Me.GroupBox9.Location = New System.Drawing.Point(170, 98)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(164, 107)
        Me.GroupBox9.TabIndex = 130
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Lanes"
        '
        'sldArmWidth
        '
        Me.sldArmWidth.Caption = "Width"
        Me.sldArmWidth.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 60, against 50 on the link width slider in the neighbouring group.
        Me.sldArmWidth.LabelWidth = 60
        ' x 8 indents the slider. At width 148 it ends at 156, inside the 164 px group.
        Me.sldArmWidth.Location = New System.Drawing.Point(8, 18)
        Me.sldArmWidth.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldArmWidth.Max = 20.0R
        Me.sldArmWidth.Min = 1.0R
        Me.sldArmWidth.Name = "sldArmWidth"
        ' Scaler 200 with a 1 to 20 range. sldStoplineSize in the next group is the other slider
        ' on this page with Scaler 200.
        Me.sldArmWidth.Scaler = 200
        Me.sldArmWidth.Size = New System.Drawing.Size(148, 28)
        Me.sldArmWidth.TabIndex = 3
        Me.sldArmWidth.ValueIn = 1.0R
        Me.sldArmWidth.ValueLabelVisible = False
        '
        'chkShowLanesOpaque
        '
        Me.chkShowLanesOpaque.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The two lane checkboxes are indented to x 22, 14 px right of the slider at x 8, and
        ' stack at y 54 and 76.
        Me.chkShowLanesOpaque.Location = New System.Drawing.Point(22, 54)
        Me.chkShowLanesOpaque.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkShowLanesOpaque.Name = "chkShowLanesOpaque"
        ' Neither lane checkbox has AutoSize, so each keeps its fixed 25 px height. The white one
        ' ends at x 143 (22 + 121).
        Me.chkShowLanesOpaque.Size = New System.Drawing.Size(90, 25)
        ' TabIndex 119 against 118 on chkShowLanesWhite means Always white is reached before
        ' Opaque, though it sits below. sldArmWidth at 3 comes first in the group.
        Me.chkShowLanesOpaque.TabIndex = 119
        Me.chkShowLanesOpaque.Text = "Opaque"
        '
        'chkShowLanesWhite
        '
        Me.chkShowLanesWhite.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowLanesWhite.Location = New System.Drawing.Point(22, 76)
        Me.chkShowLanesWhite.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.chkShowLanesWhite.Name = "chkShowLanesWhite"
        Me.chkShowLanesWhite.Size = New System.Drawing.Size(121, 25)
        Me.chkShowLanesWhite.TabIndex = 118
        Me.chkShowLanesWhite.Text = "Always white"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.sldStoplineSize)
        Me.GroupBox8.Controls.Add(Me.chkStoplineColourOverride)
        Me.GroupBox8.Controls.Add(Me.clrStoplineOverride)
        Me.GroupBox8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox8 starts at y 99, one pixel lower than GroupBox9 and GroupBox10 at 98. It ends
        ' at 178, 6 px above GroupBox6.
        Me.GroupBox8.Location = New System.Drawing.Point(340, 99)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(170, 79)
        Me.GroupBox8.TabIndex = 129
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Stoplines"
        '
        'sldStoplineSize
        '
        Me.sldStoplineSize.AllowDrop = True
        Me.sldStoplineSize.AutoSize = True
        Me.sldStoplineSize.Caption = "Width"
        Me.sldStoplineSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldStoplineSize.LabelWidth = 50
        ' At x 0 and width 136, the width slider fills the left part of the 170 px group, above
        ' the override row at y 54.
        Me.sldStoplineSize.Location = New System.Drawing.Point(0, 18)
        Me.sldStoplineSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldStoplineSize.Max = 3.0R
        ' The range is 0 to 3 and zero is allowed. Scaler is 200, twice that of most sliders here.
        Me.sldStoplineSize.Min = 0.0R
        Me.sldStoplineSize.Name = "sldStoplineSize"
        Me.sldStoplineSize.Scaler = 200
        Me.sldStoplineSize.Size = New System.Drawing.Size(136, 33)
        Me.sldStoplineSize.TabIndex = 118
        Me.sldStoplineSize.ValueIn = 0.0R
        Me.sldStoplineSize.ValueLabelVisible = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.clrLinkPedArrow)
        Me.GroupBox7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox7 fills the left column's third band, y 158 to 205.
        Me.GroupBox7.Location = New System.Drawing.Point(17, 158)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(147, 47)
        Me.GroupBox7.TabIndex = 128
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Pedestrian links"
        '
        'clrLinkPedArrow
        '
        Me.clrLinkPedArrow.AutoSize = True
        Me.clrLinkPedArrow.Caption = "Arrow Colour"
        Me.clrLinkPedArrow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y 15 with a 28 px height ends at 43, inside the 47 px group. x 0 and width 123 leave 24
        ' px spare.
        Me.clrLinkPedArrow.Location = New System.Drawing.Point(0, 15)
        Me.clrLinkPedArrow.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLinkPedArrow.Name = "clrLinkPedArrow"
        Me.clrLinkPedArrow.Size = New System.Drawing.Size(123, 28)
        Me.clrLinkPedArrow.TabIndex = 28
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.chkShowUserArrows)
        Me.GroupBox6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox6 spans y 184 to 231 in the right column, between GroupBox8 (ending at 178) and
        ' GroupBox18 (starting at 238).
        Me.GroupBox6.Location = New System.Drawing.Point(340, 184)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(170, 47)
        Me.GroupBox6.TabIndex = 127
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "User arrows (links)"
        '
        'chkShowUserArrows
        '
        Me.chkShowUserArrows.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' No Margin is set here, unlike most checkboxes on the page. At (10, 19) and 24 px tall,
        ' the box ends at y 43 inside the 47 px group.
        Me.chkShowUserArrows.Location = New System.Drawing.Point(10, 19)
        Me.chkShowUserArrows.Name = "chkShowUserArrows"
        ' The box has a fixed 77 x 24 with no AutoSize and ends at x 87 inside the 170 px group.
        Me.chkShowUserArrows.Size = New System.Drawing.Size(77, 24)
        Me.chkShowUserArrows.TabIndex = 126
        Me.chkShowUserArrows.Text = "Show"
        '
        'cmdDefaultsAPPEARANCEGENERAL
        '
        Me.cmdDefaultsAPPEARANCEGENERAL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' Anchored to Bottom and Right, so the button keeps its distance from the page's
        ' bottom-right corner if the page size changes.
        Me.cmdDefaultsAPPEARANCEGENERAL.Image = ProjectResources.ResourceAssets.pic_reset
        ' At 440 with size 70 x 40, the button ends at (510, 350), 10 px above the bottom of the
        ' 360 px page.
        Me.cmdDefaultsAPPEARANCEGENERAL.Location = New System.Drawing.Point(440, 310)
        Me.cmdDefaultsAPPEARANCEGENERAL.Name = "cmdDefaultsAPPEARANCEGENERAL"
        Me.cmdDefaultsAPPEARANCEGENERAL.Size = New System.Drawing.Size(70, 40)
        ' TabIndex 117 is the lowest on the General page after clrBackground (26), so the Defaults
        ' button is the second keyboard stop.
        Me.cmdDefaultsAPPEARANCEGENERAL.TabIndex = 117
        Me.cmdDefaultsAPPEARANCEGENERAL.Text = "Defaults"
        ' ImageAboveText stacks the reset image over the word Defaults inside the 40 px height.
        Me.cmdDefaultsAPPEARANCEGENERAL.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        ' UseVisualStyleBackColor True keeps the themed button background when visual styles are
        ' on. All four Defaults buttons set it.
        Me.cmdDefaultsAPPEARANCEGENERAL.UseVisualStyleBackColor = True
        '
        'tabLinkStreamConnectors
        '
        Me.tabLinkStreamConnectors.Controls.Add(Me.GroupBox16)
        Me.tabLinkStreamConnectors.Controls.Add(Me.cmdDefaultsAPPEARANCELINKSCONNECTORS)
        Me.tabLinkStreamConnectors.Controls.Add(Me.GroupBox15)
        ' (4, 22) and the 521 x 360 size below come from tabControlAppearance, as for every page
        ' in it.
        Me.tabLinkStreamConnectors.Location = New System.Drawing.Point(4, 22)
        Me.tabLinkStreamConnectors.Name = "tabLinkStreamConnectors"
        Me.tabLinkStreamConnectors.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLinkStreamConnectors.Size = New System.Drawing.Size(521, 360)
        Me.tabLinkStreamConnectors.TabIndex = 4
        Me.tabLinkStreamConnectors.Text = "Connectors"
        Me.tabLinkStreamConnectors.UseVisualStyleBackColor = True
        '
        'GroupBox16
        '
        Me.GroupBox16.Controls.Add(Me.clrLocationConnector)
        Me.GroupBox16.Controls.Add(Me.sldLocationConArrowSize)
        Me.GroupBox16.Controls.Add(Me.sldLocationConWidth)
        Me.GroupBox16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox16 is the right-hand twin of GroupBox15: both are 238 x 207 at y 17. GroupBox15
        ' ends at x 244 (6 + 238), so there is a 17 px gap before this group at 261, which ends at
        ' 499.
        Me.GroupBox16.Location = New System.Drawing.Point(261, 17)
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.Size = New System.Drawing.Size(238, 207)
        ' TabIndex 122 puts location connectors after the Defaults button (121), which in turn
        ' follows GroupBox15 (120).
        Me.GroupBox16.TabIndex = 122
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Text = "Location Connectors"
        '
        'clrLocationConnector
        '
        Me.clrLocationConnector.AutoSize = True
        Me.clrLocationConnector.Caption = "Colour"
        Me.clrLocationConnector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The Colour picker sits at (7, 31) in both connector groups, so the two columns line up.
        Me.clrLocationConnector.Location = New System.Drawing.Point(7, 31)
        Me.clrLocationConnector.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLocationConnector.Name = "clrLocationConnector"
        Me.clrLocationConnector.Size = New System.Drawing.Size(116, 28)
        Me.clrLocationConnector.TabIndex = 22
        '
        'sldLocationConArrowSize
        '
        Me.sldLocationConArrowSize.AllowDrop = True
        ' AllowDrop True, set just above, makes the slider a possible drop target. It is set on
        ' every connector slider, on sldSelectionHighlightAlpha, sldStoplineSize and
        ' sldConnectorTextSize, and on no other slider.
        Me.sldLocationConArrowSize.Caption = "Arrow Size"
        Me.sldLocationConArrowSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 75 is used by every connector slider in both groups.
        Me.sldLocationConArrowSize.LabelWidth = 75
        ' Arrow Size at y 96 is the third row of this group, after Colour (31) and Width (63).
        Me.sldLocationConArrowSize.Location = New System.Drawing.Point(6, 96)
        Me.sldLocationConArrowSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLocationConArrowSize.Max = 4.0R
        ' Location connector arrows start at 0.5. The link connector arrow slider on the left can
        ' go down to 0.
        Me.sldLocationConArrowSize.Min = 0.5R
        Me.sldLocationConArrowSize.Name = "sldLocationConArrowSize"
        Me.sldLocationConArrowSize.Scaler = 100
        ' At 232 wide from x 6, the slider reaches 238, the full width of GroupBox16.
        Me.sldLocationConArrowSize.Size = New System.Drawing.Size(232, 25)
        ' Keyboard order in this group: Arrow Size 11, Colour 22, Width 118. The arrow slider is
        ' reached first, though it sits lowest.
        Me.sldLocationConArrowSize.TabIndex = 11
        Me.sldLocationConArrowSize.ValueIn = 0.5R
        Me.sldLocationConArrowSize.ValueLabelVisible = False
        '
        'sldLocationConWidth
        '
        Me.sldLocationConWidth.AllowDrop = True
        Me.sldLocationConWidth.Caption = "Width"
        Me.sldLocationConWidth.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLocationConWidth.LabelWidth = 75
        ' Width is the second row, at y 63, 4 px higher than the Width row at 67 in GroupBox15.
        Me.sldLocationConWidth.Location = New System.Drawing.Point(6, 63)
        Me.sldLocationConWidth.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLocationConWidth.Max = 10.0R
        ' Min 0.01 means a location connector cannot be set to zero width. Link connector width
        ' uses the same 0.01 to 10 range.
        Me.sldLocationConWidth.Min = 0.01R
        Me.sldLocationConWidth.Name = "sldLocationConWidth"
        Me.sldLocationConWidth.Scaler = 100
        Me.sldLocationConWidth.Size = New System.Drawing.Size(232, 25)
        Me.sldLocationConWidth.TabIndex = 118
        Me.sldLocationConWidth.ValueIn = 0.01R
        Me.sldLocationConWidth.ValueLabelVisible = False
        '
        'cmdDefaultsAPPEARANCELINKSCONNECTORS
        '
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' All four Defaults buttons share the pic_reset image from
        ' ProjectResources.ResourceAssets.
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.Image = ProjectResources.ResourceAssets.pic_reset
        ' At 410 with width 85, this button ends at x 495, as do the Defaults buttons on Data
        ' overlays and Text sizes. Only the General page's button is 70 wide at x 440.
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.Location = New System.Drawing.Point(410, 307)
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.Name = "cmdDefaultsAPPEARANCELINKSCONNECTORS"
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.Size = New System.Drawing.Size(85, 40)
        ' TabIndex 121 falls between GroupBox15 (120) and GroupBox16 (122). Tab visits the left
        ' group, then this button, then the right group.
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.TabIndex = 121
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.Text = "Defaults"
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdDefaultsAPPEARANCELINKSCONNECTORS.UseVisualStyleBackColor = True
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.clrLinkConnector)
        Me.GroupBox15.Controls.Add(Me.clrLinkConnectorStub)
        Me.GroupBox15.Controls.Add(Me.sldLinkConArrowSize)
        Me.GroupBox15.Controls.Add(Me.sldLinkConTailSize)
        Me.GroupBox15.Controls.Add(Me.sldLinkConWidth)
        Me.GroupBox15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox15.Location = New System.Drawing.Point(6, 17)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(238, 207)
        Me.GroupBox15.TabIndex = 120
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Link/Traffic Stream Connectors"
        '
        'clrLinkConnector
        '
        Me.clrLinkConnector.AutoSize = True
        Me.clrLinkConnector.Caption = "Colour"
        Me.clrLinkConnector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clrLinkConnector.Location = New System.Drawing.Point(7, 31)
        Me.clrLinkConnector.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLinkConnector.Name = "clrLinkConnector"
        Me.clrLinkConnector.Size = New System.Drawing.Size(116, 28)
        ' Keyboard order in this group: Arrow Size 11, Tail Size 12, Colour 22, Width 118, Tail
        ' Colour 119.
        Me.clrLinkConnector.TabIndex = 22
        '
        'clrLinkConnectorStub
        '
        Me.clrLinkConnectorStub.AutoSize = True
        ' Tail Colour is the fifth row of GroupBox15; GroupBox16 has no tail settings.
        Me.clrLinkConnectorStub.Caption = "Tail Colour"
        Me.clrLinkConnectorStub.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y 162 is 8 px below Tail Size, which ends at 154 (129 + 25). The picker ends at 190,
        ' inside the 207 px group.
        Me.clrLinkConnectorStub.Location = New System.Drawing.Point(7, 162)
        Me.clrLinkConnectorStub.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLinkConnectorStub.Name = "clrLinkConnectorStub"
        Me.clrLinkConnectorStub.Size = New System.Drawing.Size(116, 28)
        Me.clrLinkConnectorStub.TabIndex = 119
        '
        'sldLinkConArrowSize
        '
        Me.sldLinkConArrowSize.AllowDrop = True
        Me.sldLinkConArrowSize.Caption = "Arrow Size"
        Me.sldLinkConArrowSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkConArrowSize.LabelWidth = 75
        Me.sldLinkConArrowSize.Location = New System.Drawing.Point(8, 96)
        Me.sldLinkConArrowSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLinkConArrowSize.Max = 4.0R
        ' Both the arrow size (0 to 4) and the tail size below (0 to 10) of link connectors allow
        ' 0.
        Me.sldLinkConArrowSize.Min = 0.0R
        Me.sldLinkConArrowSize.Name = "sldLinkConArrowSize"
        Me.sldLinkConArrowSize.Scaler = 100
        Me.sldLinkConArrowSize.Size = New System.Drawing.Size(232, 25)
        Me.sldLinkConArrowSize.TabIndex = 11
        Me.sldLinkConArrowSize.ValueIn = 0.0R
        Me.sldLinkConArrowSize.ValueLabelVisible = False
        '
        'sldLinkConTailSize
        '
        Me.sldLinkConTailSize.AllowDrop = True
        Me.sldLinkConTailSize.Caption = "Tail Size"
        Me.sldLinkConTailSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkConTailSize.LabelWidth = 75
        ' Tail Size is the fourth row, at y 129, 33 px below Arrow Size. That is the same step as
        ' from Width to Arrow Size in GroupBox16 (63 to 96).
        Me.sldLinkConTailSize.Location = New System.Drawing.Point(8, 129)
        Me.sldLinkConTailSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLinkConTailSize.Max = 10.0R
        Me.sldLinkConTailSize.Min = 0.0R
        Me.sldLinkConTailSize.Name = "sldLinkConTailSize"
        Me.sldLinkConTailSize.Scaler = 100
        Me.sldLinkConTailSize.Size = New System.Drawing.Size(232, 25)
        Me.sldLinkConTailSize.TabIndex = 12
        Me.sldLinkConTailSize.ValueIn = 0.0R
        Me.sldLinkConTailSize.ValueLabelVisible = False
        '
        'sldLinkConWidth
        '
        Me.sldLinkConWidth.AllowDrop = True
        Me.sldLinkConWidth.Caption = "Width"
        Me.sldLinkConWidth.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkConWidth.LabelWidth = 75
        Me.sldLinkConWidth.Location = New System.Drawing.Point(8, 67)
        Me.sldLinkConWidth.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        Me.sldLinkConWidth.Max = 10.0R
        Me.sldLinkConWidth.Min = 0.01R
        Me.sldLinkConWidth.Name = "sldLinkConWidth"
        Me.sldLinkConWidth.Scaler = 100
        Me.sldLinkConWidth.Size = New System.Drawing.Size(232, 25)
        Me.sldLinkConWidth.TabIndex = 118
        Me.sldLinkConWidth.ValueIn = 0.01R
        Me.sldLinkConWidth.ValueLabelVisible = False
        '
        'tabDataOverlays
        '
        Me.tabDataOverlays.Controls.Add(Me.clrOtherOverlays)
        Me.tabDataOverlays.Controls.Add(Me.cmdDefaultsAPPEARANCEDATAOVERLAYS)
        Me.tabDataOverlays.Controls.Add(Me.clr3dBars)
        ' Keyboard tab order on this page follows TabIndex, not position.
        ' sld3dQuantityScalingBasesize (0) and sld3dQuantityScalingHeight (1) near the bottom come
        ' before sldLinkQueueWidth (22) and sldLinkCtmFlowScaler (25) at the top.
        Me.tabDataOverlays.Controls.Add(Me.sldLinkCtmFlowScaler)
        Me.tabDataOverlays.Controls.Add(Me.sldOverlayBoxPowscaler)
        Me.tabDataOverlays.Controls.Add(Me.sldOverlayBoxAlpha)
        Me.tabDataOverlays.Controls.Add(Me.sld3dQuantityScalingHeight)
        Me.tabDataOverlays.Controls.Add(Me.sldOverlayBoxWidth)
        Me.tabDataOverlays.Controls.Add(Me.sldBladeWidth)
        Me.tabDataOverlays.Controls.Add(Me.sldLinkCtmOccupancyScaler)
        Me.tabDataOverlays.Controls.Add(Me.sld3dQuantityScalingBasesize)
        Me.tabDataOverlays.Controls.Add(Me.chkInterpolateValues)
        Me.tabDataOverlays.Controls.Add(Me.sldLinkQueueWidth)
        Me.tabDataOverlays.Location = New System.Drawing.Point(4, 22)
        Me.tabDataOverlays.Name = "tabDataOverlays"
        Me.tabDataOverlays.Padding = New System.Windows.Forms.Padding(3)
        Me.tabDataOverlays.Size = New System.Drawing.Size(521, 360)
        Me.tabDataOverlays.TabIndex = 5
        Me.tabDataOverlays.Text = "Data overlays"
        Me.tabDataOverlays.UseVisualStyleBackColor = True
        '
        'clrOtherOverlays
        '
        Me.clrOtherOverlays.AutoSize = True
        Me.clrOtherOverlays.Caption = "Value Comparison Colour"
        Me.clrOtherOverlays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' At x 353 with width 168, the picker reaches 521, the full width of the page. Its y 195
        ' matches sldOverlayBoxPowscaler, the slider whose caption it shares.
        Me.clrOtherOverlays.Location = New System.Drawing.Point(353, 195)
        Me.clrOtherOverlays.Margin = New System.Windows.Forms.Padding(4)
        Me.clrOtherOverlays.Name = "clrOtherOverlays"
        Me.clrOtherOverlays.Size = New System.Drawing.Size(168, 28)
        ' TabIndex 128, the highest on the page, makes this picker the last keyboard stop on Data
        ' overlays.
        Me.clrOtherOverlays.TabIndex = 128
        '
        'cmdDefaultsAPPEARANCEDATAOVERLAYS
        '
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.Image = ProjectResources.ResourceAssets.pic_reset
        ' At (410, 307) with size 85 x 40, the button ends at (495, 347), 13 px above the bottom
        ' of the 360 px page. Connectors and Text sizes put their buttons in the same spot.
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.Location = New System.Drawing.Point(410, 307)
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.Name = "cmdDefaultsAPPEARANCEDATAOVERLAYS"
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.Size = New System.Drawing.Size(85, 40)
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.TabIndex = 127
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.Text = "Defaults"
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdDefaultsAPPEARANCEDATAOVERLAYS.UseVisualStyleBackColor = True
        '
        'clr3dBars
        '
        Me.clr3dBars.AutoSize = True
        Me.clr3dBars.Caption = "3D Bar Colour"
        Me.clr3dBars.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y 241 puts this picker level with sld3dQuantityScalingBasesize, the first of the 3D bar
        ' sliders.
        Me.clr3dBars.Location = New System.Drawing.Point(353, 241)
        Me.clr3dBars.Margin = New System.Windows.Forms.Padding(4)
        Me.clr3dBars.Name = "clr3dBars"
        Me.clr3dBars.Size = New System.Drawing.Size(168, 28)
        ' TabIndex 126 puts the 3D bar colour just before the Defaults button (127).
        Me.clr3dBars.TabIndex = 126
        '
        'sldLinkCtmFlowScaler
        '
        Me.sldLinkCtmFlowScaler.Caption = "Cell Flow Size Scaler"
        ' No Font is set on the data overlay sliders. The page holds no bold group box, so they
        ' take the font passed down through the page and tab controls.
        Me.sldLinkCtmFlowScaler.LabelWidth = 180
        ' This is the top of the slider column. The rows run 56, 80 and 106 for the cell and queue
        ' sliders, then 147, 171 and 195 for the overlay boxes, then 241, 266 and 307 for the 3D
        ' bar and blade sliders. The wider gaps separate the three blocks.
        Me.sldLinkCtmFlowScaler.Location = New System.Drawing.Point(20, 56)
        Me.sldLinkCtmFlowScaler.Margin = New System.Windows.Forms.Padding(4)
        ' The range is 0.1 to 20, a span of 19.9.
        Me.sldLinkCtmFlowScaler.Max = 20.0R
        Me.sldLinkCtmFlowScaler.Min = 0.1R
        Me.sldLinkCtmFlowScaler.Name = "sldLinkCtmFlowScaler"
        Me.sldLinkCtmFlowScaler.Scaler = 100
        Me.sldLinkCtmFlowScaler.Size = New System.Drawing.Size(340, 28)
        ' TabIndex 25 makes this slider the fifth stop on the page, after the two 3D bar sliders
        ' and the queue and occupancy sliders.
        Me.sldLinkCtmFlowScaler.TabIndex = 25
        Me.sldLinkCtmFlowScaler.ValueIn = 0.1R
        Me.sldLinkCtmFlowScaler.ValueLabelVisible = False
        '
        'sldOverlayBoxAlpha
        '
        Me.sldOverlayBoxAlpha.Caption = "Overlay Opacity"
        Me.sldOverlayBoxAlpha.LabelWidth = 180
        ' This is the fifth row, at y 171, between Other Overlays Width at 147 and the comparison
        ' ramp at 195.
        Me.sldOverlayBoxAlpha.Location = New System.Drawing.Point(20, 171)
        Me.sldOverlayBoxAlpha.Margin = New System.Windows.Forms.Padding(4)
        ' Opacity on this slider runs 0 to 1, whereas sldSelectionHighlightAlpha and
        ' sldBackgroundAlpha run up to 255. A value moved between the two kinds needs converting:
        ' 0.5 here corresponds to 127.5 on the 0 to 255 scale.
        Me.sldOverlayBoxAlpha.Max = 1.0R
        Me.sldOverlayBoxAlpha.Min = 0.0R
        Me.sldOverlayBoxAlpha.Name = "sldOverlayBoxAlpha"
        Me.sldOverlayBoxAlpha.Scaler = 100
        Me.sldOverlayBoxAlpha.Size = New System.Drawing.Size(340, 28)
        Me.sldOverlayBoxAlpha.TabIndex = 122
        Me.sldOverlayBoxAlpha.ValueIn = 0.0R
        Me.sldOverlayBoxAlpha.ValueLabelVisible = False
        '
        'sld3dQuantityScalingHeight
        '
        Me.sld3dQuantityScalingHeight.Caption = "3D Bar Height Scaler"
        Me.sld3dQuantityScalingHeight.LabelWidth = 180
        ' y 266 is 25 px below sld3dQuantityScalingBasesize at 241, equal to these sliders'
        ' height, so the two stack edge to edge.
        Me.sld3dQuantityScalingHeight.Location = New System.Drawing.Point(20, 266)
        Me.sld3dQuantityScalingHeight.Margin = New System.Windows.Forms.Padding(4)
        Me.sld3dQuantityScalingHeight.Max = 2.5R
        Me.sld3dQuantityScalingHeight.Min = 0.01R
        Me.sld3dQuantityScalingHeight.Name = "sld3dQuantityScalingHeight"
        Me.sld3dQuantityScalingHeight.Scaler = 100
        ' The three 3D sliders (base size, height and blade) are 25 px tall; the other data
        ' overlay sliders are 28.
        Me.sld3dQuantityScalingHeight.Size = New System.Drawing.Size(340, 25)
        Me.sld3dQuantityScalingHeight.TabIndex = 1
        ' ValueIn 1.0807 sits inside the 0.01 to 2.5 range. It is one of the few sliders here that
        ' does not start at its Min.
        Me.sld3dQuantityScalingHeight.ValueIn = 1.0807R
        Me.sld3dQuantityScalingHeight.ValueLabelVisible = False
        '
        'sldOverlayBoxWidth
        '
        Me.sldOverlayBoxWidth.Caption = "Other Overlays Width"
        Me.sldOverlayBoxWidth.LabelWidth = 180
        ' y 147 starts the overlay box block, 41 px below the occupancy slider at 106.
        Me.sldOverlayBoxWidth.Location = New System.Drawing.Point(20, 147)
        Me.sldOverlayBoxWidth.Margin = New System.Windows.Forms.Padding(4)
        ' The range is 0.5 to 10, the same ceiling as the connector width and tail sliders.
        Me.sldOverlayBoxWidth.Max = 10.0R
        Me.sldOverlayBoxWidth.Min = 0.5R
        Me.sldOverlayBoxWidth.Name = "sldOverlayBoxWidth"
        Me.sldOverlayBoxWidth.Scaler = 100
        Me.sldOverlayBoxWidth.Size = New System.Drawing.Size(340, 28)
        Me.sldOverlayBoxWidth.TabIndex = 124
        Me.sldOverlayBoxWidth.ValueIn = 0.5R
        Me.sldOverlayBoxWidth.ValueLabelVisible = False
        '
        'sldBladeWidth
        '
        Me.sldBladeWidth.Caption = "3D Blade Width"
        Me.sldBladeWidth.LabelWidth = 180
        ' This is the last row, at y 307, 41 px below the height slider at 266. At 25 px tall it
        ' ends at 332.
        Me.sldBladeWidth.Location = New System.Drawing.Point(20, 307)
        Me.sldBladeWidth.Margin = New System.Windows.Forms.Padding(4)
        ' The range is 0.1 to 5, the same as sld3dQuantityScalingBasesize.
        Me.sldBladeWidth.Max = 5.0R
        Me.sldBladeWidth.Min = 0.1R
        Me.sldBladeWidth.Name = "sldBladeWidth"
        Me.sldBladeWidth.Scaler = 100
        Me.sldBladeWidth.Size = New System.Drawing.Size(340, 25)
        ' TabIndex 72 falls between the flow scaler (25) and the opacity slider (122). The bottom
        ' row is therefore the sixth keyboard stop.
        Me.sldBladeWidth.TabIndex = 72
        Me.sldBladeWidth.ValueIn = 0.1R
        Me.sldBladeWidth.ValueLabelVisible = False
        '
        'sldLinkCtmOccupancyScaler
        '
        Me.sldLinkCtmOccupancyScaler.Caption = "Cell Occupancy/Queue Size"
        Me.sldLinkCtmOccupancyScaler.LabelWidth = 180
        ' This is the third row of the cell and queue block, 26 px below sldLinkQueueWidth at 80.
        Me.sldLinkCtmOccupancyScaler.Location = New System.Drawing.Point(20, 106)
        Me.sldLinkCtmOccupancyScaler.Margin = New System.Windows.Forms.Padding(4)
        ' The range runs 5 to 800, the widest on the form: the top is 160 times the floor.
        Me.sldLinkCtmOccupancyScaler.Max = 800.0R
        Me.sldLinkCtmOccupancyScaler.Min = 5.0R
        Me.sldLinkCtmOccupancyScaler.Name = "sldLinkCtmOccupancyScaler"
        Me.sldLinkCtmOccupancyScaler.Scaler = 100
        Me.sldLinkCtmOccupancyScaler.Size = New System.Drawing.Size(340, 28)
        Me.sldLinkCtmOccupancyScaler.TabIndex = 23
        Me.sldLinkCtmOccupancyScaler.ValueIn = 5.0R
        Me.sldLinkCtmOccupancyScaler.ValueLabelVisible = False
        '
        'sld3dQuantityScalingBasesize
        '
        Me.sld3dQuantityScalingBasesize.Caption = "3D Bar Base Size"
        Me.sld3dQuantityScalingBasesize.LabelWidth = 180
        ' This is the first 3D bar row, 46 px below the comparison ramp at 195; clr3dBars shares
        ' this y on the right.
        Me.sld3dQuantityScalingBasesize.Location = New System.Drawing.Point(20, 241)
        Me.sld3dQuantityScalingBasesize.Margin = New System.Windows.Forms.Padding(4)
        Me.sld3dQuantityScalingBasesize.Max = 5.0R
        Me.sld3dQuantityScalingBasesize.Min = 0.1R
        Me.sld3dQuantityScalingBasesize.Name = "sld3dQuantityScalingBasesize"
        Me.sld3dQuantityScalingBasesize.Scaler = 100
        Me.sld3dQuantityScalingBasesize.Size = New System.Drawing.Size(340, 25)
        Me.sld3dQuantityScalingBasesize.TabIndex = 0
        ' ValueIn 1.08 sits inside 0.1 to 5. This slider and sld3dQuantityScalingHeight below it
        ' are the only data overlay sliders not starting at their minimum.
        Me.sld3dQuantityScalingBasesize.ValueIn = 1.08R
        Me.sld3dQuantityScalingBasesize.ValueLabelVisible = False
        '
        'sldLinkQueueWidth
        '
        Me.sldLinkQueueWidth.Caption = "MMQ (Links)/Lengths Width"
        Me.sldLinkQueueWidth.LabelWidth = 180
        ' This is the second row, at y 80, 24 px below the flow scaler at 56.
        Me.sldLinkQueueWidth.Location = New System.Drawing.Point(20, 80)
        Me.sldLinkQueueWidth.Margin = New System.Windows.Forms.Padding(4)
        ' The range is 5 to 100; its floor of 5 is the same as sldLinkCtmOccupancyScaler's.
        Me.sldLinkQueueWidth.Max = 100.0R
        Me.sldLinkQueueWidth.Min = 5.0R
        Me.sldLinkQueueWidth.Name = "sldLinkQueueWidth"
        Me.sldLinkQueueWidth.Scaler = 100
        Me.sldLinkQueueWidth.Size = New System.Drawing.Size(340, 28)
        ' TabIndex 22 makes this the third stop on the page, after the two 3D bar sliders.
        Me.sldLinkQueueWidth.TabIndex = 22
        Me.sldLinkQueueWidth.ValueIn = 5.0R
        Me.sldLinkQueueWidth.ValueLabelVisible = False
        '
        'tbLinkTextSize
        '
        Me.tbLinkTextSize.Controls.Add(Me.cmdDefaultsTEXTSIZES)
        Me.tbLinkTextSize.Controls.Add(Me.GroupBox14)
        ' sldConnectorTextSize is added directly to the page, not to a group box, which is why it
        ' sets its own bold font.
        Me.tbLinkTextSize.Controls.Add(Me.sldConnectorTextSize)
        ' GroupBox13 is added last but placed highest on the page, from y 12 to 162. The add order
        ' here affects only z-order, not position.
        Me.tbLinkTextSize.Controls.Add(Me.GroupBox13)
        Me.tbLinkTextSize.Location = New System.Drawing.Point(4, 22)
        Me.tbLinkTextSize.Name = "tbLinkTextSize"
        ' No Padding is set here, unlike the other pages of tabControlAppearance. The Size still
        ' comes from the tab control.
        Me.tbLinkTextSize.Size = New System.Drawing.Size(521, 360)
        Me.tbLinkTextSize.TabIndex = 2
        Me.tbLinkTextSize.Text = "Text sizes"
        Me.tbLinkTextSize.UseVisualStyleBackColor = True
        '
        'cmdDefaultsTEXTSIZES
        '
        Me.cmdDefaultsTEXTSIZES.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDefaultsTEXTSIZES.Image = ProjectResources.ResourceAssets.pic_reset
        Me.cmdDefaultsTEXTSIZES.Location = New System.Drawing.Point(410, 307)
        Me.cmdDefaultsTEXTSIZES.Name = "cmdDefaultsTEXTSIZES"
        Me.cmdDefaultsTEXTSIZES.Size = New System.Drawing.Size(85, 40)
        ' TabIndex 117 places Defaults after sldConnectorTextSize (14) and before GroupBox13 (119)
        ' and GroupBox14 (120).
        Me.cmdDefaultsTEXTSIZES.TabIndex = 117
        Me.cmdDefaultsTEXTSIZES.Text = "Defaults"
        Me.cmdDefaultsTEXTSIZES.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdDefaultsTEXTSIZES.UseVisualStyleBackColor = True
        '
        'GroupBox14
        '
        Me.GroupBox14.Controls.Add(Me.PictureBox5)
        ' Arm text size sliders cover A, B, C and E only, matching the arm text groups on the Text
        ' Sets tab. The link text size sliders in GroupBox13 cover A to E.
        Me.GroupBox14.Controls.Add(Me.sldArmTextSizeB)
        Me.GroupBox14.Controls.Add(Me.sldArmTextSizeE)
        Me.GroupBox14.Controls.Add(Me.sldArmTextSizeC)
        Me.GroupBox14.Controls.Add(Me.sldArmTextSizeA)
        Me.GroupBox14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox14 runs from y 183 to 311 (183 + 128), 21 px below GroupBox13.
        ' sldConnectorTextSize follows 7 px further down at 318.
        Me.GroupBox14.Location = New System.Drawing.Point(19, 183)
        Me.GroupBox14.Name = "GroupBox14"
        ' At 475 wide from x 19, the group ends at 494, the same right edge as GroupBox13.
        Me.GroupBox14.Size = New System.Drawing.Size(475, 128)
        Me.GroupBox14.TabIndex = 120
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Arm Text Sizes"
        '
        'PictureBox5
        '
        Me.PictureBox5.BackColor = System.Drawing.Color.White
        ' FixedSingle draws a one-pixel frame around the picture, as on all four text
        ' illustrations. The two info icons have no border.
        Me.PictureBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox5.Image = ProjectResources.ResourceAssets.arm_texts3
        ' (50, 60) places the picture below the A, B and C row, which ends at y 53 (28 + 25). It
        ' ends at y 113, inside the 128 px group.
        Me.PictureBox5.Location = New System.Drawing.Point(50, 60)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(307, 53)
        ' StretchImage fills the 307 x 53 box regardless of the image's proportions. PictureBox2
        ' shows the same resource at 439 x 59, so the two views are scaled differently.
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        ' A PictureBox cannot take focus, so TabIndex 36 has no effect on keyboard movement.
        Me.PictureBox5.TabIndex = 36
        Me.PictureBox5.TabStop = False
        '
        'sldArmTextSizeB
        '
        Me.sldArmTextSizeB.Caption = ""
        Me.sldArmTextSizeB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 25 is used by every letter slider in both text size groups. Those sliders are
        ' 140 wide, except sldLinkTextSizeE at 129.
        Me.sldArmTextSizeB.LabelWidth = 25
        ' The arm text sliders have empty captions and are told apart by position. A is at x 0, B
        ' at 132 and C at 275 along the top row, and E is at 335 on the right.
        Me.sldArmTextSizeB.Location = New System.Drawing.Point(132, 28)
        Me.sldArmTextSizeB.Margin = New System.Windows.Forms.Padding(4)
        Me.sldArmTextSizeB.Max = 10.0R
        Me.sldArmTextSizeB.Min = 1.0R
        Me.sldArmTextSizeB.Name = "sldArmTextSizeB"
        Me.sldArmTextSizeB.Scaler = 100
        Me.sldArmTextSizeB.Size = New System.Drawing.Size(140, 25)
        ' Keyboard order in GroupBox14: A 12, B 13, E 15, C 17. C, on the right of the top row, is
        ' reached after E.
        Me.sldArmTextSizeB.TabIndex = 13
        Me.sldArmTextSizeB.ValueIn = 1.0R
        Me.sldArmTextSizeB.ValueLabelVisible = False
        '
        'sldArmTextSizeE
        '
        Me.sldArmTextSizeE.Caption = ""
        Me.sldArmTextSizeE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldArmTextSizeE.LabelWidth = 25
        ' At 335 with width 140, this slider also ends at 475, the right edge of GroupBox14.
        Me.sldArmTextSizeE.Location = New System.Drawing.Point(335, 77)
        Me.sldArmTextSizeE.Margin = New System.Windows.Forms.Padding(4)
        Me.sldArmTextSizeE.Max = 10.0R
        Me.sldArmTextSizeE.Min = 1.0R
        Me.sldArmTextSizeE.Name = "sldArmTextSizeE"
        Me.sldArmTextSizeE.Scaler = 100
        Me.sldArmTextSizeE.Size = New System.Drawing.Size(140, 25)
        Me.sldArmTextSizeE.TabIndex = 15
        Me.sldArmTextSizeE.ValueIn = 1.0R
        Me.sldArmTextSizeE.ValueLabelVisible = False
        '
        'sldArmTextSizeC
        '
        Me.sldArmTextSizeC.Caption = ""
        Me.sldArmTextSizeC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldArmTextSizeC.LabelWidth = 25
        Me.sldArmTextSizeC.Location = New System.Drawing.Point(275, 28)
        Me.sldArmTextSizeC.Margin = New System.Windows.Forms.Padding(4)
        Me.sldArmTextSizeC.Max = 10.0R
        Me.sldArmTextSizeC.Min = 1.0R
        Me.sldArmTextSizeC.Name = "sldArmTextSizeC"
        Me.sldArmTextSizeC.Scaler = 100
        Me.sldArmTextSizeC.Size = New System.Drawing.Size(140, 25)
        Me.sldArmTextSizeC.TabIndex = 17
        Me.sldArmTextSizeC.ValueIn = 1.0R
        Me.sldArmTextSizeC.ValueLabelVisible = False
        '
        'sldArmTextSizeA
        '
        Me.sldArmTextSizeA.Caption = ""
        Me.sldArmTextSizeA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldArmTextSizeA.LabelWidth = 25
        Me.sldArmTextSizeA.Location = New System.Drawing.Point(0, 28)
        Me.sldArmTextSizeA.Margin = New System.Windows.Forms.Padding(4)
        Me.sldArmTextSizeA.Max = 10.0R
        Me.sldArmTextSizeA.Min = 1.0R
        Me.sldArmTextSizeA.Name = "sldArmTextSizeA"
        Me.sldArmTextSizeA.Scaler = 100
        Me.sldArmTextSizeA.Size = New System.Drawing.Size(140, 25)
        Me.sldArmTextSizeA.TabIndex = 12
        Me.sldArmTextSizeA.ValueIn = 1.0R
        Me.sldArmTextSizeA.ValueLabelVisible = False
        '
        'sldConnectorTextSize
        '
        Me.sldConnectorTextSize.AllowDrop = True
        ' AllowDrop True is set on this slider too, the only text size slider with it.
        Me.sldConnectorTextSize.Caption = "Connector Text Size"
        ' Bold, unlike the other text size sliders. This slider sits directly on the page rather
        ' than inside a bold group box, so it sets the bold font itself.
        Me.sldConnectorTextSize.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' LabelWidth 120, against 25 on the letter sliders, because this slider carries a full
        ' caption.
        Me.sldConnectorTextSize.LabelWidth = 120
        ' (19, 318) lines the slider up with the left edge of both group boxes. At 272 wide it
        ' ends at x 291, well left of the Defaults button at 410.
        Me.sldConnectorTextSize.Location = New System.Drawing.Point(19, 318)
        Me.sldConnectorTextSize.Margin = New System.Windows.Forms.Padding(5, 4, 5, 4)
        ' Connector text size runs 1 to 10, the same as the arm text sliders in GroupBox14.
        Me.sldConnectorTextSize.Max = 10.0R
        Me.sldConnectorTextSize.Min = 1.0R
        Me.sldConnectorTextSize.Name = "sldConnectorTextSize"
        Me.sldConnectorTextSize.Scaler = 100
        Me.sldConnectorTextSize.Size = New System.Drawing.Size(272, 25)
        ' TabIndex 14 is the lowest on the page. This slider at the bottom is therefore the first
        ' stop, ahead of Defaults (117), GroupBox13 (119) and GroupBox14 (120).
        Me.sldConnectorTextSize.TabIndex = 14
        Me.sldConnectorTextSize.ValueIn = 1.0R
        Me.sldConnectorTextSize.ValueLabelVisible = False
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.sldLinkTextSizeA)
        Me.GroupBox13.Controls.Add(Me.sldLinkTextSizeB)
        Me.GroupBox13.Controls.Add(Me.sldLinkTextSizeD)
        Me.GroupBox13.Controls.Add(Me.sldLinkTextSizeC)
        Me.GroupBox13.Controls.Add(Me.PictureBox1)
        Me.GroupBox13.Controls.Add(Me.sldLinkTextSizeE)
        Me.GroupBox13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GroupBox13 spans y 12 to 162, with the picture and the five letter sliders arranged
        ' inside it.
        Me.GroupBox13.Location = New System.Drawing.Point(19, 12)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(475, 150)
        Me.GroupBox13.TabIndex = 119
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Link Text Sizes"
        '
        'sldLinkTextSizeA
        '
        Me.sldLinkTextSizeA.Caption = ""
        Me.sldLinkTextSizeA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkTextSizeA.LabelWidth = 25
        Me.sldLinkTextSizeA.Location = New System.Drawing.Point(275, 21)
        Me.sldLinkTextSizeA.Margin = New System.Windows.Forms.Padding(4)
        ' Link text sizes run 1 to 5, half the 1 to 10 used for arm text and connector text.
        Me.sldLinkTextSizeA.Max = 5.0R
        Me.sldLinkTextSizeA.Min = 1.0R
        Me.sldLinkTextSizeA.Name = "sldLinkTextSizeA"
        Me.sldLinkTextSizeA.Scaler = 100
        Me.sldLinkTextSizeA.Size = New System.Drawing.Size(140, 25)
        ' Keyboard order in GroupBox13: A 12, B 13, D 15, C 17, E 118. D, at the top-left, is
        ' reached after A and B.
        Me.sldLinkTextSizeA.TabIndex = 12
        Me.sldLinkTextSizeA.ValueIn = 1.0R
        Me.sldLinkTextSizeA.ValueLabelVisible = False
        '
        'sldLinkTextSizeB
        '
        Me.sldLinkTextSizeB.Caption = ""
        Me.sldLinkTextSizeB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkTextSizeB.LabelWidth = 25
        Me.sldLinkTextSizeB.Location = New System.Drawing.Point(275, 110)
        Me.sldLinkTextSizeB.Margin = New System.Windows.Forms.Padding(4)
        Me.sldLinkTextSizeB.Max = 5.0R
        Me.sldLinkTextSizeB.Min = 1.0R
        Me.sldLinkTextSizeB.Name = "sldLinkTextSizeB"
        Me.sldLinkTextSizeB.Scaler = 100
        Me.sldLinkTextSizeB.Size = New System.Drawing.Size(140, 25)
        Me.sldLinkTextSizeB.TabIndex = 13
        Me.sldLinkTextSizeB.ValueIn = 1.0R
        Me.sldLinkTextSizeB.ValueLabelVisible = False
        '
        'sldLinkTextSizeD
        '
        Me.sldLinkTextSizeD.BackColor = System.Drawing.Color.Transparent
        Me.sldLinkTextSizeD.Caption = ""
        Me.sldLinkTextSizeD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkTextSizeD.LabelWidth = 25
        ' With empty captions, these sliders are identified only by position. D is top-left (0,
        ' 21), A top-right (275, 21), C bottom-left (0, 110), B bottom-right (275, 110) and E at
        ' the right (346, 66). The Link Texts page puts its groups in the same corners.
        Me.sldLinkTextSizeD.Location = New System.Drawing.Point(0, 21)
        Me.sldLinkTextSizeD.Margin = New System.Windows.Forms.Padding(4)
        Me.sldLinkTextSizeD.Max = 5.0R
        Me.sldLinkTextSizeD.Min = 1.0R
        Me.sldLinkTextSizeD.Name = "sldLinkTextSizeD"
        Me.sldLinkTextSizeD.Scaler = 100
        Me.sldLinkTextSizeD.Size = New System.Drawing.Size(140, 25)
        Me.sldLinkTextSizeD.TabIndex = 15
        Me.sldLinkTextSizeD.ValueIn = 1.0R
        Me.sldLinkTextSizeD.ValueLabelVisible = False
        '
        'sldLinkTextSizeC
        '
        Me.sldLinkTextSizeC.Caption = ""
        Me.sldLinkTextSizeC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkTextSizeC.LabelWidth = 25
        Me.sldLinkTextSizeC.Location = New System.Drawing.Point(0, 110)
        Me.sldLinkTextSizeC.Margin = New System.Windows.Forms.Padding(4)
        Me.sldLinkTextSizeC.Max = 5.0R
        Me.sldLinkTextSizeC.Min = 1.0R
        Me.sldLinkTextSizeC.Name = "sldLinkTextSizeC"
        Me.sldLinkTextSizeC.Scaler = 100
        Me.sldLinkTextSizeC.Size = New System.Drawing.Size(140, 25)
        Me.sldLinkTextSizeC.TabIndex = 17
        Me.sldLinkTextSizeC.ValueIn = 1.0R
        Me.sldLinkTextSizeC.ValueLabelVisible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        ' The same resource is shown by PictureBoxLinkTexts at 439 x 59. StretchImage scales each
        ' copy to its own box.
        Me.PictureBox1.Image = ProjectResources.ResourceAssets.link_texts3
        ' (50, 53) with height 50 fills y 53 to 103, between the top slider row (21 to 46) and the
        ' bottom row at 110.
        Me.PictureBox1.Location = New System.Drawing.Point(50, 53)
        Me.PictureBox1.Name = "PictureBox1"
        ' 307 x 50, three pixels shorter than PictureBox5's 307 x 53 in the arm group.
        Me.PictureBox1.Size = New System.Drawing.Size(307, 50)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 119
        Me.PictureBox1.TabStop = False
        '
        'sldLinkTextSizeE
        '
        Me.sldLinkTextSizeE.Caption = ""
        Me.sldLinkTextSizeE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sldLinkTextSizeE.LabelWidth = 25
        Me.sldLinkTextSizeE.Location = New System.Drawing.Point(346, 66)
        Me.sldLinkTextSizeE.Margin = New System.Windows.Forms.Padding(4)
        Me.sldLinkTextSizeE.Max = 5.0R
        Me.sldLinkTextSizeE.Min = 1.0R
        Me.sldLinkTextSizeE.Name = "sldLinkTextSizeE"
        Me.sldLinkTextSizeE.Scaler = 100
        ' At 346 with width 129, this slider ends at 475, the full width of GroupBox13. The other
        ' sliders here are 140 wide.
        Me.sldLinkTextSizeE.Size = New System.Drawing.Size(129, 25)
        Me.sldLinkTextSizeE.TabIndex = 118
        Me.sldLinkTextSizeE.ValueIn = 1.0R
        Me.sldLinkTextSizeE.ValueLabelVisible = False
        '
        'tabTexts
        '
        Me.tabTexts.Controls.Add(Me.grpTextSet)
        Me.tabTexts.Controls.Add(Me.tabTextSets)
        ' (4, 26) and 538 x 400 are the same page bounds as tabAppearance, set by TabControlMain.
        Me.tabTexts.Location = New System.Drawing.Point(4, 26)
        Me.tabTexts.Name = "tabTexts"
        Me.tabTexts.Padding = New System.Windows.Forms.Padding(3)
        Me.tabTexts.Size = New System.Drawing.Size(538, 400)
        Me.tabTexts.TabIndex = 13
        Me.tabTexts.Text = "Text Sets"
        Me.tabTexts.UseVisualStyleBackColor = True
        '
        'grpTextSet
        '
        Me.grpTextSet.Controls.Add(Me.Panel1)
        Me.grpTextSet.Controls.Add(Me.cmdTextManage)
        Me.grpTextSet.Controls.Add(Me.cmdTextSetAdd)
        ' (5, 3) with size 515 x 44 spans to x 520 and y 47, above tabTextSets at 68.
        Me.grpTextSet.Location = New System.Drawing.Point(5, 3)
        Me.grpTextSet.Name = "grpTextSet"
        Me.grpTextSet.Size = New System.Drawing.Size(515, 44)
        ' TabIndex 67 against 44 on tabTextSets means Tab reaches the nested text tabs before this
        ' selector strip above them.
        Me.grpTextSet.TabIndex = 67
        ' No Text is set, so the group box draws its frame with no heading.
        Me.grpTextSet.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.cmbTextSet)
        ' Panel1 sits at (8, 15) inside the frame of grpTextSet, below the top edge where a
        ' heading would go.
        Me.Panel1.Location = New System.Drawing.Point(8, 15)
        Me.Panel1.Name = "Panel1"
        ' The FixedSingle border takes 1 px on each side, so the docked combo inside gets 163 x 21
        ' out of 165 x 23.
        Me.Panel1.Size = New System.Drawing.Size(165, 23)
        ' TabIndex 68 is the highest in grpTextSet. The combo inside the panel is therefore
        ' reached after both link labels (65 and 67), though it sits leftmost.
        Me.Panel1.TabIndex = 68
        '
        'cmbTextSet
        '
        Me.cmbTextSet.BackColor = System.Drawing.SystemColors.Window
        ' Dock Fill makes the combo take the whole client area of Panel1. With FlatStyle Flat
        ' below, the panel's border is the frame seen around it.
        Me.cmbTextSet.Dock = System.Windows.Forms.DockStyle.Fill
        ' DropDownList allows only existing entries to be chosen and no text to be typed. The
        ' combo's text is therefore always one of its items or empty.
        Me.cmbTextSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        ' FlatStyle Flat drops the combo's 3D border, leaving Panel1's single line as the frame.
        Me.cmbTextSet.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        ' FormattingEnabled lets the Format event and format string shape how each item's text is
        ' shown.
        Me.cmbTextSet.FormattingEnabled = True
        Me.cmbTextSet.Location = New System.Drawing.Point(0, 0)
        Me.cmbTextSet.Name = "cmbTextSet"
        Me.cmbTextSet.Size = New System.Drawing.Size(163, 21)
        Me.cmbTextSet.TabIndex = 66
        '
        'cmdTextManage
        '
        Me.cmdTextManage.AutoSize = True
        ' x 422 places the manage link at the right end of the strip, at y 18, level with
        ' cmdTextSetAdd.
        Me.cmdTextManage.Location = New System.Drawing.Point(422, 18)
        Me.cmdTextManage.Name = "cmdTextManage"
        Me.cmdTextManage.Size = New System.Drawing.Size(103, 13)
        Me.cmdTextManage.TabIndex = 67
        ' TabStop True lets the Tab key reach this link label.
        Me.cmdTextManage.TabStop = True
        Me.cmdTextManage.Text = "Manage text sets..."
        '
        'cmdTextSetAdd
        '
        Me.cmdTextSetAdd.Location = New System.Drawing.Point(191, 18)
        Me.cmdTextSetAdd.Name = "cmdTextSetAdd"
        ' cmdTextSetAdd has no AutoSize, unlike cmdTextManage. Its 214 x 23 box fixes the space
        ' for its caption, so a longer caption is cut off rather than widening the control.
        Me.cmdTextSetAdd.Size = New System.Drawing.Size(214, 23)
        Me.cmdTextSetAdd.TabIndex = 65
        Me.cmdTextSetAdd.TabStop = True
        Me.cmdTextSetAdd.Text = "Save current settings as a new text set..."
        '
        'tabTextSets
        '
        Me.tabTextSets.Controls.Add(Me.tabLinkTexts)
        Me.tabTextSets.Controls.Add(Me.tabArmTexts)
        Me.tabTextSets.Controls.Add(Me.tabConnectorTexts)
        ' At y 68, the tab control leaves the strip from 3 to 47 above it for grpTextSet.
        Me.tabTextSets.Location = New System.Drawing.Point(5, 68)
        Me.tabTextSets.Name = "tabTextSets"
        ' SelectedIndex 0 shows Link Texts first.
        Me.tabTextSets.SelectedIndex = 0
        ' Pages in this control come out at 509 x 300: 509 = 517 - 8 and 300 = 326 - 22 - 4.
        Me.tabTextSets.Size = New System.Drawing.Size(517, 326)
        Me.tabTextSets.TabIndex = 44
        '
        'tabLinkTexts
        '
        Me.tabLinkTexts.Controls.Add(Me.GroupBox1)
        ' Link text groups form a frame around PictureBoxLinkTexts. D is at (6, 6) and A at (262,
        ' 6) above the picture, C at (6, 169) and B at (262, 169) below it, and E runs across the
        ' bottom. The picture spans y 94 to 153, between the top row ending at 76 and the bottom
        ' row starting at 169.
        Me.tabLinkTexts.Controls.Add(Me.grpTextE)
        Me.tabLinkTexts.Controls.Add(Me.grpTextC)
        Me.tabLinkTexts.Controls.Add(Me.PictureBoxLinkTexts)
        Me.tabLinkTexts.Controls.Add(Me.grpTextA)
        Me.tabLinkTexts.Controls.Add(Me.grpTextD)
        Me.tabLinkTexts.Location = New System.Drawing.Point(4, 22)
        Me.tabLinkTexts.Name = "tabLinkTexts"
        Me.tabLinkTexts.Padding = New System.Windows.Forms.Padding(3)
        ' (4, 22) and 509 x 300 come from tabTextSets, as for its other two pages.
        Me.tabLinkTexts.Size = New System.Drawing.Size(509, 300)
        Me.tabLinkTexts.TabIndex = 0
        Me.tabLinkTexts.Text = "Link Texts"
        Me.tabLinkTexts.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chk3DLinkB)
        Me.GroupBox1.Controls.Add(Me.cmdDropLinkTextBXpath)
        Me.GroupBox1.Controls.Add(Me.cmdLinkTextBXpath)
        Me.GroupBox1.Controls.Add(Me.strLinkTextBName)
        Me.GroupBox1.Controls.Add(Me.chkLinkTextBEnabled)
        Me.GroupBox1.Controls.Add(Me.chkLinkTextBUnits)
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(262, 169)
        Me.GroupBox1.Name = "GroupBox1"
        ' 241 x 70 is the size of every corner group on both the Link Texts and Arm Texts pages.
        Me.GroupBox1.Size = New System.Drawing.Size(241, 70)
        ' Keyboard order across the Link Texts page: grpTextE 39, grpTextD 40, grpTextA 41,
        ' grpTextC 42, this group 43. The bottom row E comes first, then D, A, C and B.
        Me.GroupBox1.TabIndex = 43
        Me.GroupBox1.TabStop = False
        ' GroupBox1 holds Text B. The group box numbers on the text tabs do not follow the
        ' letters, so the control names inside, all containing B here, are the reliable guide.
        Me.GroupBox1.Text = "Text B"
        '
        'chk3DLinkB
        '
        Me.chk3DLinkB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Text B's 3D box sits at y 50; the other link groups place theirs at y 44 (A) and 47 (C
        ' and D).
        Me.chk3DLinkB.Location = New System.Drawing.Point(52, 50)
        Me.chk3DLinkB.Name = "chk3DLinkB"
        Me.chk3DLinkB.Size = New System.Drawing.Size(45, 17)
        ' TabIndex 46 is the highest in the group. Within it the order is Select field 13, name
        ' 15, 2D 29, Units 33, companion 45, 3D 46, so the middle controls come last.
        Me.chk3DLinkB.TabIndex = 46
        Me.chk3DLinkB.Text = "3D"
        '
        'cmdDropLinkTextBXpath
        '
        Me.cmdDropLinkTextBXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropLinkTextBXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropLinkTextBXpath.Name = "cmdDropLinkTextBXpath"
        ' 27 x 21, level with the Select field button on the row at y 20.
        Me.cmdDropLinkTextBXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropLinkTextBXpath.TabIndex = 45
        ' A 27 px companion to Select field. x 82 is one pixel past the end of Select field at 6 +
        ' 75 = 81. The same spacing repeats in every non-flow text group.
        Me.cmdDropLinkTextBXpath.Text = "."
        Me.cmdDropLinkTextBXpath.UseVisualStyleBackColor = True
        '
        'cmdLinkTextBXpath
        '
        Me.cmdLinkTextBXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkTextBXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdLinkTextBXpath.Name = "cmdLinkTextBXpath"
        Me.cmdLinkTextBXpath.Size = New System.Drawing.Size(75, 21)
        Me.cmdLinkTextBXpath.TabIndex = 13
        Me.cmdLinkTextBXpath.Text = "Select field"
        Me.cmdLinkTextBXpath.UseVisualStyleBackColor = True
        '
        'strLinkTextBName
        '
        Me.strLinkTextBName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x 115 leaves 6 px after the companion button's end at 109 (82 + 27). At 120 wide the box
        ' ends at 235, 6 px inside the 241 px group.
        Me.strLinkTextBName.Location = New System.Drawing.Point(115, 20)
        Me.strLinkTextBName.Name = "strLinkTextBName"
        ' ReadOnly means the user can select and copy the field name but not type one; only code
        ' changes this text.
        Me.strLinkTextBName.ReadOnly = True
        Me.strLinkTextBName.Size = New System.Drawing.Size(120, 21)
        Me.strLinkTextBName.TabIndex = 15
        '
        'chkLinkTextBEnabled
        '
        Me.chkLinkTextBEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The 2D box starts at x 6. The 3D box for this text sits at x 52 and the Units box at x
        ' 181 on the same row.
        Me.chkLinkTextBEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkLinkTextBEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextBEnabled.Name = "chkLinkTextBEnabled"
        ' No AutoSize here, so the 2D box keeps a fixed 76 x 21. In Text A and Text D the 2D box
        ' has AutoSize and measures 39 x 17.
        Me.chkLinkTextBEnabled.Size = New System.Drawing.Size(76, 21)
        Me.chkLinkTextBEnabled.TabIndex = 29
        ' Despite Enabled in its name, this box is captioned 2D. The 3D box for the same text is
        ' chk3DLinkB. The same holds for every ...Enabled box on the Text Sets tab.
        Me.chkLinkTextBEnabled.Text = "2D"
        '
        'chkLinkTextBUnits
        '
        Me.chkLinkTextBUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Units sits at x 181; at 53 wide it ends at 234, inside the group.
        Me.chkLinkTextBUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkLinkTextBUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextBUnits.Name = "chkLinkTextBUnits"
        Me.chkLinkTextBUnits.Size = New System.Drawing.Size(53, 21)
        Me.chkLinkTextBUnits.TabIndex = 33
        Me.chkLinkTextBUnits.Text = "Units"
        '
        'grpTextE
        '
        Me.grpTextE.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpTextE.Controls.Add(Me.FlowLayoutPanel1)
        Me.grpTextE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' At x 6 with width 497, E ends at 503, the right edge of the groups at 262 + 241. E
        ' therefore spans both columns.
        Me.grpTextE.Location = New System.Drawing.Point(6, 245)
        Me.grpTextE.Name = "grpTextE"
        Me.grpTextE.Size = New System.Drawing.Size(497, 49)
        ' TabIndex 39 is the lowest of the Link Texts groups, so Text E is the first group reached
        ' from the keyboard.
        Me.grpTextE.TabIndex = 39
        Me.grpTextE.TabStop = False
        Me.grpTextE.Text = "Text E (stopline)"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' Inside a FlowLayoutPanel, the order of Controls.Add decides the left-to-right order of
        ' the controls. The Location values in the blocks below are what the flow works out, and
        ' layout replaces them. Reordering these Add calls moves the controls on screen; editing
        ' their Location values does not.
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdLinkTextEXpath)
        Me.FlowLayoutPanel1.Controls.Add(Me.cmdDropLinkTextEXpath)
        Me.FlowLayoutPanel1.Controls.Add(Me.strLinkTextEName)
        Me.FlowLayoutPanel1.Controls.Add(Me.chkLinkTextEEnabled)
        Me.FlowLayoutPanel1.Controls.Add(Me.chk3DLinkE)
        Me.FlowLayoutPanel1.Controls.Add(Me.chkLinkTextEUnits)
        ' Dock Fill inside grpTextE gives the panel 491 x 29 at (3, 17): 491 = 497 - 6 and 29 = 49
        ' - 17 - 3.
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 17)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(491, 29)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'cmdLinkTextEXpath
        '
        Me.cmdLinkTextEXpath.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdLinkTextEXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkTextEXpath.Location = New System.Drawing.Point(3, 3)
        ' The right margin of 0 here and the left margin of 0 on cmdDropLinkTextEXpath make the
        ' two buttons touch. This one ends at 3 + 75 = 78, where the next starts.
        Me.cmdLinkTextEXpath.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cmdLinkTextEXpath.Name = "cmdLinkTextEXpath"
        Me.cmdLinkTextEXpath.Size = New System.Drawing.Size(75, 21)
        ' Inside the flow panel, TabIndex still decides keyboard order, not flow position: Select
        ' field 34, name 36, 2D 37, Units 38, companion 45, 3D 46.
        Me.cmdLinkTextEXpath.TabIndex = 34
        Me.cmdLinkTextEXpath.Text = "Select field"
        Me.cmdLinkTextEXpath.UseVisualStyleBackColor = True
        '
        'cmdDropLinkTextEXpath
        '
        Me.cmdDropLinkTextEXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropLinkTextEXpath.Location = New System.Drawing.Point(78, 3)
        ' The zero left margin lets this button start at x 78, flush with Select field. Its 3 px
        ' right margin opens the gap before the name box.
        Me.cmdDropLinkTextEXpath.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.cmdDropLinkTextEXpath.Name = "cmdDropLinkTextEXpath"
        ' 28 wide here, one pixel wider than the 27 px companion buttons in the fixed-position
        ' groups.
        Me.cmdDropLinkTextEXpath.Size = New System.Drawing.Size(28, 21)
        Me.cmdDropLinkTextEXpath.TabIndex = 45
        Me.cmdDropLinkTextEXpath.Text = "."
        Me.cmdDropLinkTextEXpath.UseVisualStyleBackColor = True
        '
        'strLinkTextEName
        '
        Me.strLinkTextEName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x 112 follows from the flow. The drop button ends at 106 (78 + 28); its 3 px right
        ' margin and this box's 3 px left margin then add up to 112.
        Me.strLinkTextEName.Location = New System.Drawing.Point(112, 3)
        Me.strLinkTextEName.Name = "strLinkTextEName"
        Me.strLinkTextEName.ReadOnly = True
        Me.strLinkTextEName.Size = New System.Drawing.Size(120, 21)
        Me.strLinkTextEName.TabIndex = 36
        '
        'chkLinkTextEEnabled
        '
        Me.chkLinkTextEEnabled.AutoSize = True
        Me.chkLinkTextEEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' 239 = 112 + 120 + 3 + 4: the name box's width, its right margin, and this checkbox's 4
        ' px margin.
        Me.chkLinkTextEEnabled.Location = New System.Drawing.Point(239, 4)
        Me.chkLinkTextEEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextEEnabled.Name = "chkLinkTextEEnabled"
        Me.chkLinkTextEEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkLinkTextEEnabled.TabIndex = 37
        Me.chkLinkTextEEnabled.Text = "2D"
        '
        'chk3DLinkE
        '
        Me.chk3DLinkE.AutoSize = True
        Me.chk3DLinkE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' 286 = 239 + 39 + 4 + 4: the 2D box's width plus the margins on both sides.
        Me.chk3DLinkE.Location = New System.Drawing.Point(286, 4)
        Me.chk3DLinkE.Margin = New System.Windows.Forms.Padding(4)
        Me.chk3DLinkE.Name = "chk3DLinkE"
        Me.chk3DLinkE.Size = New System.Drawing.Size(39, 17)
        Me.chk3DLinkE.TabIndex = 46
        Me.chk3DLinkE.Text = "3D"
        '
        'chkLinkTextEUnits
        '
        Me.chkLinkTextEUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' 333 = 286 + 39 + 4 + 4, by the same flow steps as the box before.
        Me.chkLinkTextEUnits.Location = New System.Drawing.Point(333, 4)
        Me.chkLinkTextEUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextEUnits.Name = "chkLinkTextEUnits"
        ' No AutoSize on Units, so it stays 55 x 21. The row ends at 392 (333 + 55 + 4), within
        ' the panel's 491 px, so nothing wraps onto a second line.
        Me.chkLinkTextEUnits.Size = New System.Drawing.Size(55, 21)
        Me.chkLinkTextEUnits.TabIndex = 38
        Me.chkLinkTextEUnits.Text = "Units"
        '
        'grpTextC
        '
        Me.grpTextC.Controls.Add(Me.chk3DLinkC)
        Me.grpTextC.Controls.Add(Me.cmdDropLinkTextCXpath)
        Me.grpTextC.Controls.Add(Me.cmdLinkTextCXpath)
        Me.grpTextC.Controls.Add(Me.strLinkTextCName)
        Me.grpTextC.Controls.Add(Me.chkLinkTextCEnabled)
        Me.grpTextC.Controls.Add(Me.chkLinkTextCUnits)
        Me.grpTextC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTextC.Location = New System.Drawing.Point(6, 169)
        Me.grpTextC.Name = "grpTextC"
        Me.grpTextC.Size = New System.Drawing.Size(241, 70)
        Me.grpTextC.TabIndex = 42
        Me.grpTextC.TabStop = False
        Me.grpTextC.Text = "Text C"
        '
        'chk3DLinkC
        '
        Me.chk3DLinkC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The 3D box is at (55, 47), 3 px further right than in the other link groups, and
        ' measures 42 x 23.
        Me.chk3DLinkC.Location = New System.Drawing.Point(55, 47)
        Me.chk3DLinkC.Name = "chk3DLinkC"
        Me.chk3DLinkC.Size = New System.Drawing.Size(42, 23)
        Me.chk3DLinkC.TabIndex = 46
        Me.chk3DLinkC.Text = "3D"
        '
        'cmdDropLinkTextCXpath
        '
        Me.cmdDropLinkTextCXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropLinkTextCXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropLinkTextCXpath.Name = "cmdDropLinkTextCXpath"
        Me.cmdDropLinkTextCXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropLinkTextCXpath.TabIndex = 45
        Me.cmdDropLinkTextCXpath.Text = "."
        Me.cmdDropLinkTextCXpath.UseVisualStyleBackColor = True
        '
        'cmdLinkTextCXpath
        '
        Me.cmdLinkTextCXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkTextCXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdLinkTextCXpath.Name = "cmdLinkTextCXpath"
        Me.cmdLinkTextCXpath.Size = New System.Drawing.Size(75, 21)
        ' Select field has TabIndex 7, the lowest in Text C, so it is the first stop in the group.
        ' Name 9, 2D 28, Units 32, companion 45 and 3D 46 follow.
        Me.cmdLinkTextCXpath.TabIndex = 7
        Me.cmdLinkTextCXpath.Text = "Select field"
        Me.cmdLinkTextCXpath.UseVisualStyleBackColor = True
        '
        'strLinkTextCName
        '
        Me.strLinkTextCName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strLinkTextCName.Location = New System.Drawing.Point(115, 20)
        Me.strLinkTextCName.Name = "strLinkTextCName"
        Me.strLinkTextCName.ReadOnly = True
        Me.strLinkTextCName.Size = New System.Drawing.Size(120, 21)
        Me.strLinkTextCName.TabIndex = 9
        '
        'chkLinkTextCEnabled
        '
        Me.chkLinkTextCEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextCEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkLinkTextCEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextCEnabled.Name = "chkLinkTextCEnabled"
        ' Fixed at 76 x 21, as in Text B.
        Me.chkLinkTextCEnabled.Size = New System.Drawing.Size(76, 21)
        Me.chkLinkTextCEnabled.TabIndex = 28
        Me.chkLinkTextCEnabled.Text = "2D"
        '
        'chkLinkTextCUnits
        '
        Me.chkLinkTextCUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextCUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkLinkTextCUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextCUnits.Name = "chkLinkTextCUnits"
        ' Units is 48 wide here and ends at 229. The Units boxes in the fixed link groups range
        ' from 48 to 55 wide.
        Me.chkLinkTextCUnits.Size = New System.Drawing.Size(48, 21)
        Me.chkLinkTextCUnits.TabIndex = 32
        Me.chkLinkTextCUnits.Text = "Units"
        '
        'PictureBoxLinkTexts
        '
        Me.PictureBoxLinkTexts.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBoxLinkTexts.Image = ProjectResources.ResourceAssets.link_texts3
        Me.PictureBoxLinkTexts.Location = New System.Drawing.Point(38, 94)
        Me.PictureBoxLinkTexts.Name = "PictureBoxLinkTexts"
        ' 439 x 59 matches PictureBox2 on the Arm Texts page, so both text pages frame their
        ' picture in the same place.
        Me.PictureBoxLinkTexts.Size = New System.Drawing.Size(439, 59)
        Me.PictureBoxLinkTexts.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBoxLinkTexts.TabIndex = 4
        Me.PictureBoxLinkTexts.TabStop = False
        '
        'grpTextA
        '
        Me.grpTextA.Controls.Add(Me.chk3DLinkA)
        Me.grpTextA.Controls.Add(Me.cmdDropLinkTextAXpath)
        Me.grpTextA.Controls.Add(Me.cmdLinkTextAXpath)
        Me.grpTextA.Controls.Add(Me.strLinkTextAName)
        Me.grpTextA.Controls.Add(Me.chkLinkTextAEnabled)
        Me.grpTextA.Controls.Add(Me.chkLinkTextAUnits)
        Me.grpTextA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTextA.Location = New System.Drawing.Point(262, 6)
        Me.grpTextA.Name = "grpTextA"
        Me.grpTextA.Size = New System.Drawing.Size(241, 70)
        Me.grpTextA.TabIndex = 41
        Me.grpTextA.TabStop = False
        Me.grpTextA.Text = "Text A"
        '
        'chk3DLinkA
        '
        Me.chk3DLinkA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Text A's 3D box sits at y 44, the highest of the link groups, and measures 45 x 23.
        Me.chk3DLinkA.Location = New System.Drawing.Point(52, 44)
        Me.chk3DLinkA.Name = "chk3DLinkA"
        Me.chk3DLinkA.Size = New System.Drawing.Size(45, 23)
        Me.chk3DLinkA.TabIndex = 46
        Me.chk3DLinkA.Text = "3D"
        '
        'cmdDropLinkTextAXpath
        '
        Me.cmdDropLinkTextAXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropLinkTextAXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropLinkTextAXpath.Name = "cmdDropLinkTextAXpath"
        Me.cmdDropLinkTextAXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropLinkTextAXpath.TabIndex = 45
        Me.cmdDropLinkTextAXpath.Text = "."
        Me.cmdDropLinkTextAXpath.UseVisualStyleBackColor = True
        '
        'cmdLinkTextAXpath
        '
        Me.cmdLinkTextAXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkTextAXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdLinkTextAXpath.Name = "cmdLinkTextAXpath"
        Me.cmdLinkTextAXpath.Size = New System.Drawing.Size(75, 21)
        Me.cmdLinkTextAXpath.TabIndex = 10
        Me.cmdLinkTextAXpath.Text = "Select field"
        Me.cmdLinkTextAXpath.UseVisualStyleBackColor = True
        '
        'strLinkTextAName
        '
        Me.strLinkTextAName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strLinkTextAName.Location = New System.Drawing.Point(115, 20)
        Me.strLinkTextAName.Name = "strLinkTextAName"
        Me.strLinkTextAName.ReadOnly = True
        Me.strLinkTextAName.Size = New System.Drawing.Size(120, 21)
        Me.strLinkTextAName.TabIndex = 12
        '
        'chkLinkTextAEnabled
        '
        Me.chkLinkTextAEnabled.AutoSize = True
        Me.chkLinkTextAEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextAEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkLinkTextAEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextAEnabled.Name = "chkLinkTextAEnabled"
        Me.chkLinkTextAEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkLinkTextAEnabled.TabIndex = 27
        Me.chkLinkTextAEnabled.Text = "2D"
        '
        'chkLinkTextAUnits
        '
        Me.chkLinkTextAUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextAUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkLinkTextAUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextAUnits.Name = "chkLinkTextAUnits"
        Me.chkLinkTextAUnits.Size = New System.Drawing.Size(55, 21)
        Me.chkLinkTextAUnits.TabIndex = 31
        Me.chkLinkTextAUnits.Text = "Units"
        '
        'grpTextD
        '
        Me.grpTextD.Controls.Add(Me.chk3DLinkD)
        Me.grpTextD.Controls.Add(Me.cmdDropLinkTextDXpath)
        Me.grpTextD.Controls.Add(Me.cmdLinkTextDXpath)
        Me.grpTextD.Controls.Add(Me.chkLinkTextDEnabled)
        Me.grpTextD.Controls.Add(Me.chkLinkTextDUnits)
        Me.grpTextD.Controls.Add(Me.strLinkTextDName)
        Me.grpTextD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTextD.Location = New System.Drawing.Point(6, 6)
        Me.grpTextD.Name = "grpTextD"
        Me.grpTextD.Size = New System.Drawing.Size(241, 70)
        Me.grpTextD.TabIndex = 40
        Me.grpTextD.TabStop = False
        Me.grpTextD.Text = "Text D"
        '
        'chk3DLinkD
        '
        Me.chk3DLinkD.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk3DLinkD.Location = New System.Drawing.Point(52, 47)
        Me.chk3DLinkD.Name = "chk3DLinkD"
        Me.chk3DLinkD.Size = New System.Drawing.Size(45, 18)
        Me.chk3DLinkD.TabIndex = 45
        Me.chk3DLinkD.Text = "3D"
        '
        'cmdDropLinkTextDXpath
        '
        Me.cmdDropLinkTextDXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropLinkTextDXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropLinkTextDXpath.Name = "cmdDropLinkTextDXpath"
        Me.cmdDropLinkTextDXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropLinkTextDXpath.TabIndex = 44
        Me.cmdDropLinkTextDXpath.Text = "."
        Me.cmdDropLinkTextDXpath.UseVisualStyleBackColor = True
        '
        'cmdLinkTextDXpath
        '
        Me.cmdLinkTextDXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkTextDXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdLinkTextDXpath.Name = "cmdLinkTextDXpath"
        Me.cmdLinkTextDXpath.Size = New System.Drawing.Size(75, 21)
        ' TabIndex 0, the lowest in Text D, makes Select field the first stop. Name 6, 2D 26,
        ' Units 30, companion 44 and 3D 45 follow.
        Me.cmdLinkTextDXpath.TabIndex = 0
        Me.cmdLinkTextDXpath.Text = "Select field"
        Me.cmdLinkTextDXpath.UseVisualStyleBackColor = True
        '
        'chkLinkTextDEnabled
        '
        Me.chkLinkTextDEnabled.AutoSize = True
        Me.chkLinkTextDEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextDEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkLinkTextDEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextDEnabled.Name = "chkLinkTextDEnabled"
        Me.chkLinkTextDEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkLinkTextDEnabled.TabIndex = 26
        Me.chkLinkTextDEnabled.Text = "2D"
        '
        'chkLinkTextDUnits
        '
        Me.chkLinkTextDUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextDUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkLinkTextDUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextDUnits.Name = "chkLinkTextDUnits"
        Me.chkLinkTextDUnits.Size = New System.Drawing.Size(54, 21)
        Me.chkLinkTextDUnits.TabIndex = 30
        Me.chkLinkTextDUnits.Text = "Units"
        '
        'strLinkTextDName
        '
        Me.strLinkTextDName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strLinkTextDName.Location = New System.Drawing.Point(115, 20)
        Me.strLinkTextDName.Name = "strLinkTextDName"
        Me.strLinkTextDName.ReadOnly = True
        Me.strLinkTextDName.Size = New System.Drawing.Size(120, 21)
        Me.strLinkTextDName.TabIndex = 6
        '
        'tabArmTexts
        '
        Me.tabArmTexts.Controls.Add(Me.GroupBox3)
        ' The Arm Texts page has no Text D group; its groups are A, B, C and E. E takes the
        ' bottom-right slot at (262, 169) here instead of a full-width row.
        Me.tabArmTexts.Controls.Add(Me.PictureBox2)
        ' PictureBox2 is added before three of the groups around it, which puts it in front of
        ' them in z-order. The groups do not overlap it, so nothing changes on screen.
        Me.tabArmTexts.Controls.Add(Me.GroupBox5)
        Me.tabArmTexts.Controls.Add(Me.GroupBox4)
        Me.tabArmTexts.Controls.Add(Me.GroupBox2)
        Me.tabArmTexts.Location = New System.Drawing.Point(4, 22)
        Me.tabArmTexts.Name = "tabArmTexts"
        Me.tabArmTexts.Padding = New System.Windows.Forms.Padding(3)
        Me.tabArmTexts.Size = New System.Drawing.Size(509, 300)
        Me.tabArmTexts.TabIndex = 1
        Me.tabArmTexts.Text = "Arm Texts"
        Me.tabArmTexts.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chk3DStreamC)
        Me.GroupBox3.Controls.Add(Me.cmdDropArmTextCXpath)
        Me.GroupBox3.Controls.Add(Me.cmdArmTextCXpath)
        Me.GroupBox3.Controls.Add(Me.strArmTextCName)
        Me.GroupBox3.Controls.Add(Me.chkArmTextCEnabled)
        Me.GroupBox3.Controls.Add(Me.chkArmTextCUnits)
        Me.GroupBox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(6, 169)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(241, 70)
        ' Keyboard order on Arm Texts follows reading order: A 58 top-left, B 59 top-right, C 60
        ' bottom-left, E 61 bottom-right. The Link Texts page starts with E at the bottom.
        Me.GroupBox3.TabIndex = 60
        Me.GroupBox3.TabStop = False
        ' GroupBox3 holds Text C on the arm page. GroupBox5 is A, GroupBox4 is B and GroupBox2 is
        ' E.
        Me.GroupBox3.Text = "Text C"
        '
        'chk3DStreamC
        '
        Me.chk3DStreamC.AutoSize = True
        Me.chk3DStreamC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Every 3D box on the Arm Texts page sits at (52, 47) and measures 39 x 17 with AutoSize,
        ' so the arm groups line up exactly.
        Me.chk3DStreamC.Location = New System.Drawing.Point(52, 47)
        Me.chk3DStreamC.Name = "chk3DStreamC"
        Me.chk3DStreamC.Size = New System.Drawing.Size(39, 17)
        Me.chk3DStreamC.TabIndex = 47
        Me.chk3DStreamC.Text = "3D"
        '
        'cmdDropArmTextCXpath
        '
        Me.cmdDropArmTextCXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropArmTextCXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropArmTextCXpath.Name = "cmdDropArmTextCXpath"
        Me.cmdDropArmTextCXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropArmTextCXpath.TabIndex = 46
        Me.cmdDropArmTextCXpath.Text = "."
        Me.cmdDropArmTextCXpath.UseVisualStyleBackColor = True
        '
        'cmdArmTextCXpath
        '
        Me.cmdArmTextCXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArmTextCXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdArmTextCXpath.Name = "cmdArmTextCXpath"
        Me.cmdArmTextCXpath.Size = New System.Drawing.Size(75, 21)
        Me.cmdArmTextCXpath.TabIndex = 7
        Me.cmdArmTextCXpath.Text = "Select field"
        Me.cmdArmTextCXpath.UseVisualStyleBackColor = True
        '
        'strArmTextCName
        '
        Me.strArmTextCName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strArmTextCName.Location = New System.Drawing.Point(115, 20)
        Me.strArmTextCName.Name = "strArmTextCName"
        Me.strArmTextCName.ReadOnly = True
        Me.strArmTextCName.Size = New System.Drawing.Size(120, 21)
        Me.strArmTextCName.TabIndex = 9
        '
        'chkArmTextCEnabled
        '
        Me.chkArmTextCEnabled.AutoSize = True
        Me.chkArmTextCEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextCEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkArmTextCEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextCEnabled.Name = "chkArmTextCEnabled"
        Me.chkArmTextCEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkArmTextCEnabled.TabIndex = 28
        Me.chkArmTextCEnabled.Text = "2D"
        '
        'chkArmTextCUnits
        '
        Me.chkArmTextCUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextCUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkArmTextCUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextCUnits.Name = "chkArmTextCUnits"
        ' Units is 52 x 21 in all four arm groups, ending at x 233.
        Me.chkArmTextCUnits.Size = New System.Drawing.Size(52, 21)
        Me.chkArmTextCUnits.TabIndex = 32
        Me.chkArmTextCUnits.Text = "Units"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Image = ProjectResources.ResourceAssets.arm_texts3
        Me.PictureBox2.Location = New System.Drawing.Point(38, 94)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(439, 59)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 35
        Me.PictureBox2.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chk3DStreamA)
        Me.GroupBox5.Controls.Add(Me.cmdDropArmTextAXpath)
        Me.GroupBox5.Controls.Add(Me.cmdArmTextAXpath)
        Me.GroupBox5.Controls.Add(Me.chkArmTextAEnabled)
        Me.GroupBox5.Controls.Add(Me.chkArmTextAUnits)
        Me.GroupBox5.Controls.Add(Me.strArmTextAName)
        Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Letters sit in different corners on the two text pages. Here A is top-left and B
        ' top-right, while on Link Texts D and A hold those corners.
        Me.GroupBox5.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(241, 70)
        Me.GroupBox5.TabIndex = 58
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Text A"
        '
        'chk3DStreamA
        '
        Me.chk3DStreamA.AutoSize = True
        Me.chk3DStreamA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk3DStreamA.Location = New System.Drawing.Point(52, 47)
        Me.chk3DStreamA.Name = "chk3DStreamA"
        Me.chk3DStreamA.Size = New System.Drawing.Size(39, 17)
        Me.chk3DStreamA.TabIndex = 46
        Me.chk3DStreamA.Text = "3D"
        '
        'cmdDropArmTextAXpath
        '
        Me.cmdDropArmTextAXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropArmTextAXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropArmTextAXpath.Name = "cmdDropArmTextAXpath"
        Me.cmdDropArmTextAXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropArmTextAXpath.TabIndex = 45
        Me.cmdDropArmTextAXpath.Text = "."
        Me.cmdDropArmTextAXpath.UseVisualStyleBackColor = True
        '
        'cmdArmTextAXpath
        '
        Me.cmdArmTextAXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArmTextAXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdArmTextAXpath.Name = "cmdArmTextAXpath"
        Me.cmdArmTextAXpath.Size = New System.Drawing.Size(75, 21)
        ' In Text A the Select field button has TabIndex 42, above the name box (6), 2D (26) and
        ' Units (30). So here the button is reached after those three, unlike in the other arm
        ' groups.
        Me.cmdArmTextAXpath.TabIndex = 42
        Me.cmdArmTextAXpath.Text = "Select field"
        Me.cmdArmTextAXpath.UseVisualStyleBackColor = True
        '
        'chkArmTextAEnabled
        '
        Me.chkArmTextAEnabled.AutoSize = True
        Me.chkArmTextAEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextAEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkArmTextAEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextAEnabled.Name = "chkArmTextAEnabled"
        Me.chkArmTextAEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkArmTextAEnabled.TabIndex = 26
        Me.chkArmTextAEnabled.Text = "2D"
        '
        'chkArmTextAUnits
        '
        Me.chkArmTextAUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextAUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkArmTextAUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextAUnits.Name = "chkArmTextAUnits"
        Me.chkArmTextAUnits.Size = New System.Drawing.Size(52, 21)
        Me.chkArmTextAUnits.TabIndex = 30
        Me.chkArmTextAUnits.Text = "Units"
        '
        'strArmTextAName
        '
        Me.strArmTextAName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strArmTextAName.Location = New System.Drawing.Point(115, 20)
        Me.strArmTextAName.Name = "strArmTextAName"
        Me.strArmTextAName.ReadOnly = True
        Me.strArmTextAName.Size = New System.Drawing.Size(120, 21)
        Me.strArmTextAName.TabIndex = 6
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chk3DStreamB)
        Me.GroupBox4.Controls.Add(Me.cmdDropArmTextBXpath)
        Me.GroupBox4.Controls.Add(Me.cmdArmTextBXpath)
        Me.GroupBox4.Controls.Add(Me.strArmTextBName)
        Me.GroupBox4.Controls.Add(Me.chkArmTextBEnabled)
        Me.GroupBox4.Controls.Add(Me.chkArmTextBUnits)
        Me.GroupBox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(262, 6)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(241, 70)
        Me.GroupBox4.TabIndex = 59
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Text B"
        '
        'chk3DStreamB
        '
        Me.chk3DStreamB.AutoSize = True
        Me.chk3DStreamB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk3DStreamB.Location = New System.Drawing.Point(52, 47)
        Me.chk3DStreamB.Name = "chk3DStreamB"
        Me.chk3DStreamB.Size = New System.Drawing.Size(39, 17)
        Me.chk3DStreamB.TabIndex = 47
        Me.chk3DStreamB.Text = "3D"
        '
        'cmdDropArmTextBXpath
        '
        Me.cmdDropArmTextBXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropArmTextBXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropArmTextBXpath.Name = "cmdDropArmTextBXpath"
        Me.cmdDropArmTextBXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropArmTextBXpath.TabIndex = 46
        Me.cmdDropArmTextBXpath.Text = "."
        Me.cmdDropArmTextBXpath.UseVisualStyleBackColor = True
        '
        'cmdArmTextBXpath
        '
        Me.cmdArmTextBXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArmTextBXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdArmTextBXpath.Name = "cmdArmTextBXpath"
        Me.cmdArmTextBXpath.Size = New System.Drawing.Size(75, 21)
        ' Keyboard order in Text B: Select field 10, name 12, 2D 27, Units 31, companion 46, 3D
        ' 47.
        Me.cmdArmTextBXpath.TabIndex = 10
        Me.cmdArmTextBXpath.Text = "Select field"
        Me.cmdArmTextBXpath.UseVisualStyleBackColor = True
        '
        'strArmTextBName
        '
        Me.strArmTextBName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strArmTextBName.Location = New System.Drawing.Point(115, 20)
        Me.strArmTextBName.Name = "strArmTextBName"
        Me.strArmTextBName.ReadOnly = True
        Me.strArmTextBName.Size = New System.Drawing.Size(120, 21)
        Me.strArmTextBName.TabIndex = 12
        '
        'chkArmTextBEnabled
        '
        Me.chkArmTextBEnabled.AutoSize = True
        Me.chkArmTextBEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextBEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkArmTextBEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextBEnabled.Name = "chkArmTextBEnabled"
        Me.chkArmTextBEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkArmTextBEnabled.TabIndex = 27
        Me.chkArmTextBEnabled.Text = "2D"
        '
        'chkArmTextBUnits
        '
        Me.chkArmTextBUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextBUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkArmTextBUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextBUnits.Name = "chkArmTextBUnits"
        Me.chkArmTextBUnits.Size = New System.Drawing.Size(52, 21)
        Me.chkArmTextBUnits.TabIndex = 31
        Me.chkArmTextBUnits.Text = "Units"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chk3DStreamE)
        Me.GroupBox2.Controls.Add(Me.cmdDropArmTextEXpath)
        Me.GroupBox2.Controls.Add(Me.cmdArmTextEXpath)
        Me.GroupBox2.Controls.Add(Me.strArmTextEName)
        Me.GroupBox2.Controls.Add(Me.chkArmTextEEnabled)
        Me.GroupBox2.Controls.Add(Me.chkArmTextEUnits)
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(262, 169)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(241, 70)
        Me.GroupBox2.TabIndex = 61
        Me.GroupBox2.TabStop = False
        ' On this page E is a 241-wide group in the bottom-right, not the full-width row used on
        ' Link Texts.
        Me.GroupBox2.Text = "Text E (stopline)"
        '
        'chk3DStreamE
        '
        Me.chk3DStreamE.AutoSize = True
        Me.chk3DStreamE.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk3DStreamE.Location = New System.Drawing.Point(52, 47)
        Me.chk3DStreamE.Name = "chk3DStreamE"
        Me.chk3DStreamE.Size = New System.Drawing.Size(39, 17)
        Me.chk3DStreamE.TabIndex = 47
        Me.chk3DStreamE.Text = "3D"
        '
        'cmdDropArmTextEXpath
        '
        Me.cmdDropArmTextEXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropArmTextEXpath.Location = New System.Drawing.Point(82, 20)
        Me.cmdDropArmTextEXpath.Name = "cmdDropArmTextEXpath"
        Me.cmdDropArmTextEXpath.Size = New System.Drawing.Size(27, 21)
        Me.cmdDropArmTextEXpath.TabIndex = 46
        Me.cmdDropArmTextEXpath.Text = "."
        Me.cmdDropArmTextEXpath.UseVisualStyleBackColor = True
        '
        'cmdArmTextEXpath
        '
        Me.cmdArmTextEXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArmTextEXpath.Location = New System.Drawing.Point(6, 20)
        Me.cmdArmTextEXpath.Name = "cmdArmTextEXpath"
        Me.cmdArmTextEXpath.Size = New System.Drawing.Size(75, 21)
        ' Keyboard order in Text E: Select field 13, name 15, 2D 29, Units 33, companion 46, 3D
        ' 47.
        Me.cmdArmTextEXpath.TabIndex = 13
        Me.cmdArmTextEXpath.Text = "Select field"
        Me.cmdArmTextEXpath.UseVisualStyleBackColor = True
        '
        'strArmTextEName
        '
        Me.strArmTextEName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strArmTextEName.Location = New System.Drawing.Point(115, 20)
        Me.strArmTextEName.Name = "strArmTextEName"
        Me.strArmTextEName.ReadOnly = True
        Me.strArmTextEName.Size = New System.Drawing.Size(120, 21)
        Me.strArmTextEName.TabIndex = 15
        '
        'chkArmTextEEnabled
        '
        Me.chkArmTextEEnabled.AutoSize = True
        Me.chkArmTextEEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextEEnabled.Location = New System.Drawing.Point(6, 47)
        Me.chkArmTextEEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextEEnabled.Name = "chkArmTextEEnabled"
        Me.chkArmTextEEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkArmTextEEnabled.TabIndex = 29
        Me.chkArmTextEEnabled.Text = "2D"
        '
        'chkArmTextEUnits
        '
        Me.chkArmTextEUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextEUnits.Location = New System.Drawing.Point(181, 47)
        Me.chkArmTextEUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextEUnits.Name = "chkArmTextEUnits"
        Me.chkArmTextEUnits.Size = New System.Drawing.Size(52, 21)
        Me.chkArmTextEUnits.TabIndex = 33
        Me.chkArmTextEUnits.Text = "Units"
        '
        'tabConnectorTexts
        '
        Me.tabConnectorTexts.Controls.Add(Me.grpArmTextConnector)
        ' Connector text groups carry 2D and Units boxes but no 3D box, unlike the link and arm
        ' text groups.
        Me.tabConnectorTexts.Controls.Add(Me.grpLinkTextConnector)
        Me.tabConnectorTexts.Location = New System.Drawing.Point(4, 22)
        Me.tabConnectorTexts.Name = "tabConnectorTexts"
        Me.tabConnectorTexts.Padding = New System.Windows.Forms.Padding(3)
        Me.tabConnectorTexts.Size = New System.Drawing.Size(509, 300)
        Me.tabConnectorTexts.TabIndex = 2
        Me.tabConnectorTexts.Text = "Connector Texts"
        Me.tabConnectorTexts.UseVisualStyleBackColor = True
        '
        'grpArmTextConnector
        '
        Me.grpArmTextConnector.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpArmTextConnector.Controls.Add(Me.FlowLayoutPanel3)
        Me.grpArmTextConnector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' (17, 94) puts the arm group 16 px below the link group, which ends at y 78 (18 + 60).
        Me.grpArmTextConnector.Location = New System.Drawing.Point(17, 94)
        Me.grpArmTextConnector.Name = "grpArmTextConnector"
        ' At 386 x 68, this group leaves 380 x 48 for the docked flow panel: 380 = 386 - 6 and 48
        ' = 68 - 17 - 3.
        Me.grpArmTextConnector.Size = New System.Drawing.Size(386, 68)
        ' TabIndex 69 against 68 on grpLinkTextConnector, so Link Connectors, on top, is reached
        ' first.
        Me.grpArmTextConnector.TabIndex = 69
        Me.grpArmTextConnector.TabStop = False
        Me.grpArmTextConnector.Text = "Arm Connectors"
        '
        'FlowLayoutPanel3
        '
        Me.FlowLayoutPanel3.AutoSize = True
        Me.FlowLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel3.Controls.Add(Me.cmdArmTextConnectorXpath)
        Me.FlowLayoutPanel3.Controls.Add(Me.cmdDropArmTextConnectorXpath)
        Me.FlowLayoutPanel3.Controls.Add(Me.strArmTextConnectorName)
        Me.FlowLayoutPanel3.Controls.Add(Me.chkArmTextConnectorEnabled)
        Me.FlowLayoutPanel3.Controls.Add(Me.chkArmTextConnectorUnits)
        Me.FlowLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel3.Location = New System.Drawing.Point(3, 17)
        Me.FlowLayoutPanel3.Name = "FlowLayoutPanel3"
        ' Top padding 6 plus each button's 3 px top margin puts the buttons at y 9. The check
        ' boxes, with 4 px margins, sit at y 10.
        Me.FlowLayoutPanel3.Padding = New System.Windows.Forms.Padding(0, 6, 0, 6)
        Me.FlowLayoutPanel3.Size = New System.Drawing.Size(380, 48)
        Me.FlowLayoutPanel3.TabIndex = 0
        '
        'cmdArmTextConnectorXpath
        '
        Me.cmdArmTextConnectorXpath.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdArmTextConnectorXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArmTextConnectorXpath.Location = New System.Drawing.Point(3, 9)
        Me.cmdArmTextConnectorXpath.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cmdArmTextConnectorXpath.Name = "cmdArmTextConnectorXpath"
        Me.cmdArmTextConnectorXpath.Size = New System.Drawing.Size(75, 21)
        Me.cmdArmTextConnectorXpath.TabIndex = 34
        Me.cmdArmTextConnectorXpath.Text = "Select field"
        Me.cmdArmTextConnectorXpath.UseVisualStyleBackColor = True
        '
        'cmdDropArmTextConnectorXpath
        '
        Me.cmdDropArmTextConnectorXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropArmTextConnectorXpath.Location = New System.Drawing.Point(78, 9)
        Me.cmdDropArmTextConnectorXpath.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.cmdDropArmTextConnectorXpath.Name = "cmdDropArmTextConnectorXpath"
        Me.cmdDropArmTextConnectorXpath.Size = New System.Drawing.Size(28, 21)
        Me.cmdDropArmTextConnectorXpath.TabIndex = 45
        Me.cmdDropArmTextConnectorXpath.Text = "."
        Me.cmdDropArmTextConnectorXpath.UseVisualStyleBackColor = True
        '
        'strArmTextConnectorName
        '
        Me.strArmTextConnectorName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x 112 and y 9 follow from the flow as in FlowLayoutPanel1, shifted down 6 px by this
        ' panel's top padding.
        Me.strArmTextConnectorName.Location = New System.Drawing.Point(112, 9)
        Me.strArmTextConnectorName.Name = "strArmTextConnectorName"
        Me.strArmTextConnectorName.ReadOnly = True
        Me.strArmTextConnectorName.Size = New System.Drawing.Size(120, 21)
        Me.strArmTextConnectorName.TabIndex = 36
        '
        'chkArmTextConnectorEnabled
        '
        Me.chkArmTextConnectorEnabled.AutoSize = True
        Me.chkArmTextConnectorEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkArmTextConnectorEnabled.Location = New System.Drawing.Point(239, 10)
        Me.chkArmTextConnectorEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextConnectorEnabled.Name = "chkArmTextConnectorEnabled"
        Me.chkArmTextConnectorEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkArmTextConnectorEnabled.TabIndex = 37
        Me.chkArmTextConnectorEnabled.Text = "2D"
        '
        'chkArmTextConnectorUnits
        '
        Me.chkArmTextConnectorUnits.AutoSize = True
        Me.chkArmTextConnectorUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x 286 = 239 + 39 + 4 + 4. With no 3D box, Units takes the slot the 3D box has in
        ' FlowLayoutPanel1.
        Me.chkArmTextConnectorUnits.Location = New System.Drawing.Point(286, 10)
        Me.chkArmTextConnectorUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmTextConnectorUnits.Name = "chkArmTextConnectorUnits"
        ' AutoSize gives 50 x 17. The row ends at 340 (286 + 50 + 4), inside the 380 px panel, so
        ' it stays on one line.
        Me.chkArmTextConnectorUnits.Size = New System.Drawing.Size(50, 17)
        Me.chkArmTextConnectorUnits.TabIndex = 38
        Me.chkArmTextConnectorUnits.Text = "Units"
        '
        'grpLinkTextConnector
        '
        Me.grpLinkTextConnector.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpLinkTextConnector.Controls.Add(Me.FlowLayoutPanel2)
        Me.grpLinkTextConnector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' (17, 18) places the group at the top of the page. It spans to x 403 (17 + 386).
        Me.grpLinkTextConnector.Location = New System.Drawing.Point(17, 18)
        Me.grpLinkTextConnector.Name = "grpLinkTextConnector"
        ' At 60 high against 68 for the arm group below, this group gives its flow panel 40
        ' instead of 48 (60 - 17 - 3).
        Me.grpLinkTextConnector.Size = New System.Drawing.Size(386, 60)
        Me.grpLinkTextConnector.TabIndex = 68
        Me.grpLinkTextConnector.TabStop = False
        Me.grpLinkTextConnector.Text = "Link Connectors"
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.AutoSize = True
        Me.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdLinkTextConnectorXpath)
        Me.FlowLayoutPanel2.Controls.Add(Me.cmdDropLinkTextConnectorXpath)
        Me.FlowLayoutPanel2.Controls.Add(Me.strLinkTextConnectorName)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkLinkTextConnectorEnabled)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkLinkTextConnectorUnits)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(3, 17)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        ' The same 6 px top and bottom padding as FlowLayoutPanel3, so the two connector rows
        ' start at the same y inside their groups.
        Me.FlowLayoutPanel2.Padding = New System.Windows.Forms.Padding(0, 6, 0, 6)
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(380, 40)
        Me.FlowLayoutPanel2.TabIndex = 0
        '
        'cmdLinkTextConnectorXpath
        '
        Me.cmdLinkTextConnectorXpath.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.cmdLinkTextConnectorXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkTextConnectorXpath.Location = New System.Drawing.Point(3, 9)
        Me.cmdLinkTextConnectorXpath.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.cmdLinkTextConnectorXpath.Name = "cmdLinkTextConnectorXpath"
        Me.cmdLinkTextConnectorXpath.Size = New System.Drawing.Size(75, 21)
        Me.cmdLinkTextConnectorXpath.TabIndex = 34
        Me.cmdLinkTextConnectorXpath.Text = "Select field"
        Me.cmdLinkTextConnectorXpath.UseVisualStyleBackColor = True
        '
        'cmdDropLinkTextConnectorXpath
        '
        Me.cmdDropLinkTextConnectorXpath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDropLinkTextConnectorXpath.Location = New System.Drawing.Point(78, 9)
        Me.cmdDropLinkTextConnectorXpath.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.cmdDropLinkTextConnectorXpath.Name = "cmdDropLinkTextConnectorXpath"
        Me.cmdDropLinkTextConnectorXpath.Size = New System.Drawing.Size(28, 21)
        Me.cmdDropLinkTextConnectorXpath.TabIndex = 45
        Me.cmdDropLinkTextConnectorXpath.Text = "."
        Me.cmdDropLinkTextConnectorXpath.UseVisualStyleBackColor = True
        '
        'strLinkTextConnectorName
        '
        Me.strLinkTextConnectorName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.strLinkTextConnectorName.Location = New System.Drawing.Point(112, 9)
        Me.strLinkTextConnectorName.Name = "strLinkTextConnectorName"
        Me.strLinkTextConnectorName.ReadOnly = True
        Me.strLinkTextConnectorName.Size = New System.Drawing.Size(120, 21)
        Me.strLinkTextConnectorName.TabIndex = 36
        '
        'chkLinkTextConnectorEnabled
        '
        Me.chkLinkTextConnectorEnabled.AutoSize = True
        Me.chkLinkTextConnectorEnabled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextConnectorEnabled.Location = New System.Drawing.Point(239, 10)
        Me.chkLinkTextConnectorEnabled.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextConnectorEnabled.Name = "chkLinkTextConnectorEnabled"
        Me.chkLinkTextConnectorEnabled.Size = New System.Drawing.Size(39, 17)
        Me.chkLinkTextConnectorEnabled.TabIndex = 37
        Me.chkLinkTextConnectorEnabled.Text = "2D"
        '
        'chkLinkTextConnectorUnits
        '
        Me.chkLinkTextConnectorUnits.AutoSize = True
        Me.chkLinkTextConnectorUnits.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkTextConnectorUnits.Location = New System.Drawing.Point(286, 10)
        Me.chkLinkTextConnectorUnits.Margin = New System.Windows.Forms.Padding(4)
        Me.chkLinkTextConnectorUnits.Name = "chkLinkTextConnectorUnits"
        Me.chkLinkTextConnectorUnits.Size = New System.Drawing.Size(50, 17)
        Me.chkLinkTextConnectorUnits.TabIndex = 38
        Me.chkLinkTextConnectorUnits.Text = "Units"
        '
        'tabBackgrounds
        '
        Me.tabBackgrounds.Controls.Add(Me.cmdRemAllBkGnd)
        ' On this page listBkGnd spans x 47 to 305, and pictPrevBkGnd spans 322 to 499. Both end
        ' at y 254, and the row of buttons starts at 271.
        Me.tabBackgrounds.Controls.Add(Me.Label7)
        Me.tabBackgrounds.Controls.Add(Me.PictureBox4)
        Me.tabBackgrounds.Controls.Add(Me.Label4)
        Me.tabBackgrounds.Controls.Add(Me.cmdExportBkGnd)
        Me.tabBackgrounds.Controls.Add(Me.clrBackgroundTint)
        Me.tabBackgrounds.Controls.Add(Me.chkScaleBackgroundWithDiagram)
        Me.tabBackgrounds.Controls.Add(Me.sldBackgroundAlpha)
        Me.tabBackgrounds.Controls.Add(Me.Label3)
        Me.tabBackgrounds.Controls.Add(Me.pictPrevBkGnd)
        Me.tabBackgrounds.Controls.Add(Me.cmdRemBkGnd)
        Me.tabBackgrounds.Controls.Add(Me.cmdAddBkGnd)
        Me.tabBackgrounds.Controls.Add(Me.listBkGnd)
        ' (4, 26) and 538 x 400 come from TabControlMain, as for the other main pages.
        Me.tabBackgrounds.Location = New System.Drawing.Point(4, 26)
        Me.tabBackgrounds.Name = "tabBackgrounds"
        Me.tabBackgrounds.Size = New System.Drawing.Size(538, 400)
        Me.tabBackgrounds.TabIndex = 2
        Me.tabBackgrounds.Text = "Backgrounds"
        Me.tabBackgrounds.UseVisualStyleBackColor = True
        '
        'cmdRemAllBkGnd
        '
        Me.cmdRemAllBkGnd.Location = New System.Drawing.Point(234, 271)
        Me.cmdRemAllBkGnd.Name = "cmdRemAllBkGnd"
        ' Remove all ends at 234 + 71 = 305, the right edge of listBkGnd (47 + 258).
        Me.cmdRemAllBkGnd.Size = New System.Drawing.Size(71, 21)
        Me.cmdRemAllBkGnd.TabIndex = 26
        Me.cmdRemAllBkGnd.Text = "Remove all"
        ' UseVisualStyleBackColor False makes these buttons paint their BackColor instead of the
        ' visual-style background used by the buttons on other tabs.
        Me.cmdRemAllBkGnd.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        ' A bold heading for the list. At (44, 61) it sits 20 px above listBkGnd at 81.
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(44, 61)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(83, 13)
        ' Labels never take focus, so the TabIndex values on this page's labels do not add
        ' keyboard stops.
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Backgrounds:"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = ProjectResources.ResourceAssets.pic_info
        Me.PictureBox4.Location = New System.Drawing.Point(16, 21)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(15, 15)
        ' SizeMode AutoSize makes the box take the image's own size. The 15 x 15 here follows the
        ' image rather than limiting it.
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 24
        Me.PictureBox4.TabStop = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(43, 21)
        Me.Label4.Name = "Label4"
        ' No AutoSize, so the 366 x 29 box wraps the text. 29 px fits two lines of 13 px text.
        Me.Label4.Size = New System.Drawing.Size(366, 29)
        Me.Label4.TabIndex = 23
        ' The string spans two source lines. VB continues a statement after a trailing & operator,
        ' so the label receives one string.
        Me.Label4.Text = "Use this screen to add 2D background images to the network diagram.  Images are s" &
    "tored within the TRANSYT file."
        '
        'cmdExportBkGnd
        '
        Me.cmdExportBkGnd.Location = New System.Drawing.Point(414, 271)
        Me.cmdExportBkGnd.Name = "cmdExportBkGnd"
        ' Export ends at 414 + 85 = 499, matching the preview's right edge at 322 + 177.
        Me.cmdExportBkGnd.Size = New System.Drawing.Size(85, 21)
        Me.cmdExportBkGnd.TabIndex = 22
        Me.cmdExportBkGnd.Text = "Export..."
        Me.cmdExportBkGnd.UseVisualStyleBackColor = False
        '
        'clrBackgroundTint
        '
        Me.clrBackgroundTint.AutoSize = True
        Me.clrBackgroundTint.Caption = "Tint Colour"
        ' Starts disabled, as does sldBackgroundAlpha below. Both stay inert until code sets
        ' Enabled.
        Me.clrBackgroundTint.Enabled = False
        ' (46, 341) puts the tint picker below the opacity slider, which ends at y 336. The picker
        ' itself ends at 368.
        Me.clrBackgroundTint.Location = New System.Drawing.Point(46, 341)
        Me.clrBackgroundTint.Margin = New System.Windows.Forms.Padding(4)
        Me.clrBackgroundTint.Name = "clrBackgroundTint"
        Me.clrBackgroundTint.Size = New System.Drawing.Size(140, 27)
        Me.clrBackgroundTint.TabIndex = 21
        '
        'chkScaleBackgroundWithDiagram
        '
        Me.chkScaleBackgroundWithDiagram.AutoSize = True
        ' CheckAlign MiddleRight puts the box at the right end of the text. With AutoSize, the
        ' control spans 253 to 499, so the box lines up with the right edges of the preview and
        ' Export.
        Me.chkScaleBackgroundWithDiagram.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkScaleBackgroundWithDiagram.Location = New System.Drawing.Point(253, 61)
        Me.chkScaleBackgroundWithDiagram.Name = "chkScaleBackgroundWithDiagram"
        Me.chkScaleBackgroundWithDiagram.Size = New System.Drawing.Size(246, 17)
        ' TabIndex 28 is the highest on the page, so the scale checkbox at the top-right is the
        ' last stop.
        Me.chkScaleBackgroundWithDiagram.TabIndex = 28
        ' The caption says this setting also covers 3D models, and chkScale3DModelsWithDiagram on
        ' the 3D Models tab says it also covers backgrounds. Edit the two captions together.
        Me.chkScaleBackgroundWithDiagram.Text = "Scale with diagram (also applies to 3D models)"
        Me.chkScaleBackgroundWithDiagram.UseVisualStyleBackColor = True
        '
        'sldBackgroundAlpha
        '
        Me.sldBackgroundAlpha.Caption = "Opacity"
        ' Starts disabled, together with clrBackgroundTint.
        Me.sldBackgroundAlpha.Enabled = False
        Me.sldBackgroundAlpha.LabelWidth = 100
        ' (46, 309) is 17 px below the row of buttons, which ends at 292 (271 + 21). At 288 wide
        ' the slider ends at x 334.
        Me.sldBackgroundAlpha.Location = New System.Drawing.Point(46, 309)
        Me.sldBackgroundAlpha.Margin = New System.Windows.Forms.Padding(4)
        ' Background opacity runs the full 0 to 255 and starts at 0, the bottom of the range.
        ' Unlike sldSelectionHighlightAlpha, there is no floor above zero.
        Me.sldBackgroundAlpha.Max = 255.0R
        Me.sldBackgroundAlpha.Min = 0.0R
        Me.sldBackgroundAlpha.Name = "sldBackgroundAlpha"
        Me.sldBackgroundAlpha.Scaler = 100
        Me.sldBackgroundAlpha.Size = New System.Drawing.Size(288, 27)
        ' Keyboard order on the page: listBkGnd 0, Add 1, Remove 2, this slider 20, tint 21,
        ' Export 22, Remove all 26, scale checkbox 28. Remove all is reached after Export, though
        ' it sits to its left.
        Me.sldBackgroundAlpha.TabIndex = 20
        Me.sldBackgroundAlpha.ValueIn = 0.0R
        Me.sldBackgroundAlpha.ValueLabelVisible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        ' The Preview caption sits at (319, 81), 16 px above pictPrevBkGnd at 97 and level with
        ' the top of listBkGnd.
        Me.Label3.Location = New System.Drawing.Point(319, 81)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "Preview"
        '
        'pictPrevBkGnd
        '
        Me.pictPrevBkGnd.BackColor = System.Drawing.Color.White
        Me.pictPrevBkGnd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pictPrevBkGnd.Location = New System.Drawing.Point(322, 97)
        Me.pictPrevBkGnd.Name = "pictPrevBkGnd"
        Me.pictPrevBkGnd.Size = New System.Drawing.Size(177, 157)
        ' The preview has no image at design time. StretchImage fits whatever image it is given to
        ' 177 x 157, ignoring proportions.
        Me.pictPrevBkGnd.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pictPrevBkGnd.TabIndex = 18
        Me.pictPrevBkGnd.TabStop = False
        '
        'cmdRemBkGnd
        '
        Me.cmdRemBkGnd.Location = New System.Drawing.Point(111, 271)
        Me.cmdRemBkGnd.Name = "cmdRemBkGnd"
        Me.cmdRemBkGnd.Size = New System.Drawing.Size(62, 21)
        Me.cmdRemBkGnd.TabIndex = 2
        Me.cmdRemBkGnd.Text = "Remove"
        Me.cmdRemBkGnd.UseVisualStyleBackColor = False
        '
        'cmdAddBkGnd
        '
        Me.cmdAddBkGnd.Location = New System.Drawing.Point(47, 271)
        Me.cmdAddBkGnd.Name = "cmdAddBkGnd"
        Me.cmdAddBkGnd.Size = New System.Drawing.Size(58, 21)
        Me.cmdAddBkGnd.TabIndex = 1
        Me.cmdAddBkGnd.Text = "Add..."
        Me.cmdAddBkGnd.UseVisualStyleBackColor = False
        '
        'listBkGnd
        '
        Me.listBkGnd.FormattingEnabled = True
        Me.listBkGnd.Location = New System.Drawing.Point(47, 81)
        Me.listBkGnd.Name = "listBkGnd"
        ' The list ends at y 254 (81 + 173), level with the bottom of pictPrevBkGnd (97 + 157).
        Me.listBkGnd.Size = New System.Drawing.Size(258, 173)
        ' TabIndex 0 makes the list the first stop on Backgrounds.
        Me.listBkGnd.TabIndex = 0
        '
        'tbModels
        '
        Me.tbModels.Controls.Add(Me.chkScale3DModelsWithDiagram)
        Me.tbModels.Controls.Add(Me.Label6)
        Me.tbModels.Controls.Add(Me.cmdSet3DModelsFolder)
        Me.tbModels.Controls.Add(Me.Label5)
        Me.tbModels.Controls.Add(Me.txt3DModelsFolder)
        Me.tbModels.Controls.Add(Me.listModels)
        Me.tbModels.Controls.Add(Me.cmdAddModel)
        Me.tbModels.Controls.Add(Me.cmdRemModel)
        Me.tbModels.Controls.Add(Me.PictureBox3)
        Me.tbModels.Controls.Add(Me.Label2)
        ' The same bounds as the other main pages: (4, 26), 538 x 400.
        Me.tbModels.Location = New System.Drawing.Point(4, 26)
        Me.tbModels.Name = "tbModels"
        Me.tbModels.Size = New System.Drawing.Size(538, 400)
        Me.tbModels.TabIndex = 14
        Me.tbModels.Text = "3D Models"
        Me.tbModels.UseVisualStyleBackColor = True
        '
        'chkScale3DModelsWithDiagram
        '
        Me.chkScale3DModelsWithDiagram.AutoSize = True
        Me.chkScale3DModelsWithDiagram.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        ' CheckAlign MiddleRight, as on the Backgrounds scale checkbox, puts the box at the right
        ' end, over the list's right edge at 462.
        Me.chkScale3DModelsWithDiagram.Location = New System.Drawing.Point(204, 132)
        Me.chkScale3DModelsWithDiagram.Name = "chkScale3DModelsWithDiagram"
        Me.chkScale3DModelsWithDiagram.Size = New System.Drawing.Size(258, 17)
        ' TabIndex 29 is the highest on the page, so this checkbox is the last stop.
        Me.chkScale3DModelsWithDiagram.TabIndex = 29
        ' Counterpart of chkScaleBackgroundWithDiagram on the Backgrounds tab; the two captions
        ' describe each other and should change together.
        Me.chkScale3DModelsWithDiagram.Text = "Scale with diagram (also applies to backgrounds)"
        Me.chkScale3DModelsWithDiagram.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' A bold Models heading at (43, 139), 16 px above listModels at 155.
        Me.Label6.Location = New System.Drawing.Point(43, 139)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Models:"
        '
        'cmdSet3DModelsFolder
        '
        Me.cmdSet3DModelsFolder.Image = ProjectResources.ResourceAssets.openfolderHS
        ' The folder button spans 465 to 495, 6 px right of txt3DModelsFolder's end at 459 (46 +
        ' 413).
        Me.cmdSet3DModelsFolder.Location = New System.Drawing.Point(465, 94)
        Me.cmdSet3DModelsFolder.Name = "cmdSet3DModelsFolder"
        ' 30 x 21, the same height as the folder text box on its row at y 94.
        Me.cmdSet3DModelsFolder.Size = New System.Drawing.Size(30, 21)
        ' TabIndex 11 follows txt3DModelsFolder (9). Label5, at 10, cannot take focus.
        Me.cmdSet3DModelsFolder.TabIndex = 11
        ' The button has no Text; its image is all that identifies it.
        Me.cmdSet3DModelsFolder.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        ' Label5 sits at (43, 78), 16 px above the folder box at 94.
        Me.Label5.Location = New System.Drawing.Point(43, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(163, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Folder where models are stored:"
        '
        'txt3DModelsFolder
        '
        Me.txt3DModelsFolder.Location = New System.Drawing.Point(46, 94)
        Me.txt3DModelsFolder.Name = "txt3DModelsFolder"
        ' ReadOnly, so the folder path changes only from code, not by typing.
        Me.txt3DModelsFolder.ReadOnly = True
        Me.txt3DModelsFolder.Size = New System.Drawing.Size(413, 21)
        ' A read-only TextBox can still take focus, so Tab stops here after the list and its
        ' buttons (3, 4 and 5).
        Me.txt3DModelsFolder.TabIndex = 9
        '
        'listModels
        '
        Me.listModels.FormattingEnabled = True
        Me.listModels.Location = New System.Drawing.Point(46, 155)
        Me.listModels.Name = "listModels"
        ' listModels spans x 46 to 462. chkScale3DModelsWithDiagram ends at the same x (204 +
        ' 258), and cmdAddModel starts at its left edge.
        Me.listModels.Size = New System.Drawing.Size(416, 186)
        ' TabIndex 3 makes the list the first focusable control on the page. The order runs list
        ' 3, Add 4, Remove 5, folder box 9, folder button 11, scale checkbox 29.
        Me.listModels.TabIndex = 3
        '
        'cmdAddModel
        '
        Me.cmdAddModel.Location = New System.Drawing.Point(46, 347)
        Me.cmdAddModel.Name = "cmdAddModel"
        Me.cmdAddModel.Size = New System.Drawing.Size(85, 21)
        ' UseVisualStyleBackColor is False here, as on the Backgrounds page buttons, while
        ' cmdSet3DModelsFolder sets True.
        Me.cmdAddModel.TabIndex = 4
        Me.cmdAddModel.Text = "Add..."
        Me.cmdAddModel.UseVisualStyleBackColor = False
        '
        'cmdRemModel
        '
        Me.cmdRemModel.Location = New System.Drawing.Point(143, 347)
        Me.cmdRemModel.Name = "cmdRemModel"
        Me.cmdRemModel.Size = New System.Drawing.Size(76, 21)
        Me.cmdRemModel.TabIndex = 5
        Me.cmdRemModel.Text = "Remove"
        Me.cmdRemModel.UseVisualStyleBackColor = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = ProjectResources.ResourceAssets.pic_info
        ' The same icon and spot as PictureBox4 on Backgrounds.
        Me.PictureBox3.Location = New System.Drawing.Point(16, 21)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox3.TabIndex = 8
        Me.PictureBox3.TabStop = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(43, 21)
        Me.Label2.Name = "Label2"
        ' 393 x 37 with no AutoSize, so the text wraps within the box; 37 px fits two 13 px lines.
        Me.Label2.Size = New System.Drawing.Size(393, 37)
        Me.Label2.TabIndex = 7
        ' Continued after the trailing & in the same way as Label4 on the Backgrounds tab.
        Me.Label2.Text = "Use this screen to add 3D models (COLLADA format) to the network diagram.   Model" &
    " files must be located in the folder specified below."
        '
        'tabJunk
        '
        Me.tabJunk.Controls.Add(Me.TabControlJunk)
        ' TabControlMain adds this page last, so it is the fifth tab.
        Me.tabJunk.Location = New System.Drawing.Point(4, 26)
        Me.tabJunk.Name = "tabJunk"
        Me.tabJunk.Padding = New System.Windows.Forms.Padding(3)
        Me.tabJunk.Size = New System.Drawing.Size(538, 400)
        Me.tabJunk.TabIndex = 12
        Me.tabJunk.Text = "(JUNK)"
        Me.tabJunk.UseVisualStyleBackColor = True
        '
        'TabControlJunk
        '
        Me.TabControlJunk.Controls.Add(Me.tbArmGeneral)
        ' Cursor Default sets the arrow cursor explicitly over this tab control.
        Me.TabControlJunk.Cursor = System.Windows.Forms.Cursors.Default
        ' Dock Bottom inside a page with Padding 3 determines both the Location and the Size. The
        ' width is 532 = 538 - 6, and y is 22 = 400 - 3 - 375. Changing the height moves the
        ' control's top edge, not its bottom.
        Me.TabControlJunk.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TabControlJunk.Location = New System.Drawing.Point(3, 22)
        Me.TabControlJunk.Name = "TabControlJunk"
        Me.TabControlJunk.SelectedIndex = 0
        ' Its page comes out at 524 x 349: 524 = 532 - 8 and 349 = 375 - 22 - 4.
        Me.TabControlJunk.Size = New System.Drawing.Size(532, 375)
        Me.TabControlJunk.TabIndex = 4
        '
        'tbArmGeneral
        '
        Me.tbArmGeneral.Controls.Add(Me.clrArmArrow)
        Me.tbArmGeneral.Controls.Add(Me.chkArmShowName)
        Me.tbArmGeneral.Controls.Add(Me.sldArmIDSize)
        Me.tbArmGeneral.Controls.Add(Me.chkLinkArrowsShow)
        Me.tbArmGeneral.Controls.Add(Me.clrLinkConFlowCone)
        Me.tbArmGeneral.Controls.Add(Me.clrLinkNormalArrow)
        Me.tbArmGeneral.Controls.Add(Me.clrArmPedArrow)
        Me.tbArmGeneral.Controls.Add(Me.sldLinkArrowSize)
        Me.tbArmGeneral.Controls.Add(Me.clrArmID)
        Me.tbArmGeneral.Controls.Add(Me.chkArmShowArrows)
        Me.tbArmGeneral.Controls.Add(Me.chkArmShowID)
        Me.tbArmGeneral.Controls.Add(Me.sldArmArrowSize)
        Me.tbArmGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tbArmGeneral.Name = "tbArmGeneral"
        Me.tbArmGeneral.Padding = New System.Windows.Forms.Padding(3)
        Me.tbArmGeneral.Size = New System.Drawing.Size(524, 349)
        Me.tbArmGeneral.TabIndex = 0
        Me.tbArmGeneral.Text = "Junk"
        Me.tbArmGeneral.UseVisualStyleBackColor = True
        '
        'clrArmArrow
        '
        Me.clrArmArrow.AutoSize = True
        Me.clrArmArrow.Caption = "Arm Arrow"
        ' Every control on this page sets ForeColor Red, unlike any other page of the form.
        Me.clrArmArrow.ForeColor = System.Drawing.Color.Red
        ' The colour pickers in the left column stack at y 84, 191, 215 and 248.
        Me.clrArmArrow.Location = New System.Drawing.Point(24, 248)
        Me.clrArmArrow.Margin = New System.Windows.Forms.Padding(4)
        Me.clrArmArrow.Name = "clrArmArrow"
        Me.clrArmArrow.Size = New System.Drawing.Size(124, 28)
        Me.clrArmArrow.TabIndex = 120
        '
        'chkArmShowName
        '
        Me.chkArmShowName.ForeColor = System.Drawing.Color.Red
        ' The three Arm checkboxes on the left have no AutoSize and sit at y 133, 157 and 273.
        Me.chkArmShowName.Location = New System.Drawing.Point(14, 157)
        Me.chkArmShowName.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmShowName.Name = "chkArmShowName"
        Me.chkArmShowName.Size = New System.Drawing.Size(136, 26)
        Me.chkArmShowName.TabIndex = 119
        Me.chkArmShowName.Text = "Show Arm Name"
        '
        'sldArmIDSize
        '
        Me.sldArmIDSize.Caption = "Arm ID / Name Size"
        Me.sldArmIDSize.ForeColor = System.Drawing.Color.Red
        Me.sldArmIDSize.LabelWidth = 100
        ' (211, 45) with width 225 ends at x 436. The link arrow controls below it share the right
        ' column, from x 206 to 212.
        Me.sldArmIDSize.Location = New System.Drawing.Point(211, 45)
        Me.sldArmIDSize.Margin = New System.Windows.Forms.Padding(4)
        Me.sldArmIDSize.Max = 5.0R
        Me.sldArmIDSize.Min = 1.0R
        Me.sldArmIDSize.Name = "sldArmIDSize"
        ' Scaler 200 with a 1 to 5 range. ValueIn 2.0 is not the minimum.
        Me.sldArmIDSize.Scaler = 200
        Me.sldArmIDSize.Size = New System.Drawing.Size(225, 28)
        Me.sldArmIDSize.TabIndex = 4
        Me.sldArmIDSize.ValueIn = 2.0R
        Me.sldArmIDSize.ValueLabelVisible = False
        '
        'chkLinkArrowsShow
        '
        Me.chkLinkArrowsShow.AutoSize = True
        Me.chkLinkArrowsShow.ForeColor = System.Drawing.Color.Red
        ' Show Link Arrows sits at (206, 133), on the same row as Show Arm ID on the left.
        Me.chkLinkArrowsShow.Location = New System.Drawing.Point(206, 133)
        Me.chkLinkArrowsShow.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkArrowsShow.Name = "chkLinkArrowsShow"
        Me.chkLinkArrowsShow.Size = New System.Drawing.Size(110, 17)
        Me.chkLinkArrowsShow.TabIndex = 29
        Me.chkLinkArrowsShow.Text = "Show Link Arrows"
        '
        'clrLinkConFlowCone
        '
        Me.clrLinkConFlowCone.AutoSize = True
        Me.clrLinkConFlowCone.Caption = "Flow Cone Colour"
        Me.clrLinkConFlowCone.ForeColor = System.Drawing.Color.Red
        Me.clrLinkConFlowCone.Location = New System.Drawing.Point(24, 84)
        Me.clrLinkConFlowCone.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLinkConFlowCone.Name = "clrLinkConFlowCone"
        Me.clrLinkConFlowCone.Size = New System.Drawing.Size(141, 28)
        Me.clrLinkConFlowCone.TabIndex = 15
        '
        'clrLinkNormalArrow
        '
        Me.clrLinkNormalArrow.AutoSize = True
        Me.clrLinkNormalArrow.Caption = "Link Arrow"
        Me.clrLinkNormalArrow.ForeColor = System.Drawing.Color.Red
        Me.clrLinkNormalArrow.Location = New System.Drawing.Point(211, 81)
        Me.clrLinkNormalArrow.Margin = New System.Windows.Forms.Padding(4)
        Me.clrLinkNormalArrow.Name = "clrLinkNormalArrow"
        Me.clrLinkNormalArrow.Size = New System.Drawing.Size(124, 28)
        Me.clrLinkNormalArrow.TabIndex = 27
        '
        'clrArmPedArrow
        '
        Me.clrArmPedArrow.AutoSize = True
        Me.clrArmPedArrow.Caption = "Ped Link Arrow [ARM]"
        Me.clrArmPedArrow.ForeColor = System.Drawing.Color.Red
        ' x 23, one pixel left of the other pickers in this column at 24.
        Me.clrArmPedArrow.Location = New System.Drawing.Point(23, 215)
        Me.clrArmPedArrow.Margin = New System.Windows.Forms.Padding(4)
        Me.clrArmPedArrow.Name = "clrArmPedArrow"
        Me.clrArmPedArrow.Size = New System.Drawing.Size(172, 28)
        Me.clrArmPedArrow.TabIndex = 28
        '
        'sldLinkArrowSize
        '
        Me.sldLinkArrowSize.Caption = "Link Arrow Size"
        Me.sldLinkArrowSize.ForeColor = System.Drawing.Color.Red
        Me.sldLinkArrowSize.LabelWidth = 100
        Me.sldLinkArrowSize.Location = New System.Drawing.Point(212, 101)
        Me.sldLinkArrowSize.Margin = New System.Windows.Forms.Padding(4)
        Me.sldLinkArrowSize.Max = 3.0R
        Me.sldLinkArrowSize.Min = 1.0R
        Me.sldLinkArrowSize.Name = "sldLinkArrowSize"
        Me.sldLinkArrowSize.Scaler = 100
        Me.sldLinkArrowSize.Size = New System.Drawing.Size(275, 28)
        Me.sldLinkArrowSize.TabIndex = 5
        Me.sldLinkArrowSize.ValueIn = 1.0R
        Me.sldLinkArrowSize.ValueLabelVisible = False
        '
        'clrArmID
        '
        Me.clrArmID.AutoSize = True
        Me.clrArmID.Caption = "ID [ARM]"
        Me.clrArmID.ForeColor = System.Drawing.Color.Red
        Me.clrArmID.Location = New System.Drawing.Point(24, 191)
        Me.clrArmID.Margin = New System.Windows.Forms.Padding(4)
        Me.clrArmID.Name = "clrArmID"
        Me.clrArmID.Size = New System.Drawing.Size(100, 28)
        Me.clrArmID.TabIndex = 26
        '
        'chkArmShowArrows
        '
        Me.chkArmShowArrows.ForeColor = System.Drawing.Color.Red
        Me.chkArmShowArrows.Location = New System.Drawing.Point(14, 273)
        Me.chkArmShowArrows.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmShowArrows.Name = "chkArmShowArrows"
        Me.chkArmShowArrows.Size = New System.Drawing.Size(337, 26)
        Me.chkArmShowArrows.TabIndex = 29
        Me.chkArmShowArrows.Text = "Show Arm Arrows"
        '
        'chkArmShowID
        '
        Me.chkArmShowID.ForeColor = System.Drawing.Color.Red
        Me.chkArmShowID.Location = New System.Drawing.Point(14, 133)
        Me.chkArmShowID.Margin = New System.Windows.Forms.Padding(4)
        Me.chkArmShowID.Name = "chkArmShowID"
        Me.chkArmShowID.Size = New System.Drawing.Size(136, 26)
        Me.chkArmShowID.TabIndex = 28
        Me.chkArmShowID.Text = "Show Arm ID"
        '
        'sldArmArrowSize
        '
        Me.sldArmArrowSize.Caption = "Arm Arrow Size"
        Me.sldArmArrowSize.ForeColor = System.Drawing.Color.Red
        Me.sldArmArrowSize.LabelWidth = 100
        Me.sldArmArrowSize.Location = New System.Drawing.Point(24, 295)
        Me.sldArmArrowSize.Margin = New System.Windows.Forms.Padding(4)
        Me.sldArmArrowSize.Max = 3.0R
        Me.sldArmArrowSize.Min = 1.0R
        Me.sldArmArrowSize.Name = "sldArmArrowSize"
        Me.sldArmArrowSize.Scaler = 200
        Me.sldArmArrowSize.Size = New System.Drawing.Size(296, 28)
        Me.sldArmArrowSize.TabIndex = 5
        Me.sldArmArrowSize.ValueIn = 1.0R
        Me.sldArmArrowSize.ValueLabelVisible = False
        '
        'clrArmFlowConeColour
        '
        Me.clrArmFlowConeColour.AutoSize = True
        Me.clrArmFlowConeColour.Caption = "Flow Cone Colour"
        Me.clrArmFlowConeColour.Location = New System.Drawing.Point(19, 194)
        Me.clrArmFlowConeColour.Margin = New System.Windows.Forms.Padding(4)
        Me.clrArmFlowConeColour.Name = "clrArmFlowConeColour"
        Me.clrArmFlowConeColour.Size = New System.Drawing.Size(337, 28)
        Me.clrArmFlowConeColour.TabIndex = 15
        '
        'FieldSelectContextMenu1
        '
        Me.FieldSelectContextMenu1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.FieldSelectContextMenu1.Name = "FieldSelectContextMenu1"
        ' Same empty-strip size as ctxFieldSelector.
        Me.FieldSelectContextMenu1.Size = New System.Drawing.Size(61, 4)
        '
        'frmNetconOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        ' The AutoScaleDimensions line records the 6 x 13 character size that the coordinates in
        ' this method were laid out for. ClientSize 564 x 442 leaves 6 px right of and below
        ' TabControlMain.
        Me.ClientSize = New System.Drawing.Size(564, 442)
        Me.Controls.Add(Me.TabControlMain)
        ' FixedToolWindow stops the user resizing the window and gives it the smaller tool-window
        ' caption. The sizes set above are the sizes the user sees.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(5)
        Me.Name = "frmNetconOptions"
        Me.Text = "Diagram options"
        ' ResumeLayout(False) lifts the suspension without laying out immediately. Containers
        ' holding an AutoSize child also get a PerformLayout call straight after, so that child is
        ' measured. TextBox is AutoSize by default, which is why every group holding a field-name
        ' box gets one. GroupBox17, GroupBox10, GroupBox9 and GroupBox6 have no AutoSize children
        ' and only resume. A container that gains an AutoSize child should gain a PerformLayout
        ' call here too.
        Me.TabControlMain.ResumeLayout(False)
        ' The outer tab control, tabAppearance and tabControlAppearance hold only pages and tab
        ' controls, none with AutoSize, so they resume without a PerformLayout.
        Me.tabAppearance.ResumeLayout(False)
        Me.tabControlAppearance.ResumeLayout(False)
        Me.tabLinkGeneral.ResumeLayout(False)
        ' clrBackground and clrForeground are the AutoSize children of this page.
        Me.tabLinkGeneral.PerformLayout()
        Me.GroupBox18.ResumeLayout(False)
        ' The slider inside GroupBox18 has AutoSize set.
        Me.GroupBox18.PerformLayout()
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox12.ResumeLayout(False)
        ' Both cone colour pickers in GroupBox12 have AutoSize.
        Me.GroupBox12.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        ' chkLinkNameShow, chkLinkIdShow and clrLinkID are AutoSize.
        Me.GroupBox11.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        ' Both stopline controls and sldStoplineSize are AutoSize.
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        ' clrLinkPedArrow is AutoSize.
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.tabLinkStreamConnectors.ResumeLayout(False)
        Me.GroupBox16.ResumeLayout(False)
        ' clrLocationConnector is AutoSize.
        Me.GroupBox16.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        ' Both colour pickers in GroupBox15 are AutoSize.
        Me.GroupBox15.PerformLayout()
        Me.tabDataOverlays.ResumeLayout(False)
        ' clrOtherOverlays and clr3dBars are AutoSize.
        Me.tabDataOverlays.PerformLayout()
        ' tbLinkTextSize holds no AutoSize child. Its slider and button have fixed sizes, and its
        ' groups do not set AutoSize.
        Me.tbLinkTextSize.ResumeLayout(False)
        ' GroupBox14 holds only fixed-size sliders and a picture.
        Me.GroupBox14.ResumeLayout(False)
        ' Closes the BeginInit for PictureBox5 opened at the start, once its parent GroupBox14 has
        ' resumed.
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        ' GroupBox13 likewise holds fixed-size sliders and PictureBox1, whose EndInit follows
        ' straight after.
        Me.GroupBox13.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        ' tabTexts holds a group box and a tab control, neither of them AutoSize.
        Me.tabTexts.ResumeLayout(False)
        Me.grpTextSet.ResumeLayout(False)
        ' cmdTextManage is AutoSize.
        Me.grpTextSet.PerformLayout()
        ' Panel1 holds only the docked combo.
        Me.Panel1.ResumeLayout(False)
        Me.tabTextSets.ResumeLayout(False)
        ' The Link Texts page holds group boxes and a picture, none of them AutoSize.
        Me.tabLinkTexts.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        ' The name text box makes this group need a PerformLayout, as for grpTextC, grpTextA and
        ' grpTextD below.
        Me.GroupBox1.PerformLayout()
        Me.grpTextE.ResumeLayout(False)
        ' grpTextE holds FlowLayoutPanel1, which has AutoSize set.
        Me.grpTextE.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        ' The flow panel holds AutoSize checkboxes and the name box.
        Me.FlowLayoutPanel1.PerformLayout()
        Me.grpTextC.ResumeLayout(False)
        Me.grpTextC.PerformLayout()
        ' PictureBoxLinkTexts ends initialisation after its page, tabLinkTexts, has resumed.
        CType(Me.PictureBoxLinkTexts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTextA.ResumeLayout(False)
        Me.grpTextA.PerformLayout()
        Me.grpTextD.ResumeLayout(False)
        Me.grpTextD.PerformLayout()
        ' tabArmTexts holds groups and a picture, with no AutoSize child.
        Me.tabArmTexts.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        ' tabConnectorTexts holds two groups, neither of them AutoSize.
        Me.tabConnectorTexts.ResumeLayout(False)
        Me.grpArmTextConnector.ResumeLayout(False)
        ' FlowLayoutPanel3 inside this group is AutoSize.
        Me.grpArmTextConnector.PerformLayout()
        Me.FlowLayoutPanel3.ResumeLayout(False)
        ' AutoSize checkboxes and the name box sit inside this panel.
        Me.FlowLayoutPanel3.PerformLayout()
        Me.grpLinkTextConnector.ResumeLayout(False)
        Me.grpLinkTextConnector.PerformLayout()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.tabBackgrounds.ResumeLayout(False)
        ' Label7, Label3, the scale checkbox and clrBackgroundTint are AutoSize children of this
        ' page.
        Me.tabBackgrounds.PerformLayout()
        ' Both Backgrounds pictures end initialisation after their page has resumed.
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictPrevBkGnd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbModels.ResumeLayout(False)
        ' The AutoSize labels and checkbox, along with the folder text box, are why this page gets
        ' a PerformLayout.
        Me.tbModels.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        ' tabJunk holds only the docked tab control.
        Me.tabJunk.ResumeLayout(False)
        Me.TabControlJunk.ResumeLayout(False)
        Me.tbArmGeneral.ResumeLayout(False)
        ' The AutoSize pickers and checkbox on tbArmGeneral need this PerformLayout.
        Me.tbArmGeneral.PerformLayout()
        ' The form resumes after every container it holds, which mirrors the suspend order at the
        ' start of the method.
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
