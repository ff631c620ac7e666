Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelRefs
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExcelRefs))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanelMaster = New System.Windows.Forms.TableLayoutPanel()
        Me.tableLayoutPanelFile = New System.Windows.Forms.TableLayoutPanel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.picConnected = New System.Windows.Forms.PictureBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnBrowseFile = New System.Windows.Forms.Button()
        Me.lblConnected = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.xmlExcelFile = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.panelBottomMenu = New System.Windows.Forms.Panel()
        Me.btnShowAll = New System.Windows.Forms.Button()
        Me.chkAutoSetRefs = New System.Windows.Forms.CheckBox()
        Me.chkAutoShowInExcel = New System.Windows.Forms.CheckBox()
        Me.chkAutoProgress = New System.Windows.Forms.CheckBox()
        Me.btnRead = New System.Windows.Forms.Button()
        Me.btnClearShowAll = New System.Windows.Forms.Button()
        Me.panelDemandGrid = New System.Windows.Forms.Panel()
        Me.trackbarColWidth = New System.Windows.Forms.TrackBar()
        Me.picClock = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.tabOD = New System.Windows.Forms.TabPage()
        Me.dgvExcelOD = New App.MatrixView.Matrix_Control()
        Me.TableLayoutOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.grpDemandSet = New System.Windows.Forms.GroupBox()
        Me.tableLayoutPanelDemandSetOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.xmlUseExcel = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.xmlTimeSegmentOffsetY = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.xmlTimeSegmentOffsetX = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.xmlSheetForDemandSet = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.xmlTimeSegments = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.picHelpDemandSheets = New System.Windows.Forms.PictureBox()
        Me.picHelpTimeSegmentsSource = New System.Windows.Forms.PictureBox()
        Me.picHelpTimeSegmentSheets = New System.Windows.Forms.PictureBox()
        Me.xmlTimeSegmentSheets = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tableLayoutPanelUtilities = New System.Windows.Forms.TableLayoutPanel()
        Me.lblClearAllRefs = New System.Windows.Forms.LinkLabel()
        Me.LinkLabelCopyIntoOtherDemandSets = New System.Windows.Forms.LinkLabel()
        Me.linkLabelUseCurrentRef = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanelMaster.SuspendLayout()
        Me.tableLayoutPanelFile.SuspendLayout()
        CType(Me.picConnected,System.ComponentModel.ISupportInitialize).BeginInit
        Me.TableLayoutPanel1.SuspendLayout()
        Me.panelBottomMenu.SuspendLayout()
        Me.panelDemandGrid.SuspendLayout()
        CType(Me.trackbarColWidth,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.picClock,System.ComponentModel.ISupportInitialize).BeginInit
        Me.Tabs.SuspendLayout()
        Me.tabOD.SuspendLayout()
        Me.TableLayoutOptions.SuspendLayout()
        Me.grpDemandSet.SuspendLayout()
        Me.tableLayoutPanelDemandSetOptions.SuspendLayout()
        CType(Me.picHelpDemandSheets,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.picHelpTimeSegmentsSource,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.picHelpTimeSegmentSheets,System.ComponentModel.ISupportInitialize).BeginInit
        Me.tableLayoutPanelUtilities.SuspendLayout()
        Me.SuspendLayout
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "demandsets.gif")
        Me.ImageList1.Images.SetKeyName(1, "analysissets.gif")
        '
        'TableLayoutPanelMaster
        '
        Me.TableLayoutPanelMaster.ColumnCount = 1
        Me.TableLayoutPanelMaster.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanelMaster.Controls.Add(Me.tableLayoutPanelFile, 0, 0)
        Me.TableLayoutPanelMaster.Controls.Add(Me.panelBottomMenu, 0, 3)
        Me.TableLayoutPanelMaster.Controls.Add(Me.panelDemandGrid, 0, 2)
        Me.TableLayoutPanelMaster.Controls.Add(Me.TableLayoutOptions, 0, 1)
        Me.TableLayoutPanelMaster.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelMaster.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanelMaster.Name = "TableLayoutPanelMaster"
        Me.TableLayoutPanelMaster.RowCount = 4
        Me.TableLayoutPanelMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 127!))
        Me.TableLayoutPanelMaster.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanelMaster.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelMaster.Size = New System.Drawing.Size(732, 451)
        Me.TableLayoutPanelMaster.TabIndex = 165
        '
        'tableLayoutPanelFile
        '
        Me.tableLayoutPanelFile.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tableLayoutPanelFile.ColumnCount = 6
        Me.tableLayoutPanelFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tableLayoutPanelFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tableLayoutPanelFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tableLayoutPanelFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tableLayoutPanelFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tableLayoutPanelFile.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20!))
        Me.tableLayoutPanelFile.Controls.Add(Me.btnClose, 3, 0)
        Me.tableLayoutPanelFile.Controls.Add(Me.picConnected, 5, 0)
        Me.tableLayoutPanelFile.Controls.Add(Me.btnOpen, 2, 0)
        Me.tableLayoutPanelFile.Controls.Add(Me.btnBrowseFile, 1, 0)
        Me.tableLayoutPanelFile.Controls.Add(Me.lblConnected, 4, 0)
        Me.tableLayoutPanelFile.Controls.Add(Me.TableLayoutPanel1, 0, 0)
        Me.tableLayoutPanelFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableLayoutPanelFile.Location = New System.Drawing.Point(3, 3)
        Me.tableLayoutPanelFile.Name = "tableLayoutPanelFile"
        Me.tableLayoutPanelFile.RowCount = 1
        Me.tableLayoutPanelFile.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tableLayoutPanelFile.Size = New System.Drawing.Size(726, 34)
        Me.tableLayoutPanelFile.TabIndex = 164
        '
        'btnClose
        '
        Me.btnClose.AutoSize = true
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnClose.Location = New System.Drawing.Point(546, 3)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(65, 28)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = true
        '
        'picConnected
        '
        Me.picConnected.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.picConnected.Location = New System.Drawing.Point(709, 9)
        Me.picConnected.Name = "picConnected"
        Me.picConnected.Size = New System.Drawing.Size(14, 16)
        Me.picConnected.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picConnected.TabIndex = 148
        Me.picConnected.TabStop = false
        '
        'btnOpen
        '
        Me.btnOpen.AutoSize = true
        Me.btnOpen.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOpen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnOpen.Location = New System.Drawing.Point(479, 3)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(61, 28)
        Me.btnOpen.TabIndex = 2
        Me.btnOpen.Text = "  Open   "
        Me.btnOpen.UseVisualStyleBackColor = true
        '
        'btnBrowseFile
        '
        Me.btnBrowseFile.AutoSize = true
        Me.btnBrowseFile.BackColor = System.Drawing.SystemColors.Control
        Me.btnBrowseFile.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnBrowseFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnBrowseFile.Location = New System.Drawing.Point(441, 6)
        Me.btnBrowseFile.Margin = New System.Windows.Forms.Padding(6)
        Me.btnBrowseFile.Name = "btnBrowseFile"
        Me.btnBrowseFile.Size = New System.Drawing.Size(29, 22)
        Me.btnBrowseFile.TabIndex = 1
        Me.btnBrowseFile.Text = "..."
        Me.btnBrowseFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBrowseFile.UseVisualStyleBackColor = false
        '
        'lblConnected
        '
        Me.lblConnected.AutoSize = true
        Me.lblConnected.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblConnected.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblConnected.ForeColor = System.Drawing.Color.Green
        Me.lblConnected.Location = New System.Drawing.Point(617, 0)
        Me.lblConnected.Name = "lblConnected"
        Me.lblConnected.Size = New System.Drawing.Size(86, 34)
        Me.lblConnected.TabIndex = 147
        Me.lblConnected.Text = "Connected"
        Me.lblConnected.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutPanel1.Controls.Add(Me.xmlExcelFile, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(429, 28)
        Me.TableLayoutPanel1.TabIndex = 149
        '
        'xmlExcelFile
        '
        Me.xmlExcelFile.BackColor = System.Drawing.Color.Transparent
        Me.xmlExcelFile.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlExcelFile.ControlFontBold = true
        Me.xmlExcelFile.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.xmlExcelFile.ControlForeColor = System.Drawing.Color.Black
        Me.xmlExcelFile.DesignLabelText = "Excel file:"
        Me.xmlExcelFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlExcelFile.ForceVisible = false
        Me.xmlExcelFile.LabelWidth = 80
        Me.xmlExcelFile.Location = New System.Drawing.Point(0, 3)
        Me.xmlExcelFile.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.xmlExcelFile.Name = "xmlExcelFile"
        Me.xmlExcelFile.ShowUnits = true
        Me.xmlExcelFile.Size = New System.Drawing.Size(429, 24)
        Me.xmlExcelFile.TabIndex = 0
        '
        'panelBottomMenu
        '
        Me.panelBottomMenu.Controls.Add(Me.btnShowAll)
        Me.panelBottomMenu.Controls.Add(Me.chkAutoSetRefs)
        Me.panelBottomMenu.Controls.Add(Me.chkAutoShowInExcel)
        Me.panelBottomMenu.Controls.Add(Me.chkAutoProgress)
        Me.panelBottomMenu.Controls.Add(Me.btnRead)
        Me.panelBottomMenu.Controls.Add(Me.btnClearShowAll)
        Me.panelBottomMenu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelBottomMenu.Location = New System.Drawing.Point(3, 374)
        Me.panelBottomMenu.Name = "panelBottomMenu"
        Me.panelBottomMenu.Size = New System.Drawing.Size(726, 74)
        Me.panelBottomMenu.TabIndex = 20
        '
        'btnShowAll
        '
        Me.btnShowAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnShowAll.AutoSize = true
        Me.btnShowAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnShowAll.Location = New System.Drawing.Point(6, 2)
        Me.btnShowAll.Name = "btnShowAll"
        Me.btnShowAll.Size = New System.Drawing.Size(164, 34)
        Me.btnShowAll.TabIndex = 18
        Me.btnShowAll.Text = "Highlight all cells in Excel"
        Me.btnShowAll.UseVisualStyleBackColor = true
        '
        'chkAutoSetRefs
        '
        Me.chkAutoSetRefs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.chkAutoSetRefs.AutoSize = true
        Me.chkAutoSetRefs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkAutoSetRefs.Location = New System.Drawing.Point(196, 26)
        Me.chkAutoSetRefs.Name = "chkAutoSetRefs"
        Me.chkAutoSetRefs.Size = New System.Drawing.Size(224, 17)
        Me.chkAutoSetRefs.TabIndex = 21
        Me.chkAutoSetRefs.Text = "Set reference when cell clicked in Excel..."
        Me.chkAutoSetRefs.UseVisualStyleBackColor = true
        '
        'chkAutoShowInExcel
        '
        Me.chkAutoShowInExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.chkAutoShowInExcel.AutoSize = true
        Me.chkAutoShowInExcel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkAutoShowInExcel.Location = New System.Drawing.Point(196, 3)
        Me.chkAutoShowInExcel.Name = "chkAutoShowInExcel"
        Me.chkAutoShowInExcel.Size = New System.Drawing.Size(180, 17)
        Me.chkAutoShowInExcel.TabIndex = 16
        Me.chkAutoShowInExcel.Text = "Highlight referenced cell in Excel"
        Me.chkAutoShowInExcel.UseVisualStyleBackColor = true
        '
        'chkAutoProgress
        '
        Me.chkAutoProgress.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.chkAutoProgress.AutoSize = true
        Me.chkAutoProgress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkAutoProgress.Location = New System.Drawing.Point(225, 47)
        Me.chkAutoProgress.Name = "chkAutoProgress"
        Me.chkAutoProgress.Size = New System.Drawing.Size(183, 17)
        Me.chkAutoProgress.TabIndex = 22
        Me.chkAutoProgress.Text = "...and auto-progress to next cell"
        Me.chkAutoProgress.UseVisualStyleBackColor = true
        '
        'btnRead
        '
        Me.btnRead.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.btnRead.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnRead.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnRead.Location = New System.Drawing.Point(580, 12)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(139, 45)
        Me.btnRead.TabIndex = 23
        Me.btnRead.Text = "Read Data"
        Me.btnRead.UseVisualStyleBackColor = true
        '
        'btnClearShowAll
        '
        Me.btnClearShowAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.btnClearShowAll.AutoSize = true
        Me.btnClearShowAll.Enabled = false
        Me.btnClearShowAll.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnClearShowAll.Location = New System.Drawing.Point(6, 42)
        Me.btnClearShowAll.Name = "btnClearShowAll"
        Me.btnClearShowAll.Size = New System.Drawing.Size(164, 23)
        Me.btnClearShowAll.TabIndex = 19
        Me.btnClearShowAll.Text = "Clear highlighting"
        Me.btnClearShowAll.UseVisualStyleBackColor = true
        '
        'panelDemandGrid
        '
        Me.panelDemandGrid.Controls.Add(Me.trackbarColWidth)
        Me.panelDemandGrid.Controls.Add(Me.picClock)
        Me.panelDemandGrid.Controls.Add(Me.Label1)
        Me.panelDemandGrid.Controls.Add(Me.Tabs)
        Me.panelDemandGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelDemandGrid.Location = New System.Drawing.Point(3, 170)
        Me.panelDemandGrid.Name = "panelDemandGrid"
        Me.panelDemandGrid.Size = New System.Drawing.Size(726, 198)
        Me.panelDemandGrid.TabIndex = 161
        '
        'trackbarColWidth
        '
        Me.trackbarColWidth.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.trackbarColWidth.AutoSize = false
        Me.trackbarColWidth.Location = New System.Drawing.Point(580, 2)
        Me.trackbarColWidth.Maximum = 250
        Me.trackbarColWidth.MaximumSize = New System.Drawing.Size(141, 21)
        Me.trackbarColWidth.Minimum = 30
        Me.trackbarColWidth.MinimumSize = New System.Drawing.Size(141, 21)
        Me.trackbarColWidth.Name = "trackbarColWidth"
        Me.trackbarColWidth.Size = New System.Drawing.Size(141, 21)
        Me.trackbarColWidth.TabIndex = 150
        Me.trackbarColWidth.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trackbarColWidth.Value = 80
        '
        'picClock
        '
        Me.picClock.Location = New System.Drawing.Point(249, 5)
        Me.picClock.Name = "picClock"
        Me.picClock.Size = New System.Drawing.Size(16, 16)
        Me.picClock.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picClock.TabIndex = 4
        Me.picClock.TabStop = false
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = true
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(532, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 11)
        Me.Label1.TabIndex = 158
        Me.Label1.Text = "Cell widths"
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.tabOD)
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Tabs.ImageList = Me.ImageList1
        Me.Tabs.Location = New System.Drawing.Point(0, 0)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Padding = New System.Drawing.Point(6, 5)
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(726, 198)
        Me.Tabs.TabIndex = 141
        '
        'tabOD
        '
        Me.tabOD.Controls.Add(Me.dgvExcelOD)
        Me.tabOD.ImageIndex = 0
        Me.tabOD.Location = New System.Drawing.Point(4, 27)
        Me.tabOD.Name = "tabOD"
        Me.tabOD.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOD.Size = New System.Drawing.Size(718, 167)
        Me.tabOD.TabIndex = 0
        Me.tabOD.Text = " Traffic Demand"
        Me.tabOD.UseVisualStyleBackColor = true
        '
        'dgvExcelOD
        '
        Me.dgvExcelOD.AllowProgramUpdates = true
        Me.dgvExcelOD.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dgvExcelOD.DisplayBreadcrumb = true
        Me.dgvExcelOD.DisplayBreadcrumbDepth = 0
        Me.dgvExcelOD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvExcelOD.IncludeTotalsInCopyPaste = true
        Me.dgvExcelOD.Location = New System.Drawing.Point(3, 3)
        Me.dgvExcelOD.MinimumSize = New System.Drawing.Size(14, 10)
        Me.dgvExcelOD.Name = "dgvExcelOD"
        Me.dgvExcelOD.Size = New System.Drawing.Size(712, 161)
        Me.dgvExcelOD.TabIndex = 17
        Me.dgvExcelOD.TableMode = false
        '
        'TableLayoutOptions
        '
        Me.TableLayoutOptions.ColumnCount = 2
        Me.TableLayoutOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200!))
        Me.TableLayoutOptions.Controls.Add(Me.grpDemandSet, 0, 0)
        Me.TableLayoutOptions.Controls.Add(Me.tableLayoutPanelUtilities, 1, 0)
        Me.TableLayoutOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutOptions.Location = New System.Drawing.Point(3, 43)
        Me.TableLayoutOptions.Name = "TableLayoutOptions"
        Me.TableLayoutOptions.RowCount = 1
        Me.TableLayoutOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.TableLayoutOptions.Size = New System.Drawing.Size(726, 121)
        Me.TableLayoutOptions.TabIndex = 165
        '
        'grpDemandSet
        '
        Me.grpDemandSet.AutoSize = true
        Me.grpDemandSet.BackColor = System.Drawing.SystemColors.Control
        Me.grpDemandSet.Controls.Add(Me.tableLayoutPanelDemandSetOptions)
        Me.grpDemandSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpDemandSet.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpDemandSet.Location = New System.Drawing.Point(3, 3)
        Me.grpDemandSet.Name = "grpDemandSet"
        Me.grpDemandSet.Size = New System.Drawing.Size(520, 115)
        Me.grpDemandSet.TabIndex = 155
        Me.grpDemandSet.TabStop = false
        Me.grpDemandSet.Text = "Demand Set options"
        '
        'tableLayoutPanelDemandSetOptions
        '
        Me.tableLayoutPanelDemandSetOptions.ColumnCount = 4
        Me.tableLayoutPanelDemandSetOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 71.62016!))
        Me.tableLayoutPanelDemandSetOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.56216!))
        Me.tableLayoutPanelDemandSetOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.56216!))
        Me.tableLayoutPanelDemandSetOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 5.255527!))
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.xmlUseExcel, 0, 0)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.xmlTimeSegmentOffsetY, 2, 2)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.xmlTimeSegmentOffsetX, 1, 2)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.xmlSheetForDemandSet, 0, 1)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.xmlTimeSegments, 0, 2)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.picHelpDemandSheets, 3, 1)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.picHelpTimeSegmentsSource, 3, 2)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.picHelpTimeSegmentSheets, 3, 3)
        Me.tableLayoutPanelDemandSetOptions.Controls.Add(Me.xmlTimeSegmentSheets, 0, 3)
        Me.tableLayoutPanelDemandSetOptions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableLayoutPanelDemandSetOptions.Location = New System.Drawing.Point(3, 17)
        Me.tableLayoutPanelDemandSetOptions.Margin = New System.Windows.Forms.Padding(0)
        Me.tableLayoutPanelDemandSetOptions.Name = "tableLayoutPanelDemandSetOptions"
        Me.tableLayoutPanelDemandSetOptions.RowCount = 4
        Me.tableLayoutPanelDemandSetOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25!))
        Me.tableLayoutPanelDemandSetOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25!))
        Me.tableLayoutPanelDemandSetOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25!))
        Me.tableLayoutPanelDemandSetOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25!))
        Me.tableLayoutPanelDemandSetOptions.Size = New System.Drawing.Size(514, 95)
        Me.tableLayoutPanelDemandSetOptions.TabIndex = 158
        '
        'xmlUseExcel
        '
        Me.xmlUseExcel.BackColor = System.Drawing.Color.Transparent
        Me.xmlUseExcel.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlUseExcel.ControlFontBold = false
        Me.xmlUseExcel.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Compact
        Me.xmlUseExcel.ControlForeColor = System.Drawing.Color.Black
        Me.xmlUseExcel.DesignLabelText = "xmlUseExcel"
        Me.xmlUseExcel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlUseExcel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.xmlUseExcel.ForceVisible = false
        Me.xmlUseExcel.LabelWidth = 80
        Me.xmlUseExcel.Location = New System.Drawing.Point(0, 0)
        Me.xmlUseExcel.Margin = New System.Windows.Forms.Padding(0)
        Me.xmlUseExcel.Name = "xmlUseExcel"
        Me.xmlUseExcel.ShowUnits = true
        Me.xmlUseExcel.Size = New System.Drawing.Size(368, 25)
        Me.xmlUseExcel.TabIndex = 4
        '
        'xmlTimeSegmentOffsetY
        '
        Me.xmlTimeSegmentOffsetY.BackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegmentOffsetY.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegmentOffsetY.ControlFontBold = false
        Me.xmlTimeSegmentOffsetY.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Compact
        Me.xmlTimeSegmentOffsetY.ControlForeColor = System.Drawing.Color.Black
        Me.xmlTimeSegmentOffsetY.DesignLabelText = "Y"
        Me.xmlTimeSegmentOffsetY.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlTimeSegmentOffsetY.ForceVisible = false
        Me.xmlTimeSegmentOffsetY.LabelWidth = 12
        Me.xmlTimeSegmentOffsetY.Location = New System.Drawing.Point(427, 50)
        Me.xmlTimeSegmentOffsetY.Margin = New System.Windows.Forms.Padding(0)
        Me.xmlTimeSegmentOffsetY.Name = "xmlTimeSegmentOffsetY"
        Me.xmlTimeSegmentOffsetY.ShowUnits = true
        Me.xmlTimeSegmentOffsetY.Size = New System.Drawing.Size(59, 24)
        Me.xmlTimeSegmentOffsetY.TabIndex = 8
        '
        'xmlTimeSegmentOffsetX
        '
        Me.xmlTimeSegmentOffsetX.BackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegmentOffsetX.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegmentOffsetX.ControlFontBold = false
        Me.xmlTimeSegmentOffsetX.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Compact
        Me.xmlTimeSegmentOffsetX.ControlForeColor = System.Drawing.Color.Black
        Me.xmlTimeSegmentOffsetX.DesignLabelText = "X"
        Me.xmlTimeSegmentOffsetX.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlTimeSegmentOffsetX.ForceVisible = false
        Me.xmlTimeSegmentOffsetX.LabelWidth = 12
        Me.xmlTimeSegmentOffsetX.Location = New System.Drawing.Point(368, 50)
        Me.xmlTimeSegmentOffsetX.Margin = New System.Windows.Forms.Padding(0)
        Me.xmlTimeSegmentOffsetX.Name = "xmlTimeSegmentOffsetX"
        Me.xmlTimeSegmentOffsetX.ShowUnits = true
        Me.xmlTimeSegmentOffsetX.Size = New System.Drawing.Size(59, 24)
        Me.xmlTimeSegmentOffsetX.TabIndex = 7
        '
        'xmlSheetForDemandSet
        '
        Me.xmlSheetForDemandSet.BackColor = System.Drawing.Color.Transparent
        Me.tableLayoutPanelDemandSetOptions.SetColumnSpan(Me.xmlSheetForDemandSet, 3)
        Me.xmlSheetForDemandSet.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlSheetForDemandSet.ControlFontBold = false
        Me.xmlSheetForDemandSet.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Compact
        Me.xmlSheetForDemandSet.ControlForeColor = System.Drawing.Color.Black
        Me.xmlSheetForDemandSet.DesignLabelText = "xmlSheetForDemandSet"
        Me.xmlSheetForDemandSet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlSheetForDemandSet.ForceVisible = false
        Me.xmlSheetForDemandSet.LabelWidth = 160
        Me.xmlSheetForDemandSet.Location = New System.Drawing.Point(0, 25)
        Me.xmlSheetForDemandSet.Margin = New System.Windows.Forms.Padding(0)
        Me.xmlSheetForDemandSet.Name = "xmlSheetForDemandSet"
        Me.xmlSheetForDemandSet.ShowUnits = true
        Me.xmlSheetForDemandSet.Size = New System.Drawing.Size(486, 24)
        Me.xmlSheetForDemandSet.TabIndex = 5
        '
        'xmlTimeSegments
        '
        Me.xmlTimeSegments.BackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegments.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegments.ControlFontBold = false
        Me.xmlTimeSegments.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Compact
        Me.xmlTimeSegments.ControlForeColor = System.Drawing.Color.Black
        Me.xmlTimeSegments.DesignLabelText = "xmlTimeSegments"
        Me.xmlTimeSegments.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlTimeSegments.ForceVisible = false
        Me.xmlTimeSegments.LabelWidth = 160
        Me.xmlTimeSegments.Location = New System.Drawing.Point(0, 50)
        Me.xmlTimeSegments.Margin = New System.Windows.Forms.Padding(0)
        Me.xmlTimeSegments.Name = "xmlTimeSegments"
        Me.xmlTimeSegments.ShowUnits = true
        Me.xmlTimeSegments.Size = New System.Drawing.Size(368, 25)
        Me.xmlTimeSegments.TabIndex = 6
        '
        'picHelpDemandSheets
        '
        Me.picHelpDemandSheets.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelpDemandSheets.Image = CType(resources.GetObject("picHelpDemandSheets.Image"),System.Drawing.Image)
        Me.picHelpDemandSheets.Location = New System.Drawing.Point(489, 28)
        Me.picHelpDemandSheets.Name = "picHelpDemandSheets"
        Me.picHelpDemandSheets.Size = New System.Drawing.Size(16, 16)
        Me.picHelpDemandSheets.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHelpDemandSheets.TabIndex = 153
        Me.picHelpDemandSheets.TabStop = false
        '
        'picHelpTimeSegmentsSource
        '
        Me.picHelpTimeSegmentsSource.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelpTimeSegmentsSource.Image = CType(resources.GetObject("picHelpTimeSegmentsSource.Image"),System.Drawing.Image)
        Me.picHelpTimeSegmentsSource.Location = New System.Drawing.Point(489, 53)
        Me.picHelpTimeSegmentsSource.Name = "picHelpTimeSegmentsSource"
        Me.picHelpTimeSegmentsSource.Size = New System.Drawing.Size(16, 16)
        Me.picHelpTimeSegmentsSource.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHelpTimeSegmentsSource.TabIndex = 154
        Me.picHelpTimeSegmentsSource.TabStop = false
        '
        'picHelpTimeSegmentSheets
        '
        Me.picHelpTimeSegmentSheets.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelpTimeSegmentSheets.Image = CType(resources.GetObject("picHelpTimeSegmentSheets.Image"),System.Drawing.Image)
        Me.picHelpTimeSegmentSheets.Location = New System.Drawing.Point(489, 78)
        Me.picHelpTimeSegmentSheets.Name = "picHelpTimeSegmentSheets"
        Me.picHelpTimeSegmentSheets.Size = New System.Drawing.Size(16, 16)
        Me.picHelpTimeSegmentSheets.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHelpTimeSegmentSheets.TabIndex = 155
        Me.picHelpTimeSegmentSheets.TabStop = false
        '
        'xmlTimeSegmentSheets
        '
        Me.xmlTimeSegmentSheets.BackColor = System.Drawing.Color.Transparent
        Me.tableLayoutPanelDemandSetOptions.SetColumnSpan(Me.xmlTimeSegmentSheets, 3)
        Me.xmlTimeSegmentSheets.ControlBackColor = System.Drawing.Color.Transparent
        Me.xmlTimeSegmentSheets.ControlFontBold = false
        Me.xmlTimeSegmentSheets.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Compact
        Me.xmlTimeSegmentSheets.ControlForeColor = System.Drawing.Color.Black
        Me.xmlTimeSegmentSheets.DesignLabelText = "xmlTimeSegmentSheets"
        Me.xmlTimeSegmentSheets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.xmlTimeSegmentSheets.ForceVisible = false
        Me.xmlTimeSegmentSheets.LabelWidth = 160
        Me.xmlTimeSegmentSheets.Location = New System.Drawing.Point(0, 75)
        Me.xmlTimeSegmentSheets.Margin = New System.Windows.Forms.Padding(0)
        Me.xmlTimeSegmentSheets.Name = "xmlTimeSegmentSheets"
        Me.xmlTimeSegmentSheets.ShowUnits = true
        Me.xmlTimeSegmentSheets.Size = New System.Drawing.Size(486, 24)
        Me.xmlTimeSegmentSheets.TabIndex = 9
        '
        'tableLayoutPanelUtilities
        '
        Me.tableLayoutPanelUtilities.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.tableLayoutPanelUtilities.ColumnCount = 1
        Me.tableLayoutPanelUtilities.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100!))
        Me.tableLayoutPanelUtilities.Controls.Add(Me.lblClearAllRefs, 0, 0)
        Me.tableLayoutPanelUtilities.Controls.Add(Me.LinkLabelCopyIntoOtherDemandSets, 0, 1)
        Me.tableLayoutPanelUtilities.Controls.Add(Me.linkLabelUseCurrentRef, 0, 3)
        Me.tableLayoutPanelUtilities.Location = New System.Drawing.Point(529, 3)
        Me.tableLayoutPanelUtilities.Name = "tableLayoutPanelUtilities"
        Me.tableLayoutPanelUtilities.RowCount = 4
        Me.tableLayoutPanelUtilities.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelUtilities.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelUtilities.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelUtilities.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelUtilities.Size = New System.Drawing.Size(194, 115)
        Me.tableLayoutPanelUtilities.TabIndex = 160
        '
        'lblClearAllRefs
        '
        Me.lblClearAllRefs.AutoSize = true
        Me.lblClearAllRefs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblClearAllRefs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.lblClearAllRefs.Location = New System.Drawing.Point(3, 10)
        Me.lblClearAllRefs.Margin = New System.Windows.Forms.Padding(3, 10, 3, 12)
        Me.lblClearAllRefs.Name = "lblClearAllRefs"
        Me.lblClearAllRefs.Size = New System.Drawing.Size(188, 13)
        Me.lblClearAllRefs.TabIndex = 13
        Me.lblClearAllRefs.TabStop = true
        Me.lblClearAllRefs.Text = "Clear all refs"
        '
        'LinkLabelCopyIntoOtherDemandSets
        '
        Me.LinkLabelCopyIntoOtherDemandSets.AutoSize = true
        Me.LinkLabelCopyIntoOtherDemandSets.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LinkLabelCopyIntoOtherDemandSets.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.LinkLabelCopyIntoOtherDemandSets.Location = New System.Drawing.Point(3, 35)
        Me.LinkLabelCopyIntoOtherDemandSets.Margin = New System.Windows.Forms.Padding(3, 0, 3, 12)
        Me.LinkLabelCopyIntoOtherDemandSets.Name = "LinkLabelCopyIntoOtherDemandSets"
        Me.LinkLabelCopyIntoOtherDemandSets.Size = New System.Drawing.Size(188, 26)
        Me.LinkLabelCopyIntoOtherDemandSets.TabIndex = 14
        Me.LinkLabelCopyIntoOtherDemandSets.TabStop = true
        Me.LinkLabelCopyIntoOtherDemandSets.Text = "Copy refs from this Demand Set into all other Demand Sets"
        '
        'linkLabelUseCurrentRef
        '
        Me.linkLabelUseCurrentRef.AutoSize = true
        Me.linkLabelUseCurrentRef.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.linkLabelUseCurrentRef.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.linkLabelUseCurrentRef.LinkColor = System.Drawing.Color.Red
        Me.linkLabelUseCurrentRef.Location = New System.Drawing.Point(3, 102)
        Me.linkLabelUseCurrentRef.Name = "linkLabelUseCurrentRef"
        Me.linkLabelUseCurrentRef.Size = New System.Drawing.Size(188, 13)
        Me.linkLabelUseCurrentRef.TabIndex = 16
        Me.linkLabelUseCurrentRef.TabStop = true
        Me.linkLabelUseCurrentRef.Text = "Use [cell]"
        '
        'frmExcelRefs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 13!)
        Me.ClientSize = New System.Drawing.Size(732, 451)
        Me.Controls.Add(Me.TableLayoutPanelMaster)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Name = "frmExcelRefs"
        Me.Text = "[set at run-time]"
        Me.TableLayoutPanelMaster.ResumeLayout(false)
        Me.tableLayoutPanelFile.ResumeLayout(false)
        Me.tableLayoutPanelFile.PerformLayout
        CType(Me.picConnected,System.ComponentModel.ISupportInitialize).EndInit
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.panelBottomMenu.ResumeLayout(false)
        Me.panelBottomMenu.PerformLayout
        Me.panelDemandGrid.ResumeLayout(false)
        Me.panelDemandGrid.PerformLayout
        CType(Me.trackbarColWidth,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.picClock,System.ComponentModel.ISupportInitialize).EndInit
        Me.Tabs.ResumeLayout(false)
        Me.tabOD.ResumeLayout(false)
        Me.TableLayoutOptions.ResumeLayout(false)
        Me.TableLayoutOptions.PerformLayout
        Me.grpDemandSet.ResumeLayout(false)
        Me.tableLayoutPanelDemandSetOptions.ResumeLayout(false)
        Me.tableLayoutPanelDemandSetOptions.PerformLayout
        CType(Me.picHelpDemandSheets,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.picHelpTimeSegmentsSource,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.picHelpTimeSegmentSheets,System.ComponentModel.ISupportInitialize).EndInit
        Me.tableLayoutPanelUtilities.ResumeLayout(false)
        Me.tableLayoutPanelUtilities.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents picClock As System.Windows.Forms.PictureBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnRead As System.Windows.Forms.Button
    Friend WithEvents btnShowAll As System.Windows.Forms.Button
    Friend WithEvents chkAutoSetRefs As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoShowInExcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoProgress As System.Windows.Forms.CheckBox
    Friend WithEvents btnBrowseFile As System.Windows.Forms.Button
    Friend WithEvents xmlExcelFile As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlSheetForDemandSet As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlTimeSegments As FrameworkGui.Controls.XmlFields.XMLDropdown
    Friend WithEvents xmlTimeSegmentSheets As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents lblConnected As System.Windows.Forms.Label
    Friend WithEvents picConnected As System.Windows.Forms.PictureBox
    Friend WithEvents btnClearShowAll As System.Windows.Forms.Button
    Friend WithEvents lblClearAllRefs As System.Windows.Forms.LinkLabel
    Friend WithEvents trackbarColWidth As System.Windows.Forms.TrackBar
    Friend WithEvents LinkLabelCopyIntoOtherDemandSets As System.Windows.Forms.LinkLabel
    Friend WithEvents xmlUseExcel As FrameworkGui.Controls.XmlFields.XmlCheckboxField
    Friend WithEvents picHelpDemandSheets As System.Windows.Forms.PictureBox
    Friend WithEvents picHelpTimeSegmentsSource As System.Windows.Forms.PictureBox
    Friend WithEvents grpDemandSet As System.Windows.Forms.GroupBox
    Friend WithEvents tableLayoutPanelDemandSetOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents picHelpTimeSegmentSheets As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents xmlTimeSegmentOffsetY As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents xmlTimeSegmentOffsetX As FrameworkGui.Controls.XmlFields.XMLTextbox
    Friend WithEvents linkLabelUseCurrentRef As System.Windows.Forms.LinkLabel
    Friend WithEvents panelDemandGrid As System.Windows.Forms.Panel
    Friend WithEvents panelBottomMenu As System.Windows.Forms.Panel
    Friend WithEvents tableLayoutPanelUtilities As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tableLayoutPanelFile As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanelMaster As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents tabOD As System.Windows.Forms.TabPage
    Friend WithEvents dgvExcelOD As App.MatrixView.Matrix_Control
End Class
End Namespace
