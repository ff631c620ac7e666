Namespace TRANSYT_GUI.Forms.DataEntry
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmControllerStreamData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmControllerStreamData))
        Me.tabControlMain = New System.Windows.Forms.TabControl()
        Me.tabControllerStream = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel11 = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkControllerProperties = New System.Windows.Forms.LinkLabel()
        Me.XmLTextbox13 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox3 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox2 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpCycletime = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel12 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox8 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox7 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlDropdown2 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.lnkStageConstraints = New System.Windows.Forms.LinkLabel()
        Me.XmlCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlCheckbox2 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlDropdown3 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmlCheckbox3 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnRunOSC = New System.Windows.Forms.Button()
        Me.btnGenerateOSC = New System.Windows.Forms.Button()
        Me.tabPhases = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDelPhase = New System.Windows.Forms.Button()
        Me.btnAddPhases = New System.Windows.Forms.Button()
        Me.dgvPhases = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnViewIGMatrix = New System.Windows.Forms.Button()
        Me.tabStageLibrary = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDelStage = New System.Windows.Forms.Button()
        Me.dgvStageLibrary = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddStage = New System.Windows.Forms.Button()
        Me.btnShowInterstageMatrix = New System.Windows.Forms.Button()
        Me.btnAutoGenerateStages = New System.Windows.Forms.Button()
        Me.tabPhaseDelays = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDelDelay = New System.Windows.Forms.Button()
        Me.btnRemoveAllDelays = New System.Windows.Forms.Button()
        Me.btnAddDelay = New System.Windows.Forms.Button()
        Me.XmlDropdown1 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.dgvDelays = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.tabStageSequences = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvSequences = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnAddStageSequence = New System.Windows.Forms.Button()
        Me.XmlTextbox1 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.btnDelStageSequence = New System.Windows.Forms.Button()
        Me.btnViewStageSequence = New System.Windows.Forms.Button()
        Me.btnViewSignalTimings = New System.Windows.Forms.Button()
        Me.btnAutoGenerateSequences = New System.Windows.Forms.Button()
        Me.btnRunAllSequences = New System.Windows.Forms.Button()
        Me.tabResultant = New System.Windows.Forms.TabPage()
        Me.tabControlResultant = New FrameworkGui.Controls.HideableTabControl()
        Me.tabResultantStages = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvResultantStages = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tabResultantGreenperiods = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvResultantGreenPeriods = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.tabResultantOffsets = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel()
        Me.grpOffsets = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlCheckbox4 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XmlTextbox5 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox4 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox6 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmLCheckbox4234 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lstControllerStreams = New FrameworkGui.Controls.XNodeList()
        Me.padlockControllerStream = New PadlockControls.PadlockControl()
        Me.lblNoControllerStreams = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.cmsChooseRunType = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RunAllSequencesEvaluate = New System.Windows.Forms.ToolStripMenuItem()
        Me.RunAllSequencesOptimise = New System.Windows.Forms.ToolStripMenuItem()
        Me.tabControlMain.SuspendLayout()
        Me.tabControllerStream.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TableLayoutPanel11.SuspendLayout()
        Me.grpCycletime.SuspendLayout()
        Me.TableLayoutPanel12.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TableLayoutPanel14.SuspendLayout()
        Me.tabPhases.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.tabStageLibrary.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tabPhaseDelays.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tabStageSequences.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.tabResultant.SuspendLayout()
        Me.tabControlResultant.SuspendLayout()
        Me.tabResultantStages.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.tabResultantGreenperiods.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.tabResultantOffsets.SuspendLayout()
        Me.TableLayoutPanel13.SuspendLayout()
        Me.grpOffsets.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.cmsChooseRunType.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTips
        '
        Me.fraTips.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTips.Location = New System.Drawing.Point(6, 318)
        Me.fraTips.Size = New System.Drawing.Size(652, 53)
        '
        'tabControlMain
        '
        Me.tabControlMain.Controls.Add(Me.tabControllerStream)
        Me.tabControlMain.Controls.Add(Me.tabPhases)
        Me.tabControlMain.Controls.Add(Me.tabStageLibrary)
        Me.tabControlMain.Controls.Add(Me.tabPhaseDelays)
        Me.tabControlMain.Controls.Add(Me.tabStageSequences)
        Me.tabControlMain.Controls.Add(Me.tabResultant)
        Me.tabControlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControlMain.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControlMain.ItemSize = New System.Drawing.Size(113, 24)
        Me.tabControlMain.Location = New System.Drawing.Point(0, 0)
        Me.tabControlMain.Name = "tabControlMain"
        Me.tabControlMain.SelectedIndex = 0
        Me.tabControlMain.Size = New System.Drawing.Size(556, 306)
        Me.tabControlMain.TabIndex = 30
        '
        'tabControllerStream
        '
        Me.tabControllerStream.Controls.Add(Me.TableLayoutPanel7)
        Me.tabControllerStream.Location = New System.Drawing.Point(4, 28)
        Me.tabControllerStream.Name = "tabControllerStream"
        Me.tabControllerStream.Padding = New System.Windows.Forms.Padding(0, 15, 0, 0)
        Me.tabControllerStream.Size = New System.Drawing.Size(548, 274)
        Me.tabControllerStream.TabIndex = 3
        Me.tabControllerStream.Text = "Controller Stream"
        Me.tabControllerStream.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.GroupBox3, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.grpCycletime, 0, 1)
        Me.TableLayoutPanel7.Controls.Add(Me.GroupBox2, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.GroupBox4, 1, 1)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 15)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 3
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(548, 259)
        Me.TableLayoutPanel7.TabIndex = 90
        '
        'GroupBox3
        '
        Me.GroupBox3.AutoSize = True
        Me.GroupBox3.Controls.Add(Me.TableLayoutPanel11)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(268, 103)
        Me.GroupBox3.TabIndex = 74
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "General"
        '
        'TableLayoutPanel11
        '
        Me.TableLayoutPanel11.AutoSize = True
        Me.TableLayoutPanel11.ColumnCount = 1
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel11.Controls.Add(Me.lnkControllerProperties, 0, 3)
        Me.TableLayoutPanel11.Controls.Add(Me.XmLTextbox13, 0, 0)
        Me.TableLayoutPanel11.Controls.Add(Me.XmlTextbox3, 0, 2)
        Me.TableLayoutPanel11.Controls.Add(Me.XmlTextbox2, 0, 1)
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel11.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.TableLayoutPanel11.RowCount = 4
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel11.Size = New System.Drawing.Size(262, 83)
        Me.TableLayoutPanel11.TabIndex = 0
        '
        'lnkControllerProperties
        '
        Me.lnkControllerProperties.AutoSize = True
        Me.lnkControllerProperties.Dock = System.Windows.Forms.DockStyle.Left
        Me.lnkControllerProperties.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkControllerProperties.Location = New System.Drawing.Point(3, 72)
        Me.lnkControllerProperties.Name = "lnkControllerProperties"
        Me.lnkControllerProperties.Size = New System.Drawing.Size(89, 11)
        Me.lnkControllerProperties.TabIndex = 92
        Me.lnkControllerProperties.TabStop = True
        Me.lnkControllerProperties.Text = "Controller Properties"
        '
        'XmLTextbox13
        '
        Me.XmLTextbox13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLTextbox13.BackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox13.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox13.ControlFontBold = False
        Me.XmLTextbox13.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLTextbox13.ControlForeColor = System.Drawing.Color.Black
        Me.XmLTextbox13.DesignLabelText = "[ID]"
        Me.XmLTextbox13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLTextbox13.ForceVisible = False
        Me.XmLTextbox13.LabelWidth = 100
        Me.XmLTextbox13.Location = New System.Drawing.Point(0, 0)
        Me.XmLTextbox13.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLTextbox13.Name = "XmLTextbox13"
        Me.XmLTextbox13.ShowUnits = False
        Me.XmLTextbox13.Size = New System.Drawing.Size(262, 24)
        Me.XmLTextbox13.TabIndex = 0
        Me.XmLTextbox13.Tag = "LIST:CONTROLLERSTREAM/ID"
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
        Me.XmlTextbox3.DesignLabelText = "[description]"
        Me.XmlTextbox3.ForceVisible = False
        Me.XmlTextbox3.LabelWidth = 100
        Me.XmlTextbox3.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox3.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox3.Name = "XmlTextbox3"
        Me.XmlTextbox3.ShowUnits = False
        Me.XmlTextbox3.Size = New System.Drawing.Size(262, 24)
        Me.XmlTextbox3.TabIndex = 2
        Me.XmlTextbox3.Tag = "LIST:CONTROLLERSTREAM/Description"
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
        Me.XmlTextbox2.DesignLabelText = "[name]"
        Me.XmlTextbox2.ForceVisible = False
        Me.XmlTextbox2.LabelWidth = 100
        Me.XmlTextbox2.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox2.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox2.Name = "XmlTextbox2"
        Me.XmlTextbox2.ShowUnits = False
        Me.XmlTextbox2.Size = New System.Drawing.Size(262, 24)
        Me.XmlTextbox2.TabIndex = 1
        Me.XmlTextbox2.Tag = "LIST:CONTROLLERSTREAM/Name"
        '
        'grpCycletime
        '
        Me.grpCycletime.AutoSize = True
        Me.grpCycletime.Controls.Add(Me.TableLayoutPanel12)
        Me.grpCycletime.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpCycletime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCycletime.Location = New System.Drawing.Point(3, 127)
        Me.grpCycletime.Margin = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.grpCycletime.Name = "grpCycletime"
        Me.grpCycletime.Size = New System.Drawing.Size(268, 88)
        Me.grpCycletime.TabIndex = 91
        Me.grpCycletime.TabStop = False
        Me.grpCycletime.Text = "Cycle Time"
        '
        'TableLayoutPanel12
        '
        Me.TableLayoutPanel12.AutoSize = True
        Me.TableLayoutPanel12.ColumnCount = 1
        Me.TableLayoutPanel12.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel12.Controls.Add(Me.XmlTextbox8, 0, 1)
        Me.TableLayoutPanel12.Controls.Add(Me.XmlTextbox7, 0, 1)
        Me.TableLayoutPanel12.Controls.Add(Me.XmlDropdown2, 0, 0)
        Me.TableLayoutPanel12.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel12.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel12.Name = "TableLayoutPanel12"
        Me.TableLayoutPanel12.RowCount = 2
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel12.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel12.Size = New System.Drawing.Size(262, 68)
        Me.TableLayoutPanel12.TabIndex = 0
        '
        'XmlTextbox8
        '
        Me.XmlTextbox8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox8.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox8.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox8.ControlFontBold = False
        Me.XmlTextbox8.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox8.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox8.DesignLabelText = "[CycleTimeControllerStream]"
        Me.XmlTextbox8.ForceVisible = False
        Me.XmlTextbox8.LabelWidth = 160
        Me.XmlTextbox8.Location = New System.Drawing.Point(0, 20)
        Me.XmlTextbox8.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox8.Name = "XmlTextbox8"
        Me.XmlTextbox8.ShowUnits = False
        Me.XmlTextbox8.Size = New System.Drawing.Size(262, 24)
        Me.XmlTextbox8.TabIndex = 1
        Me.XmlTextbox8.Tag = "LIST:CONTROLLERSTREAM/CycleTimeControllerStream"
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
        Me.XmlTextbox7.DesignLabelText = "[cycle time]"
        Me.XmlTextbox7.ForceVisible = False
        Me.XmlTextbox7.LabelWidth = 160
        Me.XmlTextbox7.Location = New System.Drawing.Point(0, 44)
        Me.XmlTextbox7.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox7.Name = "XmlTextbox7"
        Me.XmlTextbox7.ShowUnits = False
        Me.XmlTextbox7.Size = New System.Drawing.Size(262, 24)
        Me.XmlTextbox7.TabIndex = 2
        Me.XmlTextbox7.Tag = "LIST:CONTROLLERSTREAM/CycleTime"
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
        Me.XmlDropdown2.DesignLabelText = "[Cycle time source]"
        Me.XmlDropdown2.ForceVisible = False
        Me.XmlDropdown2.LabelWidth = 160
        Me.XmlDropdown2.Location = New System.Drawing.Point(0, 0)
        Me.XmlDropdown2.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown2.Name = "XmlDropdown2"
        Me.XmlDropdown2.ShowUnits = True
        Me.XmlDropdown2.Size = New System.Drawing.Size(262, 20)
        Me.XmlDropdown2.TabIndex = 0
        Me.XmlDropdown2.Tag = "LIST:CONTROLLERSTREAM/CycleTimeSource"
        '
        'GroupBox2
        '
        Me.GroupBox2.AutoSize = True
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel9)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(284, 3)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(261, 113)
        Me.GroupBox2.TabIndex = 90
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Stage Optimisation"
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.AutoSize = True
        Me.TableLayoutPanel9.ColumnCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.lnkStageConstraints, 0, 4)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlCheckbox1, 0, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlCheckbox2, 0, 1)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlDropdown3, 0, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlCheckbox3, 0, 3)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 5
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(255, 93)
        Me.TableLayoutPanel9.TabIndex = 0
        '
        'lnkStageConstraints
        '
        Me.lnkStageConstraints.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lnkStageConstraints.AutoSize = True
        Me.lnkStageConstraints.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkStageConstraints.Location = New System.Drawing.Point(165, 82)
        Me.lnkStageConstraints.Name = "lnkStageConstraints"
        Me.lnkStageConstraints.Size = New System.Drawing.Size(87, 11)
        Me.lnkStageConstraints.TabIndex = 93
        Me.lnkStageConstraints.TabStop = True
        Me.lnkStageConstraints.Text = "Stage Constraints..." & ControlChars.CrLf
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
        Me.XmlCheckbox1.DesignLabelText = "[Allow offset optimisation]"
        Me.XmlCheckbox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox1.ForceVisible = False
        Me.XmlCheckbox1.LabelWidth = 160
        Me.XmlCheckbox1.Location = New System.Drawing.Point(0, 0)
        Me.XmlCheckbox1.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox1.Name = "XmlCheckbox1"
        Me.XmlCheckbox1.ShowUnits = True
        Me.XmlCheckbox1.Size = New System.Drawing.Size(255, 20)
        Me.XmlCheckbox1.TabIndex = 0
        Me.XmlCheckbox1.Tag = "LIST:CONTROLLERSTREAM/Optimisation/AllowOffsetOptimisation"
        '
        'XmlCheckbox2
        '
        Me.XmlCheckbox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlCheckbox2.BackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox2.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlCheckbox2.ControlFontBold = False
        Me.XmlCheckbox2.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlCheckbox2.ControlForeColor = System.Drawing.Color.Black
        Me.XmlCheckbox2.DesignLabelText = "[allow green split optimisation]"
        Me.XmlCheckbox2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox2.ForceVisible = False
        Me.XmlCheckbox2.LabelWidth = 160
        Me.XmlCheckbox2.Location = New System.Drawing.Point(0, 20)
        Me.XmlCheckbox2.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox2.Name = "XmlCheckbox2"
        Me.XmlCheckbox2.ShowUnits = True
        Me.XmlCheckbox2.Size = New System.Drawing.Size(255, 20)
        Me.XmlCheckbox2.TabIndex = 1
        Me.XmlCheckbox2.Tag = "LIST:CONTROLLERSTREAM/Optimisation/AllowGreenSplitOptimisation"
        '
        'XmlDropdown3
        '
        Me.XmlDropdown3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlDropdown3.BackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown3.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown3.ControlFontBold = False
        Me.XmlDropdown3.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown3.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown3.DesignLabelText = "[optimisation level]"
        Me.XmlDropdown3.ForceVisible = False
        Me.XmlDropdown3.LabelWidth = 130
        Me.XmlDropdown3.Location = New System.Drawing.Point(0, 40)
        Me.XmlDropdown3.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlDropdown3.Name = "XmlDropdown3"
        Me.XmlDropdown3.ShowUnits = True
        Me.XmlDropdown3.Size = New System.Drawing.Size(255, 22)
        Me.XmlDropdown3.TabIndex = 3
        Me.XmlDropdown3.Tag = "LIST:CONTROLLERSTREAM/Optimisation/OptimisationLevel"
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
        Me.XmlCheckbox3.DesignLabelText = "[auto redistribute]"
        Me.XmlCheckbox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox3.ForceVisible = False
        Me.XmlCheckbox3.LabelWidth = 160
        Me.XmlCheckbox3.Location = New System.Drawing.Point(0, 62)
        Me.XmlCheckbox3.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox3.Name = "XmlCheckbox3"
        Me.XmlCheckbox3.ShowUnits = True
        Me.XmlCheckbox3.Size = New System.Drawing.Size(255, 20)
        Me.XmlCheckbox3.TabIndex = 2
        Me.XmlCheckbox3.Tag = "LIST:CONTROLLERSTREAM/Optimisation/AutoRedistribute"
        '
        'GroupBox4
        '
        Me.GroupBox4.AutoSize = True
        Me.GroupBox4.Controls.Add(Me.TableLayoutPanel14)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.Location = New System.Drawing.Point(284, 129)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(261, 84)
        Me.GroupBox4.TabIndex = 92
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Phase Optimisation"
        '
        'TableLayoutPanel14
        '
        Me.TableLayoutPanel14.AllowDrop = True
        Me.TableLayoutPanel14.AutoSize = True
        Me.TableLayoutPanel14.ColumnCount = 1
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel14.Controls.Add(Me.btnRunOSC, 0, 2)
        Me.TableLayoutPanel14.Controls.Add(Me.btnGenerateOSC, 0, 1)
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel14.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.TableLayoutPanel14.RowCount = 3
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Me.TableLayoutPanel14.Size = New System.Drawing.Size(255, 64)
        Me.TableLayoutPanel14.TabIndex = 0
        '
        'btnRunOSC
        '
        Me.btnRunOSC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRunOSC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRunOSC.Location = New System.Drawing.Point(10, 37)
        Me.btnRunOSC.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.btnRunOSC.Name = "btnRunOSC"
        Me.btnRunOSC.Size = New System.Drawing.Size(242, 22)
        Me.btnRunOSC.TabIndex = 1
        Me.btnRunOSC.Text = "Run Phase Optimiser with current sequence"
        Me.btnRunOSC.UseVisualStyleBackColor = True
        '
        'btnGenerateOSC
        '
        Me.btnGenerateOSC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGenerateOSC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGenerateOSC.Location = New System.Drawing.Point(10, 5)
        Me.btnGenerateOSC.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.btnGenerateOSC.Name = "btnGenerateOSC"
        Me.btnGenerateOSC.Size = New System.Drawing.Size(242, 22)
        Me.btnGenerateOSC.TabIndex = 0
        Me.btnGenerateOSC.Text = "Generate optimal sequence"
        Me.btnGenerateOSC.UseVisualStyleBackColor = True
        '
        'tabPhases
        '
        Me.tabPhases.Controls.Add(Me.TableLayoutPanel3)
        Me.tabPhases.Location = New System.Drawing.Point(4, 28)
        Me.tabPhases.Name = "tabPhases"
        Me.tabPhases.Size = New System.Drawing.Size(548, 274)
        Me.tabPhases.TabIndex = 4
        Me.tabPhases.Text = "Phases"
        Me.tabPhases.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.btnDelPhase, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.btnAddPhases, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.dgvPhases, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnViewIGMatrix, 2, 1)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(548, 274)
        Me.TableLayoutPanel3.TabIndex = 43
        '
        'btnDelPhase
        '
        Me.btnDelPhase.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelPhase.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelPhase.Image = GuiResources.UiResources.pic_redcross
        Me.btnDelPhase.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelPhase.Location = New System.Drawing.Point(151, 242)
        Me.btnDelPhase.Name = "btnDelPhase"
        Me.btnDelPhase.Size = New System.Drawing.Size(114, 29)
        Me.btnDelPhase.TabIndex = 43
        Me.btnDelPhase.Text = "Delete Phase... "
        Me.btnDelPhase.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelPhase.UseVisualStyleBackColor = True
        '
        'btnAddPhases
        '
        Me.btnAddPhases.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddPhases.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddPhases.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddPhases.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddPhases.Location = New System.Drawing.Point(3, 242)
        Me.btnAddPhases.Name = "btnAddPhases"
        Me.btnAddPhases.Size = New System.Drawing.Size(142, 29)
        Me.btnAddPhases.TabIndex = 41
        Me.btnAddPhases.Text = "Create new Phases... "
        Me.btnAddPhases.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddPhases.UseVisualStyleBackColor = True
        '
        'dgvPhases
        '
        Me.dgvPhases.AllowProgramUpdates = True
        Me.dgvPhases.AllowShowTotalRow = True
        Me.TableLayoutPanel3.SetColumnSpan(Me.dgvPhases, 3)
        Me.dgvPhases.DisplayBreadcrumb = True
        Me.dgvPhases.DisplayBreadcrumbDepth = 0
        Me.dgvPhases.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPhases.IncludeTotalsInCopyPaste = True
        Me.dgvPhases.Location = New System.Drawing.Point(3, 3)
        Me.dgvPhases.Name = "dgvPhases"
        Me.dgvPhases.Padding = New System.Windows.Forms.Padding(2)
        Me.dgvPhases.Size = New System.Drawing.Size(542, 233)
        Me.dgvPhases.TabIndex = 2
        Me.dgvPhases.TableMode = False
        '
        'btnViewIGMatrix
        '
        Me.btnViewIGMatrix.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnViewIGMatrix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewIGMatrix.Image = GuiResources.UiResources.pic_editIG
        Me.btnViewIGMatrix.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnViewIGMatrix.Location = New System.Drawing.Point(416, 242)
        Me.btnViewIGMatrix.Name = "btnViewIGMatrix"
        Me.btnViewIGMatrix.Size = New System.Drawing.Size(129, 29)
        Me.btnViewIGMatrix.TabIndex = 42
        Me.btnViewIGMatrix.Text = "Intergreen Matrix   "
        Me.btnViewIGMatrix.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnViewIGMatrix.UseVisualStyleBackColor = True
        '
        'tabStageLibrary
        '
        Me.tabStageLibrary.Controls.Add(Me.TableLayoutPanel2)
        Me.tabStageLibrary.Location = New System.Drawing.Point(4, 28)
        Me.tabStageLibrary.Name = "tabStageLibrary"
        Me.tabStageLibrary.Size = New System.Drawing.Size(548, 274)
        Me.tabStageLibrary.TabIndex = 5
        Me.tabStageLibrary.Text = "Stage Library"
        Me.tabStageLibrary.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.btnDelStage, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.dgvStageLibrary, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnAddStage, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.btnShowInterstageMatrix, 3, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.btnAutoGenerateStages, 2, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(548, 274)
        Me.TableLayoutPanel2.TabIndex = 45
        '
        'btnDelStage
        '
        Me.btnDelStage.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelStage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelStage.Image = GuiResources.UiResources.pic_redcross
        Me.btnDelStage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelStage.Location = New System.Drawing.Point(154, 242)
        Me.btnDelStage.Name = "btnDelStage"
        Me.btnDelStage.Size = New System.Drawing.Size(111, 29)
        Me.btnDelStage.TabIndex = 45
        Me.btnDelStage.Text = "Delete Stage..."
        Me.btnDelStage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelStage.UseVisualStyleBackColor = True
        '
        'dgvStageLibrary
        '
        Me.dgvStageLibrary.AllowProgramUpdates = True
        Me.dgvStageLibrary.AllowShowTotalRow = True
        Me.dgvStageLibrary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.SetColumnSpan(Me.dgvStageLibrary, 4)
        Me.dgvStageLibrary.DisplayBreadcrumb = True
        Me.dgvStageLibrary.DisplayBreadcrumbDepth = 0
        Me.dgvStageLibrary.IncludeTotalsInCopyPaste = True
        Me.dgvStageLibrary.Location = New System.Drawing.Point(3, 3)
        Me.dgvStageLibrary.Name = "dgvStageLibrary"
        Me.dgvStageLibrary.Padding = New System.Windows.Forms.Padding(2)
        Me.dgvStageLibrary.Size = New System.Drawing.Size(542, 233)
        Me.dgvStageLibrary.TabIndex = 1
        Me.dgvStageLibrary.TableMode = False
        '
        'btnAddStage
        '
        Me.btnAddStage.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddStage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddStage.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddStage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddStage.Location = New System.Drawing.Point(3, 242)
        Me.btnAddStage.Name = "btnAddStage"
        Me.btnAddStage.Size = New System.Drawing.Size(145, 29)
        Me.btnAddStage.TabIndex = 43
        Me.btnAddStage.Text = "Create new Stages..."
        Me.btnAddStage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddStage.UseVisualStyleBackColor = True
        '
        'btnShowInterstageMatrix
        '
        Me.btnShowInterstageMatrix.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnShowInterstageMatrix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowInterstageMatrix.ForeColor = System.Drawing.Color.Black
        Me.btnShowInterstageMatrix.Image = GuiResources.UiResources.pic_editIG
        Me.btnShowInterstageMatrix.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnShowInterstageMatrix.Location = New System.Drawing.Point(442, 242)
        Me.btnShowInterstageMatrix.Name = "btnShowInterstageMatrix"
        Me.btnShowInterstageMatrix.Size = New System.Drawing.Size(103, 29)
        Me.btnShowInterstageMatrix.TabIndex = 44
        Me.btnShowInterstageMatrix.Text = "Interstages   "
        Me.btnShowInterstageMatrix.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnShowInterstageMatrix.UseVisualStyleBackColor = True
        '
        'btnAutoGenerateStages
        '
        Me.btnAutoGenerateStages.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAutoGenerateStages.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAutoGenerateStages.Image = CType(resources.GetObject("btnAutoGenerateStages.Image"), System.Drawing.Image)
        Me.btnAutoGenerateStages.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAutoGenerateStages.Location = New System.Drawing.Point(271, 242)
        Me.btnAutoGenerateStages.Name = "btnAutoGenerateStages"
        Me.btnAutoGenerateStages.Size = New System.Drawing.Size(153, 29)
        Me.btnAutoGenerateStages.TabIndex = 42
        Me.btnAutoGenerateStages.Text = "Auto Generate Stages  "
        Me.btnAutoGenerateStages.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAutoGenerateStages.UseVisualStyleBackColor = True
        '
        'tabPhaseDelays
        '
        Me.tabPhaseDelays.Controls.Add(Me.TableLayoutPanel1)
        Me.tabPhaseDelays.Location = New System.Drawing.Point(4, 28)
        Me.tabPhaseDelays.Name = "tabPhaseDelays"
        Me.tabPhaseDelays.Padding = New System.Windows.Forms.Padding(0, 15, 0, 0)
        Me.tabPhaseDelays.Size = New System.Drawing.Size(548, 274)
        Me.tabPhaseDelays.TabIndex = 6
        Me.tabPhaseDelays.Text = "Delays"
        Me.tabPhaseDelays.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.btnDelDelay, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnRemoveAllDelays, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.btnAddDelay, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.XmlDropdown1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.dgvDelays, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 15)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(548, 259)
        Me.TableLayoutPanel1.TabIndex = 46
        '
        'btnDelDelay
        '
        Me.btnDelDelay.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelDelay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelDelay.Image = GuiResources.UiResources.pic_redcross
        Me.btnDelDelay.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelDelay.Location = New System.Drawing.Point(156, 227)
        Me.btnDelDelay.Name = "btnDelDelay"
        Me.btnDelDelay.Size = New System.Drawing.Size(118, 29)
        Me.btnDelDelay.TabIndex = 42
        Me.btnDelDelay.Text = "Delete Delay...   "
        Me.btnDelDelay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelDelay.UseVisualStyleBackColor = True
        '
        'btnRemoveAllDelays
        '
        Me.btnRemoveAllDelays.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnRemoveAllDelays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveAllDelays.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRemoveAllDelays.Image = GuiResources.UiResources.pic_redcross
        Me.btnRemoveAllDelays.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRemoveAllDelays.Location = New System.Drawing.Point(280, 227)
        Me.btnRemoveAllDelays.Name = "btnRemoveAllDelays"
        Me.btnRemoveAllDelays.Size = New System.Drawing.Size(114, 29)
        Me.btnRemoveAllDelays.TabIndex = 45
        Me.btnRemoveAllDelays.Text = "Delete all Delays"
        Me.btnRemoveAllDelays.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnRemoveAllDelays.UseVisualStyleBackColor = True
        '
        'btnAddDelay
        '
        Me.btnAddDelay.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddDelay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddDelay.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddDelay.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddDelay.Location = New System.Drawing.Point(3, 227)
        Me.btnAddDelay.Name = "btnAddDelay"
        Me.btnAddDelay.Size = New System.Drawing.Size(147, 29)
        Me.btnAddDelay.TabIndex = 46
        Me.btnAddDelay.Text = "Create new Delays...   "
        Me.btnAddDelay.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddDelay.UseVisualStyleBackColor = True
        '
        'XmlDropdown1
        '
        Me.XmlDropdown1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.SetColumnSpan(Me.XmlDropdown1, 3)
        Me.XmlDropdown1.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlDropdown1.ControlFontBold = False
        Me.XmlDropdown1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlDropdown1.ControlForeColor = System.Drawing.Color.Black
        Me.XmlDropdown1.DesignLabelText = "[gaining delay type]"
        Me.XmlDropdown1.Dock = System.Windows.Forms.DockStyle.Left
        Me.XmlDropdown1.ForceVisible = False
        Me.XmlDropdown1.LabelWidth = 120
        Me.XmlDropdown1.Location = New System.Drawing.Point(3, 3)
        Me.XmlDropdown1.Name = "XmlDropdown1"
        Me.XmlDropdown1.ShowUnits = True
        Me.XmlDropdown1.Size = New System.Drawing.Size(276, 25)
        Me.XmlDropdown1.TabIndex = 43
        Me.XmlDropdown1.Tag = "LIST:CONTROLLERSTREAM/Properties/GainingDelayType"
        '
        'dgvDelays
        '
        Me.dgvDelays.AllowProgramUpdates = True
        Me.dgvDelays.AllowShowTotalRow = True
        Me.dgvDelays.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.SetColumnSpan(Me.dgvDelays, 3)
        Me.dgvDelays.DisplayBreadcrumb = True
        Me.dgvDelays.DisplayBreadcrumbDepth = 0
        Me.dgvDelays.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDelays.IncludeTotalsInCopyPaste = True
        Me.dgvDelays.Location = New System.Drawing.Point(3, 34)
        Me.dgvDelays.Name = "dgvDelays"
        Me.dgvDelays.Padding = New System.Windows.Forms.Padding(2)
        Me.dgvDelays.Size = New System.Drawing.Size(542, 187)
        Me.dgvDelays.TabIndex = 3
        Me.dgvDelays.TableMode = False
        '
        'tabStageSequences
        '
        Me.tabStageSequences.Controls.Add(Me.TableLayoutPanel4)
        Me.tabStageSequences.Location = New System.Drawing.Point(4, 28)
        Me.tabStageSequences.Name = "tabStageSequences"
        Me.tabStageSequences.Padding = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.tabStageSequences.Size = New System.Drawing.Size(548, 274)
        Me.tabStageSequences.TabIndex = 7
        Me.tabStageSequences.Text = "Stage Sequences"
        Me.tabStageSequences.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 3
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.Controls.Add(Me.dgvSequences, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.btnAddStageSequence, 0, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.XmlTextbox1, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnDelStageSequence, 0, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.btnViewStageSequence, 2, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.btnViewSignalTimings, 2, 3)
        Me.TableLayoutPanel4.Controls.Add(Me.btnAutoGenerateSequences, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.btnRunAllSequences, 1, 3)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 15)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 4
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(542, 256)
        Me.TableLayoutPanel4.TabIndex = 49
        '
        'dgvSequences
        '
        Me.dgvSequences.AllowProgramUpdates = True
        Me.dgvSequences.AllowShowTotalRow = True
        Me.TableLayoutPanel4.SetColumnSpan(Me.dgvSequences, 3)
        Me.dgvSequences.DisplayBreadcrumb = True
        Me.dgvSequences.DisplayBreadcrumbDepth = 0
        Me.dgvSequences.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvSequences.IncludeTotalsInCopyPaste = True
        Me.dgvSequences.Location = New System.Drawing.Point(3, 33)
        Me.dgvSequences.Name = "dgvSequences"
        Me.dgvSequences.Size = New System.Drawing.Size(536, 148)
        Me.dgvSequences.TabIndex = 4
        Me.dgvSequences.TableMode = False
        '
        'btnAddStageSequence
        '
        Me.btnAddStageSequence.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAddStageSequence.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddStageSequence.Image = GuiResources.UiResources.AddTableHS
        Me.btnAddStageSequence.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAddStageSequence.Location = New System.Drawing.Point(3, 187)
        Me.btnAddStageSequence.Name = "btnAddStageSequence"
        Me.btnAddStageSequence.Size = New System.Drawing.Size(155, 30)
        Me.btnAddStageSequence.TabIndex = 48
        Me.btnAddStageSequence.Text = "Create new Sequence... "
        Me.btnAddStageSequence.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAddStageSequence.UseVisualStyleBackColor = True
        '
        'XmlTextbox1
        '
        Me.XmlTextbox1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel4.SetColumnSpan(Me.XmlTextbox1, 2)
        Me.XmlTextbox1.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox1.ControlFontBold = False
        Me.XmlTextbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox1.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox1.DesignLabelText = "[use sequence]"
        Me.XmlTextbox1.Dock = System.Windows.Forms.DockStyle.Left
        Me.XmlTextbox1.ForceVisible = False
        Me.XmlTextbox1.LabelWidth = 120
        Me.XmlTextbox1.Location = New System.Drawing.Point(3, 3)
        Me.XmlTextbox1.Name = "XmlTextbox1"
        Me.XmlTextbox1.ShowUnits = True
        Me.XmlTextbox1.Size = New System.Drawing.Size(225, 24)
        Me.XmlTextbox1.TabIndex = 47
        Me.XmlTextbox1.Tag = "LIST:CONTROLLERSTREAM/UseSequence"
        '
        'btnDelStageSequence
        '
        Me.btnDelStageSequence.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelStageSequence.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelStageSequence.Image = GuiResources.UiResources.pic_redcross
        Me.btnDelStageSequence.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDelStageSequence.Location = New System.Drawing.Point(3, 223)
        Me.btnDelStageSequence.Name = "btnDelStageSequence"
        Me.btnDelStageSequence.Size = New System.Drawing.Size(137, 30)
        Me.btnDelStageSequence.TabIndex = 74
        Me.btnDelStageSequence.Text = "Delete Sequence...   "
        Me.btnDelStageSequence.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDelStageSequence.UseVisualStyleBackColor = True
        '
        'btnViewStageSequence
        '
        Me.btnViewStageSequence.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnViewStageSequence.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewStageSequence.Image = GuiResources.UiResources.pic_stage_sequence
        Me.btnViewStageSequence.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnViewStageSequence.Location = New System.Drawing.Point(382, 187)
        Me.btnViewStageSequence.Name = "btnViewStageSequence"
        Me.btnViewStageSequence.Size = New System.Drawing.Size(157, 30)
        Me.btnViewStageSequence.TabIndex = 46
        Me.btnViewStageSequence.Text = "Stage Sequence Diagram"
        Me.btnViewStageSequence.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnViewStageSequence.UseVisualStyleBackColor = True
        '
        'btnViewSignalTimings
        '
        Me.btnViewSignalTimings.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnViewSignalTimings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewSignalTimings.Image = GuiResources.UiResources.pic_link_timings
        Me.btnViewSignalTimings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnViewSignalTimings.Location = New System.Drawing.Point(382, 223)
        Me.btnViewSignalTimings.Name = "btnViewSignalTimings"
        Me.btnViewSignalTimings.Size = New System.Drawing.Size(157, 30)
        Me.btnViewSignalTimings.TabIndex = 45
        Me.btnViewSignalTimings.Text = "Phase Timings Diagram   "
        Me.btnViewSignalTimings.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnViewSignalTimings.UseVisualStyleBackColor = True
        '
        'btnAutoGenerateSequences
        '
        Me.btnAutoGenerateSequences.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAutoGenerateSequences.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAutoGenerateSequences.Image = CType(resources.GetObject("btnAutoGenerateSequences.Image"), System.Drawing.Image)
        Me.btnAutoGenerateSequences.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAutoGenerateSequences.Location = New System.Drawing.Point(164, 187)
        Me.btnAutoGenerateSequences.Name = "btnAutoGenerateSequences"
        Me.btnAutoGenerateSequences.Size = New System.Drawing.Size(170, 30)
        Me.btnAutoGenerateSequences.TabIndex = 44
        Me.btnAutoGenerateSequences.Text = "Auto Generate Sequences"
        Me.btnAutoGenerateSequences.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAutoGenerateSequences.UseVisualStyleBackColor = True
        '
        'btnRunAllSequences
        '
        Me.btnRunAllSequences.AutoSize = True
        Me.btnRunAllSequences.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnRunAllSequences.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRunAllSequences.Image = GuiResources.UiResources.pic_run
        Me.btnRunAllSequences.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRunAllSequences.Location = New System.Drawing.Point(164, 223)
        Me.btnRunAllSequences.Name = "btnRunAllSequences"
        Me.btnRunAllSequences.Size = New System.Drawing.Size(170, 30)
        Me.btnRunAllSequences.TabIndex = 0
        Me.btnRunAllSequences.Text = "Run All Sequences"
        Me.btnRunAllSequences.UseVisualStyleBackColor = True
        '
        'tabResultant
        '
        Me.tabResultant.Controls.Add(Me.tabControlResultant)
        Me.tabResultant.Location = New System.Drawing.Point(4, 28)
        Me.tabResultant.Name = "tabResultant"
        Me.tabResultant.Padding = New System.Windows.Forms.Padding(0, 15, 0, 0)
        Me.tabResultant.Size = New System.Drawing.Size(548, 274)
        Me.tabResultant.TabIndex = 8
        Me.tabResultant.Text = "Resultant"
        Me.tabResultant.UseVisualStyleBackColor = True
        '
        'tabControlResultant
        '
        Me.tabControlResultant.Controls.Add(Me.tabResultantStages)
        Me.tabControlResultant.Controls.Add(Me.tabResultantGreenperiods)
        Me.tabControlResultant.Controls.Add(Me.tabResultantOffsets)
        Me.tabControlResultant.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabControlResultant.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControlResultant.Location = New System.Drawing.Point(0, 15)
        Me.tabControlResultant.Name = "tabControlResultant"
        Me.tabControlResultant.SelectedIndex = 0
        Me.tabControlResultant.Size = New System.Drawing.Size(548, 259)
        Me.tabControlResultant.TabIndex = 0
        '
        'tabResultantStages
        '
        Me.tabResultantStages.Controls.Add(Me.TableLayoutPanel6)
        Me.tabResultantStages.Location = New System.Drawing.Point(4, 22)
        Me.tabResultantStages.Name = "tabResultantStages"
        Me.tabResultantStages.Padding = New System.Windows.Forms.Padding(3)
        Me.tabResultantStages.Size = New System.Drawing.Size(540, 233)
        Me.tabResultantStages.TabIndex = 0
        Me.tabResultantStages.Text = "Resultant Stages"
        Me.tabResultantStages.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.dgvResultantStages, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(534, 227)
        Me.TableLayoutPanel6.TabIndex = 5
        '
        'dgvResultantStages
        '
        Me.dgvResultantStages.AllowProgramUpdates = True
        Me.dgvResultantStages.AllowShowTotalRow = True
        Me.dgvResultantStages.DisplayBreadcrumb = True
        Me.dgvResultantStages.DisplayBreadcrumbDepth = 0
        Me.dgvResultantStages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvResultantStages.IncludeTotalsInCopyPaste = True
        Me.dgvResultantStages.Location = New System.Drawing.Point(3, 36)
        Me.dgvResultantStages.Name = "dgvResultantStages"
        Me.dgvResultantStages.Size = New System.Drawing.Size(528, 188)
        Me.dgvResultantStages.TabIndex = 3
        Me.dgvResultantStages.TableMode = False
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Label3.Size = New System.Drawing.Size(528, 33)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Note:  You can edit stage starts and ends, but they are still subject to interst" & _
            "age and intergreen lengths.  They will be adjusted automatically to satisfy thes" & _
            "e constraints."
        '
        'tabResultantGreenperiods
        '
        Me.tabResultantGreenperiods.Controls.Add(Me.TableLayoutPanel5)
        Me.tabResultantGreenperiods.Location = New System.Drawing.Point(4, 22)
        Me.tabResultantGreenperiods.Name = "tabResultantGreenperiods"
        Me.tabResultantGreenperiods.Padding = New System.Windows.Forms.Padding(3)
        Me.tabResultantGreenperiods.Size = New System.Drawing.Size(540, 233)
        Me.tabResultantGreenperiods.TabIndex = 1
        Me.tabResultantGreenperiods.Text = "Resultant Green Periods"
        Me.tabResultantGreenperiods.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.dgvResultantGreenPeriods, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.Label4, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(534, 227)
        Me.TableLayoutPanel5.TabIndex = 6
        '
        'dgvResultantGreenPeriods
        '
        Me.dgvResultantGreenPeriods.AllowProgramUpdates = True
        Me.dgvResultantGreenPeriods.AllowShowTotalRow = True
        Me.dgvResultantGreenPeriods.DisplayBreadcrumb = True
        Me.dgvResultantGreenPeriods.DisplayBreadcrumbDepth = 0
        Me.dgvResultantGreenPeriods.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvResultantGreenPeriods.IncludeTotalsInCopyPaste = True
        Me.dgvResultantGreenPeriods.Location = New System.Drawing.Point(3, 35)
        Me.dgvResultantGreenPeriods.Name = "dgvResultantGreenPeriods"
        Me.dgvResultantGreenPeriods.Size = New System.Drawing.Size(528, 189)
        Me.dgvResultantGreenPeriods.TabIndex = 3
        Me.dgvResultantGreenPeriods.TableMode = False
        '
        'Label4
        '
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Label4.Size = New System.Drawing.Size(528, 32)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Note: Green Period starts and ends are only editable in Phase Mode. When in this " & _
            "mode, changing Green Period starts and ends will modify your stages and delays." & _
            ControlChars.CrLf
        '
        'tabResultantOffsets
        '
        Me.tabResultantOffsets.Controls.Add(Me.TableLayoutPanel13)
        Me.tabResultantOffsets.Location = New System.Drawing.Point(4, 22)
        Me.tabResultantOffsets.Name = "tabResultantOffsets"
        Me.tabResultantOffsets.Padding = New System.Windows.Forms.Padding(3)
        Me.tabResultantOffsets.Size = New System.Drawing.Size(540, 233)
        Me.tabResultantOffsets.TabIndex = 2
        Me.tabResultantOffsets.Text = "Offsets"
        Me.tabResultantOffsets.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel13
        '
        Me.TableLayoutPanel13.ColumnCount = 2
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel13.Controls.Add(Me.grpOffsets, 0, 0)
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel13.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.TableLayoutPanel13.RowCount = 2
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.Size = New System.Drawing.Size(534, 227)
        Me.TableLayoutPanel13.TabIndex = 90
        '
        'grpOffsets
        '
        Me.grpOffsets.Controls.Add(Me.TableLayoutPanel8)
        Me.grpOffsets.Location = New System.Drawing.Point(3, 3)
        Me.grpOffsets.Name = "grpOffsets"
        Me.grpOffsets.Size = New System.Drawing.Size(267, 175)
        Me.grpOffsets.TabIndex = 89
        Me.grpOffsets.TabStop = False
        Me.grpOffsets.Text = "Offset Display"
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.AutoSize = True
        Me.TableLayoutPanel8.ColumnCount = 1
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.XmlCheckbox4, 0, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox5, 0, 5)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox4, 0, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox6, 0, 4)
        Me.TableLayoutPanel8.Controls.Add(Me.XmLCheckbox4234, 0, 3)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 17)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 6
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(261, 152)
        Me.TableLayoutPanel8.TabIndex = 0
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
        Me.XmlCheckbox4.DesignLabelText = "[enable controller offsets]"
        Me.XmlCheckbox4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox4.ForceVisible = False
        Me.XmlCheckbox4.LabelWidth = 200
        Me.XmlCheckbox4.Location = New System.Drawing.Point(0, 40)
        Me.XmlCheckbox4.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox4.Name = "XmlCheckbox4"
        Me.XmlCheckbox4.ShowUnits = True
        Me.XmlCheckbox4.Size = New System.Drawing.Size(261, 20)
        Me.XmlCheckbox4.TabIndex = 92
        Me.XmlCheckbox4.Tag = "*/Options/ModelAndResults/EnableControllerOffsets"
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(255, 40)
        Me.Label1.TabIndex = 86
        Me.Label1.Text = "This Offset is the time between the start of the first stage for the current Contr" & _
            "oller Stream and that of the Controller Stream ID entered in the 'Offset Relativ" & _
            "e' box."
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.XmlTextbox5.DesignLabelText = "[offset negative]"
        Me.XmlTextbox5.ForceVisible = False
        Me.XmlTextbox5.LabelWidth = 100
        Me.XmlTextbox5.Location = New System.Drawing.Point(0, 128)
        Me.XmlTextbox5.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox5.Name = "XmlTextbox5"
        Me.XmlTextbox5.ShowUnits = False
        Me.XmlTextbox5.Size = New System.Drawing.Size(261, 24)
        Me.XmlTextbox5.TabIndex = 41
        Me.XmlTextbox5.Tag = "LIST:CONTROLLERSTREAM/Offsets/OffsetNegative"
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
        Me.XmlTextbox4.DesignLabelText = "[offset relative to]"
        Me.XmlTextbox4.ForceVisible = False
        Me.XmlTextbox4.LabelWidth = 100
        Me.XmlTextbox4.Location = New System.Drawing.Point(0, 60)
        Me.XmlTextbox4.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox4.Name = "XmlTextbox4"
        Me.XmlTextbox4.ShowUnits = False
        Me.XmlTextbox4.Size = New System.Drawing.Size(261, 24)
        Me.XmlTextbox4.TabIndex = 40
        Me.XmlTextbox4.Tag = "LIST:CONTROLLERSTREAM/Offsets/OffsetRelativeTo"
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
        Me.XmlTextbox6.DesignLabelText = "[offset positive]"
        Me.XmlTextbox6.ForceVisible = False
        Me.XmlTextbox6.LabelWidth = 100
        Me.XmlTextbox6.Location = New System.Drawing.Point(0, 104)
        Me.XmlTextbox6.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox6.Name = "XmlTextbox6"
        Me.XmlTextbox6.ShowUnits = False
        Me.XmlTextbox6.Size = New System.Drawing.Size(261, 24)
        Me.XmlTextbox6.TabIndex = 90
        Me.XmlTextbox6.Tag = "LIST:CONTROLLERSTREAM/Offsets/OffsetPositive"
        '
        'XmLCheckbox4234
        '
        Me.XmLCheckbox4234.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLCheckbox4234.BackColor = System.Drawing.Color.Transparent
        Me.XmLCheckbox4234.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLCheckbox4234.ControlFontBold = False
        Me.XmLCheckbox4234.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLCheckbox4234.ControlForeColor = System.Drawing.Color.Black
        Me.XmLCheckbox4234.DesignLabelText = "[offset valid]"
        Me.XmLCheckbox4234.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLCheckbox4234.ForceVisible = False
        Me.XmLCheckbox4234.LabelWidth = 200
        Me.XmLCheckbox4234.Location = New System.Drawing.Point(0, 84)
        Me.XmLCheckbox4234.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLCheckbox4234.Name = "XmLCheckbox4234"
        Me.XmLCheckbox4234.ShowUnits = True
        Me.XmLCheckbox4234.Size = New System.Drawing.Size(261, 20)
        Me.XmLCheckbox4234.TabIndex = 85
        Me.XmLCheckbox4234.Tag = "LIST:CONTROLLERSTREAM/Offsets/OffsetValid"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 6)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lstControllerStreams)
        Me.SplitContainer1.Panel1.Controls.Add(Me.padlockControllerStream)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.tabControlMain)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblNoControllerStreams)
        Me.SplitContainer1.Size = New System.Drawing.Size(649, 306)
        Me.SplitContainer1.SplitterDistance = 89
        Me.SplitContainer1.TabIndex = 42
        '
        'lstControllerStreams
        '
        Me.lstControllerStreams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstControllerStreams.Location = New System.Drawing.Point(0, 0)
        Me.lstControllerStreams.Name = "lstControllerStreams"
        Me.lstControllerStreams.Size = New System.Drawing.Size(89, 274)
        Me.lstControllerStreams.TabIndex = 108
        '
        'padlockControllerStream
        '
        Me.padlockControllerStream.BackColor = System.Drawing.SystemColors.Control
        Me.padlockControllerStream.BackgroundImage = CType(resources.GetObject("padlockControllerStream.BackgroundImage"), System.Drawing.Image)
        Me.padlockControllerStream.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.padlockControllerStream.Cursor = System.Windows.Forms.Cursors.Hand
        Me.padlockControllerStream.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.padlockControllerStream.IconSize = PadlockControls.PadlockControl.PadlockIconSize.Large
        Me.padlockControllerStream.Location = New System.Drawing.Point(0, 274)
        Me.padlockControllerStream.LockedTooltip = "The screen is locked to the current item.  Click the padlock again to unlock it."
        Me.padlockControllerStream.Name = "padlockControllerStream"
        Me.padlockControllerStream.Size = New System.Drawing.Size(89, 32)
        Me.padlockControllerStream.TabIndex = 61
        Me.padlockControllerStream.UnlockedTooltip = "Click the padlock to lock the screen to the current item."
        '
        'lblNoControllerStreams
        '
        Me.lblNoControllerStreams.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNoControllerStreams.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoControllerStreams.Location = New System.Drawing.Point(0, 0)
        Me.lblNoControllerStreams.Name = "lblNoControllerStreams"
        Me.lblNoControllerStreams.Size = New System.Drawing.Size(556, 306)
        Me.lblNoControllerStreams.TabIndex = 77
        Me.lblNoControllerStreams.Text = "No Controller Streams"
        Me.lblNoControllerStreams.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNoControllerStreams.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(569, -4)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(88, 15)
        Me.LinkLabel1.TabIndex = 73
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Link to Data Outline"
        Me.LinkLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LinkLabel1.Visible = False
        '
        'cmsChooseRunType
        '
        Me.cmsChooseRunType.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RunAllSequencesEvaluate, Me.RunAllSequencesOptimise})
        Me.cmsChooseRunType.Name = "cmsChooseRunType"
        Me.cmsChooseRunType.Size = New System.Drawing.Size(168, 48)
        '
        'RunAllSequencesEvaluate
        '
        Me.RunAllSequencesEvaluate.Name = "EvaluationRunToolStripMenuItem"
        Me.RunAllSequencesEvaluate.Size = New System.Drawing.Size(167, 22)
        Me.RunAllSequencesEvaluate.Text = "Evaluation Run"
        '
        'RunAllSequencesOptimise
        '
        Me.RunAllSequencesOptimise.Name = "OptimisationRunToolStripMenuItem"
        Me.RunAllSequencesOptimise.Size = New System.Drawing.Size(167, 22)
        Me.RunAllSequencesOptimise.Text = "Optimisation Run"
        '
        'frmControllerStreamData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(659, 380)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.MinimumSize = New System.Drawing.Size(510, 320)
        Me.Name = "frmControllerStreamData"
        Me.Text = "Controller Streams Data"
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        Me.Controls.SetChildIndex(Me.LinkLabel1, 0)
        Me.Controls.SetChildIndex(Me.fraTips, 0)
        Me.tabControlMain.ResumeLayout(False)
        Me.tabControllerStream.ResumeLayout(False)
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TableLayoutPanel11.ResumeLayout(False)
        Me.TableLayoutPanel11.PerformLayout()
        Me.grpCycletime.ResumeLayout(False)
        Me.grpCycletime.PerformLayout()
        Me.TableLayoutPanel12.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.TableLayoutPanel9.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TableLayoutPanel14.ResumeLayout(False)
        Me.tabPhases.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.tabStageLibrary.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.tabPhaseDelays.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tabStageSequences.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.tabResultant.ResumeLayout(False)
        Me.tabControlResultant.ResumeLayout(False)
        Me.tabResultantStages.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.tabResultantGreenperiods.ResumeLayout(False)
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.tabResultantOffsets.ResumeLayout(False)
        Me.TableLayoutPanel13.ResumeLayout(False)
        Me.grpOffsets.ResumeLayout(False)
        Me.grpOffsets.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.cmsChooseRunType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabControlMain As System.Windows.Forms.TabControl
    Friend WithEvents tabControllerStream As System.Windows.Forms.TabPage
    Friend WithEvents XmLTextbox13 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents tabPhases As System.Windows.Forms.TabPage
    Friend WithEvents tabStageLibrary As System.Windows.Forms.TabPage
    Friend WithEvents dgvStageLibrary As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents tabPhaseDelays As System.Windows.Forms.TabPage
    Friend WithEvents tabStageSequences As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvPhases As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents dgvDelays As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents dgvSequences As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents btnAddPhases As System.Windows.Forms.Button
    Friend WithEvents btnAddStage As System.Windows.Forms.Button
    Friend WithEvents btnAutoGenerateStages As System.Windows.Forms.Button
    Friend WithEvents btnAutoGenerateSequences As System.Windows.Forms.Button
    Friend WithEvents btnDelDelay As System.Windows.Forms.Button
    Friend WithEvents btnViewIGMatrix As System.Windows.Forms.Button
    Friend WithEvents btnViewStageSequence As System.Windows.Forms.Button
    Friend WithEvents btnViewSignalTimings As System.Windows.Forms.Button
    Friend WithEvents XmlTextbox1 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlDropdown1 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents XmlTextbox3 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox2 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Protected Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents btnShowInterstageMatrix As System.Windows.Forms.Button
    Friend WithEvents btnRemoveAllDelays As System.Windows.Forms.Button
    Friend WithEvents tabResultant As System.Windows.Forms.TabPage
    Friend WithEvents tabControlResultant As FrameworkGui.Controls.HideableTabControl
    Friend WithEvents tabResultantStages As System.Windows.Forms.TabPage
    Friend WithEvents tabResultantGreenperiods As System.Windows.Forms.TabPage
    Friend WithEvents dgvResultantStages As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents dgvResultantGreenPeriods As FrameworkGui.Controls.DataGridFileBound.DataGridFileBound
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents padlockControllerStream As PadlockControls.PadlockControl
    Friend WithEvents lblNoControllerStreams As System.Windows.Forms.Label
    Friend WithEvents lstControllerStreams As FrameworkGui.Controls.XNodeList
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lnkControllerProperties As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel11 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpOffsets As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlCheckbox4 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XmlTextbox5 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox4 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox6 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmLCheckbox4234 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents grpCycletime As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel12 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XmlTextbox8 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlTextbox7 As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents XmlDropdown2 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel9 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnRunOSC As System.Windows.Forms.Button
    Friend WithEvents btnGenerateOSC As System.Windows.Forms.Button
    Friend WithEvents XmlCheckbox3 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlCheckbox1 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlCheckbox2 As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents XmlDropdown3 As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents tabResultantOffsets As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel13 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel14 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnDelPhase As System.Windows.Forms.Button
    Friend WithEvents btnDelStage As System.Windows.Forms.Button
    Friend WithEvents btnAddDelay As System.Windows.Forms.Button
    Friend WithEvents btnAddStageSequence As System.Windows.Forms.Button
    Friend WithEvents btnDelStageSequence As System.Windows.Forms.Button
    Friend WithEvents btnRunAllSequences As System.Windows.Forms.Button
    Friend WithEvents cmsChooseRunType As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RunAllSequencesEvaluate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RunAllSequencesOptimise As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lnkStageConstraints As System.Windows.Forms.LinkLabel
End Class
End Namespace
