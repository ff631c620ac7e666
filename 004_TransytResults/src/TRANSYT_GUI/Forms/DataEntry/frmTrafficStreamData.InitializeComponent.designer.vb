Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmTrafficStreamData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.XNodeList1 = New FrameworkGui.Controls.XNodeList()
        Me.padlockTrafficStream = New PadlockControls.PadlockControl()
        Me.tabControlMain = New FrameworkGui.Controls.HideableTabControl()
        Me.tabTrafficstream = New System.Windows.Forms.TabPage()
        Me.tblTrafficstream = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.tblTrafficStreamGeneral = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTrafficstreamId = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.txtTrafficstreamName = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.txtTrafficstreamDescription = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlDropdown1 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmlCheckbox5 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlTextbox5 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.btnArm = New System.Windows.Forms.Button()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.tblTrafficstreamGeneral2 = New System.Windows.Forms.TableLayoutPanel()
        Me.DataEditorCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.chkTrafficstreamIsGiveway = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.chkTrafficstreamHasRestrictedFlow = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.cboTrafficstreamSaturationFlowSource = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.txtTrafficstreamSaturationFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtTrafficstreamCellSaturationFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox6 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkTrafficstreamIsRightTurnOnRed = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtTrafficstreamRightTurnOnRedFlow = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tblLanes = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvLanes = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddLanes = New System.Windows.Forms.Button()
        Me.btnDellane = New System.Windows.Forms.Button()
        Me.tabModelling = New System.Windows.Forms.TabPage()
        Me.tabControlModelling = New System.Windows.Forms.TabControl()
        Me.tabModellingWeights = New System.Windows.Forms.TabPage()
        Me.tblModelling = New System.Windows.Forms.TableLayoutPanel()
        Me.grpModellingWeightsPenalties = New System.Windows.Forms.GroupBox()
        Me.tblModellingStopDelayWeights = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTrafficstreamStopWeighting = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.txtTrafficstreamDelayWeighting = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox44 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkTrafficstreamExcludeFromResults = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.tblModellingQueuePenalties = New System.Windows.Forms.TableLayoutPanel()
        Me.chkTrafficstreamHasQueueLimit = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlTextbox36 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox35 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.GroupBox16 = New System.Windows.Forms.GroupBox()
        Me.tblModellingDosPenalty = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlCheckbox3 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlTextbox55 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox56 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox57 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabNormalbusesnormal = New System.Windows.Forms.TabPage()
        Me.tblModellingTraffic = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox13 = New System.Windows.Forms.GroupBox()
        Me.tblModellingGeneral = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlDropdown7 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmlCheckbox4 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlTextbox50 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpModellingQueues = New System.Windows.Forms.GroupBox()
        Me.tblModellingQueues = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTrafficstreamQueueLimit = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.txtLinkInitialQueue = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.GroupBox14 = New System.Windows.Forms.GroupBox()
        Me.tblModellingTrafficRandomness = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlDropdown10 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmlTextbox52 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlDropdown8 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmlDropdown9 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.tabFlows = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tabControlFlows = New FrameworkGui.Controls.HideableTabControl()
        Me.tabFlowsFlows = New System.Windows.Forms.TabPage()
        Me.dgvFlowsMain = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.cmdFlowAllocationTool = New System.Windows.Forms.Button()
        Me.tabFlowsUpstream = New System.Windows.Forms.TabPage()
        Me.dgvFlowsUpstream = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.dgvFlowsEntry = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.LinkFlowDiagram1 = New Diagrams.LinkFlowDiagram()
        Me.tabSignals = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tblTrafficstreamSignals = New System.Windows.Forms.TableLayoutPanel()
        Me.txtTrafficstreamControllerStream = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.btnViewControllerStream = New System.Windows.Forms.Button()
        Me.txtTrafficstreamPhase = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkTrafficstreamPhase2Enabled = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtTrafficstreamPhase2 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabGiveway = New System.Windows.Forms.TabPage()
        Me.tabControlGivewayData = New System.Windows.Forms.TabControl()
        Me.tabGivewaySomething = New System.Windows.Forms.TabPage()
        Me.tblGiveWay = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.tblGivewayStepwise = New System.Windows.Forms.TableLayoutPanel()
        Me.cboTrafficstreamOpposedTrafficType = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.chkTrafficstreamUseRR67 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtTrafficstreamNumStorageSpaces = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.txtTrafficstreamTurnRadius = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkTrafficstreamVisibilityRestricted = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.cboTrafficstreamVisibilityRestrictedByType = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.txtTrafficstreamVisibilityRestrictedByLink = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabGivewayConflicts = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.lstMovements = New FrameworkGui.Controls.XNodeList()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.tblMovement = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox7 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox8 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox9 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox10 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tblAllMovement = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox29 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox11 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox12 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.dgvConflicts = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnAddConflict = New System.Windows.Forms.LinkLabel()
        Me.btnDelConflict = New System.Windows.Forms.LinkLabel()
        Me.lblNotGiveWay2 = New System.Windows.Forms.Label()
        Me.tabQuickFlares = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvQuickFlares = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddQuickFlare = New System.Windows.Forms.Button()
        Me.btnDelQuickFlare = New System.Windows.Forms.Button()
        Me.tabNormal = New System.Windows.Forms.TabPage()
        Me.tblNormalbusesNormal = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox20 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox21 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgvNormalPerPath = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddPerPathNormal = New System.Windows.Forms.Button()
        Me.btnDelPerPathNormal = New System.Windows.Forms.Button()
        Me.tabBus = New System.Windows.Forms.TabPage()
        Me.tblModellingWeights = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox13 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox14 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox15 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgvBusPerPath = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddPerPathBus = New System.Windows.Forms.Button()
        Me.btnDelPerPathBus = New System.Windows.Forms.Button()
        Me.tabTram = New System.Windows.Forms.TabPage()
        Me.tblNormalbusesTrams = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox16 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox17 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox18 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.dgvTramPerPath = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddPerPathTram = New System.Windows.Forms.Button()
        Me.btnDelPerPathTram = New System.Windows.Forms.Button()
        Me.tabResults = New System.Windows.Forms.TabPage()
        Me.tblResults = New System.Windows.Forms.TableLayoutPanel()
        Me.grpResults1 = New System.Windows.Forms.GroupBox()
        Me.tblResults1 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox22 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox24 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox25 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox26 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox27 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox28 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpResults2 = New System.Windows.Forms.GroupBox()
        Me.tblResults2 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox1 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox2 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox19 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox3 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox4 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tblResultLinks = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkFlowsAndSignals = New System.Windows.Forms.LinkLabel()
        Me.lnkStopsAndDelays = New System.Windows.Forms.LinkLabel()
        Me.lnkQueuesAndBlocking = New System.Windows.Forms.LinkLabel()
        Me.lnkJourneyTimes = New System.Windows.Forms.LinkLabel()
        Me.lnkFlare = New System.Windows.Forms.LinkLabel()
        Me.lnkAdvanced = New System.Windows.Forms.LinkLabel()
        Me.lblNoTrafficStreams = New System.Windows.Forms.Label()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.tabControlMain.SuspendLayout()
        Me.tabTrafficstream.SuspendLayout()
        Me.tblTrafficstream.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.tblTrafficStreamGeneral.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.tblTrafficstreamGeneral2.SuspendLayout()
        Me.tblLanes.SuspendLayout()
        Me.tabModelling.SuspendLayout()
        Me.tabControlModelling.SuspendLayout()
        Me.tabModellingWeights.SuspendLayout()
        Me.tblModelling.SuspendLayout()
        Me.grpModellingWeightsPenalties.SuspendLayout()
        Me.tblModellingStopDelayWeights.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.tblModellingQueuePenalties.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.tblModellingDosPenalty.SuspendLayout()
        Me.tabNormalbusesnormal.SuspendLayout()
        Me.tblModellingTraffic.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.tblModellingGeneral.SuspendLayout()
        Me.grpModellingQueues.SuspendLayout()
        Me.tblModellingQueues.SuspendLayout()
        Me.GroupBox14.SuspendLayout()
        Me.tblModellingTrafficRandomness.SuspendLayout()
        Me.tabFlows.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tabControlFlows.SuspendLayout()
        Me.tabFlowsFlows.SuspendLayout()
        Me.tabFlowsUpstream.SuspendLayout()
        Me.tabSignals.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tblTrafficstreamSignals.SuspendLayout()
        Me.tabGiveway.SuspendLayout()
        Me.tabControlGivewayData.SuspendLayout()
        Me.tabGivewaySomething.SuspendLayout()
        Me.tblGiveWay.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.tblGivewayStepwise.SuspendLayout()
        Me.tabGivewayConflicts.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.tblMovement.SuspendLayout()
        Me.tblAllMovement.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.tabQuickFlares.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.tabNormal.SuspendLayout()
        Me.tblNormalbusesNormal.SuspendLayout()
        Me.tabBus.SuspendLayout()
        Me.tblModellingWeights.SuspendLayout()
        Me.tabTram.SuspendLayout()
        Me.tblNormalbusesTrams.SuspendLayout()
        Me.tabResults.SuspendLayout()
        Me.tblResults.SuspendLayout()
        Me.grpResults1.SuspendLayout()
        Me.tblResults1.SuspendLayout()
        Me.grpResults2.SuspendLayout()
        Me.tblResults2.SuspendLayout()
        Me.tblResultLinks.SuspendLayout()
        Me.SuspendLayout()
        Me.SplitContainer1.Panel1.Controls.Add(Me.XNodeList1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.padlockTrafficStream)
        Me.SplitContainer1.Panel2.Controls.Add(Me.tabControlMain)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblNoTrafficStreams)
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Size = New System.Drawing.Size(900, 520)
        Me.SplitContainer1.SplitterDistance = 130
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.TabIndex = 0
        Me.XNodeList1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XNodeList1.Name = "XNodeList1"
        Me.XNodeList1.TabIndex = 1
        Me.padlockTrafficStream.Cursor = System.Windows.Forms.Cursors.Hand
        Me.padlockTrafficStream.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.padlockTrafficStream.IconSize = PadlockControls.PadlockControl.PadlockIconSize.Large
        Me.padlockTrafficStream.LockedTooltip = "The screen is locked to the current item.  Click the padlock again to unlock it."
        Me.padlockTrafficStream.Size = New System.Drawing.Size(130, 32)
        Me.padlockTrafficStream.UnlockedTooltip = "Click the padlock to lock the screen to the current item."
        Me.padlockTrafficStream.Name = "padlockTrafficStream"
        Me.padlockTrafficStream.TabIndex = 2
        Me.tabControlMain.Controls.Add(Me.tabTrafficstream)
        Me.tabControlMain.Controls.Add(Me.tabModelling)
        Me.tabControlMain.Controls.Add(Me.tabFlows)
        Me.tabControlMain.Controls.Add(Me.tabSignals)
        Me.tabControlMain.Controls.Add(Me.tabGiveway)
        Me.tabControlMain.Controls.Add(Me.tabQuickFlares)
        Me.tabControlMain.Controls.Add(Me.tabNormal)
        Me.tabControlMain.Controls.Add(Me.tabBus)
        Me.tabControlMain.Controls.Add(Me.tabTram)
        Me.tabControlMain.Controls.Add(Me.tabResults)
        Me.tabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControlMain.Multiline = True
        Me.tabControlMain.SelectedIndex = 0
        Me.tabControlMain.Name = "tabControlMain"
        Me.tabControlMain.TabIndex = 3
        Me.tabTrafficstream.Controls.Add(Me.tblTrafficstream)
        Me.tabTrafficstream.Text = "Traffic Stream"
        Me.tabTrafficstream.UseVisualStyleBackColor = True
        Me.tabTrafficstream.Name = "tabTrafficstream"
        Me.tabTrafficstream.TabIndex = 4
        Me.tblTrafficstream.ColumnCount = 2
        Me.tblTrafficstream.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblTrafficstream.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblTrafficstream.RowCount = 2
        Me.tblTrafficstream.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstream.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTrafficstream.Controls.Add(Me.GroupBox9, 0, 0)
        Me.tblTrafficstream.Controls.Add(Me.GroupBox10, 1, 0)
        Me.tblTrafficstream.Controls.Add(Me.tblLanes, 0, 1)
        Me.tblTrafficstream.SetColumnSpan(Me.tblLanes, 2)
        Me.tblTrafficstream.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTrafficstream.Name = "tblTrafficstream"
        Me.tblTrafficstream.TabIndex = 5
        Me.GroupBox9.Controls.Add(Me.tblTrafficStreamGeneral)
        Me.GroupBox9.AutoSize = True
        Me.GroupBox9.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox9.Text = "Traffic Stream"
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabIndex = 6
        Me.tblTrafficStreamGeneral.ColumnCount = 1
        Me.tblTrafficStreamGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTrafficStreamGeneral.RowCount = 7
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficStreamGeneral.Controls.Add(Me.txtTrafficstreamId, 0, 0)
        Me.tblTrafficStreamGeneral.Controls.Add(Me.txtTrafficstreamName, 0, 1)
        Me.tblTrafficStreamGeneral.Controls.Add(Me.txtTrafficstreamDescription, 0, 2)
        Me.tblTrafficStreamGeneral.Controls.Add(Me.XmlDropdown1, 0, 3)
        Me.tblTrafficStreamGeneral.Controls.Add(Me.XmlCheckbox5, 0, 4)
        Me.tblTrafficStreamGeneral.Controls.Add(Me.XmlTextbox5, 0, 5)
        Me.tblTrafficStreamGeneral.Controls.Add(Me.btnArm, 0, 6)
        Me.tblTrafficStreamGeneral.AutoSize = True
        Me.tblTrafficStreamGeneral.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblTrafficStreamGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTrafficStreamGeneral.Name = "tblTrafficStreamGeneral"
        Me.tblTrafficStreamGeneral.TabIndex = 7
        Me.txtTrafficstreamId.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamId.DesignLabelText = "ID"
        Me.txtTrafficstreamId.LabelWidth = 200
        Me.txtTrafficstreamId.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamId.Tag = "LIST:TRAFFICSTREAM/ID"
        Me.txtTrafficstreamId.Name = "txtTrafficstreamId"
        Me.txtTrafficstreamId.TabIndex = 8
        Me.txtTrafficstreamName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamName.DesignLabelText = "Name"
        Me.txtTrafficstreamName.LabelWidth = 200
        Me.txtTrafficstreamName.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamName.Tag = "LIST:TRAFFICSTREAM/Name"
        Me.txtTrafficstreamName.Name = "txtTrafficstreamName"
        Me.txtTrafficstreamName.TabIndex = 9
        Me.txtTrafficstreamDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamDescription.DesignLabelText = "Description"
        Me.txtTrafficstreamDescription.LabelWidth = 200
        Me.txtTrafficstreamDescription.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamDescription.Tag = "LIST:TRAFFICSTREAM/Description"
        Me.txtTrafficstreamDescription.Name = "txtTrafficstreamDescription"
        Me.txtTrafficstreamDescription.TabIndex = 10
        Me.XmlDropdown1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown1.DesignLabelText = "Traffic type"
        Me.XmlDropdown1.LabelWidth = 200
        Me.XmlDropdown1.Size = New System.Drawing.Size(360, 24)
        Me.XmlDropdown1.Tag = "LIST:TRAFFICSTREAM/TrafficType"
        Me.XmlDropdown1.Name = "XmlDropdown1"
        Me.XmlDropdown1.TabIndex = 11
        Me.XmlCheckbox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox5.DesignLabelText = "Auto length"
        Me.XmlCheckbox5.LabelWidth = 200
        Me.XmlCheckbox5.Size = New System.Drawing.Size(360, 24)
        Me.XmlCheckbox5.Tag = "LIST:TRAFFICSTREAM/AutoLength"
        Me.XmlCheckbox5.Name = "XmlCheckbox5"
        Me.XmlCheckbox5.TabIndex = 12
        Me.XmlTextbox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox5.DesignLabelText = "Length"
        Me.XmlTextbox5.LabelWidth = 200
        Me.XmlTextbox5.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox5.Tag = "LIST:TRAFFICSTREAM/Length"
        Me.XmlTextbox5.Name = "XmlTextbox5"
        Me.XmlTextbox5.TabIndex = 13
        Me.btnArm.AutoSize = True
        Me.btnArm.Text = "Arm..."
        Me.btnArm.UseVisualStyleBackColor = True
        Me.btnArm.Name = "btnArm"
        Me.btnArm.TabIndex = 14
        Me.GroupBox10.Controls.Add(Me.tblTrafficstreamGeneral2)
        Me.GroupBox10.AutoSize = True
        Me.GroupBox10.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox10.Text = "Saturation Flow"
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabIndex = 15
        Me.tblTrafficstreamGeneral2.ColumnCount = 1
        Me.tblTrafficstreamGeneral2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTrafficstreamGeneral2.RowCount = 10
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.DataEditorCheckbox1, 0, 0)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.chkTrafficstreamIsGiveway, 0, 1)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.chkTrafficstreamHasRestrictedFlow, 0, 2)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.cboTrafficstreamSaturationFlowSource, 0, 3)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.txtTrafficstreamSaturationFlow, 0, 4)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.XmlCheckbox1, 0, 5)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.txtTrafficstreamCellSaturationFlow, 0, 6)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.XmlTextbox6, 0, 7)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.chkTrafficstreamIsRightTurnOnRed, 0, 8)
        Me.tblTrafficstreamGeneral2.Controls.Add(Me.txtTrafficstreamRightTurnOnRedFlow, 0, 9)
        Me.tblTrafficstreamGeneral2.AutoSize = True
        Me.tblTrafficstreamGeneral2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblTrafficstreamGeneral2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTrafficstreamGeneral2.Name = "tblTrafficstreamGeneral2"
        Me.tblTrafficstreamGeneral2.TabIndex = 16
        Me.DataEditorCheckbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataEditorCheckbox1.DesignLabelText = "Is signal controlled"
        Me.DataEditorCheckbox1.LabelWidth = 200
        Me.DataEditorCheckbox1.Size = New System.Drawing.Size(360, 24)
        Me.DataEditorCheckbox1.Tag = "LIST:TRAFFICSTREAM/IsSignalControlled"
        Me.DataEditorCheckbox1.Name = "DataEditorCheckbox1"
        Me.DataEditorCheckbox1.TabIndex = 17
        Me.chkTrafficstreamIsGiveway.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamIsGiveway.DesignLabelText = "Is give way"
        Me.chkTrafficstreamIsGiveway.LabelWidth = 200
        Me.chkTrafficstreamIsGiveway.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamIsGiveway.Tag = "LIST:TRAFFICSTREAM/IsGiveWay"
        Me.chkTrafficstreamIsGiveway.Name = "chkTrafficstreamIsGiveway"
        Me.chkTrafficstreamIsGiveway.TabIndex = 18
        Me.chkTrafficstreamHasRestrictedFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamHasRestrictedFlow.DesignLabelText = "Has restricted flow"
        Me.chkTrafficstreamHasRestrictedFlow.LabelWidth = 200
        Me.chkTrafficstreamHasRestrictedFlow.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamHasRestrictedFlow.Tag = "LIST:TRAFFICSTREAM/HasRestrictedFlow"
        Me.chkTrafficstreamHasRestrictedFlow.Name = "chkTrafficstreamHasRestrictedFlow"
        Me.chkTrafficstreamHasRestrictedFlow.TabIndex = 19
        Me.cboTrafficstreamSaturationFlowSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTrafficstreamSaturationFlowSource.DesignLabelText = "Saturation flow source"
        Me.cboTrafficstreamSaturationFlowSource.LabelWidth = 200
        Me.cboTrafficstreamSaturationFlowSource.Size = New System.Drawing.Size(360, 24)
        Me.cboTrafficstreamSaturationFlowSource.Tag = "LIST:TRAFFICSTREAM/SaturationFlowSource"
        Me.cboTrafficstreamSaturationFlowSource.Name = "cboTrafficstreamSaturationFlowSource"
        Me.cboTrafficstreamSaturationFlowSource.TabIndex = 20
        Me.txtTrafficstreamSaturationFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamSaturationFlow.DesignLabelText = "Saturation flow"
        Me.txtTrafficstreamSaturationFlow.LabelWidth = 200
        Me.txtTrafficstreamSaturationFlow.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamSaturationFlow.Tag = "LIST:TRAFFICSTREAM/SaturationFlow"
        Me.txtTrafficstreamSaturationFlow.Name = "txtTrafficstreamSaturationFlow"
        Me.txtTrafficstreamSaturationFlow.TabIndex = 21
        Me.XmlCheckbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox1.DesignLabelText = "Auto cell saturation flow"
        Me.XmlCheckbox1.LabelWidth = 200
        Me.XmlCheckbox1.Size = New System.Drawing.Size(360, 24)
        Me.XmlCheckbox1.Tag = "LIST:TRAFFICSTREAM/AutoCalculateCellSaturationFlow"
        Me.XmlCheckbox1.Name = "XmlCheckbox1"
        Me.XmlCheckbox1.TabIndex = 22
        Me.txtTrafficstreamCellSaturationFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamCellSaturationFlow.DesignLabelText = "Cell saturation flow"
        Me.txtTrafficstreamCellSaturationFlow.LabelWidth = 200
        Me.txtTrafficstreamCellSaturationFlow.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamCellSaturationFlow.Tag = "LIST:TRAFFICSTREAM/CellSaturationFlow"
        Me.txtTrafficstreamCellSaturationFlow.Name = "txtTrafficstreamCellSaturationFlow"
        Me.txtTrafficstreamCellSaturationFlow.TabIndex = 23
        Me.XmlTextbox6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox6.DesignLabelText = "First detector location"
        Me.XmlTextbox6.LabelWidth = 200
        Me.XmlTextbox6.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox6.Tag = "LIST:TRAFFICSTREAM/FirstDetectorLocation"
        Me.XmlTextbox6.Name = "XmlTextbox6"
        Me.XmlTextbox6.TabIndex = 24
        Me.chkTrafficstreamIsRightTurnOnRed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamIsRightTurnOnRed.DesignLabelText = "Traffic turning on red"
        Me.chkTrafficstreamIsRightTurnOnRed.LabelWidth = 200
        Me.chkTrafficstreamIsRightTurnOnRed.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamIsRightTurnOnRed.Tag = "LIST:TRAFFICSTREAM/EnableTrafficTurningOnRed"
        Me.chkTrafficstreamIsRightTurnOnRed.Name = "chkTrafficstreamIsRightTurnOnRed"
        Me.chkTrafficstreamIsRightTurnOnRed.TabIndex = 25
        Me.txtTrafficstreamRightTurnOnRedFlow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamRightTurnOnRedFlow.DesignLabelText = "Flow turning on red"
        Me.txtTrafficstreamRightTurnOnRedFlow.LabelWidth = 200
        Me.txtTrafficstreamRightTurnOnRedFlow.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamRightTurnOnRedFlow.Tag = "LIST:TRAFFICSTREAM/TrafficTurningFlowOnRed"
        Me.txtTrafficstreamRightTurnOnRedFlow.Name = "txtTrafficstreamRightTurnOnRedFlow"
        Me.txtTrafficstreamRightTurnOnRedFlow.TabIndex = 26
        Me.tblLanes.ColumnCount = 3
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblLanes.RowCount = 2
        Me.tblLanes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLanes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblLanes.Controls.Add(Me.dgvLanes, 0, 0)
        Me.tblLanes.SetColumnSpan(Me.dgvLanes, 3)
        Me.tblLanes.Controls.Add(Me.btnAddLanes, 1, 1)
        Me.tblLanes.Controls.Add(Me.btnDellane, 2, 1)
        Me.tblLanes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLanes.Name = "tblLanes"
        Me.tblLanes.TabIndex = 27
        Me.dgvLanes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLanes.Name = "dgvLanes"
        Me.dgvLanes.TabIndex = 28
        Me.btnAddLanes.AutoSize = True
        Me.btnAddLanes.Text = "Add Lane"
        Me.btnAddLanes.UseVisualStyleBackColor = True
        Me.btnAddLanes.Name = "btnAddLanes"
        Me.btnAddLanes.TabIndex = 29
        Me.btnDellane.AutoSize = True
        Me.btnDellane.Text = "Delete Lane"
        Me.btnDellane.UseVisualStyleBackColor = True
        Me.btnDellane.Name = "btnDellane"
        Me.btnDellane.TabIndex = 30
        Me.tabModelling.Controls.Add(Me.tabControlModelling)
        Me.tabModelling.Text = "Modelling"
        Me.tabModelling.UseVisualStyleBackColor = True
        Me.tabModelling.Name = "tabModelling"
        Me.tabModelling.TabIndex = 31
        Me.tabControlModelling.Controls.Add(Me.tabModellingWeights)
        Me.tabControlModelling.Controls.Add(Me.tabNormalbusesnormal)
        Me.tabControlModelling.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControlModelling.Multiline = True
        Me.tabControlModelling.SelectedIndex = 0
        Me.tabControlModelling.Name = "tabControlModelling"
        Me.tabControlModelling.TabIndex = 32
        Me.tabModellingWeights.Controls.Add(Me.tblModelling)
        Me.tabModellingWeights.Text = "Weights and Penalties"
        Me.tabModellingWeights.UseVisualStyleBackColor = True
        Me.tabModellingWeights.Name = "tabModellingWeights"
        Me.tabModellingWeights.TabIndex = 33
        Me.tblModelling.ColumnCount = 1
        Me.tblModelling.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModelling.RowCount = 4
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModelling.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModelling.Controls.Add(Me.grpModellingWeightsPenalties, 0, 0)
        Me.tblModelling.Controls.Add(Me.GroupBox2, 0, 1)
        Me.tblModelling.Controls.Add(Me.GroupBox16, 0, 2)
        Me.tblModelling.AutoScroll = True
        Me.tblModelling.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModelling.Name = "tblModelling"
        Me.tblModelling.TabIndex = 34
        Me.grpModellingWeightsPenalties.Controls.Add(Me.tblModellingStopDelayWeights)
        Me.grpModellingWeightsPenalties.AutoSize = True
        Me.grpModellingWeightsPenalties.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpModellingWeightsPenalties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModellingWeightsPenalties.Text = "Stop and Delay Weights"
        Me.grpModellingWeightsPenalties.TabStop = False
        Me.grpModellingWeightsPenalties.Name = "grpModellingWeightsPenalties"
        Me.grpModellingWeightsPenalties.TabIndex = 35
        Me.tblModellingStopDelayWeights.ColumnCount = 1
        Me.tblModellingStopDelayWeights.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingStopDelayWeights.RowCount = 4
        Me.tblModellingStopDelayWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingStopDelayWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingStopDelayWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingStopDelayWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingStopDelayWeights.Controls.Add(Me.txtTrafficstreamStopWeighting, 0, 0)
        Me.tblModellingStopDelayWeights.Controls.Add(Me.txtTrafficstreamDelayWeighting, 0, 1)
        Me.tblModellingStopDelayWeights.Controls.Add(Me.XmlTextbox44, 0, 2)
        Me.tblModellingStopDelayWeights.Controls.Add(Me.chkTrafficstreamExcludeFromResults, 0, 3)
        Me.tblModellingStopDelayWeights.AutoSize = True
        Me.tblModellingStopDelayWeights.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblModellingStopDelayWeights.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingStopDelayWeights.Name = "tblModellingStopDelayWeights"
        Me.tblModellingStopDelayWeights.TabIndex = 36
        Me.txtTrafficstreamStopWeighting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamStopWeighting.DesignLabelText = "Stop weighting"
        Me.txtTrafficstreamStopWeighting.LabelWidth = 200
        Me.txtTrafficstreamStopWeighting.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamStopWeighting.Tag = "LIST:TRAFFICSTREAM/Modelling/StopWeighting"
        Me.txtTrafficstreamStopWeighting.Name = "txtTrafficstreamStopWeighting"
        Me.txtTrafficstreamStopWeighting.TabIndex = 37
        Me.txtTrafficstreamDelayWeighting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamDelayWeighting.DesignLabelText = "Delay weighting"
        Me.txtTrafficstreamDelayWeighting.LabelWidth = 200
        Me.txtTrafficstreamDelayWeighting.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamDelayWeighting.Tag = "LIST:TRAFFICSTREAM/Modelling/DelayWeighting"
        Me.txtTrafficstreamDelayWeighting.Name = "txtTrafficstreamDelayWeighting"
        Me.txtTrafficstreamDelayWeighting.TabIndex = 38
        Me.XmlTextbox44.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox44.DesignLabelText = "Assignment delay weighting"
        Me.XmlTextbox44.LabelWidth = 200
        Me.XmlTextbox44.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox44.Tag = "LIST:TRAFFICSTREAM/Modelling/AssignmentDelayWeighting"
        Me.XmlTextbox44.Name = "XmlTextbox44"
        Me.XmlTextbox44.TabIndex = 39
        Me.chkTrafficstreamExcludeFromResults.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamExcludeFromResults.DesignLabelText = "Exclude from results"
        Me.chkTrafficstreamExcludeFromResults.LabelWidth = 200
        Me.chkTrafficstreamExcludeFromResults.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamExcludeFromResults.Tag = "LIST:TRAFFICSTREAM/Modelling/ExcludeFromResultsCalculation"
        Me.chkTrafficstreamExcludeFromResults.Name = "chkTrafficstreamExcludeFromResults"
        Me.chkTrafficstreamExcludeFromResults.TabIndex = 40
        Me.GroupBox2.Controls.Add(Me.tblModellingQueuePenalties)
        Me.GroupBox2.AutoSize = True
        Me.GroupBox2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Text = "Queue Penalties"
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabIndex = 41
        Me.tblModellingQueuePenalties.ColumnCount = 1
        Me.tblModellingQueuePenalties.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingQueuePenalties.RowCount = 3
        Me.tblModellingQueuePenalties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingQueuePenalties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingQueuePenalties.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingQueuePenalties.Controls.Add(Me.chkTrafficstreamHasQueueLimit, 0, 0)
        Me.tblModellingQueuePenalties.Controls.Add(Me.XmlTextbox36, 0, 1)
        Me.tblModellingQueuePenalties.Controls.Add(Me.XmlTextbox35, 0, 2)
        Me.tblModellingQueuePenalties.AutoSize = True
        Me.tblModellingQueuePenalties.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblModellingQueuePenalties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingQueuePenalties.Name = "tblModellingQueuePenalties"
        Me.tblModellingQueuePenalties.TabIndex = 42
        Me.chkTrafficstreamHasQueueLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamHasQueueLimit.DesignLabelText = "Has queue limit"
        Me.chkTrafficstreamHasQueueLimit.LabelWidth = 200
        Me.chkTrafficstreamHasQueueLimit.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamHasQueueLimit.Tag = "LIST:TRAFFICSTREAM/Modelling/HasQueueLimit"
        Me.chkTrafficstreamHasQueueLimit.Name = "chkTrafficstreamHasQueueLimit"
        Me.chkTrafficstreamHasQueueLimit.TabIndex = 43
        Me.XmlTextbox36.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox36.DesignLabelText = "Queue limit"
        Me.XmlTextbox36.LabelWidth = 200
        Me.XmlTextbox36.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox36.Tag = "LIST:TRAFFICSTREAM/Modelling/QueueLimit"
        Me.XmlTextbox36.Name = "XmlTextbox36"
        Me.XmlTextbox36.TabIndex = 44
        Me.XmlTextbox35.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox35.DesignLabelText = "Excess queue penalty"
        Me.XmlTextbox35.LabelWidth = 200
        Me.XmlTextbox35.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox35.Tag = "LIST:TRAFFICSTREAM/Modelling/ExcessQueuePenalty"
        Me.XmlTextbox35.Name = "XmlTextbox35"
        Me.XmlTextbox35.TabIndex = 45
        Me.GroupBox16.Controls.Add(Me.tblModellingDosPenalty)
        Me.GroupBox16.AutoSize = True
        Me.GroupBox16.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox16.Text = "Degree of Saturation Penalties"
        Me.GroupBox16.TabStop = False
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.TabIndex = 46
        Me.tblModellingDosPenalty.ColumnCount = 1
        Me.tblModellingDosPenalty.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingDosPenalty.RowCount = 4
        Me.tblModellingDosPenalty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingDosPenalty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingDosPenalty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingDosPenalty.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingDosPenalty.Controls.Add(Me.XmlCheckbox3, 0, 0)
        Me.tblModellingDosPenalty.Controls.Add(Me.XmlTextbox55, 0, 1)
        Me.tblModellingDosPenalty.Controls.Add(Me.XmlTextbox56, 0, 2)
        Me.tblModellingDosPenalty.Controls.Add(Me.XmlTextbox57, 0, 3)
        Me.tblModellingDosPenalty.AutoSize = True
        Me.tblModellingDosPenalty.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblModellingDosPenalty.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingDosPenalty.Name = "tblModellingDosPenalty"
        Me.tblModellingDosPenalty.TabIndex = 47
        Me.XmlCheckbox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox3.DesignLabelText = "Has degree of saturation limit"
        Me.XmlCheckbox3.LabelWidth = 200
        Me.XmlCheckbox3.Size = New System.Drawing.Size(360, 24)
        Me.XmlCheckbox3.Tag = "LIST:TRAFFICSTREAM/Modelling/HasDegreeOfSaturationLimit"
        Me.XmlCheckbox3.Name = "XmlCheckbox3"
        Me.XmlCheckbox3.TabIndex = 48
        Me.XmlTextbox55.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox55.DesignLabelText = "Degree of saturation limit"
        Me.XmlTextbox55.LabelWidth = 200
        Me.XmlTextbox55.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox55.Tag = "LIST:TRAFFICSTREAM/Modelling/DegreeOfSaturationLimit"
        Me.XmlTextbox55.Name = "XmlTextbox55"
        Me.XmlTextbox55.TabIndex = 49
        Me.XmlTextbox56.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox56.DesignLabelText = "Excess degree of saturation penalty"
        Me.XmlTextbox56.LabelWidth = 200
        Me.XmlTextbox56.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox56.Tag = "LIST:TRAFFICSTREAM/Modelling/ExcessDegreeOfSaturationPenalty"
        Me.XmlTextbox56.Name = "XmlTextbox56"
        Me.XmlTextbox56.TabIndex = 50
        Me.XmlTextbox57.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox57.DesignLabelText = "Low degree of saturation penalty"
        Me.XmlTextbox57.LabelWidth = 200
        Me.XmlTextbox57.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox57.Tag = "LIST:TRAFFICSTREAM/Modelling/LowDegreeOfSaturationPenalty"
        Me.XmlTextbox57.Name = "XmlTextbox57"
        Me.XmlTextbox57.TabIndex = 51
        Me.tabNormalbusesnormal.Controls.Add(Me.tblModellingTraffic)
        Me.tabNormalbusesnormal.Text = "Traffic Model"
        Me.tabNormalbusesnormal.UseVisualStyleBackColor = True
        Me.tabNormalbusesnormal.Name = "tabNormalbusesnormal"
        Me.tabNormalbusesnormal.TabIndex = 52
        Me.tblModellingTraffic.ColumnCount = 1
        Me.tblModellingTraffic.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingTraffic.RowCount = 4
        Me.tblModellingTraffic.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTraffic.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTraffic.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTraffic.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingTraffic.Controls.Add(Me.GroupBox13, 0, 0)
        Me.tblModellingTraffic.Controls.Add(Me.grpModellingQueues, 0, 1)
        Me.tblModellingTraffic.Controls.Add(Me.GroupBox14, 0, 2)
        Me.tblModellingTraffic.AutoScroll = True
        Me.tblModellingTraffic.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingTraffic.Name = "tblModellingTraffic"
        Me.tblModellingTraffic.TabIndex = 53
        Me.GroupBox13.Controls.Add(Me.tblModellingGeneral)
        Me.GroupBox13.AutoSize = True
        Me.GroupBox13.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox13.Text = "General"
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.TabIndex = 54
        Me.tblModellingGeneral.ColumnCount = 1
        Me.tblModellingGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingGeneral.RowCount = 3
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingGeneral.Controls.Add(Me.XmlDropdown7, 0, 0)
        Me.tblModellingGeneral.Controls.Add(Me.XmlCheckbox4, 0, 1)
        Me.tblModellingGeneral.Controls.Add(Me.XmlTextbox50, 0, 2)
        Me.tblModellingGeneral.AutoSize = True
        Me.tblModellingGeneral.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblModellingGeneral.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingGeneral.Name = "tblModellingGeneral"
        Me.tblModellingGeneral.TabIndex = 55
        Me.XmlDropdown7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown7.DesignLabelText = "Traffic model"
        Me.XmlDropdown7.LabelWidth = 200
        Me.XmlDropdown7.Size = New System.Drawing.Size(360, 24)
        Me.XmlDropdown7.Tag = "LIST:TRAFFICSTREAM/Modelling/TrafficModel"
        Me.XmlDropdown7.Name = "XmlDropdown7"
        Me.XmlDropdown7.TabIndex = 56
        Me.XmlCheckbox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox4.DesignLabelText = "Auto cycle time"
        Me.XmlCheckbox4.LabelWidth = 200
        Me.XmlCheckbox4.Size = New System.Drawing.Size(360, 24)
        Me.XmlCheckbox4.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/AutoCycleTime"
        Me.XmlCheckbox4.Name = "XmlCheckbox4"
        Me.XmlCheckbox4.TabIndex = 57
        Me.XmlTextbox50.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox50.DesignLabelText = "Cycle time"
        Me.XmlTextbox50.LabelWidth = 200
        Me.XmlTextbox50.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox50.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/CycleTime"
        Me.XmlTextbox50.Name = "XmlTextbox50"
        Me.XmlTextbox50.TabIndex = 58
        Me.grpModellingQueues.Controls.Add(Me.tblModellingQueues)
        Me.grpModellingQueues.AutoSize = True
        Me.grpModellingQueues.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpModellingQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpModellingQueues.Text = "Queues"
        Me.grpModellingQueues.TabStop = False
        Me.grpModellingQueues.Name = "grpModellingQueues"
        Me.grpModellingQueues.TabIndex = 59
        Me.tblModellingQueues.ColumnCount = 1
        Me.tblModellingQueues.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingQueues.RowCount = 2
        Me.tblModellingQueues.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingQueues.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingQueues.Controls.Add(Me.txtTrafficstreamQueueLimit, 0, 0)
        Me.tblModellingQueues.Controls.Add(Me.txtLinkInitialQueue, 0, 1)
        Me.tblModellingQueues.AutoSize = True
        Me.tblModellingQueues.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblModellingQueues.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingQueues.Name = "tblModellingQueues"
        Me.tblModellingQueues.TabIndex = 60
        Me.txtTrafficstreamQueueLimit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamQueueLimit.DesignLabelText = "Max queue storage"
        Me.txtTrafficstreamQueueLimit.LabelWidth = 200
        Me.txtTrafficstreamQueueLimit.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamQueueLimit.Tag = "LIST:TRAFFICSTREAM/Modelling/MaxQueueStorage"
        Me.txtTrafficstreamQueueLimit.Name = "txtTrafficstreamQueueLimit"
        Me.txtTrafficstreamQueueLimit.TabIndex = 61
        Me.txtLinkInitialQueue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLinkInitialQueue.DesignLabelText = "Initial queue"
        Me.txtLinkInitialQueue.LabelWidth = 200
        Me.txtLinkInitialQueue.Size = New System.Drawing.Size(360, 24)
        Me.txtLinkInitialQueue.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/InitialQueue"
        Me.txtLinkInitialQueue.Name = "txtLinkInitialQueue"
        Me.txtLinkInitialQueue.TabIndex = 62
        Me.GroupBox14.Controls.Add(Me.tblModellingTrafficRandomness)
        Me.GroupBox14.AutoSize = True
        Me.GroupBox14.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox14.Text = "Randomness"
        Me.GroupBox14.TabStop = False
        Me.GroupBox14.Name = "GroupBox14"
        Me.GroupBox14.TabIndex = 63
        Me.tblModellingTrafficRandomness.ColumnCount = 1
        Me.tblModellingTrafficRandomness.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingTrafficRandomness.RowCount = 4
        Me.tblModellingTrafficRandomness.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTrafficRandomness.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTrafficRandomness.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTrafficRandomness.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingTrafficRandomness.Controls.Add(Me.XmlDropdown10, 0, 0)
        Me.tblModellingTrafficRandomness.Controls.Add(Me.XmlTextbox52, 0, 1)
        Me.tblModellingTrafficRandomness.Controls.Add(Me.XmlDropdown8, 0, 2)
        Me.tblModellingTrafficRandomness.Controls.Add(Me.XmlDropdown9, 0, 3)
        Me.tblModellingTrafficRandomness.AutoSize = True
        Me.tblModellingTrafficRandomness.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblModellingTrafficRandomness.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingTrafficRandomness.Name = "tblModellingTrafficRandomness"
        Me.tblModellingTrafficRandomness.TabIndex = 64
        Me.XmlDropdown10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown10.DesignLabelText = "Type of random parameter"
        Me.XmlDropdown10.LabelWidth = 200
        Me.XmlDropdown10.Size = New System.Drawing.Size(360, 24)
        Me.XmlDropdown10.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/TypeOfRandomParameter"
        Me.XmlDropdown10.Name = "XmlDropdown10"
        Me.XmlDropdown10.TabIndex = 65
        Me.XmlTextbox52.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox52.DesignLabelText = "Random parameter"
        Me.XmlTextbox52.LabelWidth = 200
        Me.XmlTextbox52.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox52.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/RandomParameter"
        Me.XmlTextbox52.Name = "XmlTextbox52"
        Me.XmlTextbox52.TabIndex = 66
        Me.XmlDropdown8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown8.DesignLabelText = "Type of vehicle in service"
        Me.XmlDropdown8.LabelWidth = 200
        Me.XmlDropdown8.Size = New System.Drawing.Size(360, 24)
        Me.XmlDropdown8.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/TypeOfVehicleInService"
        Me.XmlDropdown8.Name = "XmlDropdown8"
        Me.XmlDropdown8.TabIndex = 67
        Me.XmlDropdown9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown9.DesignLabelText = "Vehicle in service"
        Me.XmlDropdown9.LabelWidth = 200
        Me.XmlDropdown9.Size = New System.Drawing.Size(360, 24)
        Me.XmlDropdown9.Tag = "LIST:TRAFFICSTREAM/Modelling/Advanced/VehicleInService"
        Me.XmlDropdown9.Name = "XmlDropdown9"
        Me.XmlDropdown9.TabIndex = 68
        Me.tabFlows.Controls.Add(Me.TableLayoutPanel2)
        Me.tabFlows.Text = "Flows"
        Me.tabFlows.UseVisualStyleBackColor = True
        Me.tabFlows.Name = "tabFlows"
        Me.tabFlows.TabIndex = 69
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.tabControlFlows, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.LinkFlowDiagram1, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.TabIndex = 70
        Me.tabControlFlows.Controls.Add(Me.tabFlowsFlows)
        Me.tabControlFlows.Controls.Add(Me.tabFlowsUpstream)
        Me.tabControlFlows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControlFlows.Multiline = True
        Me.tabControlFlows.SelectedIndex = 0
        Me.tabControlFlows.Name = "tabControlFlows"
        Me.tabControlFlows.TabIndex = 71
        Me.tabFlowsFlows.Controls.Add(Me.dgvFlowsMain)
        Me.tabFlowsFlows.Controls.Add(Me.cmdFlowAllocationTool)
        Me.tabFlowsFlows.Text = "Flows"
        Me.tabFlowsFlows.UseVisualStyleBackColor = True
        Me.tabFlowsFlows.Name = "tabFlowsFlows"
        Me.tabFlowsFlows.TabIndex = 72
        Me.dgvFlowsMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlowsMain.Name = "dgvFlowsMain"
        Me.dgvFlowsMain.TabIndex = 73
        Me.cmdFlowAllocationTool.AutoSize = True
        Me.cmdFlowAllocationTool.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.cmdFlowAllocationTool.Text = "Flow Allocation Tool..."
        Me.cmdFlowAllocationTool.UseVisualStyleBackColor = True
        Me.cmdFlowAllocationTool.Name = "cmdFlowAllocationTool"
        Me.cmdFlowAllocationTool.TabIndex = 74
        Me.tabFlowsUpstream.Controls.Add(Me.dgvFlowsUpstream)
        Me.tabFlowsUpstream.Controls.Add(Me.dgvFlowsEntry)
        Me.tabFlowsUpstream.Text = "Sources"
        Me.tabFlowsUpstream.UseVisualStyleBackColor = True
        Me.tabFlowsUpstream.Name = "tabFlowsUpstream"
        Me.tabFlowsUpstream.TabIndex = 75
        Me.dgvFlowsUpstream.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlowsUpstream.Name = "dgvFlowsUpstream"
        Me.dgvFlowsUpstream.TabIndex = 76
        Me.dgvFlowsEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvFlowsEntry.Name = "dgvFlowsEntry"
        Me.dgvFlowsEntry.TabIndex = 77
        Me.LinkFlowDiagram1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkFlowDiagram1.Name = "LinkFlowDiagram1"
        Me.LinkFlowDiagram1.TabIndex = 78
        Me.tabSignals.Controls.Add(Me.GroupBox1)
        Me.tabSignals.Text = "Signals"
        Me.tabSignals.UseVisualStyleBackColor = True
        Me.tabSignals.Name = "tabSignals"
        Me.tabSignals.TabIndex = 79
        Me.GroupBox1.Controls.Add(Me.tblTrafficstreamSignals)
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox1.Text = "Signals"
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabIndex = 80
        Me.tblTrafficstreamSignals.ColumnCount = 1
        Me.tblTrafficstreamSignals.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblTrafficstreamSignals.RowCount = 5
        Me.tblTrafficstreamSignals.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamSignals.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamSignals.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamSignals.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamSignals.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblTrafficstreamSignals.Controls.Add(Me.txtTrafficstreamControllerStream, 0, 0)
        Me.tblTrafficstreamSignals.Controls.Add(Me.btnViewControllerStream, 0, 1)
        Me.tblTrafficstreamSignals.Controls.Add(Me.txtTrafficstreamPhase, 0, 2)
        Me.tblTrafficstreamSignals.Controls.Add(Me.chkTrafficstreamPhase2Enabled, 0, 3)
        Me.tblTrafficstreamSignals.Controls.Add(Me.txtTrafficstreamPhase2, 0, 4)
        Me.tblTrafficstreamSignals.AutoSize = True
        Me.tblTrafficstreamSignals.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblTrafficstreamSignals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblTrafficstreamSignals.Name = "tblTrafficstreamSignals"
        Me.tblTrafficstreamSignals.TabIndex = 81
        Me.txtTrafficstreamControllerStream.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamControllerStream.DesignLabelText = "Controller stream"
        Me.txtTrafficstreamControllerStream.LabelWidth = 200
        Me.txtTrafficstreamControllerStream.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamControllerStream.Tag = "LIST:TRAFFICSTREAM/Signals/ControllerStream"
        Me.txtTrafficstreamControllerStream.Name = "txtTrafficstreamControllerStream"
        Me.txtTrafficstreamControllerStream.TabIndex = 82
        Me.btnViewControllerStream.AutoSize = True
        Me.btnViewControllerStream.Text = "View Controller Stream..."
        Me.btnViewControllerStream.UseVisualStyleBackColor = True
        Me.btnViewControllerStream.Name = "btnViewControllerStream"
        Me.btnViewControllerStream.TabIndex = 83
        Me.txtTrafficstreamPhase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamPhase.DesignLabelText = "Phase"
        Me.txtTrafficstreamPhase.LabelWidth = 200
        Me.txtTrafficstreamPhase.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamPhase.Tag = "LIST:TRAFFICSTREAM/Signals/Phase"
        Me.txtTrafficstreamPhase.Name = "txtTrafficstreamPhase"
        Me.txtTrafficstreamPhase.TabIndex = 84
        Me.chkTrafficstreamPhase2Enabled.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamPhase2Enabled.DesignLabelText = "Second phase enabled"
        Me.chkTrafficstreamPhase2Enabled.LabelWidth = 200
        Me.chkTrafficstreamPhase2Enabled.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamPhase2Enabled.Tag = "LIST:TRAFFICSTREAM/Signals/Phase2Enabled"
        Me.chkTrafficstreamPhase2Enabled.Name = "chkTrafficstreamPhase2Enabled"
        Me.chkTrafficstreamPhase2Enabled.TabIndex = 85
        Me.txtTrafficstreamPhase2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamPhase2.DesignLabelText = "Second phase"
        Me.txtTrafficstreamPhase2.LabelWidth = 200
        Me.txtTrafficstreamPhase2.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamPhase2.Tag = "LIST:TRAFFICSTREAM/Signals/Phase2"
        Me.txtTrafficstreamPhase2.Name = "txtTrafficstreamPhase2"
        Me.txtTrafficstreamPhase2.TabIndex = 86
        Me.tabGiveway.Controls.Add(Me.tabControlGivewayData)
        Me.tabGiveway.Controls.Add(Me.lblNotGiveWay2)
        Me.tabGiveway.Text = "Give Way"
        Me.tabGiveway.UseVisualStyleBackColor = True
        Me.tabGiveway.Name = "tabGiveway"
        Me.tabGiveway.TabIndex = 87
        Me.tabControlGivewayData.Controls.Add(Me.tabGivewaySomething)
        Me.tabControlGivewayData.Controls.Add(Me.tabGivewayConflicts)
        Me.tabControlGivewayData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControlGivewayData.Multiline = True
        Me.tabControlGivewayData.SelectedIndex = 0
        Me.tabControlGivewayData.Name = "tabControlGivewayData"
        Me.tabControlGivewayData.TabIndex = 88
        Me.tabGivewaySomething.Controls.Add(Me.tblGiveWay)
        Me.tabGivewaySomething.Text = "Give Way"
        Me.tabGivewaySomething.UseVisualStyleBackColor = True
        Me.tabGivewaySomething.Name = "tabGivewaySomething"
        Me.tabGivewaySomething.TabIndex = 89
        Me.tblGiveWay.ColumnCount = 1
        Me.tblGiveWay.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblGiveWay.RowCount = 2
        Me.tblGiveWay.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGiveWay.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblGiveWay.Controls.Add(Me.GroupBox3, 0, 0)
        Me.tblGiveWay.AutoScroll = True
        Me.tblGiveWay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblGiveWay.Name = "tblGiveWay"
        Me.tblGiveWay.TabIndex = 90
        Me.GroupBox3.Controls.Add(Me.tblGivewayStepwise)
        Me.GroupBox3.AutoSize = True
        Me.GroupBox3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Text = "Give Way"
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabIndex = 91
        Me.tblGivewayStepwise.ColumnCount = 1
        Me.tblGivewayStepwise.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblGivewayStepwise.RowCount = 8
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblGivewayStepwise.Controls.Add(Me.cboTrafficstreamOpposedTrafficType, 0, 0)
        Me.tblGivewayStepwise.Controls.Add(Me.chkTrafficstreamUseRR67, 0, 1)
        Me.tblGivewayStepwise.Controls.Add(Me.txtTrafficstreamNumStorageSpaces, 0, 2)
        Me.tblGivewayStepwise.Controls.Add(Me.txtTrafficstreamTurnRadius, 0, 3)
        Me.tblGivewayStepwise.Controls.Add(Me.chkTrafficstreamVisibilityRestricted, 0, 4)
        Me.tblGivewayStepwise.Controls.Add(Me.cboTrafficstreamVisibilityRestrictedByType, 0, 5)
        Me.tblGivewayStepwise.Controls.Add(Me.txtTrafficstreamVisibilityRestrictedByLink, 0, 6)
        Me.tblGivewayStepwise.Controls.Add(Me.txtTrafficstreamVisibilityRestrictedByTrafficstream, 0, 7)
        Me.tblGivewayStepwise.AutoSize = True
        Me.tblGivewayStepwise.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblGivewayStepwise.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblGivewayStepwise.Name = "tblGivewayStepwise"
        Me.tblGivewayStepwise.TabIndex = 92
        Me.cboTrafficstreamOpposedTrafficType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTrafficstreamOpposedTrafficType.DesignLabelText = "Opposed traffic"
        Me.cboTrafficstreamOpposedTrafficType.LabelWidth = 200
        Me.cboTrafficstreamOpposedTrafficType.Size = New System.Drawing.Size(360, 24)
        Me.cboTrafficstreamOpposedTrafficType.Tag = "LIST:TRAFFICSTREAM/GiveWayData/OpposedTraffic"
        Me.cboTrafficstreamOpposedTrafficType.Name = "cboTrafficstreamOpposedTrafficType"
        Me.cboTrafficstreamOpposedTrafficType.TabIndex = 93
        Me.chkTrafficstreamUseRR67.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamUseRR67.DesignLabelText = "Use RR67"
        Me.chkTrafficstreamUseRR67.LabelWidth = 200
        Me.chkTrafficstreamUseRR67.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamUseRR67.Tag = "LIST:TRAFFICSTREAM/GiveWayData/UseRR67"
        Me.chkTrafficstreamUseRR67.Name = "chkTrafficstreamUseRR67"
        Me.chkTrafficstreamUseRR67.TabIndex = 94
        Me.txtTrafficstreamNumStorageSpaces.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamNumStorageSpaces.DesignLabelText = "Number of storage spaces"
        Me.txtTrafficstreamNumStorageSpaces.LabelWidth = 200
        Me.txtTrafficstreamNumStorageSpaces.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamNumStorageSpaces.Tag = "LIST:TRAFFICSTREAM/GiveWayData/NumberOfStorageSpaces"
        Me.txtTrafficstreamNumStorageSpaces.Name = "txtTrafficstreamNumStorageSpaces"
        Me.txtTrafficstreamNumStorageSpaces.TabIndex = 95
        Me.txtTrafficstreamTurnRadius.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamTurnRadius.DesignLabelText = "Radius of turn"
        Me.txtTrafficstreamTurnRadius.LabelWidth = 200
        Me.txtTrafficstreamTurnRadius.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamTurnRadius.Tag = "LIST:TRAFFICSTREAM/GiveWayData/RadiusOfTurn"
        Me.txtTrafficstreamTurnRadius.Name = "txtTrafficstreamTurnRadius"
        Me.txtTrafficstreamTurnRadius.TabIndex = 96
        Me.chkTrafficstreamVisibilityRestricted.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTrafficstreamVisibilityRestricted.DesignLabelText = "Visibility restricted"
        Me.chkTrafficstreamVisibilityRestricted.LabelWidth = 200
        Me.chkTrafficstreamVisibilityRestricted.Size = New System.Drawing.Size(360, 24)
        Me.chkTrafficstreamVisibilityRestricted.Tag = "LIST:TRAFFICSTREAM/GiveWayData/VisibilityRestricted"
        Me.chkTrafficstreamVisibilityRestricted.Name = "chkTrafficstreamVisibilityRestricted"
        Me.chkTrafficstreamVisibilityRestricted.TabIndex = 97
        Me.cboTrafficstreamVisibilityRestrictedByType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboTrafficstreamVisibilityRestrictedByType.DesignLabelText = "Visibility restricted by"
        Me.cboTrafficstreamVisibilityRestrictedByType.LabelWidth = 200
        Me.cboTrafficstreamVisibilityRestrictedByType.Size = New System.Drawing.Size(360, 24)
        Me.cboTrafficstreamVisibilityRestrictedByType.Tag = "LIST:TRAFFICSTREAM/GiveWayData/VisibilityRestrictedBy"
        Me.cboTrafficstreamVisibilityRestrictedByType.Name = "cboTrafficstreamVisibilityRestrictedByType"
        Me.cboTrafficstreamVisibilityRestrictedByType.TabIndex = 98
        Me.txtTrafficstreamVisibilityRestrictedByLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamVisibilityRestrictedByLink.DesignLabelText = "Restricted by link"
        Me.txtTrafficstreamVisibilityRestrictedByLink.LabelWidth = 200
        Me.txtTrafficstreamVisibilityRestrictedByLink.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamVisibilityRestrictedByLink.Tag = "LIST:TRAFFICSTREAM/GiveWayData/VisibilityRestrictedByLink"
        Me.txtTrafficstreamVisibilityRestrictedByLink.Name = "txtTrafficstreamVisibilityRestrictedByLink"
        Me.txtTrafficstreamVisibilityRestrictedByLink.TabIndex = 99
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.DesignLabelText = "Restricted by traffic stream"
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.LabelWidth = 200
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.Size = New System.Drawing.Size(360, 24)
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.Tag = "LIST:TRAFFICSTREAM/GiveWayData/VisibilityRestrictedByTrafficStream"
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.Name = "txtTrafficstreamVisibilityRestrictedByTrafficstream"
        Me.txtTrafficstreamVisibilityRestrictedByTrafficstream.TabIndex = 100
        Me.tabGivewayConflicts.Controls.Add(Me.TableLayoutPanel3)
        Me.tabGivewayConflicts.Text = "Conflicts"
        Me.tabGivewayConflicts.UseVisualStyleBackColor = True
        Me.tabGivewayConflicts.Name = "tabGivewayConflicts"
        Me.tabGivewayConflicts.TabIndex = 101
        Me.TableLayoutPanel3.ColumnCount = 2
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowCount = 3
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.Controls.Add(Me.lstMovements, 0, 0)
        Me.TableLayoutPanel3.SetRowSpan(Me.lstMovements, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Panel6, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.dgvConflicts, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel6, 1, 2)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.TabIndex = 102
        Me.lstMovements.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstMovements.Name = "lstMovements"
        Me.lstMovements.TabIndex = 103
        Me.Panel6.Controls.Add(Me.tblMovement)
        Me.Panel6.Controls.Add(Me.tblAllMovement)
        Me.Panel6.AutoSize = True
        Me.Panel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel6.Name = "Panel6"
        Me.Panel6.TabIndex = 104
        Me.tblMovement.ColumnCount = 1
        Me.tblMovement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMovement.RowCount = 4
        Me.tblMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblMovement.Controls.Add(Me.XmlTextbox7, 0, 0)
        Me.tblMovement.Controls.Add(Me.XmlTextbox8, 0, 1)
        Me.tblMovement.Controls.Add(Me.XmlTextbox9, 0, 2)
        Me.tblMovement.Controls.Add(Me.XmlTextbox10, 0, 3)
        Me.tblMovement.AutoSize = True
        Me.tblMovement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMovement.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMovement.Name = "tblMovement"
        Me.tblMovement.TabIndex = 105
        Me.XmlTextbox7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox7.DesignLabelText = "Percentage opposed"
        Me.XmlTextbox7.LabelWidth = 200
        Me.XmlTextbox7.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox7.Tag = "LIST:MOVEMENT/PercentageOpposed"
        Me.XmlTextbox7.Name = "XmlTextbox7"
        Me.XmlTextbox7.TabIndex = 106
        Me.XmlTextbox8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox8.DesignLabelText = "Max flow at give way"
        Me.XmlTextbox8.LabelWidth = 200
        Me.XmlTextbox8.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox8.Tag = "LIST:MOVEMENT/MaxFlowAtGiveWay"
        Me.XmlTextbox8.Name = "XmlTextbox8"
        Me.XmlTextbox8.TabIndex = 107
        Me.XmlTextbox9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox9.DesignLabelText = "Max flow at give way unopposed"
        Me.XmlTextbox9.LabelWidth = 200
        Me.XmlTextbox9.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox9.Tag = "LIST:MOVEMENT/MaxFlowAtGiveWayUnopposed"
        Me.XmlTextbox9.Name = "XmlTextbox9"
        Me.XmlTextbox9.TabIndex = 108
        Me.XmlTextbox10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox10.DesignLabelText = "Max congested capacity"
        Me.XmlTextbox10.LabelWidth = 200
        Me.XmlTextbox10.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox10.Tag = "LIST:MOVEMENT/MaxCongestedCapacity"
        Me.XmlTextbox10.Name = "XmlTextbox10"
        Me.XmlTextbox10.TabIndex = 109
        Me.tblAllMovement.ColumnCount = 1
        Me.tblAllMovement.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblAllMovement.RowCount = 3
        Me.tblAllMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblAllMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblAllMovement.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblAllMovement.Controls.Add(Me.XmlTextbox29, 0, 0)
        Me.tblAllMovement.Controls.Add(Me.XmlTextbox11, 0, 1)
        Me.tblAllMovement.Controls.Add(Me.XmlTextbox12, 0, 2)
        Me.tblAllMovement.AutoSize = True
        Me.tblAllMovement.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblAllMovement.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblAllMovement.Name = "tblAllMovement"
        Me.tblAllMovement.TabIndex = 110
        Me.XmlTextbox29.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox29.DesignLabelText = "Percentage opposed"
        Me.XmlTextbox29.LabelWidth = 200
        Me.XmlTextbox29.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox29.Tag = "LIST:ALLMOVEMENTS/PercentageOpposed"
        Me.XmlTextbox29.Name = "XmlTextbox29"
        Me.XmlTextbox29.TabIndex = 111
        Me.XmlTextbox11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox11.DesignLabelText = "Max flow at give way"
        Me.XmlTextbox11.LabelWidth = 200
        Me.XmlTextbox11.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox11.Tag = "LIST:ALLMOVEMENTS/MaxFlowAtGiveWay"
        Me.XmlTextbox11.Name = "XmlTextbox11"
        Me.XmlTextbox11.TabIndex = 112
        Me.XmlTextbox12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox12.DesignLabelText = "Max flow at give way unopposed"
        Me.XmlTextbox12.LabelWidth = 200
        Me.XmlTextbox12.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox12.Tag = "LIST:ALLMOVEMENTS/MaxFlowAtGiveWayUnopposed"
        Me.XmlTextbox12.Name = "XmlTextbox12"
        Me.XmlTextbox12.TabIndex = 113
        Me.dgvConflicts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvConflicts.Name = "dgvConflicts"
        Me.dgvConflicts.TabIndex = 114
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.Controls.Add(Me.btnAddConflict, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.btnDelConflict, 1, 0)
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.TabIndex = 115
        Me.btnAddConflict.AutoSize = True
        Me.btnAddConflict.Text = "Add Conflict"
        Me.btnAddConflict.Name = "btnAddConflict"
        Me.btnAddConflict.TabIndex = 116
        Me.btnDelConflict.AutoSize = True
        Me.btnDelConflict.Text = "Delete Conflict"
        Me.btnDelConflict.Name = "btnDelConflict"
        Me.btnDelConflict.TabIndex = 117
        Me.lblNotGiveWay2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNotGiveWay2.Text = "This traffic stream is not give way."
        Me.lblNotGiveWay2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNotGiveWay2.Visible = False
        Me.lblNotGiveWay2.Name = "lblNotGiveWay2"
        Me.lblNotGiveWay2.TabIndex = 118
        Me.tabQuickFlares.Controls.Add(Me.TableLayoutPanel4)
        Me.tabQuickFlares.Text = "Quick Flares"
        Me.tabQuickFlares.UseVisualStyleBackColor = True
        Me.tabQuickFlares.Name = "tabQuickFlares"
        Me.tabQuickFlares.TabIndex = 119
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.Controls.Add(Me.dgvQuickFlares, 0, 0)
        Me.TableLayoutPanel4.SetColumnSpan(Me.dgvQuickFlares, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.btnAddQuickFlare, 1, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.btnDelQuickFlare, 2, 1)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.TabIndex = 120
        Me.dgvQuickFlares.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvQuickFlares.Name = "dgvQuickFlares"
        Me.dgvQuickFlares.TabIndex = 121
        Me.btnAddQuickFlare.AutoSize = True
        Me.btnAddQuickFlare.Text = "Add Quick Flare"
        Me.btnAddQuickFlare.UseVisualStyleBackColor = True
        Me.btnAddQuickFlare.Name = "btnAddQuickFlare"
        Me.btnAddQuickFlare.TabIndex = 122
        Me.btnDelQuickFlare.AutoSize = True
        Me.btnDelQuickFlare.Text = "Delete Quick Flare"
        Me.btnDelQuickFlare.UseVisualStyleBackColor = True
        Me.btnDelQuickFlare.Name = "btnDelQuickFlare"
        Me.btnDelQuickFlare.TabIndex = 123
        Me.tabNormal.Controls.Add(Me.tblNormalbusesNormal)
        Me.tabNormal.Text = "Normal"
        Me.tabNormal.UseVisualStyleBackColor = True
        Me.tabNormal.Name = "tabNormal"
        Me.tabNormal.TabIndex = 124
        Me.tblNormalbusesNormal.ColumnCount = 3
        Me.tblNormalbusesNormal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblNormalbusesNormal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesNormal.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesNormal.RowCount = 5
        Me.tblNormalbusesNormal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesNormal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesNormal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesNormal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblNormalbusesNormal.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesNormal.Controls.Add(Me.XmlTextbox20, 0, 0)
        Me.tblNormalbusesNormal.SetColumnSpan(Me.XmlTextbox20, 3)
        Me.tblNormalbusesNormal.Controls.Add(Me.XmlTextbox21, 0, 1)
        Me.tblNormalbusesNormal.SetColumnSpan(Me.XmlTextbox21, 3)
        Me.tblNormalbusesNormal.Controls.Add(Me.Label3, 0, 2)
        Me.tblNormalbusesNormal.SetColumnSpan(Me.Label3, 3)
        Me.tblNormalbusesNormal.Controls.Add(Me.dgvNormalPerPath, 0, 3)
        Me.tblNormalbusesNormal.SetColumnSpan(Me.dgvNormalPerPath, 3)
        Me.tblNormalbusesNormal.Controls.Add(Me.btnAddPerPathNormal, 1, 4)
        Me.tblNormalbusesNormal.Controls.Add(Me.btnDelPerPathNormal, 2, 4)
        Me.tblNormalbusesNormal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblNormalbusesNormal.Name = "tblNormalbusesNormal"
        Me.tblNormalbusesNormal.TabIndex = 125
        Me.XmlTextbox20.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox20.DesignLabelText = "Stop weighting"
        Me.XmlTextbox20.LabelWidth = 200
        Me.XmlTextbox20.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox20.Tag = "LIST:TRAFFICSTREAM/Normal/StopWeighting"
        Me.XmlTextbox20.Name = "XmlTextbox20"
        Me.XmlTextbox20.TabIndex = 126
        Me.XmlTextbox21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox21.DesignLabelText = "Delay weighting"
        Me.XmlTextbox21.LabelWidth = 200
        Me.XmlTextbox21.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox21.Tag = "LIST:TRAFFICSTREAM/Normal/DelayWeighting"
        Me.XmlTextbox21.Name = "XmlTextbox21"
        Me.XmlTextbox21.TabIndex = 127
        Me.Label3.AutoSize = True
        Me.Label3.Text = "Per path"
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 128
        Me.dgvNormalPerPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvNormalPerPath.Name = "dgvNormalPerPath"
        Me.dgvNormalPerPath.TabIndex = 129
        Me.btnAddPerPathNormal.AutoSize = True
        Me.btnAddPerPathNormal.Text = "Add Per Path"
        Me.btnAddPerPathNormal.UseVisualStyleBackColor = True
        Me.btnAddPerPathNormal.Name = "btnAddPerPathNormal"
        Me.btnAddPerPathNormal.TabIndex = 130
        Me.btnDelPerPathNormal.AutoSize = True
        Me.btnDelPerPathNormal.Text = "Delete Per Path"
        Me.btnDelPerPathNormal.UseVisualStyleBackColor = True
        Me.btnDelPerPathNormal.Name = "btnDelPerPathNormal"
        Me.btnDelPerPathNormal.TabIndex = 131
        Me.tabBus.Controls.Add(Me.tblModellingWeights)
        Me.tabBus.Text = "Buses"
        Me.tabBus.UseVisualStyleBackColor = True
        Me.tabBus.Name = "tabBus"
        Me.tabBus.TabIndex = 132
        Me.tblModellingWeights.ColumnCount = 3
        Me.tblModellingWeights.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingWeights.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.RowCount = 6
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblModellingWeights.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblModellingWeights.Controls.Add(Me.XmlTextbox13, 0, 0)
        Me.tblModellingWeights.SetColumnSpan(Me.XmlTextbox13, 3)
        Me.tblModellingWeights.Controls.Add(Me.XmlTextbox14, 0, 1)
        Me.tblModellingWeights.SetColumnSpan(Me.XmlTextbox14, 3)
        Me.tblModellingWeights.Controls.Add(Me.XmlTextbox15, 0, 2)
        Me.tblModellingWeights.SetColumnSpan(Me.XmlTextbox15, 3)
        Me.tblModellingWeights.Controls.Add(Me.Label1, 0, 3)
        Me.tblModellingWeights.SetColumnSpan(Me.Label1, 3)
        Me.tblModellingWeights.Controls.Add(Me.dgvBusPerPath, 0, 4)
        Me.tblModellingWeights.SetColumnSpan(Me.dgvBusPerPath, 3)
        Me.tblModellingWeights.Controls.Add(Me.btnAddPerPathBus, 1, 5)
        Me.tblModellingWeights.Controls.Add(Me.btnDelPerPathBus, 2, 5)
        Me.tblModellingWeights.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblModellingWeights.Name = "tblModellingWeights"
        Me.tblModellingWeights.TabIndex = 133
        Me.XmlTextbox13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox13.DesignLabelText = "Stationary time"
        Me.XmlTextbox13.LabelWidth = 200
        Me.XmlTextbox13.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox13.Tag = "LIST:TRAFFICSTREAM/Buses/StationaryTime"
        Me.XmlTextbox13.Name = "XmlTextbox13"
        Me.XmlTextbox13.TabIndex = 134
        Me.XmlTextbox14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox14.DesignLabelText = "Stop weighting"
        Me.XmlTextbox14.LabelWidth = 200
        Me.XmlTextbox14.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox14.Tag = "LIST:TRAFFICSTREAM/Buses/StopWeighting"
        Me.XmlTextbox14.Name = "XmlTextbox14"
        Me.XmlTextbox14.TabIndex = 135
        Me.XmlTextbox15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox15.DesignLabelText = "Delay weighting"
        Me.XmlTextbox15.LabelWidth = 200
        Me.XmlTextbox15.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox15.Tag = "LIST:TRAFFICSTREAM/Buses/DelayWeighting"
        Me.XmlTextbox15.Name = "XmlTextbox15"
        Me.XmlTextbox15.TabIndex = 136
        Me.Label1.AutoSize = True
        Me.Label1.Text = "Per path"
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 137
        Me.dgvBusPerPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvBusPerPath.Name = "dgvBusPerPath"
        Me.dgvBusPerPath.TabIndex = 138
        Me.btnAddPerPathBus.AutoSize = True
        Me.btnAddPerPathBus.Text = "Add Per Path"
        Me.btnAddPerPathBus.UseVisualStyleBackColor = True
        Me.btnAddPerPathBus.Name = "btnAddPerPathBus"
        Me.btnAddPerPathBus.TabIndex = 139
        Me.btnDelPerPathBus.AutoSize = True
        Me.btnDelPerPathBus.Text = "Delete Per Path"
        Me.btnDelPerPathBus.UseVisualStyleBackColor = True
        Me.btnDelPerPathBus.Name = "btnDelPerPathBus"
        Me.btnDelPerPathBus.TabIndex = 140
        Me.tabTram.Controls.Add(Me.tblNormalbusesTrams)
        Me.tabTram.Text = "Trams"
        Me.tabTram.UseVisualStyleBackColor = True
        Me.tabTram.Name = "tabTram"
        Me.tabTram.TabIndex = 141
        Me.tblNormalbusesTrams.ColumnCount = 3
        Me.tblNormalbusesTrams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblNormalbusesTrams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.RowCount = 6
        Me.tblNormalbusesTrams.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblNormalbusesTrams.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblNormalbusesTrams.Controls.Add(Me.XmlTextbox16, 0, 0)
        Me.tblNormalbusesTrams.SetColumnSpan(Me.XmlTextbox16, 3)
        Me.tblNormalbusesTrams.Controls.Add(Me.XmlTextbox17, 0, 1)
        Me.tblNormalbusesTrams.SetColumnSpan(Me.XmlTextbox17, 3)
        Me.tblNormalbusesTrams.Controls.Add(Me.XmlTextbox18, 0, 2)
        Me.tblNormalbusesTrams.SetColumnSpan(Me.XmlTextbox18, 3)
        Me.tblNormalbusesTrams.Controls.Add(Me.Label2, 0, 3)
        Me.tblNormalbusesTrams.SetColumnSpan(Me.Label2, 3)
        Me.tblNormalbusesTrams.Controls.Add(Me.dgvTramPerPath, 0, 4)
        Me.tblNormalbusesTrams.SetColumnSpan(Me.dgvTramPerPath, 3)
        Me.tblNormalbusesTrams.Controls.Add(Me.btnAddPerPathTram, 1, 5)
        Me.tblNormalbusesTrams.Controls.Add(Me.btnDelPerPathTram, 2, 5)
        Me.tblNormalbusesTrams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblNormalbusesTrams.Name = "tblNormalbusesTrams"
        Me.tblNormalbusesTrams.TabIndex = 142
        Me.XmlTextbox16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox16.DesignLabelText = "Stationary time"
        Me.XmlTextbox16.LabelWidth = 200
        Me.XmlTextbox16.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox16.Tag = "LIST:TRAFFICSTREAM/Trams/StationaryTime"
        Me.XmlTextbox16.Name = "XmlTextbox16"
        Me.XmlTextbox16.TabIndex = 143
        Me.XmlTextbox17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox17.DesignLabelText = "Stop weighting"
        Me.XmlTextbox17.LabelWidth = 200
        Me.XmlTextbox17.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox17.Tag = "LIST:TRAFFICSTREAM/Trams/StopWeighting"
        Me.XmlTextbox17.Name = "XmlTextbox17"
        Me.XmlTextbox17.TabIndex = 144
        Me.XmlTextbox18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox18.DesignLabelText = "Delay weighting"
        Me.XmlTextbox18.LabelWidth = 200
        Me.XmlTextbox18.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox18.Tag = "LIST:TRAFFICSTREAM/Trams/DelayWeighting"
        Me.XmlTextbox18.Name = "XmlTextbox18"
        Me.XmlTextbox18.TabIndex = 145
        Me.Label2.AutoSize = True
        Me.Label2.Text = "Per path"
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 146
        Me.dgvTramPerPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvTramPerPath.Name = "dgvTramPerPath"
        Me.dgvTramPerPath.TabIndex = 147
        Me.btnAddPerPathTram.AutoSize = True
        Me.btnAddPerPathTram.Text = "Add Per Path"
        Me.btnAddPerPathTram.UseVisualStyleBackColor = True
        Me.btnAddPerPathTram.Name = "btnAddPerPathTram"
        Me.btnAddPerPathTram.TabIndex = 148
        Me.btnDelPerPathTram.AutoSize = True
        Me.btnDelPerPathTram.Text = "Delete Per Path"
        Me.btnDelPerPathTram.UseVisualStyleBackColor = True
        Me.btnDelPerPathTram.Name = "btnDelPerPathTram"
        Me.btnDelPerPathTram.TabIndex = 149
        Me.tabResults.Controls.Add(Me.tblResults)
        Me.tabResults.Text = "Results"
        Me.tabResults.UseVisualStyleBackColor = True
        Me.tabResults.Name = "tabResults"
        Me.tabResults.TabIndex = 150
        Me.tblResults.ColumnCount = 2
        Me.tblResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblResults.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tblResults.RowCount = 2
        Me.tblResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblResults.Controls.Add(Me.grpResults1, 0, 0)
        Me.tblResults.Controls.Add(Me.grpResults2, 1, 0)
        Me.tblResults.Controls.Add(Me.tblResultLinks, 0, 1)
        Me.tblResults.SetColumnSpan(Me.tblResultLinks, 2)
        Me.tblResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblResults.Name = "tblResults"
        Me.tblResults.TabIndex = 151
        Me.grpResults1.Controls.Add(Me.tblResults1)
        Me.grpResults1.AutoSize = True
        Me.grpResults1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpResults1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpResults1.Text = "Results"
        Me.grpResults1.TabStop = False
        Me.grpResults1.Name = "grpResults1"
        Me.grpResults1.TabIndex = 152
        Me.tblResults1.ColumnCount = 1
        Me.tblResults1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblResults1.RowCount = 6
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults1.Controls.Add(Me.XmlTextbox22, 0, 0)
        Me.tblResults1.Controls.Add(Me.XmlTextbox24, 0, 1)
        Me.tblResults1.Controls.Add(Me.XmlTextbox25, 0, 2)
        Me.tblResults1.Controls.Add(Me.XmlTextbox26, 0, 3)
        Me.tblResults1.Controls.Add(Me.XmlTextbox27, 0, 4)
        Me.tblResults1.Controls.Add(Me.XmlTextbox28, 0, 5)
        Me.tblResults1.AutoSize = True
        Me.tblResults1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblResults1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblResults1.Name = "tblResults1"
        Me.tblResults1.TabIndex = 153
        Me.XmlTextbox22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox22.DesignLabelText = "Level of service"
        Me.XmlTextbox22.LabelWidth = 200
        Me.XmlTextbox22.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox22.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/SignalledLoS"
        Me.XmlTextbox22.Name = "XmlTextbox22"
        Me.XmlTextbox22.TabIndex = 154
        Me.XmlTextbox24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox24.DesignLabelText = "Degree of saturation"
        Me.XmlTextbox24.LabelWidth = 200
        Me.XmlTextbox24.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox24.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/DegreeOfSaturation"
        Me.XmlTextbox24.Name = "XmlTextbox24"
        Me.XmlTextbox24.TabIndex = 155
        Me.XmlTextbox25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox25.DesignLabelText = "Actual green"
        Me.XmlTextbox25.LabelWidth = 200
        Me.XmlTextbox25.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox25.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/ActualGreen"
        Me.XmlTextbox25.Name = "XmlTextbox25"
        Me.XmlTextbox25.TabIndex = 156
        Me.XmlTextbox26.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox26.DesignLabelText = "Practical reserve capacity"
        Me.XmlTextbox26.LabelWidth = 200
        Me.XmlTextbox26.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox26.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/PracticalReserveCapacity"
        Me.XmlTextbox26.Name = "XmlTextbox26"
        Me.XmlTextbox26.TabIndex = 157
        Me.XmlTextbox27.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox27.DesignLabelText = "Calculated saturation flow"
        Me.XmlTextbox27.LabelWidth = 200
        Me.XmlTextbox27.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox27.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/CalculatedSatFlow"
        Me.XmlTextbox27.Name = "XmlTextbox27"
        Me.XmlTextbox27.TabIndex = 158
        Me.XmlTextbox28.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox28.DesignLabelText = "Calculated flow entering"
        Me.XmlTextbox28.LabelWidth = 200
        Me.XmlTextbox28.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox28.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/CalculatedFlowEnteringLTS"
        Me.XmlTextbox28.Name = "XmlTextbox28"
        Me.XmlTextbox28.TabIndex = 159
        Me.grpResults2.Controls.Add(Me.tblResults2)
        Me.grpResults2.AutoSize = True
        Me.grpResults2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpResults2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpResults2.Text = "Results"
        Me.grpResults2.TabStop = False
        Me.grpResults2.Name = "grpResults2"
        Me.grpResults2.TabIndex = 160
        Me.tblResults2.ColumnCount = 1
        Me.tblResults2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblResults2.RowCount = 5
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResults2.Controls.Add(Me.XmlTextbox1, 0, 0)
        Me.tblResults2.Controls.Add(Me.XmlTextbox2, 0, 1)
        Me.tblResults2.Controls.Add(Me.XmlTextbox19, 0, 2)
        Me.tblResults2.Controls.Add(Me.XmlTextbox3, 0, 3)
        Me.tblResults2.Controls.Add(Me.XmlTextbox4, 0, 4)
        Me.tblResults2.AutoSize = True
        Me.tblResults2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblResults2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblResults2.Name = "tblResults2"
        Me.tblResults2.TabIndex = 161
        Me.XmlTextbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox1.DesignLabelText = "Performance index"
        Me.XmlTextbox1.LabelWidth = 200
        Me.XmlTextbox1.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox1.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/PerformanceIndex"
        Me.XmlTextbox1.Name = "XmlTextbox1"
        Me.XmlTextbox1.TabIndex = 162
        Me.XmlTextbox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox2.DesignLabelText = "Mean delay per PCU"
        Me.XmlTextbox2.LabelWidth = 200
        Me.XmlTextbox2.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox2.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/MeanDelayPerPCU"
        Me.XmlTextbox2.Name = "XmlTextbox2"
        Me.XmlTextbox2.TabIndex = 163
        Me.XmlTextbox19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox19.DesignLabelText = "Mean max queue"
        Me.XmlTextbox19.LabelWidth = 200
        Me.XmlTextbox19.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox19.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/MeanMaxQueue"
        Me.XmlTextbox19.Name = "XmlTextbox19"
        Me.XmlTextbox19.TabIndex = 164
        Me.XmlTextbox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox3.DesignLabelText = "Weighted cost of delay"
        Me.XmlTextbox3.LabelWidth = 200
        Me.XmlTextbox3.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox3.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/WeightedCostOfDelay"
        Me.XmlTextbox3.Name = "XmlTextbox3"
        Me.XmlTextbox3.TabIndex = 165
        Me.XmlTextbox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox4.DesignLabelText = "Weighted cost of stops"
        Me.XmlTextbox4.LabelWidth = 200
        Me.XmlTextbox4.Size = New System.Drawing.Size(360, 24)
        Me.XmlTextbox4.Tag = "LIST:TRAFFICSTREAM/Results[@TimeSegment='1']/VehicleSummary/WeightedCostOfStops"
        Me.XmlTextbox4.Name = "XmlTextbox4"
        Me.XmlTextbox4.TabIndex = 166
        Me.tblResultLinks.ColumnCount = 1
        Me.tblResultLinks.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblResultLinks.RowCount = 6
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResultLinks.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tblResultLinks.Controls.Add(Me.lnkFlowsAndSignals, 0, 0)
        Me.tblResultLinks.Controls.Add(Me.lnkStopsAndDelays, 0, 1)
        Me.tblResultLinks.Controls.Add(Me.lnkQueuesAndBlocking, 0, 2)
        Me.tblResultLinks.Controls.Add(Me.lnkJourneyTimes, 0, 3)
        Me.tblResultLinks.Controls.Add(Me.lnkFlare, 0, 4)
        Me.tblResultLinks.Controls.Add(Me.lnkAdvanced, 0, 5)
        Me.tblResultLinks.AutoSize = True
        Me.tblResultLinks.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblResultLinks.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblResultLinks.Name = "tblResultLinks"
        Me.tblResultLinks.TabIndex = 167
        Me.lnkFlowsAndSignals.AutoSize = True
        Me.lnkFlowsAndSignals.Text = "Flows and Signals"
        Me.lnkFlowsAndSignals.Name = "lnkFlowsAndSignals"
        Me.lnkFlowsAndSignals.TabIndex = 168
        Me.lnkStopsAndDelays.AutoSize = True
        Me.lnkStopsAndDelays.Text = "Stops and Delays"
        Me.lnkStopsAndDelays.Name = "lnkStopsAndDelays"
        Me.lnkStopsAndDelays.TabIndex = 169
        Me.lnkQueuesAndBlocking.AutoSize = True
        Me.lnkQueuesAndBlocking.Text = "Queues and Blocking"
        Me.lnkQueuesAndBlocking.Name = "lnkQueuesAndBlocking"
        Me.lnkQueuesAndBlocking.TabIndex = 170
        Me.lnkJourneyTimes.AutoSize = True
        Me.lnkJourneyTimes.Text = "Journey Times"
        Me.lnkJourneyTimes.Name = "lnkJourneyTimes"
        Me.lnkJourneyTimes.TabIndex = 171
        Me.lnkFlare.AutoSize = True
        Me.lnkFlare.Text = "Flare"
        Me.lnkFlare.Name = "lnkFlare"
        Me.lnkFlare.TabIndex = 172
        Me.lnkAdvanced.AutoSize = True
        Me.lnkAdvanced.Text = "Advanced"
        Me.lnkAdvanced.Name = "lnkAdvanced"
        Me.lnkAdvanced.TabIndex = 173
        Me.lblNoTrafficStreams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNoTrafficStreams.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoTrafficStreams.Text = "No Traffic Streams.  You can add one using the Network Diagram."
        Me.lblNoTrafficStreams.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNoTrafficStreams.Visible = False
        Me.lblNoTrafficStreams.Name = "lblNoTrafficStreams"
        Me.lblNoTrafficStreams.TabIndex = 174
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 580)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        Me.Name = "frmTrafficStreamData"
        Me.Text = "Traffic Streams"
        Me.tblResultLinks.ResumeLayout(False)
        Me.tblResultLinks.PerformLayout()
        Me.tblResults2.ResumeLayout(False)
        Me.tblResults2.PerformLayout()
        Me.grpResults2.ResumeLayout(False)
        Me.grpResults2.PerformLayout()
        Me.tblResults1.ResumeLayout(False)
        Me.tblResults1.PerformLayout()
        Me.grpResults1.ResumeLayout(False)
        Me.grpResults1.PerformLayout()
        Me.tblResults.ResumeLayout(False)
        Me.tabResults.ResumeLayout(False)
        Me.tblNormalbusesTrams.ResumeLayout(False)
        Me.tabTram.ResumeLayout(False)
        Me.tblModellingWeights.ResumeLayout(False)
        Me.tabBus.ResumeLayout(False)
        Me.tblNormalbusesNormal.ResumeLayout(False)
        Me.tabNormal.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.tabQuickFlares.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.tblAllMovement.ResumeLayout(False)
        Me.tblAllMovement.PerformLayout()
        Me.tblMovement.ResumeLayout(False)
        Me.tblMovement.PerformLayout()
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.tabGivewayConflicts.ResumeLayout(False)
        Me.tblGivewayStepwise.ResumeLayout(False)
        Me.tblGivewayStepwise.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.tblGiveWay.ResumeLayout(False)
        Me.tabGivewaySomething.ResumeLayout(False)
        Me.tabControlGivewayData.ResumeLayout(False)
        Me.tabGiveway.ResumeLayout(False)
        Me.tblTrafficstreamSignals.ResumeLayout(False)
        Me.tblTrafficstreamSignals.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tabSignals.ResumeLayout(False)
        Me.tabFlowsUpstream.ResumeLayout(False)
        Me.tabFlowsFlows.ResumeLayout(False)
        Me.tabControlFlows.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.tabFlows.ResumeLayout(False)
        Me.tblModellingTrafficRandomness.ResumeLayout(False)
        Me.tblModellingTrafficRandomness.PerformLayout()
        Me.GroupBox14.ResumeLayout(False)
        Me.GroupBox14.PerformLayout()
        Me.tblModellingQueues.ResumeLayout(False)
        Me.tblModellingQueues.PerformLayout()
        Me.grpModellingQueues.ResumeLayout(False)
        Me.grpModellingQueues.PerformLayout()
        Me.tblModellingGeneral.ResumeLayout(False)
        Me.tblModellingGeneral.PerformLayout()
        Me.GroupBox13.ResumeLayout(False)
        Me.GroupBox13.PerformLayout()
        Me.tblModellingTraffic.ResumeLayout(False)
        Me.tabNormalbusesnormal.ResumeLayout(False)
        Me.tblModellingDosPenalty.ResumeLayout(False)
        Me.tblModellingDosPenalty.PerformLayout()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.tblModellingQueuePenalties.ResumeLayout(False)
        Me.tblModellingQueuePenalties.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.tblModellingStopDelayWeights.ResumeLayout(False)
        Me.tblModellingStopDelayWeights.PerformLayout()
        Me.grpModellingWeightsPenalties.ResumeLayout(False)
        Me.grpModellingWeightsPenalties.PerformLayout()
        Me.tblModelling.ResumeLayout(False)
        Me.tabModellingWeights.ResumeLayout(False)
        Me.tabControlModelling.ResumeLayout(False)
        Me.tabModelling.ResumeLayout(False)
        Me.tblLanes.ResumeLayout(False)
        Me.tblTrafficstreamGeneral2.ResumeLayout(False)
        Me.tblTrafficstreamGeneral2.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.tblTrafficStreamGeneral.ResumeLayout(False)
        Me.tblTrafficStreamGeneral.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.tblTrafficstream.ResumeLayout(False)
        Me.tabTrafficstream.ResumeLayout(False)
        Me.tabControlMain.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
