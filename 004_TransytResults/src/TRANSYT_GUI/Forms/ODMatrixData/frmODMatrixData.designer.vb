Namespace TRANSYT_GUI.Forms.ODMatrixData
Partial Class frmODMatrixData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmODMatrixData))
        Me.padlockODMatrix = New PadlockControls.PadlockControl()
        Me.chkAutoCalculate = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.lblNothingSelected = New System.Windows.Forms.Label()
        Me.lblAutoGenerate = New System.Windows.Forms.Label()
        Me.tooltip = New System.Windows.Forms.ToolTip(Me._components)
        Me.lblNotAutoGenerate = New System.Windows.Forms.Label()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lstOdmatrix = New FrameworkGui.Controls.XNodeList()
        Me.TabFlows = New FrameworkGui.Controls.HideableTabControl()
        Me.tabGeneral = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkLimitPathsByLength = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtPathLengthLimitMultiplier = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkLimitPathsByNumber = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtPathNumberLimit = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkLimitPathsByFlow = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtLowPathFlowThreshold = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.chkCopyFlows = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.txtMatrixToCopyFlowsFrom = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpGeneral = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.txtOdmatrixID = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox1 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.cboAllocationMode = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.chkAllowPathsPastExit = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.chkAllowLoopOnArms = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.chkAllowLoopOnTrafficNodes = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.UECalculate = New System.Windows.Forms.Button()
        Me.ODMUEstimate = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tabInput = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.tabControlFlows = New System.Windows.Forms.TabControl()
        Me.tabFlowsCars = New System.Windows.Forms.TabPage()
        Me.tabFlowsBuses = New System.Windows.Forms.TabPage()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.tabFlowsTrams = New System.Windows.Forms.TabPage()
        Me.tabFlowsPed = New System.Windows.Forms.TabPage()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me._components)
        Me.iconDemandSet = New System.Windows.Forms.PictureBox()
        Me.dmFlowEntry = New App.MatrixView.Matrix_Control()
        Me.tabOutput = New System.Windows.Forms.TabPage()
        Me.dmFlowResultant = New App.MatrixView.Matrix_Control()
        Me.tabJourneyTime = New System.Windows.Forms.TabPage()
        Me.tabControlJourneyTime = New System.Windows.Forms.TabControl()
        Me.tabJourneyTimeAll = New System.Windows.Forms.TabPage()
        Me.tabJourneyTimeCars = New System.Windows.Forms.TabPage()
        Me.tabJourneyTimeBuses = New System.Windows.Forms.TabPage()
        Me.tabJourneyTimeTrams = New System.Windows.Forms.TabPage()
        Me.tabJourneyTimePeds = New System.Windows.Forms.TabPage()
        Me.dmJourneyTime = New App.MatrixView.Matrix_Control()
        Me.tabJourneyDist = New System.Windows.Forms.TabPage()
        Me.tabControlJourneyDist = New System.Windows.Forms.TabControl()
        Me.tabJourneyDistAll = New System.Windows.Forms.TabPage()
        Me.tabJourneyDistCars = New System.Windows.Forms.TabPage()
        Me.tabJourneyDistBuses = New System.Windows.Forms.TabPage()
        Me.tabJourneyDistTrams = New System.Windows.Forms.TabPage()
        Me.tabJourneyDistPeds = New System.Windows.Forms.TabPage()
        Me.dmJourneyDist = New App.MatrixView.Matrix_Control()
        Me.tabLocations = New System.Windows.Forms.TabPage()
        Me.dgvLocations = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.tabPaths = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvPaths = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblDestination = New System.Windows.Forms.Label()
        Me.drpDestination = New System.Windows.Forms.ComboBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.drpSource = New System.Windows.Forms.ComboBox()
        Me.tabControlPaths = New System.Windows.Forms.TabControl()
        Me.tabPathsAll = New System.Windows.Forms.TabPage()
        Me.tabPathsCars = New System.Windows.Forms.TabPage()
        Me.tabPathsBuses = New System.Windows.Forms.TabPage()
        Me.tabPathsTrams = New System.Windows.Forms.TabPage()
        Me.tabPathsPeds = New System.Windows.Forms.TabPage()
        Me.cmdCalculatePaths = New System.Windows.Forms.Button()
        Me.cmdAllocateFlows = New System.Windows.Forms.Button()
        Me.cmdResetFlows = New System.Windows.Forms.Button()
        Me.cmdClearPaths = New System.Windows.Forms.Button()
        Me.lblNoODMatrix = New System.Windows.Forms.Label()
        Me.lblWarningForUE = New System.Windows.Forms.Label()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TabFlows.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.grpGeneral.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.tabInput.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabControlFlows.SuspendLayout()
        Me.tabFlowsBuses.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.iconDemandSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabOutput.SuspendLayout()
        Me.tabJourneyTime.SuspendLayout()
        Me.tabControlJourneyTime.SuspendLayout()
        Me.tabJourneyDist.SuspendLayout()
        Me.tabControlJourneyDist.SuspendLayout()
        Me.tabLocations.SuspendLayout()
        Me.tabPaths.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.tabControlPaths.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTips
        '
        Me.fraTips.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraTips.Location = New System.Drawing.Point(6, 355)
        Me.fraTips.Margin = New System.Windows.Forms.Padding(4)
        Me.fraTips.Padding = New System.Windows.Forms.Padding(4)
        Me.fraTips.Size = New System.Drawing.Size(710, 53)
        '
        'padlockODMatrix
        '
        Me.padlockODMatrix.BackColor = System.Drawing.SystemColors.Control
        Me.padlockODMatrix.BackgroundImage = CType(resources.GetObject("padlockODMatrix.BackgroundImage"), System.Drawing.Image)
        Me.padlockODMatrix.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.padlockODMatrix.Cursor = System.Windows.Forms.Cursors.Hand
        Me.padlockODMatrix.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.padlockODMatrix.IconSize = PadlockControls.PadlockControl.PadlockIconSize.Medium
        Me.padlockODMatrix.Location = New System.Drawing.Point(0, 308)
        Me.padlockODMatrix.LockedTooltip = "The screen is locked to the current item.  Click the padlock again to unlock it."
        Me.padlockODMatrix.Margin = New System.Windows.Forms.Padding(4)
        Me.padlockODMatrix.Name = "padlockODMatrix"
        Me.padlockODMatrix.Size = New System.Drawing.Size(64, 32)
        Me.padlockODMatrix.TabIndex = 60
        Me.padlockODMatrix.UnlockedTooltip = "Click the padlock to lock the screen to the current item."
        '
        'chkAutoCalculate
        '
        Me.chkAutoCalculate.BackColor = System.Drawing.Color.Transparent
        Me.chkAutoCalculate.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkAutoCalculate.ControlFontBold = False
        Me.chkAutoCalculate.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkAutoCalculate.ControlForeColor = System.Drawing.Color.Black
        Me.chkAutoCalculate.DesignLabelText = "[Auto calculate]"
        Me.chkAutoCalculate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoCalculate.ForceVisible = False
        Me.chkAutoCalculate.LabelWidth = 180
        Me.chkAutoCalculate.Location = New System.Drawing.Point(0, 48)
        Me.chkAutoCalculate.Margin = New System.Windows.Forms.Padding(0)
        Me.chkAutoCalculate.Name = "chkAutoCalculate"
        Me.chkAutoCalculate.ShowUnits = True
        Me.chkAutoCalculate.Size = New System.Drawing.Size(230, 25)
        Me.chkAutoCalculate.TabIndex = 68
        Me.chkAutoCalculate.Tag = "LIST:ODMATRIX/AutoCalculate"
        '
        'lblNothingSelected
        '
        Me.lblNothingSelected.AutoSize = True
        Me.lblNothingSelected.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNothingSelected.Location = New System.Drawing.Point(171, 26)
        Me.lblNothingSelected.Name = "lblNothingSelected"
        Me.lblNothingSelected.Size = New System.Drawing.Size(226, 11)
        Me.lblNothingSelected.TabIndex = 64
        Me.lblNothingSelected.Text = "No Local Matrix Selected, please select a Local Matrix."
        '
        'lblAutoGenerate
        '
        Me.lblAutoGenerate.AutoSize = True
        Me.lblAutoGenerate.BackColor = System.Drawing.Color.Transparent
        Me.lblAutoGenerate.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAutoGenerate.Location = New System.Drawing.Point(170, 27)
        Me.lblAutoGenerate.Name = "lblAutoGenerate"
        Me.lblAutoGenerate.Size = New System.Drawing.Size(254, 11)
        Me.lblAutoGenerate.TabIndex = 65
        Me.lblAutoGenerate.Text = "Auto Calculate is on and so options to calculate are disabled."
        '
        'lblNotAutoGenerate
        '
        Me.lblNotAutoGenerate.AutoSize = True
        Me.lblNotAutoGenerate.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotAutoGenerate.Location = New System.Drawing.Point(169, 27)
        Me.lblNotAutoGenerate.Name = "lblNotAutoGenerate"
        Me.lblNotAutoGenerate.Size = New System.Drawing.Size(287, 11)
        Me.lblNotAutoGenerate.TabIndex = 69
        Me.lblNotAutoGenerate.Text = "Auto Calculate is off. To update resultant flows click Allocate Flows."
        Me.lblNotAutoGenerate.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(6, 9)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lstOdmatrix)
        Me.SplitContainer1.Panel1.Controls.Add(Me.padlockODMatrix)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TabFlows)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblNoODMatrix)
        Me.SplitContainer1.Size = New System.Drawing.Size(706, 340)
        Me.SplitContainer1.SplitterDistance = 64
        Me.SplitContainer1.TabIndex = 70
        '
        'lstOdmatrix
        '
        Me.lstOdmatrix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstOdmatrix.Location = New System.Drawing.Point(0, 0)
        Me.lstOdmatrix.Margin = New System.Windows.Forms.Padding(4)
        Me.lstOdmatrix.Name = "lstOdmatrix"
        Me.lstOdmatrix.Size = New System.Drawing.Size(64, 308)
        Me.lstOdmatrix.TabIndex = 74
        '
        'TabFlows
        '
        Me.TabFlows.Controls.Add(Me.tabGeneral)
        Me.TabFlows.Controls.Add(Me.tabInput)
        Me.TabFlows.Controls.Add(Me.tabOutput)
        Me.TabFlows.Controls.Add(Me.tabJourneyTime)
        Me.TabFlows.Controls.Add(Me.tabJourneyDist)
        Me.TabFlows.Controls.Add(Me.tabLocations)
        Me.TabFlows.Controls.Add(Me.tabPaths)
        Me.TabFlows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabFlows.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabFlows.Location = New System.Drawing.Point(0, 0)
        Me.TabFlows.Name = "TabFlows"
        Me.TabFlows.Padding = New System.Drawing.Point(6, 6)
        Me.TabFlows.SelectedIndex = 0
        Me.TabFlows.Size = New System.Drawing.Size(638, 340)
        Me.TabFlows.TabIndex = 63
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.lblWarningForUE)
        Me.tabGeneral.Controls.Add(Me.TableLayoutPanel2)
        Me.tabGeneral.Controls.Add(Me.Label1)
        Me.tabGeneral.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabGeneral.Location = New System.Drawing.Point(4, 29)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.tabGeneral.Size = New System.Drawing.Size(630, 307)
        Me.tabGeneral.TabIndex = 5
        Me.tabGeneral.Text = "Local Matrix"
        Me.tabGeneral.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.GroupBox1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.grpGeneral, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(617, 262)
        Me.TableLayoutPanel2.TabIndex = 75
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.FlowLayoutPanel2)
        Me.GroupBox1.Location = New System.Drawing.Point(311, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(216, 212)
        Me.GroupBox1.TabIndex = 74
        Me.GroupBox1.TabStop = False
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.AutoSize = True
        Me.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel2.Controls.Add(Me.chkLimitPathsByLength)
        Me.FlowLayoutPanel2.Controls.Add(Me.txtPathLengthLimitMultiplier)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkLimitPathsByNumber)
        Me.FlowLayoutPanel2.Controls.Add(Me.txtPathNumberLimit)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkLimitPathsByFlow)
        Me.FlowLayoutPanel2.Controls.Add(Me.txtLowPathFlowThreshold)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkCopyFlows)
        Me.FlowLayoutPanel2.Controls.Add(Me.txtMatrixToCopyFlowsFrom)
        Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(3, 17)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(210, 192)
        Me.FlowLayoutPanel2.TabIndex = 74
        '
        'chkLimitPathsByLength
        '
        Me.chkLimitPathsByLength.BackColor = System.Drawing.Color.Transparent
        Me.chkLimitPathsByLength.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLimitPathsByLength.ControlFontBold = False
        Me.chkLimitPathsByLength.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLimitPathsByLength.ControlForeColor = System.Drawing.Color.Black
        Me.chkLimitPathsByLength.DesignLabelText = "[Limit paths by length]"
        Me.chkLimitPathsByLength.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLimitPathsByLength.ForceVisible = False
        Me.chkLimitPathsByLength.LabelWidth = 155
        Me.chkLimitPathsByLength.Location = New System.Drawing.Point(0, 0)
        Me.chkLimitPathsByLength.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLimitPathsByLength.Name = "chkLimitPathsByLength"
        Me.chkLimitPathsByLength.ShowUnits = True
        Me.chkLimitPathsByLength.Size = New System.Drawing.Size(200, 24)
        Me.chkLimitPathsByLength.TabIndex = 75
        Me.chkLimitPathsByLength.Tag = "LIST:ODMATRIX/LimitPathsByLength"
        '
        'txtPathLengthLimitMultiplier
        '
        Me.txtPathLengthLimitMultiplier.BackColor = System.Drawing.Color.Transparent
        Me.txtPathLengthLimitMultiplier.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtPathLengthLimitMultiplier.ControlFontBold = False
        Me.txtPathLengthLimitMultiplier.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtPathLengthLimitMultiplier.ControlForeColor = System.Drawing.Color.Black
        Me.txtPathLengthLimitMultiplier.DesignLabelText = "[Path length limit multiplier]"
        Me.txtPathLengthLimitMultiplier.ForceVisible = False
        Me.txtPathLengthLimitMultiplier.LabelWidth = 155
        Me.txtPathLengthLimitMultiplier.Location = New System.Drawing.Point(0, 24)
        Me.txtPathLengthLimitMultiplier.Margin = New System.Windows.Forms.Padding(0)
        Me.txtPathLengthLimitMultiplier.Name = "txtPathLengthLimitMultiplier"
        Me.txtPathLengthLimitMultiplier.ShowUnits = True
        Me.txtPathLengthLimitMultiplier.Size = New System.Drawing.Size(210, 24)
        Me.txtPathLengthLimitMultiplier.TabIndex = 76
        Me.txtPathLengthLimitMultiplier.Tag = "LIST:ODMATRIX/PathLengthLimitMultiplier"
        '
        'chkLimitPathsByNumber
        '
        Me.chkLimitPathsByNumber.BackColor = System.Drawing.Color.Transparent
        Me.chkLimitPathsByNumber.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLimitPathsByNumber.ControlFontBold = False
        Me.chkLimitPathsByNumber.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLimitPathsByNumber.ControlForeColor = System.Drawing.Color.Black
        Me.chkLimitPathsByNumber.DesignLabelText = "[Limit paths by number]"
        Me.chkLimitPathsByNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLimitPathsByNumber.ForceVisible = False
        Me.chkLimitPathsByNumber.LabelWidth = 155
        Me.chkLimitPathsByNumber.Location = New System.Drawing.Point(0, 48)
        Me.chkLimitPathsByNumber.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLimitPathsByNumber.Name = "chkLimitPathsByNumber"
        Me.chkLimitPathsByNumber.ShowUnits = True
        Me.chkLimitPathsByNumber.Size = New System.Drawing.Size(200, 24)
        Me.chkLimitPathsByNumber.TabIndex = 77
        Me.chkLimitPathsByNumber.Tag = "LIST:ODMATRIX/LimitPathsByNumber"
        '
        'txtPathNumberLimit
        '
        Me.txtPathNumberLimit.BackColor = System.Drawing.Color.Transparent
        Me.txtPathNumberLimit.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtPathNumberLimit.ControlFontBold = False
        Me.txtPathNumberLimit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtPathNumberLimit.ControlForeColor = System.Drawing.Color.Black
        Me.txtPathNumberLimit.DesignLabelText = "[Path number limit]"
        Me.txtPathNumberLimit.ForceVisible = False
        Me.txtPathNumberLimit.LabelWidth = 155
        Me.txtPathNumberLimit.Location = New System.Drawing.Point(0, 72)
        Me.txtPathNumberLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.txtPathNumberLimit.Name = "txtPathNumberLimit"
        Me.txtPathNumberLimit.ShowUnits = True
        Me.txtPathNumberLimit.Size = New System.Drawing.Size(210, 24)
        Me.txtPathNumberLimit.TabIndex = 78
        Me.txtPathNumberLimit.Tag = "LIST:ODMATRIX/PathNumberLimit"
        '
        'chkLimitPathsByFlow
        '
        Me.chkLimitPathsByFlow.BackColor = System.Drawing.Color.Transparent
        Me.chkLimitPathsByFlow.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkLimitPathsByFlow.ControlFontBold = False
        Me.chkLimitPathsByFlow.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkLimitPathsByFlow.ControlForeColor = System.Drawing.Color.Black
        Me.chkLimitPathsByFlow.DesignLabelText = "[Limit paths by flow]"
        Me.chkLimitPathsByFlow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLimitPathsByFlow.ForceVisible = False
        Me.chkLimitPathsByFlow.LabelWidth = 155
        Me.chkLimitPathsByFlow.Location = New System.Drawing.Point(0, 96)
        Me.chkLimitPathsByFlow.Margin = New System.Windows.Forms.Padding(0)
        Me.chkLimitPathsByFlow.Name = "chkLimitPathsByFlow"
        Me.chkLimitPathsByFlow.ShowUnits = True
        Me.chkLimitPathsByFlow.Size = New System.Drawing.Size(200, 24)
        Me.chkLimitPathsByFlow.TabIndex = 79
        Me.chkLimitPathsByFlow.Tag = "LIST:ODMATRIX/LimitPathsByFlow"
        '
        'txtLowPathFlowThreshold
        '
        Me.txtLowPathFlowThreshold.BackColor = System.Drawing.Color.Transparent
        Me.txtLowPathFlowThreshold.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtLowPathFlowThreshold.ControlFontBold = False
        Me.txtLowPathFlowThreshold.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtLowPathFlowThreshold.ControlForeColor = System.Drawing.Color.Black
        Me.txtLowPathFlowThreshold.DesignLabelText = "[Low flow threshold]"
        Me.txtLowPathFlowThreshold.ForceVisible = False
        Me.txtLowPathFlowThreshold.LabelWidth = 155
        Me.txtLowPathFlowThreshold.Location = New System.Drawing.Point(0, 120)
        Me.txtLowPathFlowThreshold.Margin = New System.Windows.Forms.Padding(0)
        Me.txtLowPathFlowThreshold.Name = "txtLowPathFlowThreshold"
        Me.txtLowPathFlowThreshold.ShowUnits = True
        Me.txtLowPathFlowThreshold.Size = New System.Drawing.Size(210, 24)
        Me.txtLowPathFlowThreshold.TabIndex = 80
        Me.txtLowPathFlowThreshold.Tag = "LIST:ODMATRIX/LowPathFlowThreshold"
        '
        'chkCopyFlows
        '
        Me.chkCopyFlows.BackColor = System.Drawing.Color.Transparent
        Me.chkCopyFlows.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkCopyFlows.ControlFontBold = False
        Me.chkCopyFlows.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkCopyFlows.ControlForeColor = System.Drawing.Color.Black
        Me.chkCopyFlows.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkCopyFlows.DesignLabelText = "[Copy flows]"
        Me.chkCopyFlows.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyFlows.ForceVisible = False
        Me.chkCopyFlows.LabelWidth = 155
        Me.chkCopyFlows.Location = New System.Drawing.Point(0, 144)
        Me.chkCopyFlows.Margin = New System.Windows.Forms.Padding(0)
        Me.chkCopyFlows.Name = "chkCopyFlows"
        Me.chkCopyFlows.ShowUnits = True
        Me.chkCopyFlows.Size = New System.Drawing.Size(200, 24)
        Me.chkCopyFlows.TabIndex = 77
        Me.chkCopyFlows.Tag = "LIST:ODMATRIX/CopyFlows"
        '
        'txtMatrixToCopyFlowsFrom
        '
        Me.txtMatrixToCopyFlowsFrom.BackColor = System.Drawing.Color.Transparent
        Me.txtMatrixToCopyFlowsFrom.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtMatrixToCopyFlowsFrom.ControlFontBold = False
        Me.txtMatrixToCopyFlowsFrom.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtMatrixToCopyFlowsFrom.ControlForeColor = System.Drawing.Color.Black
        Me.txtMatrixToCopyFlowsFrom.DesignLabelText = "[Matrix to copy flows from]"
        Me.txtMatrixToCopyFlowsFrom.ForceVisible = False
        Me.txtMatrixToCopyFlowsFrom.LabelWidth = 155
        Me.txtMatrixToCopyFlowsFrom.Location = New System.Drawing.Point(0, 168)
        Me.txtMatrixToCopyFlowsFrom.Margin = New System.Windows.Forms.Padding(0)
        Me.txtMatrixToCopyFlowsFrom.Name = "txtMatrixToCopyFlowsFrom"
        Me.txtMatrixToCopyFlowsFrom.ShowUnits = True
        Me.txtMatrixToCopyFlowsFrom.Size = New System.Drawing.Size(210, 24)
        Me.txtMatrixToCopyFlowsFrom.TabIndex = 78
        Me.txtMatrixToCopyFlowsFrom.Tag = "LIST:ODMATRIX/CopiedFromMatrixID"
        '
        'grpGeneral
        '
        Me.grpGeneral.AutoSize = True
        Me.grpGeneral.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpGeneral.Controls.Add(Me.FlowLayoutPanel1)
        Me.grpGeneral.Location = New System.Drawing.Point(3, 3)
        Me.grpGeneral.Name = "grpGeneral"
        Me.grpGeneral.Size = New System.Drawing.Size(302, 249)
        Me.grpGeneral.TabIndex = 73
        Me.grpGeneral.TabStop = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.txtOdmatrixID)
        Me.FlowLayoutPanel1.Controls.Add(Me.XmlTextbox1)
        Me.FlowLayoutPanel1.Controls.Add(Me.chkAutoCalculate)
        Me.FlowLayoutPanel1.Controls.Add(Me.cboAllocationMode)
        Me.FlowLayoutPanel1.Controls.Add(Me.chkAllowPathsPastExit)
        Me.FlowLayoutPanel1.Controls.Add(Me.chkAllowLoopOnArms)
        Me.FlowLayoutPanel1.Controls.Add(Me.chkAllowLoopOnTrafficNodes)
        Me.FlowLayoutPanel1.Controls.Add(Me.UECalculate)
        Me.FlowLayoutPanel1.Controls.Add(Me.ODMUEstimate)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 17)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(296, 229)
        Me.FlowLayoutPanel1.TabIndex = 74
        '
        'txtOdmatrixID
        '
        Me.txtOdmatrixID.BackColor = System.Drawing.Color.Transparent
        Me.txtOdmatrixID.ControlBackColor = System.Drawing.Color.Transparent
        Me.txtOdmatrixID.ControlFontBold = False
        Me.txtOdmatrixID.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.txtOdmatrixID.ControlForeColor = System.Drawing.Color.Black
        Me.txtOdmatrixID.DesignLabelText = "[ID]"
        Me.txtOdmatrixID.ForceVisible = False
        Me.txtOdmatrixID.LabelWidth = 180
        Me.txtOdmatrixID.Location = New System.Drawing.Point(0, 0)
        Me.txtOdmatrixID.Margin = New System.Windows.Forms.Padding(0)
        Me.txtOdmatrixID.Name = "txtOdmatrixID"
        Me.txtOdmatrixID.ShowUnits = True
        Me.txtOdmatrixID.Size = New System.Drawing.Size(297, 24)
        Me.txtOdmatrixID.TabIndex = 69
        Me.txtOdmatrixID.Tag = "LIST:ODMATRIX/ID"
        '
        'XmlTextbox1
        '
        Me.XmlTextbox1.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox1.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox1.ControlFontBold = False
        Me.XmlTextbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox1.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox1.DesignLabelText = "[Name]"
        Me.XmlTextbox1.ForceVisible = False
        Me.XmlTextbox1.LabelWidth = 180
        Me.XmlTextbox1.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox1.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox1.Name = "XmlTextbox1"
        Me.XmlTextbox1.ShowUnits = True
        Me.XmlTextbox1.Size = New System.Drawing.Size(297, 24)
        Me.XmlTextbox1.TabIndex = 74
        Me.XmlTextbox1.Tag = "LIST:ODMATRIX/Name"
        '
        'cboAllocationMode
        '
        Me.cboAllocationMode.BackColor = System.Drawing.Color.Transparent
        Me.cboAllocationMode.ControlBackColor = System.Drawing.Color.Transparent
        Me.cboAllocationMode.ControlFontBold = False
        Me.cboAllocationMode.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.cboAllocationMode.ControlForeColor = System.Drawing.Color.Black
        Me.cboAllocationMode.DesignLabelText = "[Allocation mode]"
        Me.cboAllocationMode.ForceVisible = False
        Me.cboAllocationMode.LabelWidth = 180
        Me.cboAllocationMode.Location = New System.Drawing.Point(0, 73)
        Me.cboAllocationMode.Margin = New System.Windows.Forms.Padding(0)
        Me.cboAllocationMode.Name = "cboAllocationMode"
        Me.cboAllocationMode.ShowUnits = True
        Me.cboAllocationMode.Size = New System.Drawing.Size(298, 23)
        Me.cboAllocationMode.TabIndex = 73
        Me.cboAllocationMode.Tag = "LIST:ODMATRIX/AllocationMode"
        '
        'chkAllowPathsPastExit
        '
        Me.chkAllowPathsPastExit.BackColor = System.Drawing.Color.Transparent
        Me.chkAllowPathsPastExit.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkAllowPathsPastExit.ControlFontBold = False
        Me.chkAllowPathsPastExit.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkAllowPathsPastExit.ControlForeColor = System.Drawing.Color.Black
        Me.chkAllowPathsPastExit.DesignLabelText = "[Allow paths past exit locations]"
        Me.chkAllowPathsPastExit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllowPathsPastExit.ForceVisible = False
        Me.chkAllowPathsPastExit.LabelWidth = 180
        Me.chkAllowPathsPastExit.Location = New System.Drawing.Point(0, 96)
        Me.chkAllowPathsPastExit.Margin = New System.Windows.Forms.Padding(0)
        Me.chkAllowPathsPastExit.Name = "chkAllowPathsPastExit"
        Me.chkAllowPathsPastExit.ShowUnits = True
        Me.chkAllowPathsPastExit.Size = New System.Drawing.Size(230, 25)
        Me.chkAllowPathsPastExit.TabIndex = 70
        Me.chkAllowPathsPastExit.Tag = "LIST:ODMATRIX/AllowPathsPastExitLocations"
        '
        'chkAllowLoopOnArms
        '
        Me.chkAllowLoopOnArms.BackColor = System.Drawing.Color.Transparent
        Me.chkAllowLoopOnArms.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkAllowLoopOnArms.ControlFontBold = False
        Me.chkAllowLoopOnArms.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkAllowLoopOnArms.ControlForeColor = System.Drawing.Color.Black
        Me.chkAllowLoopOnArms.DesignLabelText = "[Allow looped paths on arms]"
        Me.chkAllowLoopOnArms.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllowLoopOnArms.ForceVisible = False
        Me.chkAllowLoopOnArms.LabelWidth = 180
        Me.chkAllowLoopOnArms.Location = New System.Drawing.Point(0, 121)
        Me.chkAllowLoopOnArms.Margin = New System.Windows.Forms.Padding(0)
        Me.chkAllowLoopOnArms.Name = "chkAllowLoopOnArms"
        Me.chkAllowLoopOnArms.ShowUnits = True
        Me.chkAllowLoopOnArms.Size = New System.Drawing.Size(230, 25)
        Me.chkAllowLoopOnArms.TabIndex = 71
        Me.chkAllowLoopOnArms.Tag = "LIST:ODMATRIX/AllowLoopedPathsOnArms"
        '
        'chkAllowLoopOnTrafficNodes
        '
        Me.chkAllowLoopOnTrafficNodes.BackColor = System.Drawing.Color.Transparent
        Me.chkAllowLoopOnTrafficNodes.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkAllowLoopOnTrafficNodes.ControlFontBold = False
        Me.chkAllowLoopOnTrafficNodes.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkAllowLoopOnTrafficNodes.ControlForeColor = System.Drawing.Color.Black
        Me.chkAllowLoopOnTrafficNodes.DesignLabelText = "[Allow looped paths on nodes]"
        Me.chkAllowLoopOnTrafficNodes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAllowLoopOnTrafficNodes.ForceVisible = False
        Me.chkAllowLoopOnTrafficNodes.LabelWidth = 180
        Me.chkAllowLoopOnTrafficNodes.Location = New System.Drawing.Point(0, 146)
        Me.chkAllowLoopOnTrafficNodes.Margin = New System.Windows.Forms.Padding(0)
        Me.chkAllowLoopOnTrafficNodes.Name = "chkAllowLoopOnTrafficNodes"
        Me.chkAllowLoopOnTrafficNodes.ShowUnits = True
        Me.chkAllowLoopOnTrafficNodes.Size = New System.Drawing.Size(230, 25)
        Me.chkAllowLoopOnTrafficNodes.TabIndex = 72
        Me.chkAllowLoopOnTrafficNodes.Tag = "LIST:ODMATRIX/AllowLoopedPathsOnTrafficNodes"
        '
        'UECalculate
        '
        Me.UECalculate.Location = New System.Drawing.Point(3, 174)
        Me.UECalculate.Name = "UECalculate"
        Me.UECalculate.Size = New System.Drawing.Size(290, 23)
        Me.UECalculate.TabIndex = 75
        Me.UECalculate.Text = "Assign flows from Local Matrix"
        Me.UECalculate.UseVisualStyleBackColor = True
        '
        'ODMUEstimate
        '
        Me.ODMUEstimate.Location = New System.Drawing.Point(3, 203)
        Me.ODMUEstimate.Name = "ODMUEstimate"
        Me.ODMUEstimate.Size = New System.Drawing.Size(290, 23)
        Me.ODMUEstimate.TabIndex = 76
        Me.ODMUEstimate.Text = "Estimate new OD Matrix"
        Me.ODMUEstimate.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 288)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(376, 11)
        Me.Label1.TabIndex = 74
        Me.Label1.Text = "NOTE:  Allowed paths may differ for pedestrian crossings, and may differ by traff" & _
            "ic type."
        '
        'tabInput
        '
        Me.tabInput.Controls.Add(Me.Label2)
        Me.tabInput.Controls.Add(Me.TrackBar1)
        Me.tabInput.Controls.Add(Me.tabControlFlows)
        Me.tabInput.Controls.Add(Me.iconDemandSet)
        Me.tabInput.Controls.Add(Me.dmFlowEntry)
        Me.tabInput.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabInput.Location = New System.Drawing.Point(4, 29)
        Me.tabInput.Name = "tabInput"
        Me.tabInput.Padding = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.tabInput.Size = New System.Drawing.Size(630, 307)
        Me.tabInput.TabIndex = 0
        Me.tabInput.Text = "Entry Flows"
        Me.tabInput.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 291)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(321, 11)
        Me.Label2.TabIndex = 78
        Me.Label2.Text = "Yellow: no path connecting origin and destination; grey: Demand Set composite / l" & _
            "ocked."
        '
        'TrackBar1
        '
        Me.TrackBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBar1.AutoSize = False
        Me.TrackBar1.Location = New System.Drawing.Point(396, 8)
        Me.TrackBar1.Maximum = 20
        Me.TrackBar1.Minimum = 4
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(114, 20)
        Me.TrackBar1.TabIndex = 77
        Me.TrackBar1.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBar1.Value = 8
        '
        'tabControlFlows
        '
        Me.tabControlFlows.Controls.Add(Me.tabFlowsCars)
        Me.tabControlFlows.Controls.Add(Me.tabFlowsBuses)
        Me.tabControlFlows.Controls.Add(Me.tabFlowsTrams)
        Me.tabControlFlows.Controls.Add(Me.tabFlowsPed)
        Me.tabControlFlows.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabControlFlows.ImageList = Me.ImageList1
        Me.tabControlFlows.Location = New System.Drawing.Point(3, 8)
        Me.tabControlFlows.Name = "tabControlFlows"
        Me.tabControlFlows.SelectedIndex = 0
        Me.tabControlFlows.Size = New System.Drawing.Size(624, 22)
        Me.tabControlFlows.TabIndex = 67
        '
        'tabFlowsCars
        '
        Me.tabFlowsCars.ImageIndex = 0
        Me.tabFlowsCars.Location = New System.Drawing.Point(4, 23)
        Me.tabFlowsCars.Name = "tabFlowsCars"
        Me.tabFlowsCars.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFlowsCars.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.tabFlowsCars.Size = New System.Drawing.Size(616, 0)
        Me.tabFlowsCars.TabIndex = 1
        Me.tabFlowsCars.Text = "Normal (Total)"
        Me.tabFlowsCars.UseVisualStyleBackColor = True
        '
        'tabFlowsBuses
        '
        Me.tabFlowsBuses.Controls.Add(Me.PictureBox1)
        Me.tabFlowsBuses.ImageIndex = 0
        Me.tabFlowsBuses.Location = New System.Drawing.Point(4, 23)
        Me.tabFlowsBuses.Name = "tabFlowsBuses"
        Me.tabFlowsBuses.Size = New System.Drawing.Size(616, 0)
        Me.tabFlowsBuses.TabIndex = 2
        Me.tabFlowsBuses.Text = "Buses"
        Me.tabFlowsBuses.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = GuiResources.UiResources.pic_demand_set
        Me.PictureBox1.Location = New System.Drawing.Point(249, -8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 67
        Me.PictureBox1.TabStop = False
        '
        'tabFlowsTrams
        '
        Me.tabFlowsTrams.ImageIndex = 0
        Me.tabFlowsTrams.Location = New System.Drawing.Point(4, 23)
        Me.tabFlowsTrams.Name = "tabFlowsTrams"
        Me.tabFlowsTrams.Size = New System.Drawing.Size(616, 0)
        Me.tabFlowsTrams.TabIndex = 3
        Me.tabFlowsTrams.Text = "Trams"
        Me.tabFlowsTrams.UseVisualStyleBackColor = True
        '
        'tabFlowsPed
        '
        Me.tabFlowsPed.ImageIndex = 0
        Me.tabFlowsPed.Location = New System.Drawing.Point(4, 23)
        Me.tabFlowsPed.Name = "tabFlowsPed"
        Me.tabFlowsPed.Size = New System.Drawing.Size(616, 0)
        Me.tabFlowsPed.TabIndex = 4
        Me.tabFlowsPed.Text = "Pedestrians"
        Me.tabFlowsPed.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "folderclockgreen.gif")
        '
        'iconDemandSet
        '
        Me.iconDemandSet.Image = GuiResources.UiResources.pic_demand_set
        Me.iconDemandSet.Location = New System.Drawing.Point(3, 8)
        Me.iconDemandSet.Name = "iconDemandSet"
        Me.iconDemandSet.Size = New System.Drawing.Size(16, 16)
        Me.iconDemandSet.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.iconDemandSet.TabIndex = 66
        Me.iconDemandSet.TabStop = False
        '
        'dmFlowEntry
        '
        Me.dmFlowEntry.AllowProgramUpdates = True
        Me.dmFlowEntry.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dmFlowEntry.DisplayBreadcrumb = True
        Me.dmFlowEntry.DisplayBreadcrumbDepth = 0
        Me.dmFlowEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dmFlowEntry.IncludeTotalsInCopyPaste = True
        Me.dmFlowEntry.Location = New System.Drawing.Point(3, 8)
        Me.dmFlowEntry.Margin = New System.Windows.Forms.Padding(0)
        Me.dmFlowEntry.MinimumSize = New System.Drawing.Size(10, 10)
        Me.dmFlowEntry.Name = "dmFlowEntry"
        Me.dmFlowEntry.Padding = New System.Windows.Forms.Padding(0, 25, 0, 20)
        Me.dmFlowEntry.Size = New System.Drawing.Size(624, 296)
        Me.dmFlowEntry.TabIndex = 65
        Me.dmFlowEntry.TableMode = False
        '
        'tabOutput
        '
        Me.tabOutput.Controls.Add(Me.dmFlowResultant)
        Me.tabOutput.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabOutput.Location = New System.Drawing.Point(4, 29)
        Me.tabOutput.Name = "tabOutput"
        Me.tabOutput.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOutput.Size = New System.Drawing.Size(630, 307)
        Me.tabOutput.TabIndex = 1
        Me.tabOutput.Text = "Resultant Flows"
        Me.tabOutput.UseVisualStyleBackColor = True
        '
        'dmFlowResultant
        '
        Me.dmFlowResultant.AllowProgramUpdates = True
        Me.dmFlowResultant.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dmFlowResultant.DisplayBreadcrumb = True
        Me.dmFlowResultant.DisplayBreadcrumbDepth = 0
        Me.dmFlowResultant.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dmFlowResultant.IncludeTotalsInCopyPaste = True
        Me.dmFlowResultant.Location = New System.Drawing.Point(3, 3)
        Me.dmFlowResultant.Margin = New System.Windows.Forms.Padding(5)
        Me.dmFlowResultant.MinimumSize = New System.Drawing.Size(10, 10)
        Me.dmFlowResultant.Name = "dmFlowResultant"
        Me.dmFlowResultant.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.dmFlowResultant.Size = New System.Drawing.Size(624, 301)
        Me.dmFlowResultant.TabIndex = 68
        Me.dmFlowResultant.TableMode = False
        '
        'tabJourneyTime
        '
        Me.tabJourneyTime.Controls.Add(Me.tabControlJourneyTime)
        Me.tabJourneyTime.Controls.Add(Me.dmJourneyTime)
        Me.tabJourneyTime.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabJourneyTime.Location = New System.Drawing.Point(4, 29)
        Me.tabJourneyTime.Name = "tabJourneyTime"
        Me.tabJourneyTime.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.tabJourneyTime.Size = New System.Drawing.Size(630, 307)
        Me.tabJourneyTime.TabIndex = 4
        Me.tabJourneyTime.Text = "Journey Time"
        Me.tabJourneyTime.UseVisualStyleBackColor = True
        '
        'tabControlJourneyTime
        '
        Me.tabControlJourneyTime.Controls.Add(Me.tabJourneyTimeAll)
        Me.tabControlJourneyTime.Controls.Add(Me.tabJourneyTimeCars)
        Me.tabControlJourneyTime.Controls.Add(Me.tabJourneyTimeBuses)
        Me.tabControlJourneyTime.Controls.Add(Me.tabJourneyTimeTrams)
        Me.tabControlJourneyTime.Controls.Add(Me.tabJourneyTimePeds)
        Me.tabControlJourneyTime.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabControlJourneyTime.Location = New System.Drawing.Point(0, 8)
        Me.tabControlJourneyTime.Name = "tabControlJourneyTime"
        Me.tabControlJourneyTime.SelectedIndex = 0
        Me.tabControlJourneyTime.Size = New System.Drawing.Size(630, 22)
        Me.tabControlJourneyTime.TabIndex = 67
        '
        'tabJourneyTimeAll
        '
        Me.tabJourneyTimeAll.Location = New System.Drawing.Point(4, 22)
        Me.tabJourneyTimeAll.Name = "tabJourneyTimeAll"
        Me.tabJourneyTimeAll.Padding = New System.Windows.Forms.Padding(3)
        Me.tabJourneyTimeAll.Size = New System.Drawing.Size(622, 0)
        Me.tabJourneyTimeAll.TabIndex = 0
        Me.tabJourneyTimeAll.Text = "All"
        Me.tabJourneyTimeAll.UseVisualStyleBackColor = True
        '
        'tabJourneyTimeCars
        '
        Me.tabJourneyTimeCars.Location = New System.Drawing.Point(4, 22)
        Me.tabJourneyTimeCars.Name = "tabJourneyTimeCars"
        Me.tabJourneyTimeCars.Padding = New System.Windows.Forms.Padding(3)
        Me.tabJourneyTimeCars.Size = New System.Drawing.Size(622, 0)
        Me.tabJourneyTimeCars.TabIndex = 1
        Me.tabJourneyTimeCars.Text = "Normal"
        Me.tabJourneyTimeCars.UseVisualStyleBackColor = True
        '
        'tabJourneyTimeBuses
        '
        Me.tabJourneyTimeBuses.Location = New System.Drawing.Point(4, 22)
        Me.tabJourneyTimeBuses.Name = "tabJourneyTimeBuses"
        Me.tabJourneyTimeBuses.Size = New System.Drawing.Size(622, 0)
        Me.tabJourneyTimeBuses.TabIndex = 2
        Me.tabJourneyTimeBuses.Text = "Buses"
        Me.tabJourneyTimeBuses.UseVisualStyleBackColor = True
        '
        'tabJourneyTimeTrams
        '
        Me.tabJourneyTimeTrams.Location = New System.Drawing.Point(4, 22)
        Me.tabJourneyTimeTrams.Name = "tabJourneyTimeTrams"
        Me.tabJourneyTimeTrams.Size = New System.Drawing.Size(622, 0)
        Me.tabJourneyTimeTrams.TabIndex = 3
        Me.tabJourneyTimeTrams.Text = "Trams"
        Me.tabJourneyTimeTrams.UseVisualStyleBackColor = True
        '
        'tabJourneyTimePeds
        '
        Me.tabJourneyTimePeds.Location = New System.Drawing.Point(4, 22)
        Me.tabJourneyTimePeds.Name = "tabJourneyTimePeds"
        Me.tabJourneyTimePeds.Size = New System.Drawing.Size(622, 0)
        Me.tabJourneyTimePeds.TabIndex = 4
        Me.tabJourneyTimePeds.Text = "Pedestrians"
        Me.tabJourneyTimePeds.UseVisualStyleBackColor = True
        '
        'dmJourneyTime
        '
        Me.dmJourneyTime.AllowProgramUpdates = True
        Me.dmJourneyTime.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dmJourneyTime.DisplayBreadcrumb = True
        Me.dmJourneyTime.DisplayBreadcrumbDepth = 0
        Me.dmJourneyTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dmJourneyTime.IncludeTotalsInCopyPaste = True
        Me.dmJourneyTime.Location = New System.Drawing.Point(0, 8)
        Me.dmJourneyTime.Margin = New System.Windows.Forms.Padding(5)
        Me.dmJourneyTime.MinimumSize = New System.Drawing.Size(10, 10)
        Me.dmJourneyTime.Name = "dmJourneyTime"
        Me.dmJourneyTime.Padding = New System.Windows.Forms.Padding(0, 25, 0, 20)
        Me.dmJourneyTime.Size = New System.Drawing.Size(630, 299)
        Me.dmJourneyTime.TabIndex = 66
        Me.dmJourneyTime.TableMode = False
        '
        'tabJourneyDist
        '
        Me.tabJourneyDist.Controls.Add(Me.tabControlJourneyDist)
        Me.tabJourneyDist.Controls.Add(Me.dmJourneyDist)
        Me.tabJourneyDist.Location = New System.Drawing.Point(4, 29)
        Me.tabJourneyDist.Name = "tabJourneyDist"
        Me.tabJourneyDist.Padding = New System.Windows.Forms.Padding(3)
        Me.tabJourneyDist.Size = New System.Drawing.Size(630, 307)
        Me.tabJourneyDist.TabIndex = 6
        Me.tabJourneyDist.Text = "Distances"
        Me.tabJourneyDist.UseVisualStyleBackColor = True
        '
        'tabControlJourneyDist
        '
        Me.tabControlJourneyDist.Controls.Add(Me.tabJourneyDistAll)
        Me.tabControlJourneyDist.Controls.Add(Me.tabJourneyDistCars)
        Me.tabControlJourneyDist.Controls.Add(Me.tabJourneyDistBuses)
        Me.tabControlJourneyDist.Controls.Add(Me.tabJourneyDistTrams)
        Me.tabControlJourneyDist.Controls.Add(Me.tabJourneyDistPeds)
        Me.tabControlJourneyDist.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabControlJourneyDist.Location = New System.Drawing.Point(3, 3)
        Me.tabControlJourneyDist.Name = "tabControlJourneyDist"
        Me.tabControlJourneyDist.SelectedIndex = 0
        Me.tabControlJourneyDist.Size = New System.Drawing.Size(624, 22)
        Me.tabControlJourneyDist.TabIndex = 68
        '
        'tabJourneyDistAll
        '
        Me.tabJourneyDistAll.Location = New System.Drawing.Point(4, 23)
        Me.tabJourneyDistAll.Name = "tabJourneyDistAll"
        Me.tabJourneyDistAll.Padding = New System.Windows.Forms.Padding(3)
        Me.tabJourneyDistAll.Size = New System.Drawing.Size(616, 0)
        Me.tabJourneyDistAll.TabIndex = 0
        Me.tabJourneyDistAll.Text = "All"
        Me.tabJourneyDistAll.UseVisualStyleBackColor = True
        '
        'tabJourneyDistCars
        '
        Me.tabJourneyDistCars.Location = New System.Drawing.Point(4, 23)
        Me.tabJourneyDistCars.Name = "tabJourneyDistCars"
        Me.tabJourneyDistCars.Padding = New System.Windows.Forms.Padding(3)
        Me.tabJourneyDistCars.Size = New System.Drawing.Size(616, 0)
        Me.tabJourneyDistCars.TabIndex = 1
        Me.tabJourneyDistCars.Text = "Normal"
        Me.tabJourneyDistCars.UseVisualStyleBackColor = True
        '
        'tabJourneyDistBuses
        '
        Me.tabJourneyDistBuses.Location = New System.Drawing.Point(4, 23)
        Me.tabJourneyDistBuses.Name = "tabJourneyDistBuses"
        Me.tabJourneyDistBuses.Size = New System.Drawing.Size(616, 0)
        Me.tabJourneyDistBuses.TabIndex = 2
        Me.tabJourneyDistBuses.Text = "Buses"
        Me.tabJourneyDistBuses.UseVisualStyleBackColor = True
        '
        'tabJourneyDistTrams
        '
        Me.tabJourneyDistTrams.Location = New System.Drawing.Point(4, 23)
        Me.tabJourneyDistTrams.Name = "tabJourneyDistTrams"
        Me.tabJourneyDistTrams.Size = New System.Drawing.Size(616, 0)
        Me.tabJourneyDistTrams.TabIndex = 3
        Me.tabJourneyDistTrams.Text = "Trams"
        Me.tabJourneyDistTrams.UseVisualStyleBackColor = True
        '
        'tabJourneyDistPeds
        '
        Me.tabJourneyDistPeds.Location = New System.Drawing.Point(4, 23)
        Me.tabJourneyDistPeds.Name = "tabJourneyDistPeds"
        Me.tabJourneyDistPeds.Size = New System.Drawing.Size(616, 0)
        Me.tabJourneyDistPeds.TabIndex = 4
        Me.tabJourneyDistPeds.Text = "Pedestrians"
        Me.tabJourneyDistPeds.UseVisualStyleBackColor = True
        '
        'dmJourneyDist
        '
        Me.dmJourneyDist.AllowProgramUpdates = True
        Me.dmJourneyDist.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dmJourneyDist.DisplayBreadcrumb = True
        Me.dmJourneyDist.DisplayBreadcrumbDepth = 0
        Me.dmJourneyDist.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dmJourneyDist.IncludeTotalsInCopyPaste = True
        Me.dmJourneyDist.Location = New System.Drawing.Point(3, 3)
        Me.dmJourneyDist.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.dmJourneyDist.MinimumSize = New System.Drawing.Size(12, 11)
        Me.dmJourneyDist.Name = "dmJourneyDist"
        Me.dmJourneyDist.Padding = New System.Windows.Forms.Padding(0, 27, 0, 22)
        Me.dmJourneyDist.Size = New System.Drawing.Size(624, 301)
        Me.dmJourneyDist.TabIndex = 69
        Me.dmJourneyDist.TableMode = False
        '
        'tabLocations
        '
        Me.tabLocations.Controls.Add(Me.dgvLocations)
        Me.tabLocations.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabLocations.Location = New System.Drawing.Point(4, 29)
        Me.tabLocations.Name = "tabLocations"
        Me.tabLocations.Padding = New System.Windows.Forms.Padding(3)
        Me.tabLocations.Size = New System.Drawing.Size(630, 307)
        Me.tabLocations.TabIndex = 2
        Me.tabLocations.Text = "Locations"
        Me.tabLocations.UseVisualStyleBackColor = True
        '
        'dgvLocations
        '
        Me.dgvLocations.AllowProgramUpdates = True
        Me.dgvLocations.AllowShowTotalRow = True
        Me.dgvLocations.DisplayBreadcrumb = True
        Me.dgvLocations.DisplayBreadcrumbDepth = 0
        Me.dgvLocations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvLocations.IncludeTotalsInCopyPaste = True
        Me.dgvLocations.Location = New System.Drawing.Point(3, 3)
        Me.dgvLocations.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvLocations.Name = "dgvLocations"
        Me.dgvLocations.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.dgvLocations.Size = New System.Drawing.Size(624, 301)
        Me.dgvLocations.TabIndex = 0
        Me.dgvLocations.TableMode = False
        '
        'tabPaths
        '
        Me.tabPaths.Controls.Add(Me.TableLayoutPanel1)
        Me.tabPaths.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.tabPaths.Location = New System.Drawing.Point(4, 29)
        Me.tabPaths.Name = "tabPaths"
        Me.tabPaths.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.tabPaths.Size = New System.Drawing.Size(630, 307)
        Me.tabPaths.TabIndex = 3
        Me.tabPaths.Text = "Paths"
        Me.tabPaths.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.dgvPaths, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdCalculatePaths, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdAllocateFlows, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdResetFlows, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.cmdClearPaths, 1, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 8)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(5)
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(630, 299)
        Me.TableLayoutPanel1.TabIndex = 79
        '
        'dgvPaths
        '
        Me.dgvPaths.AllowProgramUpdates = True
        Me.dgvPaths.AllowShowTotalRow = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.dgvPaths, 4)
        Me.dgvPaths.DisplayBreadcrumb = True
        Me.dgvPaths.DisplayBreadcrumbDepth = 0
        Me.dgvPaths.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvPaths.IncludeTotalsInCopyPaste = True
        Me.dgvPaths.Location = New System.Drawing.Point(5, 29)
        Me.dgvPaths.Margin = New System.Windows.Forms.Padding(0)
        Me.dgvPaths.Name = "dgvPaths"
        Me.dgvPaths.Size = New System.Drawing.Size(620, 230)
        Me.dgvPaths.TabIndex = 0
        Me.dgvPaths.TableMode = False
        '
        'Panel1
        '
        Me.Panel1.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.Panel1, 4)
        Me.Panel1.Controls.Add(Me.lblDestination)
        Me.Panel1.Controls.Add(Me.drpDestination)
        Me.Panel1.Controls.Add(Me.lblSource)
        Me.Panel1.Controls.Add(Me.drpSource)
        Me.Panel1.Controls.Add(Me.tabControlPaths)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(5, 5)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(620, 24)
        Me.Panel1.TabIndex = 84
        '
        'lblDestination
        '
        Me.lblDestination.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDestination.AutoSize = True
        Me.lblDestination.Location = New System.Drawing.Point(506, 4)
        Me.lblDestination.Name = "lblDestination"
        Me.lblDestination.Size = New System.Drawing.Size(24, 13)
        Me.lblDestination.TabIndex = 83
        Me.lblDestination.Text = "To:"
        '
        'drpDestination
        '
        Me.drpDestination.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.drpDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drpDestination.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.drpDestination.FormattingEnabled = True
        Me.drpDestination.Location = New System.Drawing.Point(533, 2)
        Me.drpDestination.Name = "drpDestination"
        Me.drpDestination.Size = New System.Drawing.Size(80, 19)
        Me.drpDestination.TabIndex = 81
        '
        'lblSource
        '
        Me.lblSource.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(377, 5)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(39, 13)
        Me.lblSource.TabIndex = 82
        Me.lblSource.Text = "From:"
        '
        'drpSource
        '
        Me.drpSource.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.drpSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drpSource.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.drpSource.FormattingEnabled = True
        Me.drpSource.Location = New System.Drawing.Point(422, 2)
        Me.drpSource.Name = "drpSource"
        Me.drpSource.Size = New System.Drawing.Size(80, 19)
        Me.drpSource.TabIndex = 80
        '
        'tabControlPaths
        '
        Me.tabControlPaths.Controls.Add(Me.tabPathsAll)
        Me.tabControlPaths.Controls.Add(Me.tabPathsCars)
        Me.tabControlPaths.Controls.Add(Me.tabPathsBuses)
        Me.tabControlPaths.Controls.Add(Me.tabPathsTrams)
        Me.tabControlPaths.Controls.Add(Me.tabPathsPeds)
        Me.tabControlPaths.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabControlPaths.Location = New System.Drawing.Point(0, 0)
        Me.tabControlPaths.Margin = New System.Windows.Forms.Padding(0)
        Me.tabControlPaths.Name = "tabControlPaths"
        Me.tabControlPaths.Padding = New System.Drawing.Point(0, 0)
        Me.tabControlPaths.SelectedIndex = 0
        Me.tabControlPaths.Size = New System.Drawing.Size(620, 23)
        Me.tabControlPaths.TabIndex = 1
        '
        'tabPathsAll
        '
        Me.tabPathsAll.Location = New System.Drawing.Point(4, 22)
        Me.tabPathsAll.Name = "tabPathsAll"
        Me.tabPathsAll.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPathsAll.Size = New System.Drawing.Size(612, 0)
        Me.tabPathsAll.TabIndex = 0
        Me.tabPathsAll.Text = "All"
        Me.tabPathsAll.UseVisualStyleBackColor = True
        '
        'tabPathsCars
        '
        Me.tabPathsCars.Location = New System.Drawing.Point(4, 22)
        Me.tabPathsCars.Name = "tabPathsCars"
        Me.tabPathsCars.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPathsCars.Size = New System.Drawing.Size(612, 0)
        Me.tabPathsCars.TabIndex = 1
        Me.tabPathsCars.Text = "Normal"
        Me.tabPathsCars.UseVisualStyleBackColor = True
        '
        'tabPathsBuses
        '
        Me.tabPathsBuses.Location = New System.Drawing.Point(4, 22)
        Me.tabPathsBuses.Name = "tabPathsBuses"
        Me.tabPathsBuses.Size = New System.Drawing.Size(612, 0)
        Me.tabPathsBuses.TabIndex = 2
        Me.tabPathsBuses.Text = "Buses"
        Me.tabPathsBuses.UseVisualStyleBackColor = True
        '
        'tabPathsTrams
        '
        Me.tabPathsTrams.Location = New System.Drawing.Point(4, 22)
        Me.tabPathsTrams.Name = "tabPathsTrams"
        Me.tabPathsTrams.Size = New System.Drawing.Size(612, 0)
        Me.tabPathsTrams.TabIndex = 3
        Me.tabPathsTrams.Text = "Trams"
        Me.tabPathsTrams.UseVisualStyleBackColor = True
        '
        'tabPathsPeds
        '
        Me.tabPathsPeds.Location = New System.Drawing.Point(4, 22)
        Me.tabPathsPeds.Name = "tabPathsPeds"
        Me.tabPathsPeds.Size = New System.Drawing.Size(612, 0)
        Me.tabPathsPeds.TabIndex = 4
        Me.tabPathsPeds.Text = "Pedestrians"
        Me.tabPathsPeds.UseVisualStyleBackColor = True
        '
        'cmdCalculatePaths
        '
        Me.cmdCalculatePaths.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdCalculatePaths.Location = New System.Drawing.Point(8, 262)
        Me.cmdCalculatePaths.Name = "cmdCalculatePaths"
        Me.cmdCalculatePaths.Size = New System.Drawing.Size(149, 29)
        Me.cmdCalculatePaths.TabIndex = 75
        Me.cmdCalculatePaths.Text = "Calculate Paths"
        Me.cmdCalculatePaths.UseVisualStyleBackColor = True
        '
        'cmdAllocateFlows
        '
        Me.cmdAllocateFlows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdAllocateFlows.Location = New System.Drawing.Point(473, 262)
        Me.cmdAllocateFlows.Name = "cmdAllocateFlows"
        Me.cmdAllocateFlows.Size = New System.Drawing.Size(149, 29)
        Me.cmdAllocateFlows.TabIndex = 76
        Me.cmdAllocateFlows.Text = "Allocate Flows"
        Me.cmdAllocateFlows.UseVisualStyleBackColor = True
        '
        'cmdResetFlows
        '
        Me.cmdResetFlows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdResetFlows.Location = New System.Drawing.Point(318, 262)
        Me.cmdResetFlows.Name = "cmdResetFlows"
        Me.cmdResetFlows.Size = New System.Drawing.Size(149, 29)
        Me.cmdResetFlows.TabIndex = 74
        Me.cmdResetFlows.Text = "Reset Flows"
        Me.cmdResetFlows.UseVisualStyleBackColor = True
        '
        'cmdClearPaths
        '
        Me.cmdClearPaths.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmdClearPaths.Location = New System.Drawing.Point(163, 262)
        Me.cmdClearPaths.Name = "cmdClearPaths"
        Me.cmdClearPaths.Size = New System.Drawing.Size(149, 29)
        Me.cmdClearPaths.TabIndex = 77
        Me.cmdClearPaths.Text = "Clear Paths"
        Me.cmdClearPaths.UseVisualStyleBackColor = True
        '
        'lblNoODMatrix
        '
        Me.lblNoODMatrix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblNoODMatrix.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoODMatrix.Location = New System.Drawing.Point(0, 0)
        Me.lblNoODMatrix.Name = "lblNoODMatrix"
        Me.lblNoODMatrix.Size = New System.Drawing.Size(638, 340)
        Me.lblNoODMatrix.TabIndex = 76
        Me.lblNoODMatrix.Text = "No Matrices.  You can add one using the Network Diagram."
        Me.lblNoODMatrix.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblNoODMatrix.Visible = False
        '
        'lblWarningForUE
        '
        Me.lblWarningForUE.AutoSize = True
        Me.lblWarningForUE.Location = New System.Drawing.Point(2, 269)
        Me.lblWarningForUE.Name = "lblWarningForUE"
        Me.lblWarningForUE.Size = New System.Drawing.Size(437, 13)
        Me.lblWarningForUE.TabIndex = 76
        Me.lblWarningForUE.Text = "NOTE: To take account of any changes affecting flows, remember to reassign"
        '
        'frmODMatrixData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(721, 417)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.lblNothingSelected)
        Me.Controls.Add(Me.lblNotAutoGenerate)
        Me.Controls.Add(Me.lblAutoGenerate)
        Me.Margin = New System.Windows.Forms.Padding(7)
        Me.MinimumSize = New System.Drawing.Size(400, 350)
        Me.Name = "frmODMatrixData"
        Me.Text = "Flow Allocation Tool"
        Me.Controls.SetChildIndex(Me.lblAutoGenerate, 0)
        Me.Controls.SetChildIndex(Me.lblNotAutoGenerate, 0)
        Me.Controls.SetChildIndex(Me.lblNothingSelected, 0)
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        Me.Controls.SetChildIndex(Me.fraTips, 0)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabFlows.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.grpGeneral.ResumeLayout(False)
        Me.grpGeneral.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.tabInput.ResumeLayout(False)
        Me.tabInput.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabControlFlows.ResumeLayout(False)
        Me.tabFlowsBuses.ResumeLayout(False)
        Me.tabFlowsBuses.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.iconDemandSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabOutput.ResumeLayout(False)
        Me.tabJourneyTime.ResumeLayout(False)
        Me.tabControlJourneyTime.ResumeLayout(False)
        Me.tabJourneyDist.ResumeLayout(False)
        Me.tabControlJourneyDist.ResumeLayout(False)
        Me.tabLocations.ResumeLayout(False)
        Me.tabPaths.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tabControlPaths.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
