' Builds the whole control tree of the link data form in one pass: a split container with the link
' list and padlock on the left and a nine-page tab control on the right. The pages hold nested
' tables, group boxes, grids and XML field controls, and each XML field carries a Tag string
' naming a path under LINK. The buttons, grids and result link labels created here are the fields
' that the navigation handlers subscribe to with Handles and that SelectTabForItem switches
' between. The work runs in a fixed order: every object is constructed first, then every
' container's layout is suspended, then properties and parent-child links are set page by page,
' and finally the containers are resumed and the form is laid out once.
Namespace TRANSYT_GUI.Forms.DataEntry
Partial Class frmLinkData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

#Region " Tabs - Windows Form Designer generated code "
    ''' <summary>
    ''' When stepping into form setup, the debugger steps over this method.
    ''' </summary>
    <DebuggerStepThrough()> _
    Private Sub InitializeControls()
        ' The components container is the first object created. No control or component in this
        ' method is registered with it, so within this method it stays empty.
        Me._components = New System.ComponentModel.Container
        ' This manager reads the resources compiled for frmLinkData. Only the padlock's background
        ' image is loaded through it.
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLinkData))
        ' Every control is constructed here before any of them is configured. Because each field
        ' already holds its object, the property blocks further down can add a child to a parent,
        ' or set a span on a parent table, in whatever order they appear, without reaching a field
        ' that is still Nothing.
        Me.tabControlMain = New FrameworkGui.Controls.HideableTabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.tblGeneral = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.tblLinkGeneral2 = New System.Windows.Forms.TableLayoutPanel
        ' The XML field controls come in three kinds on this form: XMLTextbox, XmlCheckboxField
        ' and XMLDropdown. All three are given the same properties below, such as LabelWidth,
        ' ShowUnits, ForceVisible and Tag, so their setup blocks follow one repeating pattern that
        ' is easy to copy when a field is added.
        Me.txtLinkRightTurnOnRedFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.chkLinkIsTurnOnRed = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.chkLinkIsSignalControlled = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.XmlCheckbox5 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.chkLinkIsGiveway = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.chkLinkHasRestrictedFlow = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.txtLinkCellSaturationFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkSaturationFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.tblLinkGeneral = New System.Windows.Forms.TableLayoutPanel
        Me.XmlTextbox30 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox29 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkId = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkName = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkDescription = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.cboLinkTraffictype = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.tabLanes = New System.Windows.Forms.TabPage
        Me.tblLanes = New System.Windows.Forms.TableLayoutPanel
        Me.btnAddLanes = New System.Windows.Forms.Button
        ' The lanes, flow, sources, conflicts and flares lists are DataGridFileBound grids rather
        ' than field controls. Each is given the same set of grid options further down, and only
        ' its position, size, name and tab index differ.
        Me.dgvLanes = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.btnDelLanes = New System.Windows.Forms.Button
        Me.lblLanes = New System.Windows.Forms.Label
        Me.tabModelling = New System.Windows.Forms.TabPage
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.tblModellingGeneral = New System.Windows.Forms.TableLayoutPanel
        Me.XmlDropdown2 = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.XmlTextbox33 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlCheckbox4 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.XmlTextbox32 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.GroupBox13 = New System.Windows.Forms.GroupBox
        Me.tblModellingDispersion = New System.Windows.Forms.TableLayoutPanel
        Me.XmlDropdown7 = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.XmlTextbox50 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox51 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.GroupBox14 = New System.Windows.Forms.GroupBox
        Me.tblModellingRandomQandD = New System.Windows.Forms.TableLayoutPanel
        Me.XmlTextbox52 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlDropdown8 = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.XmlDropdown9 = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.XmlDropdown10 = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.tblModellingQueues = New System.Windows.Forms.TableLayoutPanel
        Me.txtTrafficstreamQueueLimit = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox31 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.tblModelling = New System.Windows.Forms.TableLayoutPanel
        Me.grpModellingQueues = New System.Windows.Forms.GroupBox
        Me.tblModellingWeights = New System.Windows.Forms.TableLayoutPanel
        Me.chkExcludeFromResults = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.txtLinkStopWeighting = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkDelayWeighting = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.grpQueues = New System.Windows.Forms.GroupBox
        Me.tblModellingQueuePenalties = New System.Windows.Forms.TableLayoutPanel
        Me.chkLinkHasQueueLimit = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.txtExcessQueuePenalty = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkQueueLimit = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.grpModellingDOS = New System.Windows.Forms.GroupBox
        Me.tblModellingDoSPenalties = New System.Windows.Forms.TableLayoutPanel
        Me.txtLowDosPenalty = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.chkLinkHasDosLimit = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.txtLinkDosPenalty = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkDosLimit = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.tabFlows = New System.Windows.Forms.TabPage
        Me.tblFlows = New System.Windows.Forms.TableLayoutPanel
        Me.tabControlFlows = New FrameworkGui.Controls.HideableTabControl
        Me.tabFlowsFlows = New System.Windows.Forms.TabPage
        Me.dgvFlow = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.tabFlowsUpstream = New System.Windows.Forms.TabPage
        Me.dgvFlowUpstreams = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.dgvFlowDefaultUpstream = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.tabFlowsAdvanced = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.tblFlowsAdvanced = New System.Windows.Forms.TableLayoutPanel
        Me.txtLinkFlowDetectors = New FrameworkGui.Controls.XmlFields.XMLTextbox
        ' LinkFlowDiagram1 comes from the Diagrams namespace and is the only drawing control on
        ' the form. Apart from dock, location, size and tab index, nothing is set on it in this
        ' method.
        Me.LinkFlowDiagram1 = New Diagrams.LinkFlowDiagram
        Me.tabSignals = New System.Windows.Forms.TabPage
        Me.tblSignals = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.tblGeneralSignals = New System.Windows.Forms.TableLayoutPanel
        Me.chkLinkPhase2 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        ' The seven buttons created around here are btnViewControllerStream, btnAddLanes,
        ' btnDelLanes, btnAddConflict, btnDelConflict, btnAddFlare and btnDelFlare. Their Click
        ' events are taken by the navigation handlers through Handles clauses, so renaming any of
        ' these fields also means changing the matching handler declaration.
        Me.btnViewControllerStream = New System.Windows.Forms.Button
        Me.XmlTextbox1 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.XmlTextbox2 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.lblNotSignalled = New System.Windows.Forms.Label
        Me.tabGiveway = New System.Windows.Forms.TabPage
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.tabGiveWayConflicts = New System.Windows.Forms.TabControl
        Me.tabGivewayGeneral = New System.Windows.Forms.TabPage
        Me.tblGiveWay = New System.Windows.Forms.TableLayoutPanel
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.tblGivewayGeneral = New System.Windows.Forms.TableLayoutPanel
        Me.XmlCheckbox3 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.XmlTextbox3 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox5 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox4 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox6 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox7 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.grpGivewayVisibility = New System.Windows.Forms.GroupBox
        Me.tblGiveWayVisiblity = New System.Windows.Forms.TableLayoutPanel
        Me.txtLinkVisibilityRestrictedByTrafficStream = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkVisibilityRestrictedByLink = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.cboVisibilityRestrictedByType = New FrameworkGui.Controls.XmlFields.XMLDropdown
        Me.chkLinkVisibilityRestricted = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.grpGivewayGeneral = New System.Windows.Forms.GroupBox
        Me.tblGivewayRR67 = New System.Windows.Forms.TableLayoutPanel
        Me.txtLinkTurnRadius = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.txtLinkNumStorageSpaces = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.chkLinkUseRR67 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.tabConflicts = New System.Windows.Forms.TabPage
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel
        Me.btnAddConflict = New System.Windows.Forms.Button
        Me.btnDelConflict = New System.Windows.Forms.Button
        Me.dgvConflicts = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.lblNotGiveWay2 = New System.Windows.Forms.Label
        Me.tabFlares = New System.Windows.Forms.TabPage
        Me.tblFlares = New System.Windows.Forms.TableLayoutPanel
        Me.btnAddFlare = New System.Windows.Forms.Button
        Me.dgvFlares = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
        Me.btnDelFlare = New System.Windows.Forms.Button
        Me.tabSharedStoplines = New System.Windows.Forms.TabPage
        Me.txtLinkMajorLink = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.chkIsMinorShared = New FrameworkGui.Controls.XmlFields.XmlCheckboxField
        Me.picHelp = New System.Windows.Forms.PictureBox
        ' ListView1 and, a little further on, chkIsMajorLink are plain WinForms controls with no
        ' Tag. They share the Shared Stoplines page with XML fields that do carry Tags.
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.lblLinksSharingStopline = New System.Windows.Forms.Label
        Me.chkIsMajorLink = New System.Windows.Forms.CheckBox
        Me.lblSharedInfo = New System.Windows.Forms.Label
        Me.tabResults = New System.Windows.Forms.TabPage
        Me.tblResults = New System.Windows.Forms.TableLayoutPanel
        Me.grpResults2 = New System.Windows.Forms.GroupBox
        Me.tblResults2 = New System.Windows.Forms.TableLayoutPanel
        Me.XmlTextbox8 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox9 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox10 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox19 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox11 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox12 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.grpResults1 = New System.Windows.Forms.GroupBox
        Me.tblResults1 = New System.Windows.Forms.TableLayoutPanel
        Me.XmlTextbox22 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox24 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox25 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox26 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox27 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.XmlTextbox28 = New FrameworkGui.Controls.XmlFields.XMLTextbox
        Me.tblResultLinks = New System.Windows.Forms.TableLayoutPanel
        ' These six LinkLabel fields are the ones whose LinkClicked events the navigation handlers
        ' take. Each handler opens one part of the link's result for the time segment that the
        ' file's time segment manager currently holds.
        Me.lnkFlowsAndSignals = New System.Windows.Forms.LinkLabel
        Me.lnkStopsAndDelays = New System.Windows.Forms.LinkLabel
        Me.lnkAdvanced = New System.Windows.Forms.LinkLabel
        Me.lnkFlare = New System.Windows.Forms.LinkLabel
        Me.lnkJourneyTimes = New System.Windows.Forms.LinkLabel
        Me.lnkQueuesAndBlocking = New System.Windows.Forms.LinkLabel
        Me.Label14 = New System.Windows.Forms.Label
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        ' lstLinks, an XNodeList, and PadlockControl1 share the left panel of the split container.
        ' The form's PadLocked property reads PadlockControl1.Locked, so this control is the
        ' source of the form's lock state.
        Me.lstLinks = New FrameworkGui.Controls.XNodeList
        Me.PadlockControl1 = New PadlockControls.PadlockControl
        Me.lblNoLinks = New System.Windows.Forms.Label
        ' Layout is suspended on every container before any property is set, so each one is laid
        ' out once at the end instead of after every assignment. Every SuspendLayout here has a
        ' matching ResumeLayout at the end. A container left suspended would not lay out its
        ' children, so keep the pairs matched when adding or removing containers.
        Me.tabControlMain.SuspendLayout()
        ' Suspension runs parent before child, in the same order in which the containers are
        ' configured further down. The resume block at the end walks the same sequence, which
        ' makes it easy to check that each suspended container is resumed.
        Me.tabGeneral.SuspendLayout()
        Me.tblGeneral.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tblLinkGeneral2.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.tblLinkGeneral.SuspendLayout()
        Me.tabLanes.SuspendLayout()
        Me.tblLanes.SuspendLayout()
        Me.tabModelling.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.tblModellingGeneral.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.tblModellingDispersion.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.tblModellingRandomQandD.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.tblModellingQueues.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.tblModelling.SuspendLayout()
        Me.grpModellingQueues.SuspendLayout()
        Me.tblModellingWeights.SuspendLayout()
        Me.grpQueues.SuspendLayout()
        Me.tblModellingQueuePenalties.SuspendLayout()
        Me.grpModellingDOS.SuspendLayout()
        Me.tblModellingDoSPenalties.SuspendLayout()
        Me.tabFlows.SuspendLayout()
        Me.tblFlows.SuspendLayout()
        Me.tabControlFlows.SuspendLayout()
        Me.tabFlowsFlows.SuspendLayout()
        Me.tabFlowsUpstream.SuspendLayout()
        Me.tabFlowsAdvanced.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.tblFlowsAdvanced.SuspendLayout()
        Me.tabSignals.SuspendLayout()
        Me.tblSignals.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.tblGeneralSignals.SuspendLayout()
        Me.tabGiveway.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.tabGiveWayConflicts.SuspendLayout()
        Me.tabGivewayGeneral.SuspendLayout()
        Me.tblGiveWay.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.tblGivewayGeneral.SuspendLayout()
        Me.grpGivewayVisibility.SuspendLayout()
        Me.tblGiveWayVisiblity.SuspendLayout()
        Me.grpGivewayGeneral.SuspendLayout()
        Me.tblGivewayRR67.SuspendLayout()
        Me.tabConflicts.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.tabFlares.SuspendLayout()
        Me.tblFlares.SuspendLayout()
        Me.tabSharedStoplines.SuspendLayout()
        ' picHelp is a PictureBox, which implements ISupportInitialize, so its initialisation is
        ' bracketed by BeginInit here and EndInit after the Shared Stoplines page is resumed. The
        ' bracket is opened in sequence with the layout suspensions so that it covers all of
        ' picHelp's property assignments.
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabResults.SuspendLayout()
        Me.tblResults.SuspendLayout()
        Me.grpResults2.SuspendLayout()
        Me.tblResults2.SuspendLayout()
        Me.grpResults1.SuspendLayout()
        Me.tblResults1.SuspendLayout()
        Me.tblResultLinks.SuspendLayout()
        ' SplitContainer implements ISupportInitialize. Between BeginInit and EndInit, a
        ' SplitterDistance that does not yet fit the container is not checked against its size.
        ' The matching EndInit comes after all children have been added.
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        ' Both panels of the split container are suspended before the container itself, so no
        ' panel can lay out its children while the container's size and splitter distance are
        ' still being set.
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        ' The form's own layout is suspended last. Its ResumeLayout is also the last resume in the
        ' method, so the outermost container is the last to become active again.
        Me.SuspendLayout()
        '
        'fraTips
        '
        Me.fraTips.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' fraTips is never constructed in this method, so it must already exist when
        ' InitializeControls runs, or these lines throw a NullReferenceException. Its anchor keeps
        ' it pinned to the bottom edge and stretching with the form's width. At design size it
        ' starts at y = 300, which is 6 px below the end of SplitContainer1 (9 + 285 = 294). It
        ' ends at 353, leaving 6 px of the 359 px client height below it.
        Me.fraTips.Location = New System.Drawing.Point(6, 300)
        ' With the anchor on Left and Right, the 713 px width follows the form. At the design
        ' client width of 720 the frame runs from x = 6 to x = 719, and any extra width the user
        ' gives the form is added to the frame's width.
        Me.fraTips.Size = New System.Drawing.Size(713, 53)
        '
        'tabControlMain
        '
        Me.tabControlMain.Controls.Add(Me.tabGeneral)
        ' Page order in a TabControl comes from the order of these Add calls, not from each page's
        ' TabIndex. The tabs read: Link, Lanes, Modelling, Flows, Signals, Giveway, Flares, Shared
        ' Stoplines, Results.
        Me.tabControlMain.Controls.Add(Me.tabLanes)
        Me.tabControlMain.Controls.Add(Me.tabModelling)
        Me.tabControlMain.Controls.Add(Me.tabFlows)
        Me.tabControlMain.Controls.Add(Me.tabSignals)
        Me.tabControlMain.Controls.Add(Me.tabGiveway)
        Me.tabControlMain.Controls.Add(Me.tabFlares)
        Me.tabControlMain.Controls.Add(Me.tabSharedStoplines)
        Me.tabControlMain.Controls.Add(Me.tabResults)
        Me.tabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        ' The bold font here also reaches every tab page and their children unless they set their
        ' own.
        Me.tabControlMain.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Location is stored, but with Dock set to Fill the layout engine overwrites it with
        ' Panel2's origin. Changing this value alone therefore has no visible effect.
        Me.tabControlMain.Location = New System.Drawing.Point(0, 0)
        ' With Multiline on, the nine tab headers wrap into extra rows when the control is too
        ' narrow for them. Each extra header row takes height from the page area.
        Me.tabControlMain.Multiline = True
        Me.tabControlMain.Name = "tabControlMain"
        ' SelectedIndex 0 opens the form on the Link page. SelectTabForItem changes SelectedTab
        ' later when an item is chosen, and it also falls back to this same page for any item type
        ' it does not list.
        Me.tabControlMain.SelectedIndex = 0
        ' 645 x 285 is the size of the split container's second panel at design time, so the tab
        ' control exactly fills that panel before any resize takes place.
        Me.tabControlMain.Size = New System.Drawing.Size(645, 285)
        ' TabIndex 30 only orders the tab control among its siblings in Panel2. The other sibling
        ' there, lblNoLinks, has TabIndex 77, so the tab control comes first.
        Me.tabControlMain.TabIndex = 30
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.tblGeneral)
        ' Every main page is stored at (4, 22): 4 px for the tab control's left border and 22 px
        ' for a single header strip. When Multiline wraps the headers onto more rows, the page
        ' origin moves down at run time and the page becomes shorter than the stored 259 px.
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        ' The page is the tab control less its borders and header: 645 - 8 = 637 wide, 285 - 26 =
        ' 259 high.
        Me.tabGeneral.Size = New System.Drawing.Size(637, 259)
        Me.tabGeneral.TabIndex = 8
        Me.tabGeneral.Text = "Link"
        ' UseVisualStyleBackColor lets the page paint with the themed tab background when visual
        ' styles are on. Every tab page on this form sets it, so all the pages look alike.
        Me.tabGeneral.UseVisualStyleBackColor = True
        '
        'tblGeneral
        '
        Me.tblGeneral.ColumnCount = 2
        ' Two 50% columns share the 637 px page. From the stored bounds, column 0 comes out at 318
        ' px (3 + 312 + 3 for GroupBox5) and column 1 at 319 px (GroupBox1 at x = 321, 313 px
        ' wide, plus its 3 px right margin).
        Me.tblGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' GroupBox1 goes in column 1 (right) and GroupBox5 in column 0 (left), whatever the order
        ' of the Add calls.
        Me.tblGeneral.Controls.Add(Me.GroupBox1, 1, 0)
        Me.tblGeneral.Controls.Add(Me.GroupBox5, 0, 0)
        ' The table fills the page, so both columns widen together when the form grows. The group
        ' boxes, docked to the top of their cells, stretch across with them.
        Me.tblGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblGeneral.Location = New System.Drawing.Point(0, 0)
        Me.tblGeneral.Name = "tblGeneral"
        ' Row 0 auto-sizes to its tallest box. GroupBox1 is 210 px plus a 3 px margin above and
        ' below, giving a 216 px row. GroupBox5, at 163 px, leaves empty space under itself inside
        ' the same row.
        Me.tblGeneral.RowCount = 2
        Me.tblGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' The fixed 20 px second row leaves a blank strip under the two group boxes.
        Me.tblGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblGeneral.Size = New System.Drawing.Size(637, 259)
        Me.tblGeneral.TabIndex = 103
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        ' With GrowAndShrink, the group box follows its content in both directions. If the table
        ' inside gets shorter, the box shrinks with it instead of leaving a gap.
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.tblLinkGeneral2)
        ' Dock Top inside a table cell stretches the box to the cell's width but keeps its own
        ' height, and GrowAndShrink supplies that height from the table inside.
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        ' Font is an ambient property: every child without its own Font inherits this bold Tahoma.
        ' That is why the check boxes inside set a Regular font explicitly.
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x = 321 is the 318 px first column plus this box's 3 px left margin.
        Me.GroupBox1.Location = New System.Drawing.Point(321, 3)
        Me.GroupBox1.Name = "GroupBox1"
        ' 210 = 17 (the table's top offset inside the box) + 190 (table height) + 3 (bottom
        ' padding). With GrowAndShrink the box follows the table's height.
        Me.GroupBox1.Size = New System.Drawing.Size(313, 210)
        Me.GroupBox1.TabIndex = 101
        ' TabStop False keeps the group box itself out of the Tab sequence. The fields inside it
        ' still take focus in their own TabIndex order.
        Me.GroupBox1.TabStop = False
        '
        'tblLinkGeneral2
        '
        Me.tblLinkGeneral2.AutoSize = True
        ' A single 100% column means each field spans the full inner width of the group box, 307
        ' px here.
        Me.tblLinkGeneral2.ColumnCount = 1
        Me.tblLinkGeneral2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Controls.Add(control, column, row) places each control by its row argument, not by call
        ' order. From top to bottom the rows are: signal controlled, give way, restricted flow,
        ' saturation flow, cell saturation flow, XmlCheckbox5, turn on red, turn on red flow.
        Me.tblLinkGeneral2.Controls.Add(Me.txtLinkRightTurnOnRedFlow, 0, 7)
        Me.tblLinkGeneral2.Controls.Add(Me.chkLinkIsTurnOnRed, 0, 6)
        Me.tblLinkGeneral2.Controls.Add(Me.chkLinkIsSignalControlled, 0, 0)
        Me.tblLinkGeneral2.Controls.Add(Me.XmlCheckbox5, 0, 5)
        Me.tblLinkGeneral2.Controls.Add(Me.chkLinkIsGiveway, 0, 1)
        Me.tblLinkGeneral2.Controls.Add(Me.chkLinkHasRestrictedFlow, 0, 2)
        Me.tblLinkGeneral2.Controls.Add(Me.txtLinkCellSaturationFlow, 0, 4)
        Me.tblLinkGeneral2.Controls.Add(Me.txtLinkSaturationFlow, 0, 3)
        ' This table is docked Fill inside GroupBox1. Its counterpart in GroupBox5,
        ' tblLinkGeneral, is docked Top instead, so the two tables are not docked the same way.
        Me.tblLinkGeneral2.Dock = System.Windows.Forms.DockStyle.Fill
        ' (3, 17) is the top-left of the group box's display area: 3 px of side padding and 17 px
        ' for the caption band. The band is reserved even though GroupBox1 has no Text.
        Me.tblLinkGeneral2.Location = New System.Drawing.Point(3, 17)
        Me.tblLinkGeneral2.Name = "tblLinkGeneral2"
        ' RowCount 8 matches the eight RowStyles added below and the eight controls placed one per
        ' row, so no row in this table is empty.
        Me.tblLinkGeneral2.RowCount = 8
        ' Each row uses the default AutoSize RowStyle, so every row takes the height of its
        ' control. Check boxes give 25 px rows and text boxes 24 px rows, with the 23 px
        ' restricted-flow row and the 20 px XmlCheckbox5 row as the exceptions.
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' With zero margins the table height is the exact sum of its rows: 25 + 25 + 23 + 24 + 24
        ' + 20 + 25 + 24 = 190.
        Me.tblLinkGeneral2.Size = New System.Drawing.Size(307, 190)
        ' TabIndex 82 orders the table only among GroupBox1's children, and it is GroupBox1's only
        ' child.
        Me.tblLinkGeneral2.TabIndex = 82
        '
        'txtLinkRightTurnOnRedFlow
        '
        Me.txtLinkRightTurnOnRedFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' Both the control background and the inner control background are transparent, so the
        ' group box shows through. Every XML field on this form sets the same two colours.
        Me.txtLinkRightTurnOnRedFlow.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkRightTurnOnRedFlow.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkRightTurnOnRedFlow.ControlFontBold = False
        ' Every XML field on the form sets FontSizeMode.Standard. Every one except
        ' txtLinkFlowDetectors on the Flows page sets ControlFontBold to False.
        Me.txtLinkRightTurnOnRedFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkRightTurnOnRedFlow.ControlForeColor = System.Drawing.Color.Black
        ' DesignLabelText is different for each field in this group, but most fields elsewhere on
        ' the form leave it as "Label1". It therefore cannot be used to tell those fields apart,
        ' while their Tag strings are all different.
        Me.txtLinkRightTurnOnRedFlow.DesignLabelText = "TrafficTurningFlowOnRed"
        ' ForceVisible is False on every XML field in this method.
        Me.txtLinkRightTurnOnRedFlow.ForceVisible = False
        ' Every field in this table uses a label width of 180, so the input parts line up.
        ' tblLinkGeneral uses 120 for the same purpose.
        Me.txtLinkRightTurnOnRedFlow.LabelWidth = 180
        ' y = 166 is the running total of the seven rows above: 25 + 25 + 23 + 24 + 24 + 20 + 25.
        Me.txtLinkRightTurnOnRedFlow.Location = New System.Drawing.Point(0, 166)
        ' A zero margin makes the rows abut, so each row is exactly as tall as its control and the
        ' stored Location values are simply running totals.
        Me.txtLinkRightTurnOnRedFlow.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkRightTurnOnRedFlow.Name = "txtLinkRightTurnOnRedFlow"
        ' ShowUnits is True here and on every XML field on the form except txtLinkMajorLink.
        Me.txtLinkRightTurnOnRedFlow.ShowUnits = True
        ' The width of 307 equals the table width, because the Left and Right anchors stretch the
        ' field across its single column and the zero margin leaves nothing at the sides.
        Me.txtLinkRightTurnOnRedFlow.Size = New System.Drawing.Size(307, 24)
        ' TabIndex 7 is the highest in this table, so this field is the last one reached by the
        ' Tab key inside GroupBox1.
        Me.txtLinkRightTurnOnRedFlow.TabIndex = 7
        ' The field is TrafficTurningFlowOnRed, whatever the control name says.
        Me.txtLinkRightTurnOnRedFlow.Tag = "LIST:LINK/TrafficTurningFlowOnRed"
        '
        'chkLinkIsTurnOnRed
        '
        Me.chkLinkIsTurnOnRed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkIsTurnOnRed.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkIsTurnOnRed.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkIsTurnOnRed.ControlFontBold = False
        Me.chkLinkIsTurnOnRed.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkIsTurnOnRed.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkIsTurnOnRed.DesignLabelText = "[EnableTrafficTurningOnRed]"
        ' Without this Regular font the check box text would inherit the bold font of GroupBox1.
        Me.chkLinkIsTurnOnRed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkIsTurnOnRed.ForceVisible = False
        Me.chkLinkIsTurnOnRed.LabelWidth = 180
        ' y = 141 is 166 minus this control's 25 px height, so the turn-on-red flag sits directly
        ' above its flow value.
        Me.chkLinkIsTurnOnRed.Location = New System.Drawing.Point(0, 141)
        Me.chkLinkIsTurnOnRed.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkIsTurnOnRed.Name = "chkLinkIsTurnOnRed"
        Me.chkLinkIsTurnOnRed.ShowUnits = True
        Me.chkLinkIsTurnOnRed.Size = New System.Drawing.Size(307, 25)
        Me.chkLinkIsTurnOnRed.TabIndex = 6
        Me.chkLinkIsTurnOnRed.Tag = "LIST:LINK/EnableTrafficTurningOnRed"
        '
        'chkLinkIsSignalControlled
        '
        Me.chkLinkIsSignalControlled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkIsSignalControlled.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkIsSignalControlled.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkIsSignalControlled.ControlFontBold = False
        Me.chkLinkIsSignalControlled.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkIsSignalControlled.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkIsSignalControlled.DesignLabelText = "[Is signal]"
        Me.chkLinkIsSignalControlled.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkIsSignalControlled.ForceVisible = False
        Me.chkLinkIsSignalControlled.LabelWidth = 180
        ' Row 0 starts at the table's top edge. With zero margins there is no gap above it.
        Me.chkLinkIsSignalControlled.Location = New System.Drawing.Point(0, 0)
        Me.chkLinkIsSignalControlled.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkIsSignalControlled.Name = "chkLinkIsSignalControlled"
        Me.chkLinkIsSignalControlled.ShowUnits = True
        Me.chkLinkIsSignalControlled.Size = New System.Drawing.Size(307, 25)
        ' TabIndex 4 means the signal-controlled flag, although it is drawn first, is the fifth
        ' field reached by the Tab key in this table.
        Me.chkLinkIsSignalControlled.TabIndex = 4
        Me.chkLinkIsSignalControlled.Tag = "LIST:LINK/IsSignalControlled"
        '
        'XmlCheckbox5
        '
        Me.XmlCheckbox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox5.BackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox5.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox5.ControlFontBold = False
        Me.XmlCheckbox5.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlCheckbox5.ControlForeColor = System.Drawing.Color.Black
        Me.XmlCheckbox5.DesignLabelText = "[Use rr67]"
        Me.XmlCheckbox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox5.ForceVisible = False
        Me.XmlCheckbox5.LabelWidth = 180
        ' y = 121 = 97 + 24, just below the cell saturation flow box.
        Me.XmlCheckbox5.Location = New System.Drawing.Point(0, 121)
        Me.XmlCheckbox5.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox5.Name = "XmlCheckbox5"
        Me.XmlCheckbox5.ShowUnits = True
        ' At 20 px this is the shortest row in the table, which is why the 190 px total is not
        ' made up only of 24 and 25 px rows.
        Me.XmlCheckbox5.Size = New System.Drawing.Size(307, 20)
        Me.XmlCheckbox5.TabIndex = 1
        ' This is LINK/UseRR67, a different field from GiveWayData/UseRR67 on the Giveway tab.
        Me.XmlCheckbox5.Tag = "LIST:LINK/UseRR67"
        '
        'chkLinkIsGiveway
        '
        Me.chkLinkIsGiveway.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkIsGiveway.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkIsGiveway.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkIsGiveway.ControlFontBold = False
        Me.chkLinkIsGiveway.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkIsGiveway.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkIsGiveway.DesignLabelText = "[Is give way]"
        Me.chkLinkIsGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkIsGiveway.ForceVisible = False
        Me.chkLinkIsGiveway.LabelWidth = 180
        ' y = 25, directly under the 25 px signal-controlled row.
        Me.chkLinkIsGiveway.Location = New System.Drawing.Point(0, 25)
        Me.chkLinkIsGiveway.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkIsGiveway.Name = "chkLinkIsGiveway"
        Me.chkLinkIsGiveway.ShowUnits = True
        Me.chkLinkIsGiveway.Size = New System.Drawing.Size(307, 25)
        Me.chkLinkIsGiveway.TabIndex = 5
        Me.chkLinkIsGiveway.Tag = "LIST:LINK/IsGiveWay"
        '
        'chkLinkHasRestrictedFlow
        '
        Me.chkLinkHasRestrictedFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkHasRestrictedFlow.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkHasRestrictedFlow.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkHasRestrictedFlow.ControlFontBold = False
        Me.chkLinkHasRestrictedFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkHasRestrictedFlow.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkHasRestrictedFlow.DesignLabelText = "[Has Saturation flow]"
        Me.chkLinkHasRestrictedFlow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkHasRestrictedFlow.ForceVisible = False
        Me.chkLinkHasRestrictedFlow.LabelWidth = 180
        ' y = 50 = 25 + 25, under the signal-controlled and give-way rows.
        Me.chkLinkHasRestrictedFlow.Location = New System.Drawing.Point(0, 50)
        Me.chkLinkHasRestrictedFlow.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkHasRestrictedFlow.Name = "chkLinkHasRestrictedFlow"
        Me.chkLinkHasRestrictedFlow.ShowUnits = True
        ' The restricted-flow check box is 23 px tall, 2 px less than the other check boxes in
        ' this table, and that accounts for the 23 in the 190 px total.
        Me.chkLinkHasRestrictedFlow.Size = New System.Drawing.Size(307, 23)
        ' Tab key order in this table follows TabIndex, not row. The sequence is restricted flow
        ' (0), XmlCheckbox5 (1), saturation flow (2), cell saturation flow (3), signal controlled
        ' (4), give way (5), turn on red (6), turn on red flow (7).
        Me.chkLinkHasRestrictedFlow.TabIndex = 0
        Me.chkLinkHasRestrictedFlow.Tag = "LIST:LINK/HasRestrictedFlow"
        '
        'txtLinkCellSaturationFlow
        '
        Me.txtLinkCellSaturationFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkCellSaturationFlow.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkCellSaturationFlow.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkCellSaturationFlow.ControlFontBold = False
        Me.txtLinkCellSaturationFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkCellSaturationFlow.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkCellSaturationFlow.DesignLabelText = "[Cell sat flow]"
        ' The three text boxes in this table, txtLinkSaturationFlow, txtLinkCellSaturationFlow and
        ' txtLinkRightTurnOnRedFlow, set no Font of their own, so they keep GroupBox1's bold font.
        ' Only the check box fields in the table switch to Regular.
        Me.txtLinkCellSaturationFlow.ForceVisible = False
        Me.txtLinkCellSaturationFlow.LabelWidth = 180
        ' y = 97 = 73 + 24, under the saturation flow box.
        Me.txtLinkCellSaturationFlow.Location = New System.Drawing.Point(0, 97)
        Me.txtLinkCellSaturationFlow.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkCellSaturationFlow.Name = "txtLinkCellSaturationFlow"
        Me.txtLinkCellSaturationFlow.ShowUnits = True
        Me.txtLinkCellSaturationFlow.Size = New System.Drawing.Size(307, 24)
        Me.txtLinkCellSaturationFlow.TabIndex = 3
        Me.txtLinkCellSaturationFlow.Tag = "LIST:LINK/CellSaturationFlow"
        '
        'txtLinkSaturationFlow
        '
        Me.txtLinkSaturationFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkSaturationFlow.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkSaturationFlow.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkSaturationFlow.ControlFontBold = False
        Me.txtLinkSaturationFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkSaturationFlow.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkSaturationFlow.DesignLabelText = "[Saturation flow]"
        Me.txtLinkSaturationFlow.ForceVisible = False
        Me.txtLinkSaturationFlow.LabelWidth = 180
        ' y = 73 = 50 + 23, under the 23 px restricted-flow row.
        Me.txtLinkSaturationFlow.Location = New System.Drawing.Point(0, 73)
        Me.txtLinkSaturationFlow.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkSaturationFlow.Name = "txtLinkSaturationFlow"
        Me.txtLinkSaturationFlow.ShowUnits = True
        Me.txtLinkSaturationFlow.Size = New System.Drawing.Size(307, 24)
        Me.txtLinkSaturationFlow.TabIndex = 2
        Me.txtLinkSaturationFlow.Tag = "LIST:LINK/SaturationFlow"
        '
        'GroupBox5
        '
        Me.GroupBox5.AutoSize = True
        ' GrowAndShrink here matches GroupBox1, so both boxes on the Link page follow their
        ' tables' heights.
        Me.GroupBox5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox5.Controls.Add(Me.tblLinkGeneral)
        ' Docked Top in column 0, GroupBox5 takes the 318 px cell width less its two 3 px margins,
        ' which is the 312 px stored below.
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' (3, 3) is just the box's default margin inside the first cell.
        Me.GroupBox5.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox5.Name = "GroupBox5"
        ' 163 = 17 + 143 + 3: the table offset, the table height and the bottom padding.
        Me.GroupBox5.Size = New System.Drawing.Size(312, 163)
        ' TabIndex 100 for GroupBox5 against 101 for GroupBox1 makes the left box come first when
        ' tabbing, which matches its position on screen.
        Me.GroupBox5.TabIndex = 100
        Me.GroupBox5.TabStop = False
        '
        'tblLinkGeneral
        '
        Me.tblLinkGeneral.AutoSize = True
        ' This is again a single full-width column. Each field is 306 px, the box's 312 px less 3
        ' px of padding on each side.
        Me.tblLinkGeneral.ColumnCount = 1
        Me.tblLinkGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLinkGeneral.Controls.Add(Me.XmlTextbox30, 0, 4)
        Me.tblLinkGeneral.Controls.Add(Me.XmlTextbox29, 0, 3)
        Me.tblLinkGeneral.Controls.Add(Me.txtLinkId, 0, 0)
        Me.tblLinkGeneral.Controls.Add(Me.txtLinkName, 0, 1)
        Me.tblLinkGeneral.Controls.Add(Me.txtLinkDescription, 0, 2)
        Me.tblLinkGeneral.Controls.Add(Me.cboLinkTraffictype, 0, 5)
        ' Dock Top keeps the table at its auto-sized height at the top of the box instead of
        ' stretching it to the box's full height.
        Me.tblLinkGeneral.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblLinkGeneral.Location = New System.Drawing.Point(3, 17)
        Me.tblLinkGeneral.Name = "tblLinkGeneral"
        ' Only rows 0 to 5 hold controls. The empty auto-size rows add no height, so the table is
        ' 5 x 24 + 23 = 143 px.
        Me.tblLinkGeneral.RowCount = 9
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblLinkGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 306 x 143: the width is the box's 312 px less 6 px of padding, and the height is 5 x 24
        ' + 23.
        Me.tblLinkGeneral.Size = New System.Drawing.Size(306, 143)
        Me.tblLinkGeneral.TabIndex = 15
        '
        'XmlTextbox30
        '
        Me.XmlTextbox30.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox30.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox30.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox30.ControlFontBold = False
        Me.XmlTextbox30.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox30.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox30.DesignLabelText = "[Length]"
        Me.XmlTextbox30.ForceVisible = False
        Me.XmlTextbox30.LabelWidth = 120
        ' y = 96 = 4 x 24, because the four rows above are all 24 px text boxes.
        Me.XmlTextbox30.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox30.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox30.Name = "XmlTextbox30"
        Me.XmlTextbox30.ShowUnits = True
        Me.XmlTextbox30.Size = New System.Drawing.Size(306, 24)
        ' In this table TabIndex runs from 0 to 5 in row order, so the Tab key moves straight down
        ' the screen, unlike in the table inside GroupBox1.
        Me.XmlTextbox30.TabIndex = 4
        Me.XmlTextbox30.Tag = "LIST:LINK/Length"
        '
        'XmlTextbox29
        '
        Me.XmlTextbox29.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox29.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox29.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox29.ControlFontBold = False
        Me.XmlTextbox29.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox29.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox29.DesignLabelText = "[Traffic node]"
        Me.XmlTextbox29.ForceVisible = False
        Me.XmlTextbox29.LabelWidth = 120
        ' y = 72 = 3 x 24.
        Me.XmlTextbox29.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox29.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox29.Name = "XmlTextbox29"
        Me.XmlTextbox29.ShowUnits = True
        Me.XmlTextbox29.Size = New System.Drawing.Size(306, 24)
        Me.XmlTextbox29.TabIndex = 3
        Me.XmlTextbox29.Tag = "LIST:LINK/TrafficNode"
        '
        'txtLinkId
        '
        Me.txtLinkId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkId.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkId.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkId.ControlFontBold = False
        Me.txtLinkId.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkId.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkId.DesignLabelText = "[ID]"
        Me.txtLinkId.ForceVisible = False
        Me.txtLinkId.LabelWidth = 120
        ' The ID field is in row 0 and has TabIndex 0, so it is both the top field and the first
        ' one reached by Tab in this table.
        Me.txtLinkId.Location = New System.Drawing.Point(0, 0)
        Me.txtLinkId.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkId.Name = "txtLinkId"
        Me.txtLinkId.ShowUnits = True
        Me.txtLinkId.Size = New System.Drawing.Size(306, 24)
        Me.txtLinkId.TabIndex = 0
        Me.txtLinkId.Tag = "LIST:LINK/ID"
        '
        'txtLinkName
        '
        Me.txtLinkName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkName.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkName.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkName.ControlFontBold = False
        Me.txtLinkName.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkName.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkName.DesignLabelText = "[Name]"
        Me.txtLinkName.ForceVisible = False
        Me.txtLinkName.LabelWidth = 120
        ' y = 24, directly under the ID row.
        Me.txtLinkName.Location = New System.Drawing.Point(0, 24)
        Me.txtLinkName.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkName.Name = "txtLinkName"
        Me.txtLinkName.ShowUnits = True
        Me.txtLinkName.Size = New System.Drawing.Size(306, 24)
        Me.txtLinkName.TabIndex = 1
        Me.txtLinkName.Tag = "LIST:LINK/Name"
        '
        'txtLinkDescription
        '
        Me.txtLinkDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkDescription.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkDescription.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkDescription.ControlFontBold = False
        Me.txtLinkDescription.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkDescription.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkDescription.DesignLabelText = "[Description]"
        Me.txtLinkDescription.ForceVisible = False
        Me.txtLinkDescription.LabelWidth = 120
        ' y = 48 = 2 x 24.
        Me.txtLinkDescription.Location = New System.Drawing.Point(0, 48)
        Me.txtLinkDescription.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkDescription.Name = "txtLinkDescription"
        Me.txtLinkDescription.ShowUnits = True
        Me.txtLinkDescription.Size = New System.Drawing.Size(306, 24)
        Me.txtLinkDescription.TabIndex = 2
        Me.txtLinkDescription.Tag = "LIST:LINK/Description"
        '
        'cboLinkTraffictype
        '
        Me.cboLinkTraffictype.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboLinkTraffictype.BackColor = System.Drawing.Color.Transparent
        Me.cboLinkTraffictype.ControlBackColor = System.Drawing.Color.Transparent
        Me.cboLinkTraffictype.ControlFontBold = False
        Me.cboLinkTraffictype.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.cboLinkTraffictype.ControlForeColor = System.Drawing.Color.Black
        Me.cboLinkTraffictype.DesignLabelText = "[Traffic type]"
        Me.cboLinkTraffictype.ForceVisible = False
        Me.cboLinkTraffictype.LabelWidth = 120
        ' y = 120 = 5 x 24, the last row that holds a control.
        Me.cboLinkTraffictype.Location = New System.Drawing.Point(0, 120)
        Me.cboLinkTraffictype.Margin = New System.Windows.Forms.Padding(0)
        Me.cboLinkTraffictype.Name = "cboLinkTraffictype"
        Me.cboLinkTraffictype.ShowUnits = True
        ' At 23 px this dropdown is 1 px shorter than the text boxes above it, which accounts for
        ' the + 23 in the table's 143 px height.
        Me.cboLinkTraffictype.Size = New System.Drawing.Size(306, 23)
        Me.cboLinkTraffictype.TabIndex = 5
        ' TrafficType is the only dropdown field on the Link page.
        Me.cboLinkTraffictype.Tag = "LIST:LINK/TrafficType"
        '
        'tabLanes
        '
        Me.tabLanes.Controls.Add(Me.tblLanes)
        ' tblLanes is added first, so it sits in front of lblLanes, and both fill the page. The
        ' label's text can only be seen while tblLanes is hidden.
        Me.tabLanes.Controls.Add(Me.lblLanes)
        Me.tabLanes.Location = New System.Drawing.Point(4, 22)
        Me.tabLanes.Name = "tabLanes"
        Me.tabLanes.Size = New System.Drawing.Size(637, 259)
        Me.tabLanes.TabIndex = 13
        Me.tabLanes.Text = "Lanes"
        Me.tabLanes.UseVisualStyleBackColor = True
        '
        'tblLanes
        '
        Me.tblLanes.ColumnCount = 2
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        ' Both buttons sit in row 1, side by side. The grid takes row 0 and, through the column
        ' span set below, both columns.
        Me.tblLanes.Controls.Add(Me.btnAddLanes, 0, 1)
        Me.tblLanes.Controls.Add(Me.dgvLanes, 0, 0)
        Me.tblLanes.Controls.Add(Me.btnDelLanes, 1, 1)
        ' Filling the page keeps the fixed 36 px button row pinned to the bottom as the form is
        ' resized, while the grid row absorbs the change.
        Me.tblLanes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLanes.Location = New System.Drawing.Point(0, 0)
        Me.tblLanes.Name = "tblLanes"
        Me.tblLanes.RowCount = 2
        Me.tblLanes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Row 1 is fixed at 36 px for the buttons and row 0 takes the rest, so only the grid grows
        ' with the tab. That gives 259 - 36 = 223 px for row 0, and 217 px for the grid after its
        ' 3 px margins.
        Me.tblLanes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.tblLanes.Size = New System.Drawing.Size(637, 259)
        Me.tblLanes.TabIndex = 1
        '
        'btnAddLanes
        '
        Me.btnAddLanes.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddLanes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The add and delete buttons on this form take their images from GuiResources.UiResources.
        ' Each shows its image on the left and its text on the right.
        Me.btnAddLanes.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddLanes.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' y = 226 is the 223 px grid row plus a 3 px margin. The button is 30 px tall, the 36 px
        ' row less its margins.
        Me.btnAddLanes.Location = New System.Drawing.Point(3, 226)
        Me.btnAddLanes.Name = "btnAddLanes"
        ' 139 px wide. The auto-size column is this width plus the 3 px margins, 145 px.
        Me.btnAddLanes.Size = New System.Drawing.Size(139, 30)
        ' TabIndex 72 here, against 71 on btnDelLanes and 1 on the grid, gives a Tab order of
        ' grid, Delete, Create within tblLanes.
        Me.btnAddLanes.TabIndex = 72
        ' Clicking runs ShowLanes. It does nothing when no selection holder is set, and otherwise
        ' calls CreateNodesWithPrompt on the held link's Lanes container.
        Me.btnAddLanes.Text = "Create New Lanes... "
        Me.btnAddLanes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddLanes.UseVisualStyleBackColor = True
        '
        'dgvLanes
        '
        Me.dgvLanes.AllowProgramUpdates = True
        Me.dgvLanes.AllowShowTotalRow = True
        ' The grid spans both columns so it runs the full width above the two buttons.
        Me.tblLanes.SetColumnSpan(Me.dgvLanes, 2)
        Me.dgvLanes.DisplayBreadcrumb = True
        Me.dgvLanes.DisplayBreadcrumbDepth = 0
        Me.dgvLanes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLanes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvLanes.IncludeTotalsInCopyPaste = True
        Me.dgvLanes.Location = New System.Drawing.Point(3, 3)
        Me.dgvLanes.Name = "dgvLanes"
        ' 631 x 217 is the 637 x 223 cell less the 3 px margin on each side.
        Me.dgvLanes.Size = New System.Drawing.Size(631, 217)
        Me.dgvLanes.TabIndex = 1
        Me.dgvLanes.TableMode = False
        '
        'btnDelLanes
        '
        Me.btnDelLanes.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelLanes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelLanes.Image = GuiResources.UiResources.pic_redcross
        Me.btnDelLanes.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' x = 148 is the 145 px first column plus a 3 px margin. y = 226 is the same as for the
        ' Create button beside it.
        Me.btnDelLanes.Location = New System.Drawing.Point(148, 226)
        Me.btnDelLanes.Name = "btnDelLanes"
        Me.btnDelLanes.Size = New System.Drawing.Size(110, 30)
        Me.btnDelLanes.TabIndex = 71
        ' Clicking runs OpenLaneItem, which fetches the selected LinkLane from the data file and,
        ' if that lane belongs to this form's link, passes it to DeleteNode with the translated
        ' text "Lane".
        Me.btnDelLanes.Text = "Delete Lane... "
        Me.btnDelLanes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelLanes.UseVisualStyleBackColor = True
        '
        'lblLanes
        '
        Me.lblLanes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblLanes.Location = New System.Drawing.Point(0, 0)
        Me.lblLanes.Name = "lblLanes"
        Me.lblLanes.Size = New System.Drawing.Size(637, 259)
        Me.lblLanes.TabIndex = 0
        ' The message text is fixed here. Nothing in this method shows or hides the label or
        ' tblLanes, so which of the two is visible is left to run time.
        Me.lblLanes.Text = "Lanes are only used for RR67 Saturation Flow Calculator, which is disabled."
        ' The label is docked Fill, and centring the text in both directions keeps the message in
        ' the middle of the page at any form size.
        Me.lblLanes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabModelling
        '
        Me.tabModelling.Controls.Add(Me.TabControl2)
        Me.tabModelling.Location = New System.Drawing.Point(4, 22)
        Me.tabModelling.Name = "tabModelling"
        Me.tabModelling.Size = New System.Drawing.Size(637, 259)
        Me.tabModelling.TabIndex = 9
        Me.tabModelling.Text = "Modelling"
        Me.tabModelling.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage2)
        ' TabPage2 was added first, so "Traffic Modelling" is the first tab and TabPage1, "Weights
        ' and Penalties", is the second. Page order follows the Add calls, not the names.
        Me.TabControl2.Controls.Add(Me.TabPage1)
        ' TabControl2 is a plain TabControl, not the HideableTabControl used for tabControlMain
        ' and tabControlFlows, and it fills the whole page.
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.Location = New System.Drawing.Point(0, 0)
        Me.TabControl2.Name = "TabControl2"
        ' SelectedIndex 0 opens on Traffic Modelling. SelectTabForItem also selects TabPage2 for
        ' LinkModelling and LinkModellingAdvanced items, so that method never switches to
        ' TabPage1.
        Me.TabControl2.SelectedIndex = 0
        ' 637 x 259, the full Modelling page.
        Me.TabControl2.Size = New System.Drawing.Size(637, 259)
        Me.TabControl2.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TableLayoutPanel2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        ' The 3 px padding insets the table by 3 px on every side of the page.
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        ' 629 x 233 is TabControl2 less its borders and header: 637 - 8 and 259 - 26.
        Me.TabPage2.Size = New System.Drawing.Size(629, 233)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Traffic Modelling"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        ' On the 623 px table the two 50% columns come out at 311 and 312 px. GroupBox4 ends at 3
        ' + 305 + 3 = 311, and GroupBox14 starts at 311 + 3 = 314.
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' The four groups form a 2 x 2 grid: General at top left, Random Queue and Delay at top
        ' right, Queues at bottom left and Normal Dispersion at bottom right.
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox4, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox13, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox14, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox7, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        ' With a zero margin the table starts exactly inside the page padding, at (3, 3).
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        ' 623 x 227 is the page's 629 x 233 less 3 px of padding on each side.
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(623, 227)
        Me.TableLayoutPanel2.TabIndex = 13
        '
        'GroupBox4
        '
        Me.GroupBox4.AutoSize = True
        Me.GroupBox4.Controls.Add(Me.tblModellingGeneral)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        ' 118 = 17 + 98 + 3: the caption band, the table height and the bottom padding.
        Me.GroupBox4.Size = New System.Drawing.Size(305, 118)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        ' Unlike the boxes on the Link page, this group has a caption, which is why its table
        ' still starts at y = 17 below the caption band.
        Me.GroupBox4.Text = "General"
        '
        'tblModellingGeneral
        '
        Me.tblModellingGeneral.AutoSize = True
        Me.tblModellingGeneral.ColumnCount = 1
        Me.tblModellingGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Rows from the top: traffic model dropdown (0), auto cycle time check box (1), cycle time
        ' controller stream (2), cycle time (3). Their TabIndex values follow the same order.
        Me.tblModellingGeneral.Controls.Add(Me.XmlDropdown2, 0, 0)
        Me.tblModellingGeneral.Controls.Add(Me.XmlTextbox33, 0, 2)
        Me.tblModellingGeneral.Controls.Add(Me.XmlCheckbox4, 0, 1)
        Me.tblModellingGeneral.Controls.Add(Me.XmlTextbox32, 0, 3)
        Me.tblModellingGeneral.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblModellingGeneral.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingGeneral.Name = "tblModellingGeneral"
        Me.tblModellingGeneral.RowCount = 4
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 299 x 98: the box's 305 px less 6, and 25 + 25 + 24 + 24 in height.
        Me.tblModellingGeneral.Size = New System.Drawing.Size(299, 98)
        Me.tblModellingGeneral.TabIndex = 0
        '
        'XmlDropdown2
        '
        Me.XmlDropdown2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown2.BackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown2.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown2.ControlFontBold = False
        Me.XmlDropdown2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown2.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown2.DesignLabelText = "Label1"
        Me.XmlDropdown2.ForceVisible = False
        Me.XmlDropdown2.LabelWidth = 180
        ' y = 0, the first row, with the 25 px dropdown.
        Me.XmlDropdown2.Location = New System.Drawing.Point(0, 0)
        Me.XmlDropdown2.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown2.Name = "XmlDropdown2"
        Me.XmlDropdown2.ShowUnits = True
        Me.XmlDropdown2.Size = New System.Drawing.Size(299, 25)
        Me.XmlDropdown2.TabIndex = 0
        ' TrafficModel sits directly under Modelling, while the three fields below it all sit
        ' under Modelling/Advanced.
        Me.XmlDropdown2.Tag = "LIST:LINK/Modelling/TrafficModel"
        '
        'XmlTextbox33
        '
        Me.XmlTextbox33.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox33.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox33.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox33.ControlFontBold = False
        Me.XmlTextbox33.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox33.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox33.DesignLabelText = "Label1"
        ' XmlTextbox33 sets its own regular font, in a family other than Tahoma. Fields here
        ' without a Font, such as XmlDropdown2, inherit the bold Tahoma of tabControlMain through
        ' tabModelling, TabControl2 and GroupBox4.
        Me.XmlTextbox33.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox33.ForceVisible = False
        Me.XmlTextbox33.LabelWidth = 180
        ' y = 50 = 25 + 25, under the dropdown and the check box.
        Me.XmlTextbox33.Location = New System.Drawing.Point(0, 50)
        Me.XmlTextbox33.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox33.Name = "XmlTextbox33"
        Me.XmlTextbox33.ShowUnits = True
        Me.XmlTextbox33.Size = New System.Drawing.Size(299, 24)
        Me.XmlTextbox33.TabIndex = 2
        Me.XmlTextbox33.Tag = "LIST:LINK/Modelling/Advanced/CycleTimeControllerStream"
        '
        'XmlCheckbox4
        '
        Me.XmlCheckbox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox4.BackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox4.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox4.ControlFontBold = False
        Me.XmlCheckbox4.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlCheckbox4.ControlForeColor = System.Drawing.Color.Black
        Me.XmlCheckbox4.DesignLabelText = "Label1"
        Me.XmlCheckbox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox4.ForceVisible = False
        ' LabelWidth is 200 on this check box and 180 on the other three fields in the table, so
        ' this table does not use a single label width.
        Me.XmlCheckbox4.LabelWidth = 200
        ' y = 25, under the 25 px dropdown.
        Me.XmlCheckbox4.Location = New System.Drawing.Point(0, 25)
        Me.XmlCheckbox4.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox4.Name = "XmlCheckbox4"
        Me.XmlCheckbox4.ShowUnits = True
        Me.XmlCheckbox4.Size = New System.Drawing.Size(299, 25)
        Me.XmlCheckbox4.TabIndex = 1
        Me.XmlCheckbox4.Tag = "LIST:LINK/Modelling/Advanced/AutoCycleTime"
        '
        'XmlTextbox32
        '
        Me.XmlTextbox32.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox32.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox32.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox32.ControlFontBold = False
        Me.XmlTextbox32.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox32.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox32.DesignLabelText = "Label1"
        Me.XmlTextbox32.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox32.ForceVisible = False
        Me.XmlTextbox32.LabelWidth = 180
        ' y = 74 = 25 + 25 + 24, the last row.
        Me.XmlTextbox32.Location = New System.Drawing.Point(0, 74)
        Me.XmlTextbox32.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox32.Name = "XmlTextbox32"
        Me.XmlTextbox32.ShowUnits = True
        Me.XmlTextbox32.Size = New System.Drawing.Size(299, 24)
        Me.XmlTextbox32.TabIndex = 3
        ' CycleTime comes after AutoCycleTime and CycleTimeControllerStream in the same table, so
        ' all three Advanced cycle time values sit together.
        Me.XmlTextbox32.Tag = "LIST:LINK/Modelling/Advanced/CycleTime"
        '
        'GroupBox13
        '
        Me.GroupBox13.AutoSize = True
        Me.GroupBox13.Controls.Add(Me.tblModellingDispersion)
        Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Top
        ' Row 0's height is GroupBox14's 119 px plus 3 px margins at top and bottom, 125 px, so
        ' both second-row boxes start at 125 + 3 = 128.
        Me.GroupBox13.Location = New System.Drawing.Point(314, 128)
        Me.GroupBox13.Name = "GroupBox13"
        ' 93 = 17 + 73 + 3: caption band, table height and bottom padding.
        Me.GroupBox13.Size = New System.Drawing.Size(306, 93)
        Me.GroupBox13.TabIndex = 4
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Normal Dispersion"
        '
        'tblModellingDispersion
        '
        Me.tblModellingDispersion.AutoSize = True
        Me.tblModellingDispersion.ColumnCount = 1
        Me.tblModellingDispersion.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Rows: dispersal type (0), dispersal coefficient (1), travel time coefficient (2).
        ' TabIndex follows the rows.
        Me.tblModellingDispersion.Controls.Add(Me.XmlDropdown7, 0, 0)
        Me.tblModellingDispersion.Controls.Add(Me.XmlTextbox50, 0, 2)
        Me.tblModellingDispersion.Controls.Add(Me.XmlTextbox51, 0, 1)
        Me.tblModellingDispersion.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblModellingDispersion.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingDispersion.Name = "tblModellingDispersion"
        Me.tblModellingDispersion.RowCount = 3
        Me.tblModellingDispersion.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingDispersion.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingDispersion.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 300 x 73: 306 - 6 wide and 25 + 24 + 24 high.
        Me.tblModellingDispersion.Size = New System.Drawing.Size(300, 73)
        Me.tblModellingDispersion.TabIndex = 0
        '
        'XmlDropdown7
        '
        Me.XmlDropdown7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown7.BackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown7.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown7.ControlFontBold = False
        Me.XmlDropdown7.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown7.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown7.DesignLabelText = "Label1"
        Me.XmlDropdown7.ForceVisible = False
        Me.XmlDropdown7.LabelWidth = 180
        Me.XmlDropdown7.Location = New System.Drawing.Point(0, 0)
        Me.XmlDropdown7.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown7.Name = "XmlDropdown7"
        Me.XmlDropdown7.ShowUnits = True
        Me.XmlDropdown7.Size = New System.Drawing.Size(300, 25)
        Me.XmlDropdown7.TabIndex = 0
        ' The dispersal type dropdown is in row 0, above the two coefficient boxes.
        Me.XmlDropdown7.Tag = "LIST:LINK/Modelling/Advanced/NormalDispersalType"
        '
        'XmlTextbox50
        '
        Me.XmlTextbox50.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox50.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox50.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox50.ControlFontBold = False
        Me.XmlTextbox50.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox50.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox50.DesignLabelText = "Label1"
        Me.XmlTextbox50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox50.ForceVisible = False
        Me.XmlTextbox50.LabelWidth = 180
        ' y = 49 = 25 + 24.
        Me.XmlTextbox50.Location = New System.Drawing.Point(0, 49)
        Me.XmlTextbox50.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox50.Name = "XmlTextbox50"
        Me.XmlTextbox50.ShowUnits = True
        Me.XmlTextbox50.Size = New System.Drawing.Size(300, 24)
        Me.XmlTextbox50.TabIndex = 2
        Me.XmlTextbox50.Tag = "LIST:LINK/Modelling/Advanced/NormalTravelTimeCoefficient"
        '
        'XmlTextbox51
        '
        Me.XmlTextbox51.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox51.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox51.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox51.ControlFontBold = False
        Me.XmlTextbox51.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox51.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox51.DesignLabelText = "Label1"
        Me.XmlTextbox51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox51.ForceVisible = False
        Me.XmlTextbox51.LabelWidth = 180
        ' y = 25, under the 25 px dropdown.
        Me.XmlTextbox51.Location = New System.Drawing.Point(0, 25)
        Me.XmlTextbox51.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox51.Name = "XmlTextbox51"
        Me.XmlTextbox51.ShowUnits = True
        Me.XmlTextbox51.Size = New System.Drawing.Size(300, 24)
        Me.XmlTextbox51.TabIndex = 1
        Me.XmlTextbox51.Tag = "LIST:LINK/Modelling/Advanced/NormalDispersalCoefficient"
        '
        'GroupBox14
        '
        Me.GroupBox14.AutoSize = True
        Me.GroupBox14.Controls.Add(Me.tblModellingRandomQandD)
        Me.GroupBox14.Dock = System.Windows.Forms.DockStyle.Top
        ' (314, 3): column 1 starts at 311, plus the 3 px margin.
        Me.GroupBox14.Location = New System.Drawing.Point(314, 3)
        Me.GroupBox14.Name = "GroupBox14"
        ' 119 = 17 + 99 + 3. This is the tallest box in row 0, so it sets that row's height.
        Me.GroupBox14.Size = New System.Drawing.Size(306, 119)
        Me.GroupBox14.TabIndex = 5
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Text = "Random Queue and Delay"
        '
        'tblModellingRandomQandD
        '
        Me.tblModellingRandomQandD.AutoSize = True
        Me.tblModellingRandomQandD.ColumnCount = 1
        Me.tblModellingRandomQandD.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Rows: type of vehicle in service (0), vehicle in service (1), type of random parameter
        ' (2), random parameter (3). That is three dropdowns followed by one text box.
        Me.tblModellingRandomQandD.Controls.Add(Me.XmlTextbox52, 0, 3)
        Me.tblModellingRandomQandD.Controls.Add(Me.XmlDropdown8, 0, 0)
        Me.tblModellingRandomQandD.Controls.Add(Me.XmlDropdown9, 0, 1)
        Me.tblModellingRandomQandD.Controls.Add(Me.XmlDropdown10, 0, 2)
        Me.tblModellingRandomQandD.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblModellingRandomQandD.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingRandomQandD.Name = "tblModellingRandomQandD"
        Me.tblModellingRandomQandD.RowCount = 4
        Me.tblModellingRandomQandD.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingRandomQandD.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingRandomQandD.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingRandomQandD.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 99 = 3 x 25 + 24, three dropdowns and one text box.
        Me.tblModellingRandomQandD.Size = New System.Drawing.Size(300, 99)
        Me.tblModellingRandomQandD.TabIndex = 0
        '
        'XmlTextbox52
        '
        Me.XmlTextbox52.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox52.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox52.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox52.ControlFontBold = False
        Me.XmlTextbox52.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox52.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox52.DesignLabelText = "Label1"
        Me.XmlTextbox52.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox52.ForceVisible = False
        Me.XmlTextbox52.LabelWidth = 180
        ' y = 75 = 3 x 25, under the three dropdowns.
        Me.XmlTextbox52.Location = New System.Drawing.Point(0, 75)
        Me.XmlTextbox52.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox52.Name = "XmlTextbox52"
        Me.XmlTextbox52.ShowUnits = True
        Me.XmlTextbox52.Size = New System.Drawing.Size(300, 24)
        Me.XmlTextbox52.TabIndex = 3
        Me.XmlTextbox52.Tag = "LIST:LINK/Modelling/Advanced/RandomParameter"
        '
        'XmlDropdown8
        '
        Me.XmlDropdown8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown8.BackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown8.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown8.ControlFontBold = False
        Me.XmlDropdown8.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown8.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown8.DesignLabelText = "Label1"
        Me.XmlDropdown8.ForceVisible = False
        Me.XmlDropdown8.LabelWidth = 180
        Me.XmlDropdown8.Location = New System.Drawing.Point(0, 0)
        Me.XmlDropdown8.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown8.Name = "XmlDropdown8"
        Me.XmlDropdown8.ShowUnits = True
        Me.XmlDropdown8.Size = New System.Drawing.Size(300, 25)
        Me.XmlDropdown8.TabIndex = 0
        Me.XmlDropdown8.Tag = "LIST:LINK/Modelling/Advanced/TypeOfVehicleInService"
        '
        'XmlDropdown9
        '
        Me.XmlDropdown9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown9.BackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown9.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown9.ControlFontBold = False
        Me.XmlDropdown9.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown9.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown9.DesignLabelText = "Label1"
        Me.XmlDropdown9.ForceVisible = False
        Me.XmlDropdown9.LabelWidth = 180
        Me.XmlDropdown9.Location = New System.Drawing.Point(0, 25)
        Me.XmlDropdown9.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown9.Name = "XmlDropdown9"
        Me.XmlDropdown9.ShowUnits = True
        Me.XmlDropdown9.Size = New System.Drawing.Size(300, 25)
        Me.XmlDropdown9.TabIndex = 1
        Me.XmlDropdown9.Tag = "LIST:LINK/Modelling/Advanced/VehicleInService"
        '
        'XmlDropdown10
        '
        Me.XmlDropdown10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown10.BackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown10.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown10.ControlFontBold = False
        Me.XmlDropdown10.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown10.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown10.DesignLabelText = "Label1"
        Me.XmlDropdown10.ForceVisible = False
        Me.XmlDropdown10.LabelWidth = 180
        ' y = 50 = 25 + 25.
        Me.XmlDropdown10.Location = New System.Drawing.Point(0, 50)
        Me.XmlDropdown10.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown10.Name = "XmlDropdown10"
        Me.XmlDropdown10.ShowUnits = True
        Me.XmlDropdown10.Size = New System.Drawing.Size(300, 25)
        Me.XmlDropdown10.TabIndex = 2
        Me.XmlDropdown10.Tag = "LIST:LINK/Modelling/Advanced/TypeOfRandomParameter"
        '
        'GroupBox7
        '
        Me.GroupBox7.AutoSize = True
        Me.GroupBox7.Controls.Add(Me.tblModellingQueues)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        ' (3, 128): the same row start as GroupBox13, but in column 0.
        Me.GroupBox7.Location = New System.Drawing.Point(3, 128)
        Me.GroupBox7.Name = "GroupBox7"
        ' 68 = 17 + 48 + 3.
        Me.GroupBox7.Size = New System.Drawing.Size(305, 68)
        Me.GroupBox7.TabIndex = 6
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Queues"
        '
        'tblModellingQueues
        '
        Me.tblModellingQueues.AutoSize = True
        Me.tblModellingQueues.ColumnCount = 1
        Me.tblModellingQueues.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Row 1 is left empty and auto-sized to zero, so XmlTextbox31 in row 2 is drawn at y = 24,
        ' directly under the first box.
        Me.tblModellingQueues.Controls.Add(Me.txtTrafficstreamQueueLimit, 0, 0)
        Me.tblModellingQueues.Controls.Add(Me.XmlTextbox31, 0, 2)
        ' Unlike the other tables in this page's groups, this one is docked Fill in its group box.
        Me.tblModellingQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingQueues.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingQueues.Name = "tblModellingQueues"
        Me.tblModellingQueues.RowCount = 3
        Me.tblModellingQueues.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingQueues.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingQueues.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 299 x 48: two 24 px boxes, with the empty middle row adding nothing.
        Me.tblModellingQueues.Size = New System.Drawing.Size(299, 48)
        Me.tblModellingQueues.TabIndex = 94
        '
        'txtTrafficstreamQueueLimit
        '
        Me.txtTrafficstreamQueueLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamQueueLimit.BackColor = System.Drawing.Color.Transparent
        Me.txtTrafficstreamQueueLimit.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtTrafficstreamQueueLimit.ControlFontBold = False
        Me.txtTrafficstreamQueueLimit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtTrafficstreamQueueLimit.ControlForeColor = System.Drawing.Color.Black
        Me.txtTrafficstreamQueueLimit.DesignLabelText = "Label1"
        Me.txtTrafficstreamQueueLimit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTrafficstreamQueueLimit.ForceVisible = False
        Me.txtTrafficstreamQueueLimit.LabelWidth = 180
        Me.txtTrafficstreamQueueLimit.Location = New System.Drawing.Point(0, 0)
        Me.txtTrafficstreamQueueLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.txtTrafficstreamQueueLimit.Name = "txtTrafficstreamQueueLimit"
        Me.txtTrafficstreamQueueLimit.ShowUnits = True
        Me.txtTrafficstreamQueueLimit.Size = New System.Drawing.Size(299, 24)
        Me.txtTrafficstreamQueueLimit.TabIndex = 0
        ' This box is MaxQueueStorage. The queue limit under Queue Penalties is a separate field,
        ' QueueLimit.
        Me.txtTrafficstreamQueueLimit.Tag = "LIST:LINK/Modelling/MaxQueueStorage"
        '
        'XmlTextbox31
        '
        Me.XmlTextbox31.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox31.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox31.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox31.ControlFontBold = False
        Me.XmlTextbox31.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox31.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox31.DesignLabelText = "Label1"
        Me.XmlTextbox31.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox31.ForceVisible = False
        Me.XmlTextbox31.LabelWidth = 180
        Me.XmlTextbox31.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox31.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox31.Name = "XmlTextbox31"
        Me.XmlTextbox31.ShowUnits = True
        Me.XmlTextbox31.Size = New System.Drawing.Size(299, 24)
        Me.XmlTextbox31.TabIndex = 1
        ' InitialQueue is under Modelling/Advanced, while MaxQueueStorage in the row above is
        ' directly under Modelling.
        Me.XmlTextbox31.Tag = "LIST:LINK/Modelling/Advanced/InitialQueue"
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.tblModelling)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        ' TabPage1 has the same 3 px padding and 629 x 233 size as TabPage2.
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(629, 233)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Weights and Penalties"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'tblModelling
        '
        Me.tblModelling.ColumnCount = 2
        ' Two 50% columns again on the 623 px table. grpModellingQueues ends at 3 + 305 + 3 = 311,
        ' and grpQueues starts at 314.
        Me.tblModelling.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblModelling.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' Despite its name, grpModellingQueues holds the stop and delay weights. The queue
        ' penalties are in grpQueues.
        Me.tblModelling.Controls.Add(Me.grpModellingQueues, 0, 0)
        Me.tblModelling.Controls.Add(Me.grpQueues, 1, 0)
        Me.tblModelling.Controls.Add(Me.grpModellingDOS, 0, 1)
        ' The table fills TabPage1 inside its padding, at (3, 3) and 623 x 227.
        Me.tblModelling.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModelling.Location = New System.Drawing.Point(3, 3)
        Me.tblModelling.Name = "tblModelling"
        Me.tblModelling.RowCount = 2
        ' Row 0 auto-sizes to its two 93 px boxes plus margins, 99 px, which is why
        ' grpModellingDOS is stored at y = 99 + 3 = 102.
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 67.0!))
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 56.26741!))
        Me.tblModelling.Size = New System.Drawing.Size(623, 227)
        Me.tblModelling.TabIndex = 18
        '
        'grpModellingQueues
        '
        Me.grpModellingQueues.AutoSize = True
        ' GrowAndShrink here, while grpQueues beside it keeps the GrowOnly default. Only this box
        ' can shrink below its stored height.
        Me.grpModellingQueues.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpModellingQueues.Controls.Add(Me.tblModellingWeights)
        Me.grpModellingQueues.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpModellingQueues.Location = New System.Drawing.Point(3, 3)
        Me.grpModellingQueues.Name = "grpModellingQueues"
        ' 93 = 17 + 73 + 3.
        Me.grpModellingQueues.Size = New System.Drawing.Size(305, 93)
        Me.grpModellingQueues.TabIndex = 83
        Me.grpModellingQueues.TabStop = False
        Me.grpModellingQueues.Text = "Stop and Delay Weights"
        '
        'tblModellingWeights
        '
        Me.tblModellingWeights.AutoSize = True
        Me.tblModellingWeights.ColumnCount = 1
        Me.tblModellingWeights.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Rows: exclude from results (0), stop weighting (1), delay weighting (2). TabIndex
        ' follows the rows.
        Me.tblModellingWeights.Controls.Add(Me.chkExcludeFromResults, 0, 0)
        Me.tblModellingWeights.Controls.Add(Me.txtLinkStopWeighting, 0, 1)
        Me.tblModellingWeights.Controls.Add(Me.txtLinkDelayWeighting, 0, 2)
        Me.tblModellingWeights.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblModellingWeights.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingWeights.Name = "tblModellingWeights"
        Me.tblModellingWeights.RowCount = 3
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 299 x 73: 25 + 24 + 24.
        Me.tblModellingWeights.Size = New System.Drawing.Size(299, 73)
        Me.tblModellingWeights.TabIndex = 82
        '
        'chkExcludeFromResults
        '
        Me.chkExcludeFromResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkExcludeFromResults.BackColor = System.Drawing.Color.Transparent
        Me.chkExcludeFromResults.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkExcludeFromResults.ControlFontBold = False
        Me.chkExcludeFromResults.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkExcludeFromResults.ControlForeColor = System.Drawing.Color.Black
        Me.chkExcludeFromResults.DesignLabelText = "Label1"
        ' This check box sets a bold font, where the other XML check boxes on the form set
        ' Regular. grpModellingQueues sets no font and so inherits the bold Tahoma of
        ' tabControlMain, which means this explicit font is the same one the box would get anyway.
        Me.chkExcludeFromResults.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.chkExcludeFromResults.ForceVisible = False
        ' All three fields in this table use LabelWidth 200.
        Me.chkExcludeFromResults.LabelWidth = 200
        Me.chkExcludeFromResults.Location = New System.Drawing.Point(0, 0)
        Me.chkExcludeFromResults.Margin = New System.Windows.Forms.Padding(0)
        Me.chkExcludeFromResults.Name = "chkExcludeFromResults"
        Me.chkExcludeFromResults.ShowUnits = True
        Me.chkExcludeFromResults.Size = New System.Drawing.Size(299, 25)
        Me.chkExcludeFromResults.TabIndex = 0
        ' ExcludeFromResultsCalculation is a Modelling flag placed in the same group as the two
        ' weights.
        Me.chkExcludeFromResults.Tag = "LIST:LINK/Modelling/ExcludeFromResultsCalculation"
        '
        'txtLinkStopWeighting
        '
        Me.txtLinkStopWeighting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkStopWeighting.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkStopWeighting.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkStopWeighting.ControlFontBold = False
        Me.txtLinkStopWeighting.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkStopWeighting.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkStopWeighting.DesignLabelText = "Label1"
        Me.txtLinkStopWeighting.ForceVisible = False
        Me.txtLinkStopWeighting.LabelWidth = 200
        ' y = 25, under the 25 px check box.
        Me.txtLinkStopWeighting.Location = New System.Drawing.Point(0, 25)
        Me.txtLinkStopWeighting.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkStopWeighting.Name = "txtLinkStopWeighting"
        Me.txtLinkStopWeighting.ShowUnits = True
        Me.txtLinkStopWeighting.Size = New System.Drawing.Size(299, 24)
        Me.txtLinkStopWeighting.TabIndex = 1
        Me.txtLinkStopWeighting.Tag = "LIST:LINK/Modelling/StopWeighting"
        '
        'txtLinkDelayWeighting
        '
        Me.txtLinkDelayWeighting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkDelayWeighting.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkDelayWeighting.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkDelayWeighting.ControlFontBold = False
        Me.txtLinkDelayWeighting.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkDelayWeighting.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkDelayWeighting.DesignLabelText = "Label1"
        Me.txtLinkDelayWeighting.ForceVisible = False
        Me.txtLinkDelayWeighting.LabelWidth = 200
        ' y = 49 = 25 + 24.
        Me.txtLinkDelayWeighting.Location = New System.Drawing.Point(0, 49)
        Me.txtLinkDelayWeighting.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkDelayWeighting.Name = "txtLinkDelayWeighting"
        Me.txtLinkDelayWeighting.ShowUnits = True
        Me.txtLinkDelayWeighting.Size = New System.Drawing.Size(299, 24)
        Me.txtLinkDelayWeighting.TabIndex = 2
        Me.txtLinkDelayWeighting.Tag = "LIST:LINK/Modelling/DelayWeighting"
        '
        'grpQueues
        '
        Me.grpQueues.AutoSize = True
        Me.grpQueues.Controls.Add(Me.tblModellingQueuePenalties)
        Me.grpQueues.Dock = System.Windows.Forms.DockStyle.Top
        ' (314, 3), the start of column 1.
        Me.grpQueues.Location = New System.Drawing.Point(314, 3)
        Me.grpQueues.Name = "grpQueues"
        ' 93 = 17 + 73 + 3, the same height as the box beside it, so both boxes in row 0 are the
        ' same height.
        Me.grpQueues.Size = New System.Drawing.Size(306, 93)
        Me.grpQueues.TabIndex = 84
        Me.grpQueues.TabStop = False
        Me.grpQueues.Text = "Queue Penalties"
        '
        'tblModellingQueuePenalties
        '
        Me.tblModellingQueuePenalties.AutoSize = True
        Me.tblModellingQueuePenalties.ColumnCount = 1
        Me.tblModellingQueuePenalties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The rows are: has queue limit (0), queue limit (1), excess queue penalty (2).
        Me.tblModellingQueuePenalties.Controls.Add(Me.chkLinkHasQueueLimit, 0, 0)
        Me.tblModellingQueuePenalties.Controls.Add(Me.txtExcessQueuePenalty, 0, 2)
        Me.tblModellingQueuePenalties.Controls.Add(Me.txtLinkQueueLimit, 0, 1)
        Me.tblModellingQueuePenalties.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblModellingQueuePenalties.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingQueuePenalties.Name = "tblModellingQueuePenalties"
        Me.tblModellingQueuePenalties.RowCount = 3
        Me.tblModellingQueuePenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingQueuePenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingQueuePenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 300 x 73. The 300 width is grpQueues' 306 px less 6.
        Me.tblModellingQueuePenalties.Size = New System.Drawing.Size(300, 73)
        Me.tblModellingQueuePenalties.TabIndex = 82
        '
        'chkLinkHasQueueLimit
        '
        Me.chkLinkHasQueueLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkHasQueueLimit.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkHasQueueLimit.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkHasQueueLimit.ControlFontBold = False
        Me.chkLinkHasQueueLimit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkHasQueueLimit.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkHasQueueLimit.DesignLabelText = "Label1"
        Me.chkLinkHasQueueLimit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkHasQueueLimit.ForceVisible = False
        Me.chkLinkHasQueueLimit.LabelWidth = 200
        Me.chkLinkHasQueueLimit.Location = New System.Drawing.Point(0, 0)
        Me.chkLinkHasQueueLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkHasQueueLimit.Name = "chkLinkHasQueueLimit"
        Me.chkLinkHasQueueLimit.ShowUnits = True
        Me.chkLinkHasQueueLimit.Size = New System.Drawing.Size(300, 25)
        Me.chkLinkHasQueueLimit.TabIndex = 0
        Me.chkLinkHasQueueLimit.Tag = "LIST:LINK/Modelling/HasQueueLimit"
        '
        'txtExcessQueuePenalty
        '
        Me.txtExcessQueuePenalty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExcessQueuePenalty.BackColor = System.Drawing.Color.Transparent
        Me.txtExcessQueuePenalty.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtExcessQueuePenalty.ControlFontBold = False
        Me.txtExcessQueuePenalty.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtExcessQueuePenalty.ControlForeColor = System.Drawing.Color.Black
        Me.txtExcessQueuePenalty.DesignLabelText = "Label1"
        Me.txtExcessQueuePenalty.ForceVisible = False
        Me.txtExcessQueuePenalty.LabelWidth = 200
        ' y = 49 = 25 + 24, below the queue limit box at y = 25.
        Me.txtExcessQueuePenalty.Location = New System.Drawing.Point(0, 49)
        Me.txtExcessQueuePenalty.Margin = New System.Windows.Forms.Padding(0)
        Me.txtExcessQueuePenalty.Name = "txtExcessQueuePenalty"
        Me.txtExcessQueuePenalty.ShowUnits = True
        Me.txtExcessQueuePenalty.Size = New System.Drawing.Size(300, 24)
        Me.txtExcessQueuePenalty.TabIndex = 2
        Me.txtExcessQueuePenalty.Tag = "LIST:LINK/Modelling/ExcessQueuePenalty"
        '
        'txtLinkQueueLimit
        '
        Me.txtLinkQueueLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkQueueLimit.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkQueueLimit.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkQueueLimit.ControlFontBold = False
        Me.txtLinkQueueLimit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkQueueLimit.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkQueueLimit.DesignLabelText = "Label1"
        Me.txtLinkQueueLimit.ForceVisible = False
        Me.txtLinkQueueLimit.LabelWidth = 200
        ' y = 25, directly under the HasQueueLimit check box.
        Me.txtLinkQueueLimit.Location = New System.Drawing.Point(0, 25)
        Me.txtLinkQueueLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkQueueLimit.Name = "txtLinkQueueLimit"
        Me.txtLinkQueueLimit.ShowUnits = True
        Me.txtLinkQueueLimit.Size = New System.Drawing.Size(300, 24)
        Me.txtLinkQueueLimit.TabIndex = 1
        Me.txtLinkQueueLimit.Tag = "LIST:LINK/Modelling/QueueLimit"
        '
        'grpModellingDOS
        '
        Me.grpModellingDOS.AutoSize = True
        Me.grpModellingDOS.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        ' The DOS group spans both columns, so it is 623 - 6 = 617 px wide.
        Me.tblModelling.SetColumnSpan(Me.grpModellingDOS, 2)
        Me.grpModellingDOS.Controls.Add(Me.tblModellingDoSPenalties)
        Me.grpModellingDOS.Dock = System.Windows.Forms.DockStyle.Top
        ' (3, 102): x = 3 because the span starts in column 0, and y = 102 from the 99 px first
        ' row plus the margin.
        Me.grpModellingDOS.Location = New System.Drawing.Point(3, 102)
        Me.grpModellingDOS.Name = "grpModellingDOS"
        ' 617 x 117: the spanned width, and 17 + 97 + 3 in height.
        Me.grpModellingDOS.Size = New System.Drawing.Size(617, 117)
        Me.grpModellingDOS.TabIndex = 83
        Me.grpModellingDOS.TabStop = False
        Me.grpModellingDOS.Text = "Degree of Saturation Penalties"
        '
        'tblModellingDoSPenalties
        '
        Me.tblModellingDoSPenalties.AutoSize = True
        Me.tblModellingDoSPenalties.ColumnCount = 1
        Me.tblModellingDoSPenalties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' From top to bottom the rows are: has DOS limit, DOS limit, excess DOS penalty, low DOS
        ' penalty. By Tab key the check box comes last, because its TabIndex is 18 against 0 to 2
        ' for the boxes.
        Me.tblModellingDoSPenalties.Controls.Add(Me.txtLowDosPenalty, 0, 3)
        Me.tblModellingDoSPenalties.Controls.Add(Me.chkLinkHasDosLimit, 0, 0)
        Me.tblModellingDoSPenalties.Controls.Add(Me.txtLinkDosPenalty, 0, 2)
        Me.tblModellingDoSPenalties.Controls.Add(Me.txtLinkDosLimit, 0, 1)
        Me.tblModellingDoSPenalties.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblModellingDoSPenalties.Location = New System.Drawing.Point(3, 17)
        Me.tblModellingDoSPenalties.Name = "tblModellingDoSPenalties"
        Me.tblModellingDoSPenalties.RowCount = 4
        Me.tblModellingDoSPenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingDoSPenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingDoSPenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblModellingDoSPenalties.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 611 x 97: 617 - 6 wide and 25 + 3 x 24 high.
        Me.tblModellingDoSPenalties.Size = New System.Drawing.Size(611, 97)
        Me.tblModellingDoSPenalties.TabIndex = 22
        '
        'txtLowDosPenalty
        '
        Me.txtLowDosPenalty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLowDosPenalty.BackColor = System.Drawing.Color.Transparent
        Me.txtLowDosPenalty.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLowDosPenalty.ControlFontBold = False
        Me.txtLowDosPenalty.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLowDosPenalty.ControlForeColor = System.Drawing.Color.Black
        Me.txtLowDosPenalty.DesignLabelText = "Label1"
        Me.txtLowDosPenalty.ForceVisible = False
        ' All four fields in this table use LabelWidth 250, the widest label width on the form.
        Me.txtLowDosPenalty.LabelWidth = 250
        ' y = 73 = 25 + 24 + 24, the last row.
        Me.txtLowDosPenalty.Location = New System.Drawing.Point(0, 73)
        Me.txtLowDosPenalty.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLowDosPenalty.Name = "txtLowDosPenalty"
        Me.txtLowDosPenalty.ShowUnits = True
        Me.txtLowDosPenalty.Size = New System.Drawing.Size(611, 24)
        Me.txtLowDosPenalty.TabIndex = 2
        Me.txtLowDosPenalty.Tag = "LIST:LINK/Modelling/LowDegreeOfSaturationPenalty"
        '
        'chkLinkHasDosLimit
        '
        Me.chkLinkHasDosLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkHasDosLimit.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkHasDosLimit.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkHasDosLimit.ControlFontBold = False
        Me.chkLinkHasDosLimit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkHasDosLimit.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkHasDosLimit.DesignLabelText = "Label1"
        Me.chkLinkHasDosLimit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkHasDosLimit.ForceVisible = False
        Me.chkLinkHasDosLimit.LabelWidth = 250
        Me.chkLinkHasDosLimit.Location = New System.Drawing.Point(0, 0)
        Me.chkLinkHasDosLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkHasDosLimit.Name = "chkLinkHasDosLimit"
        Me.chkLinkHasDosLimit.ShowUnits = True
        Me.chkLinkHasDosLimit.Size = New System.Drawing.Size(611, 25)
        Me.chkLinkHasDosLimit.TabIndex = 18
        Me.chkLinkHasDosLimit.Tag = "LIST:LINK/Modelling/HasDegreeOfSaturationLimit"
        '
        'txtLinkDosPenalty
        '
        Me.txtLinkDosPenalty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkDosPenalty.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkDosPenalty.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkDosPenalty.ControlFontBold = False
        Me.txtLinkDosPenalty.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkDosPenalty.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkDosPenalty.DesignLabelText = "Label1"
        Me.txtLinkDosPenalty.ForceVisible = False
        Me.txtLinkDosPenalty.LabelWidth = 250
        ' y = 49 = 25 + 24.
        Me.txtLinkDosPenalty.Location = New System.Drawing.Point(0, 49)
        Me.txtLinkDosPenalty.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkDosPenalty.Name = "txtLinkDosPenalty"
        Me.txtLinkDosPenalty.ShowUnits = True
        Me.txtLinkDosPenalty.Size = New System.Drawing.Size(611, 24)
        Me.txtLinkDosPenalty.TabIndex = 1
        Me.txtLinkDosPenalty.Tag = "LIST:LINK/Modelling/ExcessDegreeOfSaturationPenalty"
        '
        'txtLinkDosLimit
        '
        Me.txtLinkDosLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkDosLimit.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkDosLimit.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkDosLimit.ControlFontBold = False
        Me.txtLinkDosLimit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkDosLimit.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkDosLimit.DesignLabelText = "Label1"
        Me.txtLinkDosLimit.ForceVisible = False
        Me.txtLinkDosLimit.LabelWidth = 250
        ' y = 25, under the check box.
        Me.txtLinkDosLimit.Location = New System.Drawing.Point(0, 25)
        Me.txtLinkDosLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkDosLimit.Name = "txtLinkDosLimit"
        Me.txtLinkDosLimit.ShowUnits = True
        Me.txtLinkDosLimit.Size = New System.Drawing.Size(611, 24)
        Me.txtLinkDosLimit.TabIndex = 0
        Me.txtLinkDosLimit.Tag = "LIST:LINK/Modelling/DegreeOfSaturationLimit"
        '
        'tabFlows
        '
        Me.tabFlows.Controls.Add(Me.tblFlows)
        Me.tabFlows.Location = New System.Drawing.Point(4, 22)
        Me.tabFlows.Margin = New System.Windows.Forms.Padding(0)
        Me.tabFlows.Name = "tabFlows"
        Me.tabFlows.Size = New System.Drawing.Size(637, 259)
        Me.tabFlows.TabIndex = 2
        Me.tabFlows.Text = "Flows"
        Me.tabFlows.UseVisualStyleBackColor = True
        '
        'tblFlows
        '
        Me.tblFlows.ColumnCount = 1
        ' A single full-width column: the tab control sits in row 0 and the diagram in row 1.
        Me.tblFlows.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblFlows.Controls.Add(Me.tabControlFlows, 0, 0)
        Me.tblFlows.Controls.Add(Me.LinkFlowDiagram1, 0, 1)
        Me.tblFlows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblFlows.Location = New System.Drawing.Point(0, 0)
        Me.tblFlows.Name = "tblFlows"
        Me.tblFlows.RowCount = 2
        ' Row 0 is 100%, so all extra height from a taller form goes to the flow tabs while the
        ' diagram row keeps its fixed height.
        Me.tblFlows.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The diagram row is fixed at 109 px, leaving 259 - 109 = 150 px for the flow tabs. With 3
        ' px margins that gives a tab control 144 px high, and a diagram at y = 153 that is 103 px
        ' high.
        Me.tblFlows.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 109.0!))
        Me.tblFlows.Size = New System.Drawing.Size(637, 259)
        Me.tblFlows.TabIndex = 0
        '
        'tabControlFlows
        '
        Me.tabControlFlows.Controls.Add(Me.tabFlowsFlows)
        ' The Add order gives the sub-tabs Flows, Sources, Advanced, in that order.
        Me.tabControlFlows.Controls.Add(Me.tabFlowsUpstream)
        Me.tabControlFlows.Controls.Add(Me.tabFlowsAdvanced)
        Me.tabControlFlows.Dock = System.Windows.Forms.DockStyle.Fill
        ' (3, 3) is the default margin inside its cell.
        Me.tabControlFlows.Location = New System.Drawing.Point(3, 3)
        Me.tabControlFlows.Name = "tabControlFlows"
        Me.tabControlFlows.SelectedIndex = 0
        ' 631 x 144: the 637 px column and the 150 px row less 3 px margins on each side.
        Me.tabControlFlows.Size = New System.Drawing.Size(631, 144)
        Me.tabControlFlows.TabIndex = 83
        '
        'tabFlowsFlows
        '
        Me.tabFlowsFlows.Controls.Add(Me.dgvFlow)
        ' Each flow sub-page sits at (4, 22) inside tabControlFlows, the same border and header
        ' offset as the main pages.
        Me.tabFlowsFlows.Location = New System.Drawing.Point(4, 22)
        Me.tabFlowsFlows.Name = "tabFlowsFlows"
        Me.tabFlowsFlows.Padding = New System.Windows.Forms.Padding(3)
        ' 623 x 118 is the tab control's 631 x 144 less 8 and 26.
        Me.tabFlowsFlows.Size = New System.Drawing.Size(623, 118)
        Me.tabFlowsFlows.TabIndex = 0
        Me.tabFlowsFlows.Text = "Flows"
        ' SelectTabForItem opens this Flows sub-page for LinkFlowSet items.
        Me.tabFlowsFlows.UseVisualStyleBackColor = True
        '
        'dgvFlow
        '
        Me.dgvFlow.AllowProgramUpdates = True
        Me.dgvFlow.AllowShowTotalRow = True
        Me.dgvFlow.DisplayBreadcrumb = True
        Me.dgvFlow.DisplayBreadcrumbDepth = 0
        ' The grid fills the page inside its 3 px padding.
        Me.dgvFlow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvFlow.IncludeTotalsInCopyPaste = True
        Me.dgvFlow.Location = New System.Drawing.Point(3, 3)
        Me.dgvFlow.Name = "dgvFlow"
        ' 617 x 112: 623 - 6 and 118 - 6.
        Me.dgvFlow.Size = New System.Drawing.Size(617, 112)
        Me.dgvFlow.TabIndex = 0
        Me.dgvFlow.TableMode = False
        '
        'tabFlowsUpstream
        '
        Me.tabFlowsUpstream.Controls.Add(Me.dgvFlowUpstreams)
        ' Both grids fill the Sources page, and dgvFlowUpstreams, added first, is in front. Only
        ' one of them can be seen unless the other is hidden.
        Me.tabFlowsUpstream.Controls.Add(Me.dgvFlowDefaultUpstream)
        Me.tabFlowsUpstream.Location = New System.Drawing.Point(4, 22)
        Me.tabFlowsUpstream.Name = "tabFlowsUpstream"
        Me.tabFlowsUpstream.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFlowsUpstream.Size = New System.Drawing.Size(623, 118)
        Me.tabFlowsUpstream.TabIndex = 1
        ' SelectTabForItem opens this Sources page for LinkSources, LinkSourcesSource,
        ' FlowsElement and LinkSourcesEntry items.
        Me.tabFlowsUpstream.Text = "Sources"
        Me.tabFlowsUpstream.UseVisualStyleBackColor = True
        '
        'dgvFlowUpstreams
        '
        Me.dgvFlowUpstreams.AllowProgramUpdates = True
        Me.dgvFlowUpstreams.AllowShowTotalRow = True
        Me.dgvFlowUpstreams.DisplayBreadcrumb = True
        Me.dgvFlowUpstreams.DisplayBreadcrumbDepth = 0
        Me.dgvFlowUpstreams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlowUpstreams.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvFlowUpstreams.IncludeTotalsInCopyPaste = True
        Me.dgvFlowUpstreams.Location = New System.Drawing.Point(3, 3)
        Me.dgvFlowUpstreams.Name = "dgvFlowUpstreams"
        ' The same bounds as dgvFlowDefaultUpstream: (3, 3) and 617 x 112.
        Me.dgvFlowUpstreams.Size = New System.Drawing.Size(617, 112)
        Me.dgvFlowUpstreams.TabIndex = 0
        Me.dgvFlowUpstreams.TableMode = False
        '
        'dgvFlowDefaultUpstream
        '
        Me.dgvFlowDefaultUpstream.AllowProgramUpdates = True
        Me.dgvFlowDefaultUpstream.AllowShowTotalRow = True
        Me.dgvFlowDefaultUpstream.DisplayBreadcrumb = True
        Me.dgvFlowDefaultUpstream.DisplayBreadcrumbDepth = 0
        Me.dgvFlowDefaultUpstream.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlowDefaultUpstream.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvFlowDefaultUpstream.IncludeTotalsInCopyPaste = True
        Me.dgvFlowDefaultUpstream.Location = New System.Drawing.Point(3, 3)
        Me.dgvFlowDefaultUpstream.Name = "dgvFlowDefaultUpstream"
        Me.dgvFlowDefaultUpstream.Size = New System.Drawing.Size(617, 112)
        Me.dgvFlowDefaultUpstream.TabIndex = 0
        Me.dgvFlowDefaultUpstream.TableMode = False
        '
        'tabFlowsAdvanced
        '
        Me.tabFlowsAdvanced.Controls.Add(Me.GroupBox3)
        Me.tabFlowsAdvanced.Location = New System.Drawing.Point(4, 22)
        Me.tabFlowsAdvanced.Name = "tabFlowsAdvanced"
        Me.tabFlowsAdvanced.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFlowsAdvanced.Size = New System.Drawing.Size(623, 118)
        Me.tabFlowsAdvanced.TabIndex = 3
        Me.tabFlowsAdvanced.Text = "Advanced"
        ' SelectTabForItem opens this page for LinkFlowsAdvanced items.
        Me.tabFlowsAdvanced.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.AutoSize = True
        Me.GroupBox3.Controls.Add(Me.tblFlowsAdvanced)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(617, 112)
        Me.GroupBox3.TabIndex = 82
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Advanced"
        '
        'tblFlowsAdvanced
        '
        Me.tblFlowsAdvanced.AutoSize = True
        Me.tblFlowsAdvanced.ColumnCount = 1
        Me.tblFlowsAdvanced.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Only one field sits in this table, in row 0.
        Me.tblFlowsAdvanced.Controls.Add(Me.txtLinkFlowDetectors, 0, 0)
        Me.tblFlowsAdvanced.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblFlowsAdvanced.Location = New System.Drawing.Point(3, 17)
        Me.tblFlowsAdvanced.Name = "tblFlowsAdvanced"
        ' Only row 0 is used, so the empty auto-size rows leave the table 24 px high.
        Me.tblFlowsAdvanced.RowCount = 4
        Me.tblFlowsAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblFlowsAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblFlowsAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblFlowsAdvanced.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 611 x 24: the box's 617 px less 6, and one 24 px row.
        Me.tblFlowsAdvanced.Size = New System.Drawing.Size(611, 24)
        Me.tblFlowsAdvanced.TabIndex = 82
        '
        'txtLinkFlowDetectors
        '
        Me.txtLinkFlowDetectors.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkFlowDetectors.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkFlowDetectors.ControlBackColor = System.Drawing.Color.Transparent
        ' Among the XML fields in this method, this is the only one with ControlFontBold set to
        ' True.
        Me.txtLinkFlowDetectors.ControlFontBold = True
        Me.txtLinkFlowDetectors.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkFlowDetectors.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkFlowDetectors.DesignLabelText = "Label1"
        Me.txtLinkFlowDetectors.ForceVisible = False
        ' LabelWidth 220 on a 611 px field.
        Me.txtLinkFlowDetectors.LabelWidth = 220
        Me.txtLinkFlowDetectors.Location = New System.Drawing.Point(0, 0)
        Me.txtLinkFlowDetectors.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkFlowDetectors.Name = "txtLinkFlowDetectors"
        Me.txtLinkFlowDetectors.ShowUnits = True
        Me.txtLinkFlowDetectors.Size = New System.Drawing.Size(611, 24)
        Me.txtLinkFlowDetectors.TabIndex = 0
        Me.txtLinkFlowDetectors.Tag = "LIST:LINK/Flows/Advanced/Detectors"
        '
        'LinkFlowDiagram1
        '
        Me.LinkFlowDiagram1.Dock = System.Windows.Forms.DockStyle.Fill
        ' (3, 153): row 1 starts at 150, plus the margin.
        Me.LinkFlowDiagram1.Location = New System.Drawing.Point(3, 153)
        Me.LinkFlowDiagram1.Name = "LinkFlowDiagram1"
        ' 631 x 103: 637 - 6 and 109 - 6.
        Me.LinkFlowDiagram1.Size = New System.Drawing.Size(631, 103)
        Me.LinkFlowDiagram1.TabIndex = 84
        '
        'tabSignals
        '
        Me.tabSignals.Controls.Add(Me.tblSignals)
        ' tblSignals is added first, so it is in front of lblNotSignalled. The label shows only
        ' when the table is hidden.
        Me.tabSignals.Controls.Add(Me.lblNotSignalled)
        Me.tabSignals.Location = New System.Drawing.Point(4, 22)
        Me.tabSignals.Name = "tabSignals"
        ' The Signals page has 3 px padding, so tblSignals and lblNotSignalled both start at (3,
        ' 3).
        Me.tabSignals.Padding = New System.Windows.Forms.Padding(3)
        Me.tabSignals.Size = New System.Drawing.Size(637, 259)
        Me.tabSignals.TabIndex = 12
        ' SelectTabForItem opens this page for LinkSignals items.
        Me.tabSignals.Text = "Signals"
        Me.tabSignals.UseVisualStyleBackColor = True
        '
        'tblSignals
        '
        Me.tblSignals.ColumnCount = 2
        ' Two 50% columns on 631 px, of which only column 0 is used. GroupBox8 spans 3 + 309 + 3 =
        ' 315 px, which fills the first half, and the right half stays empty.
        Me.tblSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblSignals.Controls.Add(Me.GroupBox8, 0, 0)
        Me.tblSignals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSignals.Location = New System.Drawing.Point(3, 3)
        Me.tblSignals.Name = "tblSignals"
        ' Two auto-size rows with only row 0 filled, so the space below GroupBox8 is empty.
        Me.tblSignals.RowCount = 2
        Me.tblSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 631 x 253: the page's 637 x 259 less the 3 px padding.
        Me.tblSignals.Size = New System.Drawing.Size(631, 253)
        Me.tblSignals.TabIndex = 1
        '
        'GroupBox8
        '
        Me.GroupBox8.AutoSize = True
        Me.GroupBox8.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox8.Controls.Add(Me.tblGeneralSignals)
        Me.GroupBox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox8.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox8.Name = "GroupBox8"
        ' 152 = 17 + 132 + 3.
        Me.GroupBox8.Size = New System.Drawing.Size(309, 152)
        Me.GroupBox8.TabIndex = 103
        ' GroupBox8 has no Text, yet it still reserves the 17 px caption band above its table.
        Me.GroupBox8.TabStop = False
        '
        'tblGeneralSignals
        '
        Me.tblGeneralSignals.AutoSize = True
        Me.tblGeneralSignals.ColumnCount = 1
        Me.tblGeneralSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Row 0 holds nothing and auto-sizes to zero, so XmlTextbox1 in row 1 is drawn at y = 0.
        ' Below it come phase (row 2), the phase 2 enable box (row 3), phase 2 (row 4) and the
        ' button (row 5).
        Me.tblGeneralSignals.Controls.Add(Me.chkLinkPhase2, 0, 4)
        Me.tblGeneralSignals.Controls.Add(Me.btnViewControllerStream, 0, 5)
        Me.tblGeneralSignals.Controls.Add(Me.XmlTextbox1, 0, 1)
        Me.tblGeneralSignals.Controls.Add(Me.XmlCheckbox1, 0, 3)
        Me.tblGeneralSignals.Controls.Add(Me.XmlTextbox2, 0, 2)
        Me.tblGeneralSignals.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblGeneralSignals.Location = New System.Drawing.Point(3, 17)
        Me.tblGeneralSignals.Name = "tblGeneralSignals"
        ' Six auto-size rows, of which row 0 is empty. The five controls fill rows 1 to 5.
        Me.tblGeneralSignals.RowCount = 6
        Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGeneralSignals.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 132 = 0 + 24 + 24 + 25 + 24 + 35. The last row is the 29 px button plus 3 px margins
        ' above and below.
        Me.tblGeneralSignals.Size = New System.Drawing.Size(303, 132)
        Me.tblGeneralSignals.TabIndex = 0
        '
        'chkLinkPhase2
        '
        Me.chkLinkPhase2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkPhase2.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkPhase2.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkPhase2.ControlFontBold = False
        Me.chkLinkPhase2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkPhase2.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkPhase2.DesignLabelText = "Label1"
        Me.chkLinkPhase2.ForceVisible = False
        Me.chkLinkPhase2.LabelWidth = 120
        ' y = 73 = 24 + 24 + 25.
        Me.chkLinkPhase2.Location = New System.Drawing.Point(0, 73)
        Me.chkLinkPhase2.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkPhase2.Name = "chkLinkPhase2"
        Me.chkLinkPhase2.ShowUnits = True
        Me.chkLinkPhase2.Size = New System.Drawing.Size(303, 24)
        ' TabIndex 3 puts Phase2 fourth, after controller stream, phase and the phase 2 flag,
        ' which matches the row order.
        Me.chkLinkPhase2.TabIndex = 3
        ' Despite the chk prefix, this control is an XMLTextbox, bound to Signals/Phase2.
        Me.chkLinkPhase2.Tag = "LIST:LINK/Signals/Phase2"
        '
        'btnViewControllerStream
        '
        Me.btnViewControllerStream.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' Anchored bottom-right, the button hugs the right of its cell: x = 303 - 117 - 3 = 183.
        Me.btnViewControllerStream.Image = GuiResources.UiResources.btn_Signals
        ' y = 100 is the button row's start at 97 plus the button's 3 px top margin.
        Me.btnViewControllerStream.Location = New System.Drawing.Point(183, 100)
        Me.btnViewControllerStream.Name = "btnViewControllerStream"
        ' 117 x 29. The 35 px height of the button row comes from this 29 plus margins.
        Me.btnViewControllerStream.Size = New System.Drawing.Size(117, 29)
        Me.btnViewControllerStream.TabIndex = 104
        ' Clicking runs OpenControllerStream, which does nothing unless a selection holder with a
        ' data node is set.
        Me.btnViewControllerStream.Text = "View Signals"
        ' ImageBeforeText places the signals icon to the left of the text.
        Me.btnViewControllerStream.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnViewControllerStream.UseVisualStyleBackColor = True
        '
        'XmlTextbox1
        '
        Me.XmlTextbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox1.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox1.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox1.ControlFontBold = False
        Me.XmlTextbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox1.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox1.DesignLabelText = "Label1"
        Me.XmlTextbox1.ForceVisible = False
        Me.XmlTextbox1.LabelWidth = 120
        ' y = 0, because the empty row 0 above it has no height.
        Me.XmlTextbox1.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox1.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox1.Name = "XmlTextbox1"
        Me.XmlTextbox1.ShowUnits = True
        Me.XmlTextbox1.Size = New System.Drawing.Size(303, 24)
        Me.XmlTextbox1.TabIndex = 0
        ' This field shows Signals/ControllerStream, the same value that OpenControllerStream
        ' formats into its message.
        Me.XmlTextbox1.Tag = "LIST:LINK/Signals/ControllerStream"
        '
        'XmlCheckbox1
        '
        Me.XmlCheckbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox1.BackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox1.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox1.ControlFontBold = False
        Me.XmlCheckbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlCheckbox1.ControlForeColor = System.Drawing.Color.Black
        Me.XmlCheckbox1.DesignLabelText = "Label1"
        Me.XmlCheckbox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox1.ForceVisible = False
        Me.XmlCheckbox1.LabelWidth = 120
        ' y = 48 = 24 + 24.
        Me.XmlCheckbox1.Location = New System.Drawing.Point(0, 48)
        Me.XmlCheckbox1.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox1.Name = "XmlCheckbox1"
        Me.XmlCheckbox1.ShowUnits = True
        Me.XmlCheckbox1.Size = New System.Drawing.Size(303, 25)
        Me.XmlCheckbox1.TabIndex = 2
        ' Phase2Enabled sits in row 3, just above the Phase2 box in row 4.
        Me.XmlCheckbox1.Tag = "LIST:LINK/Signals/Phase2Enabled"
        '
        'XmlTextbox2
        '
        Me.XmlTextbox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox2.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox2.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox2.ControlFontBold = False
        Me.XmlTextbox2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox2.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox2.DesignLabelText = "Label1"
        Me.XmlTextbox2.ForceVisible = False
        Me.XmlTextbox2.LabelWidth = 120
        ' y = 24, directly under the controller stream.
        Me.XmlTextbox2.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox2.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox2.Name = "XmlTextbox2"
        Me.XmlTextbox2.ShowUnits = True
        Me.XmlTextbox2.Size = New System.Drawing.Size(303, 24)
        Me.XmlTextbox2.TabIndex = 1
        Me.XmlTextbox2.Tag = "LIST:LINK/Signals/Phase"
        '
        'lblNotSignalled
        '
        Me.lblNotSignalled.Dock = System.Windows.Forms.DockStyle.Fill
        ' 11.25 pt, larger than the 8.25 pt used elsewhere. lblNotGiveWay2 and lblNoLinks use the
        ' same size.
        Me.lblNotSignalled.Font = New System.Drawing.Font("Tahoma", 11.25!)
        Me.lblNotSignalled.Location = New System.Drawing.Point(3, 3)
        Me.lblNotSignalled.Name = "lblNotSignalled"
        ' 631 x 253, the same bounds as tblSignals, which covers it.
        Me.lblNotSignalled.Size = New System.Drawing.Size(631, 253)
        Me.lblNotSignalled.TabIndex = 0
        Me.lblNotSignalled.Text = "Link is not Signal Controlled"
        Me.lblNotSignalled.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabGiveway
        '
        Me.tabGiveway.Controls.Add(Me.Panel5)
        Me.tabGiveway.Location = New System.Drawing.Point(4, 22)
        Me.tabGiveway.Name = "tabGiveway"
        ' 3 px padding. Panel5 fills the rest of the page.
        Me.tabGiveway.Padding = New System.Windows.Forms.Padding(3)
        Me.tabGiveway.Size = New System.Drawing.Size(637, 259)
        Me.tabGiveway.TabIndex = 10
        ' SelectTabForItem opens this page, and its Conflicts sub-page, for LinkGiveWayData and
        ' LinkGiveWayDataConflict items.
        Me.tabGiveway.Text = "Giveway"
        Me.tabGiveway.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.tabGiveWayConflicts)
        ' tabGiveWayConflicts is added first, so it covers lblNotGiveWay2. Both fill Panel5.
        Me.Panel5.Controls.Add(Me.lblNotGiveWay2)
        ' Panel5 fills the page, and both of its children fill Panel5.
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(3, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(631, 253)
        Me.Panel5.TabIndex = 82
        '
        'tabGiveWayConflicts
        '
        Me.tabGiveWayConflicts.Controls.Add(Me.tabGivewayGeneral)
        ' The Add order makes General the first sub-tab and Conflicts the second.
        Me.tabGiveWayConflicts.Controls.Add(Me.tabConflicts)
        Me.tabGiveWayConflicts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabGiveWayConflicts.Location = New System.Drawing.Point(0, 0)
        Me.tabGiveWayConflicts.Name = "tabGiveWayConflicts"
        ' SelectedIndex 0 opens on General. SelectTabForItem moves to Conflicts instead when it
        ' handles give-way items.
        Me.tabGiveWayConflicts.SelectedIndex = 0
        Me.tabGiveWayConflicts.Size = New System.Drawing.Size(631, 253)
        Me.tabGiveWayConflicts.TabIndex = 43
        '
        'tabGivewayGeneral
        '
        Me.tabGivewayGeneral.Controls.Add(Me.tblGiveWay)
        Me.tabGivewayGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGivewayGeneral.Name = "tabGivewayGeneral"
        Me.tabGivewayGeneral.Padding = New System.Windows.Forms.Padding(3)
        ' 623 x 227: 631 - 8 and 253 - 26.
        Me.tabGivewayGeneral.Size = New System.Drawing.Size(623, 227)
        Me.tabGivewayGeneral.TabIndex = 2
        Me.tabGivewayGeneral.Text = "General"
        Me.tabGivewayGeneral.UseVisualStyleBackColor = True
        '
        'tblGiveWay
        '
        Me.tblGiveWay.ColumnCount = 2
        ' On 617 px, column 0 comes out at 308 px (3 + 302 + 3) and column 1 at 309 px, with the
        ' right-hand boxes at x = 311.
        Me.tblGiveWay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblGiveWay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' GroupBox6 is at (0, 0), the RR67 group at (1, 0) and the visibility group at (1, 1).
        Me.tblGiveWay.Controls.Add(Me.GroupBox6, 0, 0)
        Me.tblGiveWay.Controls.Add(Me.grpGivewayVisibility, 1, 1)
        Me.tblGiveWay.Controls.Add(Me.grpGivewayGeneral, 1, 0)
        Me.tblGiveWay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblGiveWay.Location = New System.Drawing.Point(3, 3)
        Me.tblGiveWay.Name = "tblGiveWay"
        Me.tblGiveWay.RowCount = 2
        Me.tblGiveWay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGiveWay.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGiveWay.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 359.0!))
        ' 617 x 221: 623 - 6 and 227 - 6.
        Me.tblGiveWay.Size = New System.Drawing.Size(617, 221)
        Me.tblGiveWay.TabIndex = 100
        '
        'GroupBox6
        '
        Me.GroupBox6.AutoSize = True
        Me.GroupBox6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox6.Controls.Add(Me.tblGivewayGeneral)
        Me.GroupBox6.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox6.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox6.Name = "GroupBox6"
        ' Spanning two rows keeps GroupBox6 alone in the left column, while the right column
        ' stacks the RR67 group above the visibility group.
        Me.tblGiveWay.SetRowSpan(Me.GroupBox6, 2)
        ' 165 = 17 + 145 + 3.
        Me.GroupBox6.Size = New System.Drawing.Size(302, 165)
        Me.GroupBox6.TabIndex = 100
        Me.GroupBox6.TabStop = False
        '
        'tblGivewayGeneral
        '
        Me.tblGivewayGeneral.AutoSize = True
        Me.tblGivewayGeneral.ColumnCount = 1
        Me.tblGivewayGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' Rows: same as major link (0), percentage opposed (1), opposed by conflict 1 only (2),
        ' max flow at give way (3), max flow unopposed (4), max congested capacity (5). TabIndex
        ' follows the rows.
        Me.tblGivewayGeneral.Controls.Add(Me.XmlCheckbox3, 0, 0)
        Me.tblGivewayGeneral.Controls.Add(Me.XmlTextbox3, 0, 1)
        Me.tblGivewayGeneral.Controls.Add(Me.XmlTextbox5, 0, 3)
        Me.tblGivewayGeneral.Controls.Add(Me.XmlTextbox4, 0, 2)
        Me.tblGivewayGeneral.Controls.Add(Me.XmlTextbox6, 0, 4)
        Me.tblGivewayGeneral.Controls.Add(Me.XmlTextbox7, 0, 5)
        Me.tblGivewayGeneral.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblGivewayGeneral.Location = New System.Drawing.Point(3, 17)
        Me.tblGivewayGeneral.Name = "tblGivewayGeneral"
        Me.tblGivewayGeneral.RowCount = 6
        Me.tblGivewayGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGivewayGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGivewayGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGivewayGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGivewayGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGivewayGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 296 x 145: 302 - 6 wide, and 25 + 5 x 24 high.
        Me.tblGivewayGeneral.Size = New System.Drawing.Size(296, 145)
        Me.tblGivewayGeneral.TabIndex = 82
        '
        'XmlCheckbox3
        '
        Me.XmlCheckbox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox3.BackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox3.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox3.ControlFontBold = False
        Me.XmlCheckbox3.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlCheckbox3.ControlForeColor = System.Drawing.Color.Black
        Me.XmlCheckbox3.DesignLabelText = "Label1"
        Me.XmlCheckbox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox3.ForceVisible = False
        ' All six fields in this table use LabelWidth 200.
        Me.XmlCheckbox3.LabelWidth = 200
        Me.XmlCheckbox3.Location = New System.Drawing.Point(0, 0)
        Me.XmlCheckbox3.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox3.Name = "XmlCheckbox3"
        Me.XmlCheckbox3.ShowUnits = True
        Me.XmlCheckbox3.Size = New System.Drawing.Size(296, 25)
        Me.XmlCheckbox3.TabIndex = 0
        ' SameAsMajorLink is the only check box in this group, and it is in row 0.
        Me.XmlCheckbox3.Tag = "LIST:LINK/GiveWayData/SameAsMajorLink"
        '
        'XmlTextbox3
        '
        Me.XmlTextbox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox3.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox3.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox3.ControlFontBold = False
        Me.XmlTextbox3.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox3.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox3.DesignLabelText = "Label1"
        Me.XmlTextbox3.ForceVisible = False
        Me.XmlTextbox3.LabelWidth = 200
        ' y = 25, under the 25 px check box.
        Me.XmlTextbox3.Location = New System.Drawing.Point(0, 25)
        Me.XmlTextbox3.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox3.Name = "XmlTextbox3"
        Me.XmlTextbox3.ShowUnits = True
        Me.XmlTextbox3.Size = New System.Drawing.Size(296, 24)
        Me.XmlTextbox3.TabIndex = 1
        Me.XmlTextbox3.Tag = "LIST:LINK/GiveWayData/PercentageOpposed"
        '
        'XmlTextbox5
        '
        Me.XmlTextbox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox5.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox5.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox5.ControlFontBold = False
        Me.XmlTextbox5.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox5.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox5.DesignLabelText = "Label1"
        Me.XmlTextbox5.ForceVisible = False
        Me.XmlTextbox5.LabelWidth = 200
        ' y = 73 = 25 + 24 + 24.
        Me.XmlTextbox5.Location = New System.Drawing.Point(0, 73)
        Me.XmlTextbox5.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox5.Name = "XmlTextbox5"
        Me.XmlTextbox5.ShowUnits = True
        Me.XmlTextbox5.Size = New System.Drawing.Size(296, 24)
        Me.XmlTextbox5.TabIndex = 3
        Me.XmlTextbox5.Tag = "LIST:LINK/GiveWayData/MaxFlowAtGiveWay"
        '
        'XmlTextbox4
        '
        Me.XmlTextbox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox4.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox4.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox4.ControlFontBold = False
        Me.XmlTextbox4.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox4.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox4.DesignLabelText = "Label1"
        Me.XmlTextbox4.ForceVisible = False
        Me.XmlTextbox4.LabelWidth = 200
        ' y = 49 = 25 + 24.
        Me.XmlTextbox4.Location = New System.Drawing.Point(0, 49)
        Me.XmlTextbox4.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox4.Name = "XmlTextbox4"
        Me.XmlTextbox4.ShowUnits = True
        Me.XmlTextbox4.Size = New System.Drawing.Size(296, 24)
        Me.XmlTextbox4.TabIndex = 2
        Me.XmlTextbox4.Tag = "LIST:LINK/GiveWayData/OpposedByConflict1Only"
        '
        'XmlTextbox6
        '
        Me.XmlTextbox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox6.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox6.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox6.ControlFontBold = False
        Me.XmlTextbox6.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox6.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox6.DesignLabelText = "Label1"
        Me.XmlTextbox6.ForceVisible = False
        Me.XmlTextbox6.LabelWidth = 200
        ' y = 97 = 25 + 3 x 24.
        Me.XmlTextbox6.Location = New System.Drawing.Point(0, 97)
        Me.XmlTextbox6.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox6.Name = "XmlTextbox6"
        Me.XmlTextbox6.ShowUnits = True
        Me.XmlTextbox6.Size = New System.Drawing.Size(296, 24)
        Me.XmlTextbox6.TabIndex = 4
        Me.XmlTextbox6.Tag = "LIST:LINK/GiveWayData/MaxFlowAtGiveWayUnopposed"
        '
        'XmlTextbox7
        '
        Me.XmlTextbox7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox7.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox7.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox7.ControlFontBold = False
        Me.XmlTextbox7.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox7.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox7.DesignLabelText = "Label1"
        Me.XmlTextbox7.ForceVisible = False
        Me.XmlTextbox7.LabelWidth = 200
        ' y = 121 = 25 + 4 x 24, the last row.
        Me.XmlTextbox7.Location = New System.Drawing.Point(0, 121)
        Me.XmlTextbox7.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox7.Name = "XmlTextbox7"
        Me.XmlTextbox7.ShowUnits = True
        Me.XmlTextbox7.Size = New System.Drawing.Size(296, 24)
        Me.XmlTextbox7.TabIndex = 5
        Me.XmlTextbox7.Tag = "LIST:LINK/GiveWayData/MaxCongestedCapacity"
        '
        'grpGivewayVisibility
        '
        Me.grpGivewayVisibility.AutoSize = True
        Me.grpGivewayVisibility.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpGivewayVisibility.Controls.Add(Me.tblGiveWayVisiblity)
        Me.grpGivewayVisibility.Dock = System.Windows.Forms.DockStyle.Top
        ' y = 99 is the RR67 group's top (3) plus its height (90) plus the bottom margin (3) and
        ' this box's top margin (3).
        Me.grpGivewayVisibility.Location = New System.Drawing.Point(311, 99)
        Me.grpGivewayVisibility.Name = "grpGivewayVisibility"
        ' 118 = 17 + 98 + 3.
        Me.grpGivewayVisibility.Size = New System.Drawing.Size(303, 118)
        Me.grpGivewayVisibility.TabIndex = 102
        Me.grpGivewayVisibility.TabStop = False
        Me.grpGivewayVisibility.Text = "Visibility Correction"
        '
        'tblGiveWayVisiblity
        '
        Me.tblGiveWayVisiblity.AutoSize = True
        Me.tblGiveWayVisiblity.ColumnCount = 1
        Me.tblGiveWayVisiblity.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The visibility rows are: restricted (0), restricted by type (1), by link (2), by traffic
        ' stream (3).
        Me.tblGiveWayVisiblity.Controls.Add(Me.txtLinkVisibilityRestrictedByTrafficStream, 0, 3)
        Me.tblGiveWayVisiblity.Controls.Add(Me.txtLinkVisibilityRestrictedByLink, 0, 2)
        Me.tblGiveWayVisiblity.Controls.Add(Me.cboVisibilityRestrictedByType, 0, 1)
        Me.tblGiveWayVisiblity.Controls.Add(Me.chkLinkVisibilityRestricted, 0, 0)
        Me.tblGiveWayVisiblity.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblGiveWayVisiblity.Location = New System.Drawing.Point(3, 17)
        Me.tblGiveWayVisiblity.Name = "tblGiveWayVisiblity"
        Me.tblGiveWayVisiblity.RowCount = 4
        Me.tblGiveWayVisiblity.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGiveWayVisiblity.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGiveWayVisiblity.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblGiveWayVisiblity.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 297 x 98: 303 - 6 wide, and 25 + 25 + 24 + 24 high.
        Me.tblGiveWayVisiblity.Size = New System.Drawing.Size(297, 98)
        Me.tblGiveWayVisiblity.TabIndex = 82
        '
        'txtLinkVisibilityRestrictedByTrafficStream
        '
        Me.txtLinkVisibilityRestrictedByTrafficStream.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkVisibilityRestrictedByTrafficStream.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkVisibilityRestrictedByTrafficStream.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkVisibilityRestrictedByTrafficStream.ControlFontBold = False
        Me.txtLinkVisibilityRestrictedByTrafficStream.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkVisibilityRestrictedByTrafficStream.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkVisibilityRestrictedByTrafficStream.DesignLabelText = "Label1"
        Me.txtLinkVisibilityRestrictedByTrafficStream.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLinkVisibilityRestrictedByTrafficStream.ForceVisible = False
        ' All four visibility fields use LabelWidth 220, the same value as the three RR67 fields
        ' above them in the right-hand column.
        Me.txtLinkVisibilityRestrictedByTrafficStream.LabelWidth = 220
        ' y = 74 = 25 + 25 + 24.
        Me.txtLinkVisibilityRestrictedByTrafficStream.Location = New System.Drawing.Point(0, 74)
        Me.txtLinkVisibilityRestrictedByTrafficStream.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkVisibilityRestrictedByTrafficStream.Name = "txtLinkVisibilityRestrictedByTrafficStream"
        Me.txtLinkVisibilityRestrictedByTrafficStream.ShowUnits = True
        Me.txtLinkVisibilityRestrictedByTrafficStream.Size = New System.Drawing.Size(297, 24)
        Me.txtLinkVisibilityRestrictedByTrafficStream.TabIndex = 3
        Me.txtLinkVisibilityRestrictedByTrafficStream.Tag = "LIST:LINK/GiveWayData/VisibilityRestrictedByTrafficStream"
        '
        'txtLinkVisibilityRestrictedByLink
        '
        Me.txtLinkVisibilityRestrictedByLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkVisibilityRestrictedByLink.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkVisibilityRestrictedByLink.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkVisibilityRestrictedByLink.ControlFontBold = False
        Me.txtLinkVisibilityRestrictedByLink.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkVisibilityRestrictedByLink.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkVisibilityRestrictedByLink.DesignLabelText = "Label1"
        Me.txtLinkVisibilityRestrictedByLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLinkVisibilityRestrictedByLink.ForceVisible = False
        Me.txtLinkVisibilityRestrictedByLink.LabelWidth = 220
        ' y = 50 = 25 + 25.
        Me.txtLinkVisibilityRestrictedByLink.Location = New System.Drawing.Point(0, 50)
        Me.txtLinkVisibilityRestrictedByLink.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkVisibilityRestrictedByLink.Name = "txtLinkVisibilityRestrictedByLink"
        Me.txtLinkVisibilityRestrictedByLink.ShowUnits = True
        Me.txtLinkVisibilityRestrictedByLink.Size = New System.Drawing.Size(297, 24)
        Me.txtLinkVisibilityRestrictedByLink.TabIndex = 2
        Me.txtLinkVisibilityRestrictedByLink.Tag = "LIST:LINK/GiveWayData/VisibilityRestrictedByLink"
        '
        'cboVisibilityRestrictedByType
        '
        Me.cboVisibilityRestrictedByType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboVisibilityRestrictedByType.BackColor = System.Drawing.Color.Transparent
        Me.cboVisibilityRestrictedByType.ControlBackColor = System.Drawing.Color.Transparent
        Me.cboVisibilityRestrictedByType.ControlFontBold = False
        Me.cboVisibilityRestrictedByType.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.cboVisibilityRestrictedByType.ControlForeColor = System.Drawing.Color.Black
        Me.cboVisibilityRestrictedByType.DesignLabelText = "Label1"
        Me.cboVisibilityRestrictedByType.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboVisibilityRestrictedByType.ForceVisible = False
        Me.cboVisibilityRestrictedByType.LabelWidth = 220
        ' y = 25, under the visibility check box.
        Me.cboVisibilityRestrictedByType.Location = New System.Drawing.Point(0, 25)
        Me.cboVisibilityRestrictedByType.Margin = New System.Windows.Forms.Padding(0)
        Me.cboVisibilityRestrictedByType.Name = "cboVisibilityRestrictedByType"
        Me.cboVisibilityRestrictedByType.ShowUnits = True
        Me.cboVisibilityRestrictedByType.Size = New System.Drawing.Size(297, 25)
        Me.cboVisibilityRestrictedByType.TabIndex = 1
        ' The dropdown names VisibilityRestrictedBy. The by-link and by-traffic-stream boxes
        ' follow below it.
        Me.cboVisibilityRestrictedByType.Tag = "LIST:LINK/GiveWayData/VisibilityRestrictedBy"
        '
        'chkLinkVisibilityRestricted
        '
        Me.chkLinkVisibilityRestricted.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkVisibilityRestricted.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkVisibilityRestricted.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkVisibilityRestricted.ControlFontBold = False
        Me.chkLinkVisibilityRestricted.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkVisibilityRestricted.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkVisibilityRestricted.DesignLabelText = "Label1"
        Me.chkLinkVisibilityRestricted.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkVisibilityRestricted.ForceVisible = False
        Me.chkLinkVisibilityRestricted.LabelWidth = 220
        Me.chkLinkVisibilityRestricted.Location = New System.Drawing.Point(0, 0)
        Me.chkLinkVisibilityRestricted.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkVisibilityRestricted.Name = "chkLinkVisibilityRestricted"
        Me.chkLinkVisibilityRestricted.ShowUnits = True
        Me.chkLinkVisibilityRestricted.Size = New System.Drawing.Size(297, 25)
        Me.chkLinkVisibilityRestricted.TabIndex = 0
        Me.chkLinkVisibilityRestricted.Tag = "LIST:LINK/GiveWayData/VisibilityRestricted"
        '
        'grpGivewayGeneral
        '
        Me.grpGivewayGeneral.AutoSize = True
        Me.grpGivewayGeneral.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpGivewayGeneral.Controls.Add(Me.tblGivewayRR67)
        Me.grpGivewayGeneral.Dock = System.Windows.Forms.DockStyle.Top
        ' (311, 3): column 1 starts at 308, plus the margin.
        Me.grpGivewayGeneral.Location = New System.Drawing.Point(311, 3)
        Me.grpGivewayGeneral.Name = "grpGivewayGeneral"
        ' 90 = 17 (table offset) + 70 (table height) + 3 (bottom padding).
        Me.grpGivewayGeneral.Size = New System.Drawing.Size(303, 90)
        Me.grpGivewayGeneral.TabIndex = 101
        Me.grpGivewayGeneral.TabStop = False
        Me.grpGivewayGeneral.Text = "Step Wise Opposed Right Turn Model"
        '
        'tblGivewayRR67
        '
        Me.tblGivewayRR67.AutoSize = True
        Me.tblGivewayRR67.ColumnCount = 1
        ' A single column with a 50% style. As the only percentage column it takes the whole
        ' width, 297 px.
        Me.tblGivewayRR67.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblGivewayRR67.Controls.Add(Me.txtLinkTurnRadius, 0, 2)
        Me.tblGivewayRR67.Controls.Add(Me.txtLinkNumStorageSpaces, 0, 1)
        Me.tblGivewayRR67.Controls.Add(Me.chkLinkUseRR67, 0, 0)
        Me.tblGivewayRR67.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblGivewayRR67.Location = New System.Drawing.Point(3, 17)
        Me.tblGivewayRR67.Name = "tblGivewayRR67"
        Me.tblGivewayRR67.RowCount = 3
        ' Of the 70 px table, row 2 takes a fixed 20 px and the remaining 50 px is split evenly,
        ' 25 px each. That places the rows at y = 0, 25 and 50.
        Me.tblGivewayRR67.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblGivewayRR67.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblGivewayRR67.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblGivewayRR67.Size = New System.Drawing.Size(297, 70)
        Me.tblGivewayRR67.TabIndex = 82
        '
        'txtLinkTurnRadius
        '
        Me.txtLinkTurnRadius.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkTurnRadius.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkTurnRadius.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkTurnRadius.ControlFontBold = False
        Me.txtLinkTurnRadius.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkTurnRadius.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkTurnRadius.DesignLabelText = "Label1"
        Me.txtLinkTurnRadius.ForceVisible = False
        ' LabelWidth 220, the same as the check box and storage spaces field above it.
        Me.txtLinkTurnRadius.LabelWidth = 220
        Me.txtLinkTurnRadius.Location = New System.Drawing.Point(0, 50)
        Me.txtLinkTurnRadius.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkTurnRadius.Name = "txtLinkTurnRadius"
        Me.txtLinkTurnRadius.ShowUnits = True
        Me.txtLinkTurnRadius.Size = New System.Drawing.Size(297, 24)
        Me.txtLinkTurnRadius.TabIndex = 2
        Me.txtLinkTurnRadius.Tag = "LIST:LINK/GiveWayData/RadiusOfTurn"
        '
        'txtLinkNumStorageSpaces
        '
        Me.txtLinkNumStorageSpaces.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkNumStorageSpaces.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkNumStorageSpaces.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkNumStorageSpaces.ControlFontBold = False
        Me.txtLinkNumStorageSpaces.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkNumStorageSpaces.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkNumStorageSpaces.DesignLabelText = "Label1"
        Me.txtLinkNumStorageSpaces.ForceVisible = False
        Me.txtLinkNumStorageSpaces.LabelWidth = 220
        ' y = 25, under the check box.
        Me.txtLinkNumStorageSpaces.Location = New System.Drawing.Point(0, 25)
        Me.txtLinkNumStorageSpaces.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLinkNumStorageSpaces.Name = "txtLinkNumStorageSpaces"
        Me.txtLinkNumStorageSpaces.ShowUnits = True
        Me.txtLinkNumStorageSpaces.Size = New System.Drawing.Size(297, 24)
        Me.txtLinkNumStorageSpaces.TabIndex = 1
        Me.txtLinkNumStorageSpaces.Tag = "LIST:LINK/GiveWayData/NumberOfStorageSpaces"
        '
        'chkLinkUseRR67
        '
        Me.chkLinkUseRR67.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkLinkUseRR67.BackColor = System.Drawing.Color.Transparent
        Me.chkLinkUseRR67.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLinkUseRR67.ControlFontBold = False
        Me.chkLinkUseRR67.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLinkUseRR67.ControlForeColor = System.Drawing.Color.Black
        Me.chkLinkUseRR67.DesignLabelText = "Label1"
        Me.chkLinkUseRR67.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLinkUseRR67.ForceVisible = False
        Me.chkLinkUseRR67.LabelWidth = 220
        Me.chkLinkUseRR67.Location = New System.Drawing.Point(0, 0)
        Me.chkLinkUseRR67.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLinkUseRR67.Name = "chkLinkUseRR67"
        Me.chkLinkUseRR67.ShowUnits = True
        Me.chkLinkUseRR67.Size = New System.Drawing.Size(297, 25)
        Me.chkLinkUseRR67.TabIndex = 0
        ' This binds GiveWayData/UseRR67, which is not the same field as the LINK/UseRR67 check
        ' box on the Link tab.
        Me.chkLinkUseRR67.Tag = "LIST:LINK/GiveWayData/UseRR67"
        '
        'tabConflicts
        '
        Me.tabConflicts.Controls.Add(Me.TableLayoutPanel5)
        Me.tabConflicts.Location = New System.Drawing.Point(4, 22)
        Me.tabConflicts.Name = "tabConflicts"
        Me.tabConflicts.Padding = New System.Windows.Forms.Padding(3)
        ' 623 x 227, the same size as the General sub-page.
        Me.tabConflicts.Size = New System.Drawing.Size(623, 227)
        Me.tabConflicts.TabIndex = 3
        Me.tabConflicts.Text = "Conflicts"
        Me.tabConflicts.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 3
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 46.25!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 53.75!))
        ' The two percentage columns share what the fixed 262 px column leaves: 617 - 262 = 355
        ' px. That is split 46.25% / 53.75%, about 164 / 191 px.
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 262.0!))
        ' The buttons fill row 1 in columns 0 and 1, and the grid takes row 0 across all three
        ' columns.
        Me.TableLayoutPanel5.Controls.Add(Me.btnAddConflict, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.btnDelConflict, 1, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.dgvConflicts, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The button row is fixed at 34 px, so the bottom-anchored buttons sit at y = 221 - 34 + 3
        ' = 190.
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        ' 617 x 221: 623 - 6 and 227 - 6.
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(617, 221)
        Me.TableLayoutPanel5.TabIndex = 62
        '
        'btnAddConflict
        '
        Me.btnAddConflict.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddConflict.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddConflict.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddConflict.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddConflict.Location = New System.Drawing.Point(3, 190)
        Me.btnAddConflict.Name = "btnAddConflict"
        ' 121 x 28. In the 34 px row this leaves 3 px above and below.
        Me.btnAddConflict.Size = New System.Drawing.Size(121, 28)
        ' Tab order in this table is grid (65), Add (74), Delete (75).
        Me.btnAddConflict.TabIndex = 74
        ' Clicking runs ShowGiveWayConflicts through Handles btnAddConflict.Click. Unlike the lane
        ' and flare buttons, it calls CreateSingleNode rather than CreateNodesWithPrompt.
        Me.btnAddConflict.Text = "Add New Conflict"
        Me.btnAddConflict.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddConflict.UseVisualStyleBackColor = True
        '
        'btnDelConflict
        '
        Me.btnDelConflict.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelConflict.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelConflict.Image = GuiResources.UiResources.AddTableHS
        Me.btnDelConflict.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' x = 167 is the roughly 164 px first column plus a 3 px margin.
        Me.btnDelConflict.Location = New System.Drawing.Point(167, 190)
        Me.btnDelConflict.Name = "btnDelConflict"
        ' 153 x 28, 32 px wider than the Add button.
        Me.btnDelConflict.Size = New System.Drawing.Size(153, 28)
        Me.btnDelConflict.TabIndex = 75
        ' Clicking runs OpenConflictItem through Handles btnDelConflict.Click. That handler reads
        ' the selected LinkGiveWayDataConflict from the data file, not a row of this grid
        ' directly.
        Me.btnDelConflict.Text = "Delete Selected Conflict"
        Me.btnDelConflict.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelConflict.UseVisualStyleBackColor = True
        '
        'dgvConflicts
        '
        Me.dgvConflicts.AllowProgramUpdates = True
        Me.dgvConflicts.AllowShowTotalRow = True
        ' The conflicts grid spans all three columns above the buttons.
        Me.TableLayoutPanel5.SetColumnSpan(Me.dgvConflicts, 3)
        Me.dgvConflicts.DisplayBreadcrumb = True
        Me.dgvConflicts.DisplayBreadcrumbDepth = 0
        Me.dgvConflicts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConflicts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvConflicts.IncludeTotalsInCopyPaste = True
        Me.dgvConflicts.Location = New System.Drawing.Point(3, 3)
        Me.dgvConflicts.Name = "dgvConflicts"
        ' 611 x 181: 617 - 6 wide, and the 221 - 34 = 187 px row less 6.
        Me.dgvConflicts.Size = New System.Drawing.Size(611, 181)
        Me.dgvConflicts.TabIndex = 65
        Me.dgvConflicts.TableMode = False
        '
        'lblNotGiveWay2
        '
        Me.lblNotGiveWay2.Dock = System.Windows.Forms.DockStyle.Fill
        ' 11.25 pt, the same as lblNotSignalled.
        Me.lblNotGiveWay2.Font = New System.Drawing.Font("Tahoma", 11.25!)
        Me.lblNotGiveWay2.Location = New System.Drawing.Point(0, 0)
        Me.lblNotGiveWay2.Name = "lblNotGiveWay2"
        Me.lblNotGiveWay2.Size = New System.Drawing.Size(631, 253)
        Me.lblNotGiveWay2.TabIndex = 0
        Me.lblNotGiveWay2.Text = "Link is not Give Way"
        Me.lblNotGiveWay2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabFlares
        '
        Me.tabFlares.Controls.Add(Me.tblFlares)
        Me.tabFlares.Location = New System.Drawing.Point(4, 22)
        Me.tabFlares.Name = "tabFlares"
        ' 637 x 259, the page size shared by every main page.
        Me.tabFlares.Size = New System.Drawing.Size(637, 259)
        Me.tabFlares.TabIndex = 5
        ' SelectTabForItem opens this page for LinkFlaresCollection and LinkFlaresFlare items.
        Me.tabFlares.Text = "Flares"
        Me.tabFlares.UseVisualStyleBackColor = True
        '
        'tblFlares
        '
        Me.tblFlares.ColumnCount = 3
        ' Three auto-size columns. The first two take their widths from the Create and Delete
        ' buttons.
        Me.tblFlares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tblFlares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.tblFlares.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        ' Row 1 holds the two buttons and row 0 holds the grid.
        Me.tblFlares.Controls.Add(Me.btnAddFlare, 0, 1)
        Me.tblFlares.Controls.Add(Me.dgvFlares, 0, 0)
        Me.tblFlares.Controls.Add(Me.btnDelFlare, 1, 1)
        Me.tblFlares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblFlares.Location = New System.Drawing.Point(0, 0)
        Me.tblFlares.Name = "tblFlares"
        Me.tblFlares.RowCount = 3
        Me.tblFlares.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblFlares.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblFlares.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblFlares.Size = New System.Drawing.Size(637, 259)
        Me.tblFlares.TabIndex = 0
        '
        'btnAddFlare
        '
        Me.btnAddFlare.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddFlare.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddFlare.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddFlare.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' (3, 226), the same position as btnAddLanes on the Lanes page.
        Me.btnAddFlare.Location = New System.Drawing.Point(3, 226)
        Me.btnAddFlare.Name = "btnAddFlare"
        ' 143 x 29. Column 0 is 3 + 143 + 3 = 149 px, which places btnDelFlare at x = 152.
        Me.btnAddFlare.Size = New System.Drawing.Size(143, 29)
        ' Tab order within tblFlares: grid (0), Create (70), Delete (73).
        Me.btnAddFlare.TabIndex = 70
        ' Clicking runs ShowFlares through Handles btnAddFlare.Click, with the translated text
        ' "Flares" passed to CreateNodesWithPrompt.
        Me.btnAddFlare.Text = "Create New Flares... "
        Me.btnAddFlare.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddFlare.UseVisualStyleBackColor = True
        '
        'dgvFlares
        '
        Me.dgvFlares.AllowProgramUpdates = True
        Me.dgvFlares.AllowShowTotalRow = True
        ' The flares grid spans all three auto-sized columns, and the two buttons sit side by side
        ' beneath it.
        Me.tblFlares.SetColumnSpan(Me.dgvFlares, 3)
        Me.dgvFlares.DisplayBreadcrumb = True
        Me.dgvFlares.DisplayBreadcrumbDepth = 0
        Me.dgvFlares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlares.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvFlares.IncludeTotalsInCopyPaste = True
        Me.dgvFlares.Location = New System.Drawing.Point(3, 3)
        Me.dgvFlares.Name = "dgvFlares"
        ' 631 x 217, the same grid bounds as dgvLanes.
        Me.dgvFlares.Size = New System.Drawing.Size(631, 217)
        Me.dgvFlares.TabIndex = 0
        Me.dgvFlares.TableMode = False
        '
        'btnDelFlare
        '
        Me.btnDelFlare.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelFlare.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelFlare.Image = GuiResources.UiResources.AddTableHS
        Me.btnDelFlare.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        ' (152, 226), right of the Create button's 149 px column.
        Me.btnDelFlare.Location = New System.Drawing.Point(152, 226)
        Me.btnDelFlare.Name = "btnDelFlare"
        Me.btnDelFlare.Size = New System.Drawing.Size(109, 29)
        Me.btnDelFlare.TabIndex = 73
        ' Clicking runs OpenFlareItem, which looks up the selected LinkFlaresFlare in the data
        ' file before it decides whether to delete anything.
        Me.btnDelFlare.Text = "Delete Flare... "
        Me.btnDelFlare.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelFlare.UseVisualStyleBackColor = True
        '
        'tabSharedStoplines
        '
        Me.tabSharedStoplines.Controls.Add(Me.txtLinkMajorLink)
        Me.tabSharedStoplines.Controls.Add(Me.chkIsMinorShared)
        Me.tabSharedStoplines.Controls.Add(Me.picHelp)
        Me.tabSharedStoplines.Controls.Add(Me.ListView1)
        Me.tabSharedStoplines.Controls.Add(Me.lblLinksSharingStopline)
        Me.tabSharedStoplines.Controls.Add(Me.chkIsMajorLink)
        Me.tabSharedStoplines.Controls.Add(Me.lblSharedInfo)
        ' These controls are placed by fixed Location with the default top-left anchoring and no
        ' table, so they neither move nor stretch when the form is resized.
        Me.tabSharedStoplines.Location = New System.Drawing.Point(4, 22)
        Me.tabSharedStoplines.Name = "tabSharedStoplines"
        Me.tabSharedStoplines.Size = New System.Drawing.Size(637, 259)
        Me.tabSharedStoplines.TabIndex = 7
        Me.tabSharedStoplines.Text = "Shared Stoplines"
        Me.tabSharedStoplines.UseVisualStyleBackColor = True
        '
        'txtLinkMajorLink
        '
        Me.txtLinkMajorLink.BackColor = System.Drawing.Color.Transparent
        Me.txtLinkMajorLink.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLinkMajorLink.ControlFontBold = False
        Me.txtLinkMajorLink.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLinkMajorLink.ControlForeColor = System.Drawing.Color.Black
        Me.txtLinkMajorLink.DesignLabelText = "Label1"
        Me.txtLinkMajorLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLinkMajorLink.ForceVisible = False
        ' Both XML fields on this page use LabelWidth 150.
        Me.txtLinkMajorLink.LabelWidth = 150
        ' At (12, 42) and 278 px wide, the field spans x = 12 to 290.
        Me.txtLinkMajorLink.Location = New System.Drawing.Point(12, 42)
        Me.txtLinkMajorLink.Name = "txtLinkMajorLink"
        ' This is the only field on the tab that hides its units.
        Me.txtLinkMajorLink.ShowUnits = False
        Me.txtLinkMajorLink.Size = New System.Drawing.Size(278, 24)
        ' TabIndex 73 here against 72 on chkIsMinorShared, so the minor-shared flag is reached
        ' first.
        Me.txtLinkMajorLink.TabIndex = 73
        ' MajorLink is held directly under LINK, not in a sub-element.
        Me.txtLinkMajorLink.Tag = "LIST:LINK/MajorLink"
        '
        'chkIsMinorShared
        '
        Me.chkIsMinorShared.BackColor = System.Drawing.Color.Transparent
        Me.chkIsMinorShared.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkIsMinorShared.ControlFontBold = False
        Me.chkIsMinorShared.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkIsMinorShared.ControlForeColor = System.Drawing.Color.Black
        Me.chkIsMinorShared.DesignLabelText = "Label1"
        Me.chkIsMinorShared.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIsMinorShared.ForceVisible = False
        Me.chkIsMinorShared.LabelWidth = 150
        ' (12, 17). This is the top control on the page, 33 px tall.
        Me.chkIsMinorShared.Location = New System.Drawing.Point(12, 17)
        Me.chkIsMinorShared.Name = "chkIsMinorShared"
        Me.chkIsMinorShared.ShowUnits = True
        Me.chkIsMinorShared.Size = New System.Drawing.Size(278, 33)
        Me.chkIsMinorShared.TabIndex = 72
        Me.chkIsMinorShared.Tag = "LIST:LINK/IsMinorShared"
        '
        'picHelp
        '
        Me.picHelp.Image = GuiResources.UiResources.pic_question_mark_shadow
        ' At (15, 85) with a 16 px image, the icon ends at x = 31, 6 px left of lblSharedInfo at x
        ' = 37 on the same line.
        Me.picHelp.Location = New System.Drawing.Point(15, 85)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.Size = New System.Drawing.Size(16, 16)
        ' With AutoSize the picture box takes the size of its image, whatever Size is set below.
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHelp.TabIndex = 5
        ' TabStop False keeps the icon out of the Tab order.
        Me.picHelp.TabStop = False
        '
        'ListView1
        '
        Me.ListView1.Enabled = False
        Me.ListView1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x = 251 is 3 px right of the label's end at 12 + 236 = 248, on the same y = 161.
        Me.ListView1.Location = New System.Drawing.Point(251, 161)
        Me.ListView1.Name = "ListView1"
        ' 232 x 75, reaching x = 483 and y = 236.
        Me.ListView1.Size = New System.Drawing.Size(232, 75)
        Me.ListView1.TabIndex = 4
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'lblLinksSharingStopline
        '
        Me.lblLinksSharingStopline.AutoSize = True
        Me.lblLinksSharingStopline.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLinksSharingStopline.Location = New System.Drawing.Point(12, 161)
        Me.lblLinksSharingStopline.Name = "lblLinksSharingStopline"
        Me.lblLinksSharingStopline.Size = New System.Drawing.Size(236, 13)
        Me.lblLinksSharingStopline.TabIndex = 3
        Me.lblLinksSharingStopline.Text = "Links sharing stopline (major link shown in bold):"
        '
        'chkIsMajorLink
        '
        Me.chkIsMajorLink.AutoSize = True
        ' This is a plain CheckBox with no Tag and it is disabled, so the user cannot change it.
        ' Its Checked state changes only from code.
        Me.chkIsMajorLink.Enabled = False
        ' Flat style draws the check box without the 3D border.
        Me.chkIsMajorLink.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        ' (15, 130), under the help text, which ends at 85 + 42 = 127.
        Me.chkIsMajorLink.Location = New System.Drawing.Point(15, 130)
        Me.chkIsMajorLink.Name = "chkIsMajorLink"
        ' 305 x 17, sized to its text by AutoSize.
        Me.chkIsMajorLink.Size = New System.Drawing.Size(305, 17)
        Me.chkIsMajorLink.TabIndex = 1
        Me.chkIsMajorLink.Text = "This link is a major link in a set of shared stoplines"
        Me.chkIsMajorLink.UseVisualStyleBackColor = True
        '
        'lblSharedInfo
        '
        Me.lblSharedInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Navy text sets the help label apart from the default-coloured text elsewhere on the
        ' page.
        Me.lblSharedInfo.ForeColor = System.Drawing.Color.Navy
        Me.lblSharedInfo.Location = New System.Drawing.Point(37, 85)
        Me.lblSharedInfo.Name = "lblSharedInfo"
        ' The label is not AutoSize, so its text wraps within 470 x 42.
        Me.lblSharedInfo.Size = New System.Drawing.Size(470, 42)
        Me.lblSharedInfo.TabIndex = 0
        Me.lblSharedInfo.Text = "[To set up shared stoplines...]"
        '
        'tabResults
        '
        Me.tabResults.Controls.Add(Me.tblResults)
        Me.tabResults.Location = New System.Drawing.Point(4, 22)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.Size = New System.Drawing.Size(637, 259)
        Me.tabResults.TabIndex = 11
        Me.tabResults.Text = "Results"
        ' SelectTabForItem opens this page for VehicleSummaryResults items.
        Me.tabResults.UseVisualStyleBackColor = True
        '
        'tblResults
        '
        Me.tblResults.ColumnCount = 2
        ' Column 0 comes out at 318 px (3 + 312 + 3) and column 1 at 319 px, with grpResults2 at x
        ' = 321.
        Me.tblResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' grpResults2 is in column 1 (right) and grpResults1 in column 0 (left).
        Me.tblResults.Controls.Add(Me.grpResults2, 1, 0)
        Me.tblResults.Controls.Add(Me.grpResults1, 0, 0)
        ' tblResultLinks goes in row 1, column 0, and spans both columns.
        Me.tblResults.Controls.Add(Me.tblResultLinks, 0, 1)
        Me.tblResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblResults.Location = New System.Drawing.Point(0, 0)
        ' A zero margin lets the table fill the page exactly, 637 x 259.
        Me.tblResults.Margin = New System.Windows.Forms.Padding(0)
        Me.tblResults.Name = "tblResults"
        Me.tblResults.RowCount = 2
        ' Row 0 takes all the height not used by the 41 px links row: 259 - 41 = 218 px.
        Me.tblResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The links row is fixed at 41 px, so tblResultLinks starts at 259 - 41 + 3 = 221.
        Me.tblResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 41.0!))
        Me.tblResults.Size = New System.Drawing.Size(637, 259)
        Me.tblResults.TabIndex = 5
        '
        'grpResults2
        '
        Me.grpResults2.AutoSize = True
        Me.grpResults2.Controls.Add(Me.tblResults2)
        Me.grpResults2.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpResults2.Location = New System.Drawing.Point(321, 3)
        Me.grpResults2.Name = "grpResults2"
        ' 160 = 17 + 140 + 3.
        Me.grpResults2.Size = New System.Drawing.Size(313, 160)
        ' TabIndex 1, after grpResults1 at 0, so the left box is tabbed first.
        Me.grpResults2.TabIndex = 1
        Me.grpResults2.TabStop = False
        ' Both result boxes carry the same caption, Results.
        Me.grpResults2.Text = "Results"
        '
        'tblResults2
        '
        Me.tblResults2.AutoSize = True
        Me.tblResults2.ColumnCount = 1
        Me.tblResults2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' From top to bottom the rows are: mean delay per PCU, mean max queue, utilised storage,
        ' weighted cost of delay, weighted cost of stops, performance index.
        Me.tblResults2.Controls.Add(Me.XmlTextbox8, 0, 5)
        Me.tblResults2.Controls.Add(Me.XmlTextbox9, 0, 0)
        Me.tblResults2.Controls.Add(Me.XmlTextbox10, 0, 4)
        Me.tblResults2.Controls.Add(Me.XmlTextbox19, 0, 1)
        Me.tblResults2.Controls.Add(Me.XmlTextbox11, 0, 2)
        Me.tblResults2.Controls.Add(Me.XmlTextbox12, 0, 3)
        Me.tblResults2.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblResults2.Location = New System.Drawing.Point(3, 17)
        Me.tblResults2.Name = "tblResults2"
        ' Six rows: five auto rows of 24 px and a fixed 20 px last row, so the table is 5 x 24 +
        ' 20 = 140 px.
        Me.tblResults2.RowCount = 6
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblResults2.Size = New System.Drawing.Size(307, 140)
        Me.tblResults2.TabIndex = 5
        '
        'XmlTextbox8
        '
        Me.XmlTextbox8.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox8.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox8.ControlFontBold = False
        Me.XmlTextbox8.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox8.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox8.DesignLabelText = "Label1"
        ' This is the only result field docked Top instead of anchored. In its cell that also
        ' stretches it across the full width.
        Me.XmlTextbox8.Dock = System.Windows.Forms.DockStyle.Top
        Me.XmlTextbox8.ForceVisible = False
        Me.XmlTextbox8.LabelWidth = 220
        ' y = 120 = 5 x 24.
        Me.XmlTextbox8.Location = New System.Drawing.Point(0, 120)
        Me.XmlTextbox8.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox8.Name = "XmlTextbox8"
        Me.XmlTextbox8.ShowUnits = True
        Me.XmlTextbox8.Size = New System.Drawing.Size(307, 24)
        ' In this table TabIndex follows row order, from 0 to 5.
        Me.XmlTextbox8.TabIndex = 5
        ' The binding reads the predicate [@TimeSegment='1'] as the file's current time segment,
        ' so these result boxes show the segment picked in the main window.
        Me.XmlTextbox8.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/PerformanceIndex"
        '
        'XmlTextbox9
        '
        Me.XmlTextbox9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox9.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox9.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox9.ControlFontBold = False
        Me.XmlTextbox9.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox9.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox9.DesignLabelText = "Label1"
        Me.XmlTextbox9.ForceVisible = False
        Me.XmlTextbox9.LabelWidth = 220
        Me.XmlTextbox9.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox9.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox9.Name = "XmlTextbox9"
        Me.XmlTextbox9.ShowUnits = True
        Me.XmlTextbox9.Size = New System.Drawing.Size(307, 24)
        Me.XmlTextbox9.TabIndex = 0
        Me.XmlTextbox9.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/MeanDelayPerPCU"
        '
        'XmlTextbox10
        '
        Me.XmlTextbox10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox10.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox10.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox10.ControlFontBold = False
        Me.XmlTextbox10.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox10.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox10.DesignLabelText = "Label1"
        Me.XmlTextbox10.ForceVisible = False
        Me.XmlTextbox10.LabelWidth = 220
        ' y = 96 = 4 x 24.
        Me.XmlTextbox10.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox10.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox10.Name = "XmlTextbox10"
        Me.XmlTextbox10.ShowUnits = True
        Me.XmlTextbox10.Size = New System.Drawing.Size(307, 24)
        Me.XmlTextbox10.TabIndex = 4
        ' All six fields in this table read values from VehicleSummary under the same Results
        ' element.
        Me.XmlTextbox10.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/WeightedCostOfStops"
        '
        'XmlTextbox19
        '
        Me.XmlTextbox19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox19.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox19.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox19.ControlFontBold = False
        Me.XmlTextbox19.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox19.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox19.DesignLabelText = "Label1"
        Me.XmlTextbox19.ForceVisible = False
        Me.XmlTextbox19.LabelWidth = 220
        ' y = 24.
        Me.XmlTextbox19.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox19.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox19.Name = "XmlTextbox19"
        Me.XmlTextbox19.ShowUnits = True
        Me.XmlTextbox19.Size = New System.Drawing.Size(307, 24)
        Me.XmlTextbox19.TabIndex = 1
        Me.XmlTextbox19.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/MeanMaxQueue"
        '
        'XmlTextbox11
        '
        Me.XmlTextbox11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox11.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox11.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox11.ControlFontBold = False
        Me.XmlTextbox11.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox11.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox11.DesignLabelText = "Label1"
        Me.XmlTextbox11.ForceVisible = False
        Me.XmlTextbox11.LabelWidth = 220
        ' y = 48 = 2 x 24.
        Me.XmlTextbox11.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox11.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox11.Name = "XmlTextbox11"
        Me.XmlTextbox11.ShowUnits = True
        Me.XmlTextbox11.Size = New System.Drawing.Size(307, 24)
        Me.XmlTextbox11.TabIndex = 2
        Me.XmlTextbox11.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/UtilisedStorage"
        '
        'XmlTextbox12
        '
        Me.XmlTextbox12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox12.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox12.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox12.ControlFontBold = False
        Me.XmlTextbox12.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox12.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox12.DesignLabelText = "Label1"
        Me.XmlTextbox12.ForceVisible = False
        Me.XmlTextbox12.LabelWidth = 220
        ' y = 72 = 3 x 24.
        Me.XmlTextbox12.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox12.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox12.Name = "XmlTextbox12"
        Me.XmlTextbox12.ShowUnits = True
        Me.XmlTextbox12.Size = New System.Drawing.Size(307, 24)
        Me.XmlTextbox12.TabIndex = 3
        Me.XmlTextbox12.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/WeightedCostOfDelay"
        '
        'grpResults1
        '
        Me.grpResults1.AutoSize = True
        Me.grpResults1.Controls.Add(Me.tblResults1)
        Me.grpResults1.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpResults1.Location = New System.Drawing.Point(3, 3)
        Me.grpResults1.Name = "grpResults1"
        ' 164 = 17 + 144 + 3.
        Me.grpResults1.Size = New System.Drawing.Size(312, 164)
        Me.grpResults1.TabIndex = 0
        Me.grpResults1.TabStop = False
        Me.grpResults1.Text = "Results"
        '
        'tblResults1
        '
        Me.tblResults1.AutoSize = True
        Me.tblResults1.ColumnCount = 1
        Me.tblResults1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ' The rows are: signalled LoS, degree of saturation, practical reserve capacity,
        ' calculated flow entering, calculated saturation flow, actual green. Row 6 is empty.
        Me.tblResults1.Controls.Add(Me.XmlTextbox22, 0, 0)
        Me.tblResults1.Controls.Add(Me.XmlTextbox24, 0, 1)
        Me.tblResults1.Controls.Add(Me.XmlTextbox25, 0, 5)
        Me.tblResults1.Controls.Add(Me.XmlTextbox26, 0, 2)
        Me.tblResults1.Controls.Add(Me.XmlTextbox27, 0, 4)
        Me.tblResults1.Controls.Add(Me.XmlTextbox28, 0, 3)
        Me.tblResults1.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblResults1.Location = New System.Drawing.Point(3, 17)
        Me.tblResults1.Name = "tblResults1"
        ' Seven auto-size rows, six of them used. The empty row adds no height.
        Me.tblResults1.RowCount = 7
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        ' 306 x 144: 312 - 6 wide, and 6 x 24 high.
        Me.tblResults1.Size = New System.Drawing.Size(306, 144)
        Me.tblResults1.TabIndex = 12
        '
        'XmlTextbox22
        '
        Me.XmlTextbox22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox22.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox22.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox22.ControlFontBold = False
        Me.XmlTextbox22.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox22.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox22.DesignLabelText = "Label1"
        Me.XmlTextbox22.ForceVisible = False
        ' All twelve fields in the two result tables use LabelWidth 220.
        Me.XmlTextbox22.LabelWidth = 220
        Me.XmlTextbox22.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox22.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox22.Name = "XmlTextbox22"
        Me.XmlTextbox22.ShowUnits = True
        Me.XmlTextbox22.Size = New System.Drawing.Size(306, 24)
        ' TabIndex here runs from 5 to 10 in row order, from the top to the bottom.
        Me.XmlTextbox22.TabIndex = 5
        Me.XmlTextbox22.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/SignalledLoS"
        '
        'XmlTextbox24
        '
        Me.XmlTextbox24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox24.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox24.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox24.ControlFontBold = False
        Me.XmlTextbox24.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox24.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox24.DesignLabelText = "Label1"
        Me.XmlTextbox24.ForceVisible = False
        Me.XmlTextbox24.LabelWidth = 220
        ' y = 24.
        Me.XmlTextbox24.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox24.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox24.Name = "XmlTextbox24"
        Me.XmlTextbox24.ShowUnits = True
        Me.XmlTextbox24.Size = New System.Drawing.Size(306, 24)
        Me.XmlTextbox24.TabIndex = 6
        Me.XmlTextbox24.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/DegreeOfSaturation"
        '
        'XmlTextbox25
        '
        Me.XmlTextbox25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox25.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox25.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox25.ControlFontBold = False
        Me.XmlTextbox25.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox25.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox25.DesignLabelText = "Label1"
        Me.XmlTextbox25.ForceVisible = False
        Me.XmlTextbox25.LabelWidth = 220
        ' y = 120 = 5 x 24.
        Me.XmlTextbox25.Location = New System.Drawing.Point(0, 120)
        Me.XmlTextbox25.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox25.Name = "XmlTextbox25"
        Me.XmlTextbox25.ShowUnits = True
        Me.XmlTextbox25.Size = New System.Drawing.Size(306, 24)
        Me.XmlTextbox25.TabIndex = 10
        ' ActualGreen is in the last used row.
        Me.XmlTextbox25.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/ActualGreen"
        '
        'XmlTextbox26
        '
        Me.XmlTextbox26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox26.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox26.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox26.ControlFontBold = False
        Me.XmlTextbox26.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox26.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox26.DesignLabelText = "Label1"
        Me.XmlTextbox26.ForceVisible = False
        Me.XmlTextbox26.LabelWidth = 220
        ' y = 48.
        Me.XmlTextbox26.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox26.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox26.Name = "XmlTextbox26"
        Me.XmlTextbox26.ShowUnits = True
        Me.XmlTextbox26.Size = New System.Drawing.Size(306, 24)
        Me.XmlTextbox26.TabIndex = 7
        Me.XmlTextbox26.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/PracticalReserveCapacity"
        '
        'XmlTextbox27
        '
        Me.XmlTextbox27.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox27.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox27.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox27.ControlFontBold = False
        Me.XmlTextbox27.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox27.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox27.DesignLabelText = "Label1"
        Me.XmlTextbox27.ForceVisible = False
        Me.XmlTextbox27.LabelWidth = 220
        ' y = 96.
        Me.XmlTextbox27.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox27.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox27.Name = "XmlTextbox27"
        Me.XmlTextbox27.ShowUnits = True
        Me.XmlTextbox27.Size = New System.Drawing.Size(306, 24)
        Me.XmlTextbox27.TabIndex = 9
        Me.XmlTextbox27.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/CalculatedSatFlow"
        '
        'XmlTextbox28
        '
        Me.XmlTextbox28.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox28.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox28.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox28.ControlFontBold = False
        Me.XmlTextbox28.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox28.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox28.DesignLabelText = "Label1"
        Me.XmlTextbox28.ForceVisible = False
        Me.XmlTextbox28.LabelWidth = 220
        ' y = 72.
        Me.XmlTextbox28.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox28.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox28.Name = "XmlTextbox28"
        Me.XmlTextbox28.ShowUnits = True
        Me.XmlTextbox28.Size = New System.Drawing.Size(306, 24)
        Me.XmlTextbox28.TabIndex = 8
        Me.XmlTextbox28.Tag = "LIST:LINK/Results[@TimeSegment='1']/VehicleSummary/CalculatedFlowEnteringLTS"
        '
        'tblResultLinks
        '
        Me.tblResultLinks.ColumnCount = 3
        ' The links table spans both result columns so the six links run the full width.
        Me.tblResults.SetColumnSpan(Me.tblResultLinks, 2)
        ' The two percentage columns share 631 - 251 = 380 px at 16/33 and 17/33, about 184 and
        ' 196 px. The second column starts near x = 184 (links at x = 187), and the fixed column
        ' starts near x = 380.
        Me.tblResultLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 48.48485!))
        Me.tblResultLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 51.51515!))
        Me.tblResultLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 251.0!))
        ' Row 0 holds Flows And Signals, Queues And Blocking and Flare. Row 1 holds Stops And
        ' Delays, Journey Times and Advanced.
        Me.tblResultLinks.Controls.Add(Me.lnkFlowsAndSignals, 0, 0)
        Me.tblResultLinks.Controls.Add(Me.lnkStopsAndDelays, 0, 1)
        Me.tblResultLinks.Controls.Add(Me.lnkAdvanced, 2, 1)
        Me.tblResultLinks.Controls.Add(Me.lnkFlare, 2, 0)
        Me.tblResultLinks.Controls.Add(Me.lnkJourneyTimes, 1, 1)
        Me.tblResultLinks.Controls.Add(Me.lnkQueuesAndBlocking, 1, 0)
        Me.tblResultLinks.Dock = System.Windows.Forms.DockStyle.Fill
        ' y = 221 is the links row start at 218, plus 3.
        Me.tblResultLinks.Location = New System.Drawing.Point(3, 221)
        Me.tblResultLinks.Name = "tblResultLinks"
        Me.tblResultLinks.RowCount = 2
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 17.0!))
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        ' 631 x 35: 637 - 6 and 41 - 6.
        Me.tblResultLinks.Size = New System.Drawing.Size(631, 35)
        Me.tblResultLinks.TabIndex = 2
        '
        'lnkFlowsAndSignals
        '
        Me.lnkFlowsAndSignals.AutoSize = True
        Me.lnkFlowsAndSignals.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkFlowsAndSignals.Location = New System.Drawing.Point(3, 0)
        Me.lnkFlowsAndSignals.Name = "lnkFlowsAndSignals"
        Me.lnkFlowsAndSignals.Size = New System.Drawing.Size(92, 13)
        ' Tab order across the six links is Flows And Signals 38, Stops And Delays 39, Journey
        ' Times 40, Flare 41, Advanced 42, Queues And Blocking 43. Queues And Blocking is reached
        ' last even though it is in the first row.
        Me.lnkFlowsAndSignals.TabIndex = 38
        Me.lnkFlowsAndSignals.TabStop = True
        ' Each of the six links has its own LinkClicked handler. The five others repeat
        ' OpenFlowsAndSignals, each with a different part of the result.
        Me.lnkFlowsAndSignals.Text = "Flows And Signals"
        '
        'lnkStopsAndDelays
        '
        Me.lnkStopsAndDelays.AutoSize = True
        Me.lnkStopsAndDelays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' y = 17: row 1 starts after the fixed 17 px first row.
        Me.lnkStopsAndDelays.Location = New System.Drawing.Point(3, 17)
        Me.lnkStopsAndDelays.Name = "lnkStopsAndDelays"
        Me.lnkStopsAndDelays.Size = New System.Drawing.Size(91, 13)
        Me.lnkStopsAndDelays.TabIndex = 39
        Me.lnkStopsAndDelays.TabStop = True
        Me.lnkStopsAndDelays.Text = "Stops And Delays"
        '
        'lnkAdvanced
        '
        Me.lnkAdvanced.AutoSize = True
        Me.lnkAdvanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' x = 382, inside the fixed third column.
        Me.lnkAdvanced.Location = New System.Drawing.Point(382, 17)
        Me.lnkAdvanced.Name = "lnkAdvanced"
        Me.lnkAdvanced.Size = New System.Drawing.Size(55, 13)
        Me.lnkAdvanced.TabIndex = 42
        Me.lnkAdvanced.TabStop = True
        Me.lnkAdvanced.Text = "Advanced"
        '
        'lnkFlare
        '
        Me.lnkFlare.AutoSize = True
        Me.lnkFlare.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkFlare.Location = New System.Drawing.Point(382, 0)
        Me.lnkFlare.Name = "lnkFlare"
        Me.lnkFlare.Size = New System.Drawing.Size(31, 13)
        Me.lnkFlare.TabIndex = 41
        Me.lnkFlare.TabStop = True
        Me.lnkFlare.Text = "Flare"
        '
        'lnkJourneyTimes
        '
        Me.lnkJourneyTimes.AutoSize = True
        Me.lnkJourneyTimes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkJourneyTimes.Location = New System.Drawing.Point(187, 17)
        Me.lnkJourneyTimes.Name = "lnkJourneyTimes"
        Me.lnkJourneyTimes.Size = New System.Drawing.Size(76, 13)
        Me.lnkJourneyTimes.TabIndex = 40
        Me.lnkJourneyTimes.TabStop = True
        ' Clicking runs OpenJourneyTimes, which opens the JourneyTimes part of the current
        ' segment's result.
        Me.lnkJourneyTimes.Text = "Journey Times"
        '
        'lnkQueuesAndBlocking
        '
        Me.lnkQueuesAndBlocking.AutoSize = True
        Me.lnkQueuesAndBlocking.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkQueuesAndBlocking.Location = New System.Drawing.Point(187, 0)
        Me.lnkQueuesAndBlocking.Name = "lnkQueuesAndBlocking"
        Me.lnkQueuesAndBlocking.Size = New System.Drawing.Size(107, 13)
        Me.lnkQueuesAndBlocking.TabIndex = 43
        Me.lnkQueuesAndBlocking.TabStop = True
        ' Clicking runs OpenQueuesAndBlocking, which opens the QueuesAndBlocking part of the
        ' current segment's result.
        Me.lnkQueuesAndBlocking.Text = "Queues And Blocking"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' At (12, 48) in form coordinates, the label lies inside the split container's bounds.
        Me.Label14.Location = New System.Drawing.Point(12, 48)
        Me.Label14.Name = "Label14"
        ' With AutoSize on and no Text, the label measures 0 px wide.
        Me.Label14.Size = New System.Drawing.Size(0, 13)
        Me.Label14.TabIndex = 54
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ' (6, 9) in the form. Anchored on all four sides, the container grows and shrinks with the
        ' form.
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 9)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lstLinks)
        ' Docking is applied from the back of the z-order forward. PadlockControl1 is added
        ' second, so it is docked to the bottom first, and lstLinks then fills what is left: 285 -
        ' 32 = 253 px, which is the height stored for it. If the Add calls were swapped, the list
        ' would claim the whole panel and lie under the padlock.
        Me.SplitContainer1.Panel1.Controls.Add(Me.PadlockControl1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.tabControlMain)
        ' tabControlMain is added before lblNoLinks, so it sits in front, and both fill Panel2.
        ' The label, which starts hidden, can only be seen once tabControlMain is hidden too.
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblNoLinks)
        ' 710 x 285: its right edge is at 716, 4 px inside the 720 px client width, and its bottom
        ' is at 294.
        Me.SplitContainer1.Size = New System.Drawing.Size(710, 285)
        ' Panel2 width is 710 - 61 - 4 (the default splitter width) = 645. That is why
        ' tabControlMain and lblNoLinks are stored as 645 px wide, and why lstLinks is 61 px wide.
        Me.SplitContainer1.SplitterDistance = 61
        Me.SplitContainer1.TabIndex = 81
        '
        'lstLinks
        '
        Me.lstLinks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstLinks.Location = New System.Drawing.Point(0, 0)
        Me.lstLinks.Name = "lstLinks"
        ' The list's width follows the splitter distance of 61 px.
        Me.lstLinks.Size = New System.Drawing.Size(61, 253)
        Me.lstLinks.TabIndex = 107
        '
        'PadlockControl1
        '
        Me.PadlockControl1.BackColor = System.Drawing.SystemColors.Control
        ' The key must match the resource entry name exactly. ResourceManager.GetObject returns
        ' Nothing for a missing key, which leaves the padlock without an image. A missing resource
        ' file for the form throws instead.
        Me.PadlockControl1.BackgroundImage = CType(resources.GetObject("PadlockControl1.BackgroundImage"), System.Drawing.Image)
        ' The image is centred in the 61 x 32 control.
        Me.PadlockControl1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        ' The hand cursor marks the padlock as something to click.
        Me.PadlockControl1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PadlockControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PadlockControl1.IconSize = PadlockControls.PadlockControl.PadlockIconSize.Large
        ' (0, 253): the bottom 32 px of the 285 px panel.
        Me.PadlockControl1.Location = New System.Drawing.Point(0, 253)
        ' LockedTooltip and UnlockedTooltip hold the two hover texts set for the padlock.
        Me.PadlockControl1.LockedTooltip = "The screen is locked to the current item.  Click the padlock again to unlock it."
        Me.PadlockControl1.Name = "PadlockControl1"
        ' 61 x 32: the panel's width and a 32 px strip.
        Me.PadlockControl1.Size = New System.Drawing.Size(61, 32)
        Me.PadlockControl1.TabIndex = 62
        Me.PadlockControl1.UnlockedTooltip = "Click the padlock to lock the screen to the current item."
        '
        'lblNoLinks
        '
        Me.lblNoLinks.Dock = System.Windows.Forms.DockStyle.Fill
        ' 11.25 pt, like the other full-page message labels.
        Me.lblNoLinks.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoLinks.Location = New System.Drawing.Point(0, 0)
        Me.lblNoLinks.Name = "lblNoLinks"
        ' 645 x 285, the whole of Panel2.
        Me.lblNoLinks.Size = New System.Drawing.Size(645, 285)
        Me.lblNoLinks.TabIndex = 77
        ' The message points to the Network Diagram as the place to add a link.
        Me.lblNoLinks.Text = "No Links.  You can add one using the Network Diagram."
        Me.lblNoLinks.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        ' The "no links" message starts hidden behind the tab control.
        Me.lblNoLinks.Visible = False
        '
        'frmLinkData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ' ClientSize 720 x 359 is the inner area against which the fraTips and split container
        ' bounds were laid out.
        Me.ClientSize = New System.Drawing.Size(720, 359)
        ' Only SplitContainer1 and Label14 are added to the form here. fraTips must already be one
        ' of the form's controls for the SetChildIndex call on it to succeed.
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Label14)
        ' MinimumSize counts the whole window, including borders and caption, while ClientSize
        ' excludes them, so the two figures are not directly comparable.
        Me.MinimumSize = New System.Drawing.Size(713, 383)
        Me.Name = "frmLinkData"
        ' The window caption is Links Data.
        Me.Text = "Links Data"
        ' Each SetChildIndex(..., 0) moves that control to the front, so the last call wins. The
        ' final order, front to back, is fraTips, SplitContainer1, Label14. If the split container
        ' and the tips frame ever overlap, fraTips is drawn on top.
        Me.Controls.SetChildIndex(Me.Label14, 0)
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        Me.Controls.SetChildIndex(Me.fraTips, 0)
        ' ResumeLayout(False) re-enables layout without running it. The PerformLayout calls that
        ' follow on the auto-sizing tables and group boxes run their layout immediately, so their
        ' AutoSize heights are settled before the final pass on the form.
        Me.tabControlMain.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tblGeneral.ResumeLayout(False)
        Me.tblGeneral.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tblLinkGeneral2.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.tblLinkGeneral.ResumeLayout(False)
        Me.tabLanes.ResumeLayout(False)
        ' tblLanes, like most tab pages and grid tables here, gets only ResumeLayout(False) with
        ' no PerformLayout call of its own.
        Me.tblLanes.ResumeLayout(False)
        Me.tabModelling.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.tblModellingGeneral.ResumeLayout(False)
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.tblModellingDispersion.ResumeLayout(False)
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.tblModellingRandomQandD.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.tblModellingQueues.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.tblModelling.ResumeLayout(False)
        Me.tblModelling.PerformLayout()
        Me.grpModellingQueues.ResumeLayout(False)
        Me.grpModellingQueues.PerformLayout()
        Me.tblModellingWeights.ResumeLayout(False)
        Me.grpQueues.ResumeLayout(False)
        Me.grpQueues.PerformLayout()
        Me.tblModellingQueuePenalties.ResumeLayout(False)
        Me.grpModellingDOS.ResumeLayout(False)
        Me.grpModellingDOS.PerformLayout()
        Me.tblModellingDoSPenalties.ResumeLayout(False)
        Me.tabFlows.ResumeLayout(False)
        Me.tblFlows.ResumeLayout(False)
        Me.tabControlFlows.ResumeLayout(False)
        Me.tabFlowsFlows.ResumeLayout(False)
        Me.tabFlowsUpstream.ResumeLayout(False)
        Me.tabFlowsAdvanced.ResumeLayout(False)
        ' tabFlowsAdvanced is one of two tab pages, with tabSharedStoplines, that also get a
        ' PerformLayout call.
        Me.tabFlowsAdvanced.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.tblFlowsAdvanced.ResumeLayout(False)
        Me.tabSignals.ResumeLayout(False)
        Me.tblSignals.ResumeLayout(False)
        Me.tblSignals.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.tblGeneralSignals.ResumeLayout(False)
        Me.tabGiveway.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.tabGiveWayConflicts.ResumeLayout(False)
        Me.tabGivewayGeneral.ResumeLayout(False)
        Me.tblGiveWay.ResumeLayout(False)
        Me.tblGiveWay.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.tblGivewayGeneral.ResumeLayout(False)
        Me.grpGivewayVisibility.ResumeLayout(False)
        Me.grpGivewayVisibility.PerformLayout()
        Me.tblGiveWayVisiblity.ResumeLayout(False)
        Me.grpGivewayGeneral.ResumeLayout(False)
        Me.grpGivewayGeneral.PerformLayout()
        Me.tblGivewayRR67.ResumeLayout(False)
        Me.tabConflicts.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.tabFlares.ResumeLayout(False)
        Me.tblFlares.ResumeLayout(False)
        Me.tabSharedStoplines.ResumeLayout(False)
        ' The Shared Stoplines page has AutoSize children placed directly on it, a label and a
        ' check box, and it gets an immediate layout.
        Me.tabSharedStoplines.PerformLayout()
        ' This closes the BeginInit on picHelp, made before its properties were set.
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabResults.ResumeLayout(False)
        Me.tblResults.ResumeLayout(False)
        Me.tblResults.PerformLayout()
        Me.grpResults2.ResumeLayout(False)
        Me.grpResults2.PerformLayout()
        Me.tblResults2.ResumeLayout(False)
        Me.grpResults1.ResumeLayout(False)
        Me.grpResults1.PerformLayout()
        Me.tblResults1.ResumeLayout(False)
        Me.tblResultLinks.ResumeLayout(False)
        Me.tblResultLinks.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        ' EndInit runs after both panels are resumed, so any check it applies to SplitterDistance
        ' sees the final size.
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        ' The split container resumes after its EndInit, and the form after that, so resuming runs
        ' from the inside out.
        Me.SplitContainer1.ResumeLayout(False)
        ' The form's own ResumeLayout(False) is the last resume. Apart from the PerformLayout
        ' calls above, no layout has run yet at this point.
        Me.ResumeLayout(False)
        ' This is the single layout pass for the whole form, run only after every child container
        ' has been resumed.
        Me.PerformLayout()

    End Sub

#End Region

End Class
End Namespace
