Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmMainData
	Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.tabResults = New System.Windows.Forms.TabPage()
        Me.tabcontrolResults = New FrameworkGui.Controls.HideableTabControl()
        Me.tabResultsSummary = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel10 = New System.Windows.Forms.TableLayoutPanel()
        Me.grpResults2 = New System.Windows.Forms.GroupBox()
        Me.tblResults2 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox12 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox19 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox20 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox21 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox25 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox23 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpResults1 = New System.Windows.Forms.GroupBox()
        Me.tblResults1 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlCheckbox5 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlTextbox22 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox24 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox26 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox27 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox28 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabResultsVeh = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.grpVehicleSummaryResults2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox5 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox4 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox6 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox7 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox8 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox11 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpVehicleSummaryResults1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox13 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox14 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox17 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox18 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox29 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox30 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabResultsPed = New System.Windows.Forms.TabPage()
        Me.tblSide1Results = New System.Windows.Forms.TableLayoutPanel()
        Me.grpPedestrianSummaryResults2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel13 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox55 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox56 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox57 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox58 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.grpPedestrianSummaryResults1 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel14 = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox59 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox60 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox61 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox62 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox63 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabDemandSets = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDeleteDemandSet = New System.Windows.Forms.Button()
        Me.dgvDemandSets = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnCreateDemandSet = New System.Windows.Forms.Button()
        Me.tabAnalysisSets = New System.Windows.Forms.TabPage()
        Me.tblLanes = New System.Windows.Forms.TableLayoutPanel()
        Me.btnDeleteAnalysisSet = New System.Windows.Forms.Button()
        Me.dgvAnalysisSets = New FrameworkGui.Controls.DataGridFileBound.DataGridFileBound()
        Me.btnCreateAnalysisSet = New System.Windows.Forms.Button()
        Me.tabMain = New System.Windows.Forms.TabPage()
        Me.tblMain = New System.Windows.Forms.TableLayoutPanel()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.lnkDispersion = New System.Windows.Forms.LinkLabel()
        Me.tblMainTrafficModel = New System.Windows.Forms.TableLayoutPanel()
        Me.XmLDropdown322 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.chkUseChileanPDM = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.DataEditorDropdown1 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmLTextbox1228 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox3 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.lnkTrafficAdvanced = New System.Windows.Forms.LinkLabel()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.tblMainOptimisation = New System.Windows.Forms.TableLayoutPanel()
        Me.XmLCheckbox2213 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmLDropdown1321 = New FrameworkGui.Controls.XmlFields.XMLDropdown()
        Me.XmLCheckbox2214 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.XmlCheckbox1 = New FrameworkGui.Controls.XmlFields.XmlCheckboxField()
        Me.lnkAdvancedOptimisation = New System.Windows.Forms.LinkLabel()
        Me.GroupBox18 = New System.Windows.Forms.GroupBox()
        Me.lnkSignalsAdvanced = New System.Windows.Forms.LinkLabel()
        Me.tblSignalsOptions = New System.Windows.Forms.TableLayoutPanel()
        Me.XmlTextbox16 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmlTextbox15 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.tblMainGeneral = New System.Windows.Forms.TableLayoutPanel()
        Me.XmLTextbox3321 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmLTextbox11321 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmLTextbox1232 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.XmLTextbox132 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.pnlTitle = New System.Windows.Forms.Panel()
        Me.lnkFileDescription = New System.Windows.Forms.LinkLabel()
        Me.DataEditorTextbox1 = New FrameworkGui.Controls.XmlFields.XMLTextbox()
        Me.tabControlMain = New FrameworkGui.Controls.HideableTabControl()
        Me.tabResults.SuspendLayout()
        Me.tabcontrolResults.SuspendLayout()
        Me.tabResultsSummary.SuspendLayout()
        Me.TableLayoutPanel10.SuspendLayout()
        Me.grpResults2.SuspendLayout()
        Me.tblResults2.SuspendLayout()
        Me.grpResults1.SuspendLayout()
        Me.tblResults1.SuspendLayout()
        Me.tabResultsVeh.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.grpVehicleSummaryResults2.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.grpVehicleSummaryResults1.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.tabResultsPed.SuspendLayout()
        Me.tblSide1Results.SuspendLayout()
        Me.grpPedestrianSummaryResults2.SuspendLayout()
        Me.TableLayoutPanel13.SuspendLayout()
        Me.grpPedestrianSummaryResults1.SuspendLayout()
        Me.TableLayoutPanel14.SuspendLayout()
        Me.tabDemandSets.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.tabAnalysisSets.SuspendLayout()
        Me.tblLanes.SuspendLayout()
        Me.tabMain.SuspendLayout()
        Me.tblMain.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.tblMainTrafficModel.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.tblMainOptimisation.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.tblSignalsOptions.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.tblMainGeneral.SuspendLayout()
        Me.pnlTitle.SuspendLayout()
        Me.tabControlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'fraTips
        '
        Me.fraTips.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraTips.Location = New System.Drawing.Point(2, 398)
        Me.fraTips.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.fraTips.Size = New System.Drawing.Size(574, 60)
        '
        'tabResults
        '
        Me.tabResults.Controls.Add(Me.tabcontrolResults)
        Me.tabResults.Location = New System.Drawing.Point(4, 29)
        Me.tabResults.Name = "tabResults"
        Me.tabResults.Padding = New System.Windows.Forms.Padding(3, 8, 3, 3)
        Me.tabResults.Size = New System.Drawing.Size(566, 363)
        Me.tabResults.TabIndex = 10
        Me.tabResults.Text = "Results"
        Me.tabResults.UseVisualStyleBackColor = True
        '
        'tabcontrolResults
        '
        Me.tabcontrolResults.Controls.Add(Me.tabResultsSummary)
        Me.tabcontrolResults.Controls.Add(Me.tabResultsVeh)
        Me.tabcontrolResults.Controls.Add(Me.tabResultsPed)
        Me.tabcontrolResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabcontrolResults.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabcontrolResults.Location = New System.Drawing.Point(3, 8)
        Me.tabcontrolResults.Name = "tabcontrolResults"
        Me.tabcontrolResults.SelectedIndex = 0
        Me.tabcontrolResults.Size = New System.Drawing.Size(560, 352)
        Me.tabcontrolResults.TabIndex = 0
        '
        'tabResultsSummary
        '
        Me.tabResultsSummary.Controls.Add(Me.TableLayoutPanel10)
        Me.tabResultsSummary.Location = New System.Drawing.Point(4, 22)
        Me.tabResultsSummary.Name = "tabResultsSummary"
        Me.tabResultsSummary.Size = New System.Drawing.Size(552, 326)
        Me.tabResultsSummary.TabIndex = 0
        Me.tabResultsSummary.Text = "Summary"
        Me.tabResultsSummary.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel10
        '
        Me.TableLayoutPanel10.AutoSize = True
        Me.TableLayoutPanel10.ColumnCount = 2
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel10.Controls.Add(Me.grpResults2, 1, 0)
        Me.TableLayoutPanel10.Controls.Add(Me.grpResults1, 0, 0)
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel10.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.TableLayoutPanel10.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TableLayoutPanel10.RowCount = 1
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 323.0!))
        Me.TableLayoutPanel10.Size = New System.Drawing.Size(552, 326)
        Me.TableLayoutPanel10.TabIndex = 5
        '
        'grpResults2
        '
        Me.grpResults2.AutoSize = True
        Me.grpResults2.Controls.Add(Me.tblResults2)
        Me.grpResults2.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpResults2.Location = New System.Drawing.Point(279, 9)
        Me.grpResults2.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpResults2.Name = "grpResults2"
        Me.grpResults2.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpResults2.Size = New System.Drawing.Size(270, 167)
        Me.grpResults2.TabIndex = 4
        Me.grpResults2.TabStop = False
        Me.grpResults2.Text = "Results"
        '
        'tblResults2
        '
        Me.tblResults2.AutoSize = True
        Me.tblResults2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblResults2.ColumnCount = 1
        Me.tblResults2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblResults2.Controls.Add(Me.XmlTextbox12, 0, 0)
        Me.tblResults2.Controls.Add(Me.XmlTextbox19, 0, 1)
        Me.tblResults2.Controls.Add(Me.XmlTextbox20, 0, 2)
        Me.tblResults2.Controls.Add(Me.XmlTextbox21, 0, 3)
        Me.tblResults2.Controls.Add(Me.XmlTextbox25, 0, 5)
        Me.tblResults2.Controls.Add(Me.XmlTextbox23, 0, 6)
        Me.tblResults2.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblResults2.Location = New System.Drawing.Point(3, 20)
        Me.tblResults2.Name = "tblResults2"
        Me.tblResults2.RowCount = 7
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults2.Size = New System.Drawing.Size(264, 144)
        Me.tblResults2.TabIndex = 5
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
        Me.XmlTextbox12.DesignLabelText = "[distance travelled]"
        Me.XmlTextbox12.ForceVisible = False
        Me.XmlTextbox12.LabelWidth = 180
        Me.XmlTextbox12.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox12.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox12.Name = "XmlTextbox12"
        Me.XmlTextbox12.ShowUnits = True
        Me.XmlTextbox12.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox12.TabIndex = 0
        Me.XmlTextbox12.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/JourneyTimes/DistanceTravelled"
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
        Me.XmlTextbox19.DesignLabelText = "[time spent]"
        Me.XmlTextbox19.ForceVisible = False
        Me.XmlTextbox19.LabelWidth = 180
        Me.XmlTextbox19.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox19.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox19.Name = "XmlTextbox19"
        Me.XmlTextbox19.ShowUnits = True
        Me.XmlTextbox19.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox19.TabIndex = 1
        Me.XmlTextbox19.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/JourneyTimes/TimeSpent"
        '
        'XmlTextbox20
        '
        Me.XmlTextbox20.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox20.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox20.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox20.ControlFontBold = False
        Me.XmlTextbox20.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox20.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox20.DesignLabelText = "[mean journey speed]"
        Me.XmlTextbox20.ForceVisible = False
        Me.XmlTextbox20.LabelWidth = 180
        Me.XmlTextbox20.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox20.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox20.Name = "XmlTextbox20"
        Me.XmlTextbox20.ShowUnits = True
        Me.XmlTextbox20.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox20.TabIndex = 2
        Me.XmlTextbox20.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/JourneyTimes/MeanJourneySpeed"
        '
        'XmlTextbox21
        '
        Me.XmlTextbox21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox21.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox21.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox21.ControlFontBold = False
        Me.XmlTextbox21.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox21.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox21.DesignLabelText = "[wasted time total]"
        Me.XmlTextbox21.ForceVisible = False
        Me.XmlTextbox21.LabelWidth = 180
        Me.XmlTextbox21.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox21.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox21.Name = "XmlTextbox21"
        Me.XmlTextbox21.ShowUnits = True
        Me.XmlTextbox21.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox21.TabIndex = 3
        Me.XmlTextbox21.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/QueuesAndBlocking/WastedTimeTota" &
    "l"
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
        Me.XmlTextbox25.DesignLabelText = "[unweighted performance index]"
        Me.XmlTextbox25.ForceVisible = False
        Me.XmlTextbox25.LabelWidth = 180
        Me.XmlTextbox25.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox25.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox25.Name = "XmlTextbox25"
        Me.XmlTextbox25.ShowUnits = True
        Me.XmlTextbox25.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox25.TabIndex = 10
        Me.XmlTextbox25.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/Advanced/UnweightedPerformanceI" &
    "ndex"
        '
        'XmlTextbox23
        '
        Me.XmlTextbox23.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox23.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox23.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox23.ControlFontBold = False
        Me.XmlTextbox23.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox23.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox23.DesignLabelText = "[performance index]"
        Me.XmlTextbox23.ForceVisible = False
        Me.XmlTextbox23.LabelWidth = 180
        Me.XmlTextbox23.Location = New System.Drawing.Point(0, 120)
        Me.XmlTextbox23.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox23.Name = "XmlTextbox23"
        Me.XmlTextbox23.ShowUnits = True
        Me.XmlTextbox23.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox23.TabIndex = 11
        Me.XmlTextbox23.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/Advanced/PerformanceIndex"
        '
        'grpResults1
        '
        Me.grpResults1.AutoSize = True
        Me.grpResults1.Controls.Add(Me.tblResults1)
        Me.grpResults1.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpResults1.Location = New System.Drawing.Point(3, 9)
        Me.grpResults1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpResults1.Name = "grpResults1"
        Me.grpResults1.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpResults1.Size = New System.Drawing.Size(270, 166)
        Me.grpResults1.TabIndex = 3
        Me.grpResults1.TabStop = False
        Me.grpResults1.Text = "Results"
        '
        'tblResults1
        '
        Me.tblResults1.AutoSize = True
        Me.tblResults1.ColumnCount = 1
        Me.tblResults1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblResults1.Controls.Add(Me.XmlCheckbox5, 0, 5)
        Me.tblResults1.Controls.Add(Me.XmlTextbox22, 0, 0)
        Me.tblResults1.Controls.Add(Me.XmlTextbox24, 0, 1)
        Me.tblResults1.Controls.Add(Me.XmlTextbox26, 0, 2)
        Me.tblResults1.Controls.Add(Me.XmlTextbox27, 0, 4)
        Me.tblResults1.Controls.Add(Me.XmlTextbox28, 0, 3)
        Me.tblResults1.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblResults1.Location = New System.Drawing.Point(3, 20)
        Me.tblResults1.Name = "tblResults1"
        Me.tblResults1.RowCount = 8
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblResults1.Size = New System.Drawing.Size(264, 143)
        Me.tblResults1.TabIndex = 12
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
        Me.XmlCheckbox5.DesignLabelText = "network within capacity"
        Me.XmlCheckbox5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox5.ForceVisible = False
        Me.XmlCheckbox5.LabelWidth = 200
        Me.XmlCheckbox5.Location = New System.Drawing.Point(0, 120)
        Me.XmlCheckbox5.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox5.Name = "XmlCheckbox5"
        Me.XmlCheckbox5.ShowUnits = True
        Me.XmlCheckbox5.Size = New System.Drawing.Size(264, 23)
        Me.XmlCheckbox5.TabIndex = 5
        Me.XmlCheckbox5.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/NetworkWithinCapacity"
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
        Me.XmlTextbox22.DesignLabelText = "[total network delay]"
        Me.XmlTextbox22.ForceVisible = False
        Me.XmlTextbox22.LabelWidth = 200
        Me.XmlTextbox22.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox22.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox22.Name = "XmlTextbox22"
        Me.XmlTextbox22.ShowUnits = True
        Me.XmlTextbox22.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox22.TabIndex = 5
        Me.XmlTextbox22.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/TotalNetworkDelay"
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
        Me.XmlTextbox24.DesignLabelText = "[highest DOS]"
        Me.XmlTextbox24.ForceVisible = False
        Me.XmlTextbox24.LabelWidth = 200
        Me.XmlTextbox24.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox24.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox24.Name = "XmlTextbox24"
        Me.XmlTextbox24.ShowUnits = True
        Me.XmlTextbox24.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox24.TabIndex = 6
        Me.XmlTextbox24.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/HighestDOS"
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
        Me.XmlTextbox26.DesignLabelText = "[item with highest DOS]"
        Me.XmlTextbox26.ForceVisible = False
        Me.XmlTextbox26.LabelWidth = 200
        Me.XmlTextbox26.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox26.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox26.Name = "XmlTextbox26"
        Me.XmlTextbox26.ShowUnits = True
        Me.XmlTextbox26.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox26.TabIndex = 7
        Me.XmlTextbox26.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/LTSWithHighestDOS"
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
        Me.XmlTextbox27.DesignLabelText = "percentage of oversaturated items"
        Me.XmlTextbox27.ForceVisible = False
        Me.XmlTextbox27.LabelWidth = 200
        Me.XmlTextbox27.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox27.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox27.Name = "XmlTextbox27"
        Me.XmlTextbox27.ShowUnits = True
        Me.XmlTextbox27.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox27.TabIndex = 9
        Me.XmlTextbox27.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PercentageOfOversaturatedLTS"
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
        Me.XmlTextbox28.DesignLabelText = "number of oversaturated items"
        Me.XmlTextbox28.ForceVisible = False
        Me.XmlTextbox28.LabelWidth = 200
        Me.XmlTextbox28.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox28.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox28.Name = "XmlTextbox28"
        Me.XmlTextbox28.ShowUnits = True
        Me.XmlTextbox28.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox28.TabIndex = 8
        Me.XmlTextbox28.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/NumberOfOversaturatedLTS"
        '
        'tabResultsVeh
        '
        Me.tabResultsVeh.Controls.Add(Me.TableLayoutPanel7)
        Me.tabResultsVeh.Location = New System.Drawing.Point(4, 22)
        Me.tabResultsVeh.Name = "tabResultsVeh"
        Me.tabResultsVeh.Size = New System.Drawing.Size(552, 326)
        Me.tabResultsVeh.TabIndex = 1
        Me.tabResultsVeh.Text = "Vehicle Summary"
        Me.tabResultsVeh.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.AutoSize = True
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.grpVehicleSummaryResults2, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.grpVehicleSummaryResults1, 0, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(552, 326)
        Me.TableLayoutPanel7.TabIndex = 5
        '
        'grpVehicleSummaryResults2
        '
        Me.grpVehicleSummaryResults2.AutoSize = True
        Me.grpVehicleSummaryResults2.Controls.Add(Me.TableLayoutPanel8)
        Me.grpVehicleSummaryResults2.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpVehicleSummaryResults2.Location = New System.Drawing.Point(279, 9)
        Me.grpVehicleSummaryResults2.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpVehicleSummaryResults2.Name = "grpVehicleSummaryResults2"
        Me.grpVehicleSummaryResults2.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpVehicleSummaryResults2.Size = New System.Drawing.Size(270, 163)
        Me.grpVehicleSummaryResults2.TabIndex = 1
        Me.grpVehicleSummaryResults2.TabStop = False
        Me.grpVehicleSummaryResults2.Text = "Results"
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.AutoSize = True
        Me.TableLayoutPanel8.ColumnCount = 1
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox5, 0, 5)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox4, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox6, 0, 4)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox7, 0, 1)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox8, 0, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.XmlTextbox11, 0, 3)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(3, 20)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 6
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(264, 140)
        Me.TableLayoutPanel8.TabIndex = 5
        '
        'XmlTextbox5
        '
        Me.XmlTextbox5.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox5.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox5.ControlFontBold = False
        Me.XmlTextbox5.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox5.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox5.DesignLabelText = "Label1"
        Me.XmlTextbox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.XmlTextbox5.ForceVisible = False
        Me.XmlTextbox5.LabelWidth = 180
        Me.XmlTextbox5.Location = New System.Drawing.Point(0, 120)
        Me.XmlTextbox5.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox5.Name = "XmlTextbox5"
        Me.XmlTextbox5.ShowUnits = True
        Me.XmlTextbox5.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox5.TabIndex = 5
        Me.XmlTextbox5.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/PerformanceIndex"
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
        Me.XmlTextbox4.LabelWidth = 180
        Me.XmlTextbox4.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox4.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox4.Name = "XmlTextbox4"
        Me.XmlTextbox4.ShowUnits = True
        Me.XmlTextbox4.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox4.TabIndex = 0
        Me.XmlTextbox4.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/MeanDelayPerPCU"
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
        Me.XmlTextbox6.LabelWidth = 180
        Me.XmlTextbox6.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox6.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox6.Name = "XmlTextbox6"
        Me.XmlTextbox6.ShowUnits = True
        Me.XmlTextbox6.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox6.TabIndex = 4
        Me.XmlTextbox6.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/WeightedCostOfSto" &
    "ps"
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
        Me.XmlTextbox7.LabelWidth = 180
        Me.XmlTextbox7.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox7.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox7.Name = "XmlTextbox7"
        Me.XmlTextbox7.ShowUnits = True
        Me.XmlTextbox7.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox7.TabIndex = 1
        Me.XmlTextbox7.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/MeanMaxQueue"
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
        Me.XmlTextbox8.DesignLabelText = "Label1"
        Me.XmlTextbox8.ForceVisible = False
        Me.XmlTextbox8.LabelWidth = 180
        Me.XmlTextbox8.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox8.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox8.Name = "XmlTextbox8"
        Me.XmlTextbox8.ShowUnits = True
        Me.XmlTextbox8.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox8.TabIndex = 2
        Me.XmlTextbox8.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/UtilisedStorage"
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
        Me.XmlTextbox11.LabelWidth = 180
        Me.XmlTextbox11.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox11.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox11.Name = "XmlTextbox11"
        Me.XmlTextbox11.ShowUnits = True
        Me.XmlTextbox11.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox11.TabIndex = 3
        Me.XmlTextbox11.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/WeightedCostOfDel" &
    "ay"
        '
        'grpVehicleSummaryResults1
        '
        Me.grpVehicleSummaryResults1.AutoSize = True
        Me.grpVehicleSummaryResults1.Controls.Add(Me.TableLayoutPanel9)
        Me.grpVehicleSummaryResults1.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpVehicleSummaryResults1.Location = New System.Drawing.Point(3, 9)
        Me.grpVehicleSummaryResults1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpVehicleSummaryResults1.Name = "grpVehicleSummaryResults1"
        Me.grpVehicleSummaryResults1.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpVehicleSummaryResults1.Size = New System.Drawing.Size(270, 167)
        Me.grpVehicleSummaryResults1.TabIndex = 0
        Me.grpVehicleSummaryResults1.TabStop = False
        Me.grpVehicleSummaryResults1.Text = "Results"
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.AutoSize = True
        Me.TableLayoutPanel9.ColumnCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.XmlTextbox13, 0, 0)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlTextbox14, 0, 1)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlTextbox17, 0, 5)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlTextbox18, 0, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlTextbox29, 0, 4)
        Me.TableLayoutPanel9.Controls.Add(Me.XmlTextbox30, 0, 3)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(3, 20)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 7
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(264, 144)
        Me.TableLayoutPanel9.TabIndex = 12
        '
        'XmlTextbox13
        '
        Me.XmlTextbox13.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox13.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox13.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox13.ControlFontBold = False
        Me.XmlTextbox13.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox13.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox13.DesignLabelText = "Label1"
        Me.XmlTextbox13.ForceVisible = False
        Me.XmlTextbox13.LabelWidth = 180
        Me.XmlTextbox13.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox13.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox13.Name = "XmlTextbox13"
        Me.XmlTextbox13.ShowUnits = True
        Me.XmlTextbox13.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox13.TabIndex = 5
        Me.XmlTextbox13.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/SignalledLoS"
        '
        'XmlTextbox14
        '
        Me.XmlTextbox14.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox14.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox14.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox14.ControlFontBold = False
        Me.XmlTextbox14.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox14.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox14.DesignLabelText = "Label1"
        Me.XmlTextbox14.ForceVisible = False
        Me.XmlTextbox14.LabelWidth = 180
        Me.XmlTextbox14.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox14.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox14.Name = "XmlTextbox14"
        Me.XmlTextbox14.ShowUnits = True
        Me.XmlTextbox14.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox14.TabIndex = 6
        Me.XmlTextbox14.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/DegreeOfSaturatio" &
    "n"
        '
        'XmlTextbox17
        '
        Me.XmlTextbox17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox17.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox17.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox17.ControlFontBold = False
        Me.XmlTextbox17.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox17.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox17.DesignLabelText = "Label1"
        Me.XmlTextbox17.ForceVisible = False
        Me.XmlTextbox17.LabelWidth = 180
        Me.XmlTextbox17.Location = New System.Drawing.Point(0, 120)
        Me.XmlTextbox17.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox17.Name = "XmlTextbox17"
        Me.XmlTextbox17.ShowUnits = True
        Me.XmlTextbox17.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox17.TabIndex = 10
        Me.XmlTextbox17.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/ActualGreen"
        '
        'XmlTextbox18
        '
        Me.XmlTextbox18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox18.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox18.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox18.ControlFontBold = False
        Me.XmlTextbox18.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox18.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox18.DesignLabelText = "Label1"
        Me.XmlTextbox18.ForceVisible = False
        Me.XmlTextbox18.LabelWidth = 180
        Me.XmlTextbox18.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox18.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox18.Name = "XmlTextbox18"
        Me.XmlTextbox18.ShowUnits = True
        Me.XmlTextbox18.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox18.TabIndex = 7
        Me.XmlTextbox18.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/PracticalReserveC" &
    "apacity"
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
        Me.XmlTextbox29.DesignLabelText = "Label1"
        Me.XmlTextbox29.ForceVisible = False
        Me.XmlTextbox29.LabelWidth = 180
        Me.XmlTextbox29.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox29.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox29.Name = "XmlTextbox29"
        Me.XmlTextbox29.ShowUnits = True
        Me.XmlTextbox29.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox29.TabIndex = 9
        Me.XmlTextbox29.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/CalculatedSatFlow"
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
        Me.XmlTextbox30.DesignLabelText = "Label1"
        Me.XmlTextbox30.ForceVisible = False
        Me.XmlTextbox30.LabelWidth = 180
        Me.XmlTextbox30.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox30.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox30.Name = "XmlTextbox30"
        Me.XmlTextbox30.ShowUnits = True
        Me.XmlTextbox30.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox30.TabIndex = 8
        Me.XmlTextbox30.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/VehicleSummary/CalculatedFlowEnt" &
    "eringLTS"
        '
        'tabResultsPed
        '
        Me.tabResultsPed.Controls.Add(Me.tblSide1Results)
        Me.tabResultsPed.Location = New System.Drawing.Point(4, 22)
        Me.tabResultsPed.Name = "tabResultsPed"
        Me.tabResultsPed.Size = New System.Drawing.Size(552, 326)
        Me.tabResultsPed.TabIndex = 2
        Me.tabResultsPed.Text = "Pedestrian Summary"
        Me.tabResultsPed.UseVisualStyleBackColor = True
        '
        'tblSide1Results
        '
        Me.tblSide1Results.AutoSize = True
        Me.tblSide1Results.ColumnCount = 2
        Me.tblSide1Results.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.07564!))
        Me.tblSide1Results.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.92436!))
        Me.tblSide1Results.Controls.Add(Me.grpPedestrianSummaryResults2, 1, 0)
        Me.tblSide1Results.Controls.Add(Me.grpPedestrianSummaryResults1, 0, 0)
        Me.tblSide1Results.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblSide1Results.Location = New System.Drawing.Point(0, 0)
        Me.tblSide1Results.Margin = New System.Windows.Forms.Padding(0)
        Me.tblSide1Results.Name = "tblSide1Results"
        Me.tblSide1Results.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.tblSide1Results.RowCount = 1
        Me.tblSide1Results.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSide1Results.Size = New System.Drawing.Size(552, 326)
        Me.tblSide1Results.TabIndex = 6
        '
        'grpPedestrianSummaryResults2
        '
        Me.grpPedestrianSummaryResults2.AutoSize = True
        Me.grpPedestrianSummaryResults2.Controls.Add(Me.TableLayoutPanel13)
        Me.grpPedestrianSummaryResults2.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpPedestrianSummaryResults2.Location = New System.Drawing.Point(279, 9)
        Me.grpPedestrianSummaryResults2.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpPedestrianSummaryResults2.Name = "grpPedestrianSummaryResults2"
        Me.grpPedestrianSummaryResults2.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpPedestrianSummaryResults2.Size = New System.Drawing.Size(270, 119)
        Me.grpPedestrianSummaryResults2.TabIndex = 1
        Me.grpPedestrianSummaryResults2.TabStop = False
        Me.grpPedestrianSummaryResults2.Text = "Results"
        '
        'TableLayoutPanel13
        '
        Me.TableLayoutPanel13.AutoSize = True
        Me.TableLayoutPanel13.ColumnCount = 1
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel13.Controls.Add(Me.XmlTextbox55, 0, 4)
        Me.TableLayoutPanel13.Controls.Add(Me.XmlTextbox56, 0, 1)
        Me.TableLayoutPanel13.Controls.Add(Me.XmlTextbox57, 0, 2)
        Me.TableLayoutPanel13.Controls.Add(Me.XmlTextbox58, 0, 3)
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel13.Location = New System.Drawing.Point(3, 20)
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.TableLayoutPanel13.RowCount = 5
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel13.Size = New System.Drawing.Size(264, 96)
        Me.TableLayoutPanel13.TabIndex = 5
        '
        'XmlTextbox55
        '
        Me.XmlTextbox55.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox55.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox55.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox55.ControlFontBold = False
        Me.XmlTextbox55.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox55.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox55.DesignLabelText = "Label1"
        Me.XmlTextbox55.ForceVisible = False
        Me.XmlTextbox55.LabelWidth = 180
        Me.XmlTextbox55.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox55.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox55.Name = "XmlTextbox55"
        Me.XmlTextbox55.ShowUnits = True
        Me.XmlTextbox55.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox55.TabIndex = 4
        Me.XmlTextbox55.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/PerformanceInd" &
    "ex"
        '
        'XmlTextbox56
        '
        Me.XmlTextbox56.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox56.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox56.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox56.ControlFontBold = False
        Me.XmlTextbox56.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox56.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox56.DesignLabelText = "Label1"
        Me.XmlTextbox56.ForceVisible = False
        Me.XmlTextbox56.LabelWidth = 180
        Me.XmlTextbox56.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox56.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox56.Name = "XmlTextbox56"
        Me.XmlTextbox56.ShowUnits = True
        Me.XmlTextbox56.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox56.TabIndex = 1
        Me.XmlTextbox56.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/MeanMaxQueue"
        '
        'XmlTextbox57
        '
        Me.XmlTextbox57.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox57.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox57.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox57.ControlFontBold = False
        Me.XmlTextbox57.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox57.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox57.DesignLabelText = "Label1"
        Me.XmlTextbox57.ForceVisible = False
        Me.XmlTextbox57.LabelWidth = 180
        Me.XmlTextbox57.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox57.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox57.Name = "XmlTextbox57"
        Me.XmlTextbox57.ShowUnits = True
        Me.XmlTextbox57.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox57.TabIndex = 2
        Me.XmlTextbox57.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/FlowDuringGapA" &
    "ccepting"
        '
        'XmlTextbox58
        '
        Me.XmlTextbox58.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox58.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox58.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox58.ControlFontBold = False
        Me.XmlTextbox58.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox58.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox58.DesignLabelText = "Label1"
        Me.XmlTextbox58.ForceVisible = False
        Me.XmlTextbox58.LabelWidth = 180
        Me.XmlTextbox58.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox58.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox58.Name = "XmlTextbox58"
        Me.XmlTextbox58.ShowUnits = True
        Me.XmlTextbox58.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox58.TabIndex = 3
        Me.XmlTextbox58.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/WeightedCostOf" &
    "Delay"
        '
        'grpPedestrianSummaryResults1
        '
        Me.grpPedestrianSummaryResults1.AutoSize = True
        Me.grpPedestrianSummaryResults1.Controls.Add(Me.TableLayoutPanel14)
        Me.grpPedestrianSummaryResults1.Dock = System.Windows.Forms.DockStyle.Top
        Me.grpPedestrianSummaryResults1.Location = New System.Drawing.Point(3, 9)
        Me.grpPedestrianSummaryResults1.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpPedestrianSummaryResults1.Name = "grpPedestrianSummaryResults1"
        Me.grpPedestrianSummaryResults1.Padding = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.grpPedestrianSummaryResults1.Size = New System.Drawing.Size(270, 143)
        Me.grpPedestrianSummaryResults1.TabIndex = 0
        Me.grpPedestrianSummaryResults1.TabStop = False
        Me.grpPedestrianSummaryResults1.Text = "Results"
        '
        'TableLayoutPanel14
        '
        Me.TableLayoutPanel14.AutoSize = True
        Me.TableLayoutPanel14.ColumnCount = 1
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel14.Controls.Add(Me.XmlTextbox59, 0, 0)
        Me.TableLayoutPanel14.Controls.Add(Me.XmlTextbox60, 0, 1)
        Me.TableLayoutPanel14.Controls.Add(Me.XmlTextbox61, 0, 2)
        Me.TableLayoutPanel14.Controls.Add(Me.XmlTextbox62, 0, 4)
        Me.TableLayoutPanel14.Controls.Add(Me.XmlTextbox63, 0, 3)
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel14.Location = New System.Drawing.Point(3, 20)
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.TableLayoutPanel14.RowCount = 7
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel14.Size = New System.Drawing.Size(264, 120)
        Me.TableLayoutPanel14.TabIndex = 12
        '
        'XmlTextbox59
        '
        Me.XmlTextbox59.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox59.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox59.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox59.ControlFontBold = False
        Me.XmlTextbox59.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox59.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox59.DesignLabelText = "Label1"
        Me.XmlTextbox59.ForceVisible = False
        Me.XmlTextbox59.LabelWidth = 180
        Me.XmlTextbox59.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox59.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox59.Name = "XmlTextbox59"
        Me.XmlTextbox59.ShowUnits = True
        Me.XmlTextbox59.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox59.TabIndex = 5
        Me.XmlTextbox59.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/DegreeOfSatur" &
    "ation"
        '
        'XmlTextbox60
        '
        Me.XmlTextbox60.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox60.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox60.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox60.ControlFontBold = False
        Me.XmlTextbox60.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox60.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox60.DesignLabelText = "Label1"
        Me.XmlTextbox60.ForceVisible = False
        Me.XmlTextbox60.LabelWidth = 180
        Me.XmlTextbox60.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox60.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox60.Name = "XmlTextbox60"
        Me.XmlTextbox60.ShowUnits = True
        Me.XmlTextbox60.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox60.TabIndex = 6
        Me.XmlTextbox60.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/CalculatedFlow" &
    "EnteringLTS"
        '
        'XmlTextbox61
        '
        Me.XmlTextbox61.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox61.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox61.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox61.ControlFontBold = False
        Me.XmlTextbox61.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox61.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox61.DesignLabelText = "Label1"
        Me.XmlTextbox61.ForceVisible = False
        Me.XmlTextbox61.LabelWidth = 180
        Me.XmlTextbox61.Location = New System.Drawing.Point(0, 48)
        Me.XmlTextbox61.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox61.Name = "XmlTextbox61"
        Me.XmlTextbox61.ShowUnits = True
        Me.XmlTextbox61.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox61.TabIndex = 7
        Me.XmlTextbox61.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/CalculatedSatF" &
    "low"
        '
        'XmlTextbox62
        '
        Me.XmlTextbox62.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox62.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox62.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox62.ControlFontBold = False
        Me.XmlTextbox62.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox62.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox62.DesignLabelText = "Label1"
        Me.XmlTextbox62.ForceVisible = False
        Me.XmlTextbox62.LabelWidth = 180
        Me.XmlTextbox62.Location = New System.Drawing.Point(0, 96)
        Me.XmlTextbox62.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox62.Name = "XmlTextbox62"
        Me.XmlTextbox62.ShowUnits = True
        Me.XmlTextbox62.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox62.TabIndex = 9
        Me.XmlTextbox62.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/MeanDelayPerPC" &
    "U"
        '
        'XmlTextbox63
        '
        Me.XmlTextbox63.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox63.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox63.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox63.ControlFontBold = False
        Me.XmlTextbox63.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox63.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox63.DesignLabelText = "Label1"
        Me.XmlTextbox63.ForceVisible = False
        Me.XmlTextbox63.LabelWidth = 180
        Me.XmlTextbox63.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox63.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox63.Name = "XmlTextbox63"
        Me.XmlTextbox63.ShowUnits = True
        Me.XmlTextbox63.Size = New System.Drawing.Size(264, 24)
        Me.XmlTextbox63.TabIndex = 8
        Me.XmlTextbox63.Tag = "*/TRANSYTNetwork/NetworkResults[@TimeSegment='1']/PedestrianSummary/ActualGreen"
        '
        'tabDemandSets
        '
        Me.tabDemandSets.Controls.Add(Me.TableLayoutPanel6)
        Me.tabDemandSets.Location = New System.Drawing.Point(4, 29)
        Me.tabDemandSets.Name = "tabDemandSets"
        Me.tabDemandSets.Size = New System.Drawing.Size(566, 363)
        Me.tabDemandSets.TabIndex = 9
        Me.tabDemandSets.Text = "Demand Sets"
        Me.tabDemandSets.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel6.Controls.Add(Me.btnDeleteDemandSet, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.dgvDemandSets, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.btnCreateDemandSet, 0, 1)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(566, 363)
        Me.TableLayoutPanel6.TabIndex = 1
        '
        'btnDeleteDemandSet
        '
        Me.btnDeleteDemandSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDemandSet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteDemandSet.Image = GuiResources.UiResources.pic_redcross
        Me.btnDeleteDemandSet.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDeleteDemandSet.Location = New System.Drawing.Point(166, 331)
        Me.btnDeleteDemandSet.Name = "btnDeleteDemandSet"
        Me.btnDeleteDemandSet.Size = New System.Drawing.Size(130, 29)
        Me.btnDeleteDemandSet.TabIndex = 72
        Me.btnDeleteDemandSet.Text = "Delete Demand Set"
        Me.btnDeleteDemandSet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDeleteDemandSet.UseVisualStyleBackColor = True
        '
        'dgvDemandSets
        '
        Me.dgvDemandSets.AllowProgramUpdates = True
        Me.dgvDemandSets.AllowShowTotalRow = True
        Me.dgvDemandSets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel6.SetColumnSpan(Me.dgvDemandSets, 2)
        Me.dgvDemandSets.DisplayBreadcrumb = True
        Me.dgvDemandSets.DisplayBreadcrumbDepth = 0
        Me.dgvDemandSets.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvDemandSets.IncludeTotalsInCopyPaste = True
        Me.dgvDemandSets.Location = New System.Drawing.Point(3, 3)
        Me.dgvDemandSets.Name = "dgvDemandSets"
        Me.dgvDemandSets.Padding = New System.Windows.Forms.Padding(2)
        Me.dgvDemandSets.Size = New System.Drawing.Size(669, 322)
        Me.dgvDemandSets.TabIndex = 3
        Me.dgvDemandSets.TableMode = False
        '
        'btnCreateDemandSet
        '
        Me.btnCreateDemandSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreateDemandSet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateDemandSet.Image = GuiResources.UiResources.AddTableHS
        Me.btnCreateDemandSet.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCreateDemandSet.Location = New System.Drawing.Point(3, 331)
        Me.btnCreateDemandSet.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.btnCreateDemandSet.Name = "btnCreateDemandSet"
        Me.btnCreateDemandSet.Size = New System.Drawing.Size(150, 29)
        Me.btnCreateDemandSet.TabIndex = 71
        Me.btnCreateDemandSet.Text = "Add new Demand Set "
        Me.btnCreateDemandSet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCreateDemandSet.UseVisualStyleBackColor = True
        '
        'tabAnalysisSets
        '
        Me.tabAnalysisSets.Controls.Add(Me.tblLanes)
        Me.tabAnalysisSets.Location = New System.Drawing.Point(4, 29)
        Me.tabAnalysisSets.Name = "tabAnalysisSets"
        Me.tabAnalysisSets.Size = New System.Drawing.Size(566, 363)
        Me.tabAnalysisSets.TabIndex = 8
        Me.tabAnalysisSets.Text = "Analysis Sets"
        Me.tabAnalysisSets.UseVisualStyleBackColor = True
        '
        'tblLanes
        '
        Me.tblLanes.ColumnCount = 2
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblLanes.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tblLanes.Controls.Add(Me.btnDeleteAnalysisSet, 0, 1)
        Me.tblLanes.Controls.Add(Me.dgvAnalysisSets, 0, 0)
        Me.tblLanes.Controls.Add(Me.btnCreateAnalysisSet, 0, 1)
        Me.tblLanes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblLanes.Location = New System.Drawing.Point(0, 0)
        Me.tblLanes.Name = "tblLanes"
        Me.tblLanes.RowCount = 2
        Me.tblLanes.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblLanes.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblLanes.Size = New System.Drawing.Size(566, 363)
        Me.tblLanes.TabIndex = 1
        '
        'btnDeleteAnalysisSet
        '
        Me.btnDeleteAnalysisSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteAnalysisSet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDeleteAnalysisSet.Image = GuiResources.UiResources.redcross
        Me.btnDeleteAnalysisSet.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDeleteAnalysisSet.Location = New System.Drawing.Point(166, 331)
        Me.btnDeleteAnalysisSet.Name = "btnDeleteAnalysisSet"
        Me.btnDeleteAnalysisSet.Size = New System.Drawing.Size(130, 29)
        Me.btnDeleteAnalysisSet.TabIndex = 72
        Me.btnDeleteAnalysisSet.Text = "Delete Analysis Set"
        Me.btnDeleteAnalysisSet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDeleteAnalysisSet.UseVisualStyleBackColor = True
        '
        'dgvAnalysisSets
        '
        Me.dgvAnalysisSets.AllowProgramUpdates = True
        Me.dgvAnalysisSets.AllowShowTotalRow = True
        Me.dgvAnalysisSets.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tblLanes.SetColumnSpan(Me.dgvAnalysisSets, 2)
        Me.dgvAnalysisSets.DisplayBreadcrumb = True
        Me.dgvAnalysisSets.DisplayBreadcrumbDepth = 0
        Me.dgvAnalysisSets.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgvAnalysisSets.IncludeTotalsInCopyPaste = True
        Me.dgvAnalysisSets.Location = New System.Drawing.Point(3, 3)
        Me.dgvAnalysisSets.Name = "dgvAnalysisSets"
        Me.dgvAnalysisSets.Padding = New System.Windows.Forms.Padding(2)
        Me.dgvAnalysisSets.Size = New System.Drawing.Size(669, 322)
        Me.dgvAnalysisSets.TabIndex = 3
        Me.dgvAnalysisSets.TableMode = False
        '
        'btnCreateAnalysisSet
        '
        Me.btnCreateAnalysisSet.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreateAnalysisSet.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCreateAnalysisSet.Image = GuiResources.UiResources.AddTableHS
        Me.btnCreateAnalysisSet.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCreateAnalysisSet.Location = New System.Drawing.Point(3, 331)
        Me.btnCreateAnalysisSet.Margin = New System.Windows.Forms.Padding(3, 3, 10, 3)
        Me.btnCreateAnalysisSet.Name = "btnCreateAnalysisSet"
        Me.btnCreateAnalysisSet.Size = New System.Drawing.Size(150, 29)
        Me.btnCreateAnalysisSet.TabIndex = 71
        Me.btnCreateAnalysisSet.Text = "Add new Analysis Set "
        Me.btnCreateAnalysisSet.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCreateAnalysisSet.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tblMain)
        Me.tabMain.Location = New System.Drawing.Point(4, 29)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Size = New System.Drawing.Size(566, 363)
        Me.tabMain.TabIndex = 0
        Me.tabMain.Text = "Main Data"
        Me.tabMain.UseVisualStyleBackColor = True
        '
        'tblMain
        '
        Me.tblMain.AutoSize = True
        Me.tblMain.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMain.ColumnCount = 2
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 270.0!))
        Me.tblMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMain.Controls.Add(Me.GroupBox9, 0, 2)
        Me.tblMain.Controls.Add(Me.GroupBox7, 1, 1)
        Me.tblMain.Controls.Add(Me.GroupBox18, 1, 2)
        Me.tblMain.Controls.Add(Me.GroupBox5, 0, 1)
        Me.tblMain.Controls.Add(Me.pnlTitle, 0, 0)
        Me.tblMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tblMain.Location = New System.Drawing.Point(0, 0)
        Me.tblMain.Margin = New System.Windows.Forms.Padding(0, 3, 3, 0)
        Me.tblMain.Name = "tblMain"
        Me.tblMain.Padding = New System.Windows.Forms.Padding(0, 8, 0, 0)
        Me.tblMain.RowCount = 3
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMain.Size = New System.Drawing.Size(566, 363)
        Me.tblMain.TabIndex = 0
        '
        'GroupBox9
        '
        Me.GroupBox9.AutoSize = True
        Me.GroupBox9.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox9.Controls.Add(Me.lnkDispersion)
        Me.GroupBox9.Controls.Add(Me.tblMainTrafficModel)
        Me.GroupBox9.Controls.Add(Me.lnkTrafficAdvanced)
        Me.GroupBox9.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox9.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox9.Location = New System.Drawing.Point(3, 183)
        Me.GroupBox9.Margin = New System.Windows.Forms.Padding(3, 6, 3, 0)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Padding = New System.Windows.Forms.Padding(6, 3, 3, 0)
        Me.GroupBox9.Size = New System.Drawing.Size(264, 172)
        Me.GroupBox9.TabIndex = 5
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Traffic Options"
        '
        'lnkDispersion
        '
        Me.lnkDispersion.AutoSize = True
        Me.lnkDispersion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkDispersion.Location = New System.Drawing.Point(9, 144)
        Me.lnkDispersion.Name = "lnkDispersion"
        Me.lnkDispersion.Size = New System.Drawing.Size(126, 13)
        Me.lnkDispersion.TabIndex = 37
        Me.lnkDispersion.TabStop = True
        Me.lnkDispersion.Text = "Dispersion Parameters..."
        '
        'tblMainTrafficModel
        '
        Me.tblMainTrafficModel.AutoSize = True
        Me.tblMainTrafficModel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMainTrafficModel.ColumnCount = 1
        Me.tblMainTrafficModel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMainTrafficModel.Controls.Add(Me.XmLDropdown322, 0, 0)
        Me.tblMainTrafficModel.Controls.Add(Me.chkUseChileanPDM, 0, 1)
        Me.tblMainTrafficModel.Controls.Add(Me.DataEditorDropdown1, 0, 4)
        Me.tblMainTrafficModel.Controls.Add(Me.XmLTextbox1228, 0, 2)
        Me.tblMainTrafficModel.Controls.Add(Me.XmlTextbox3, 0, 3)
        Me.tblMainTrafficModel.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMainTrafficModel.Location = New System.Drawing.Point(6, 18)
        Me.tblMainTrafficModel.Name = "tblMainTrafficModel"
        Me.tblMainTrafficModel.RowCount = 5
        Me.tblMainTrafficModel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainTrafficModel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainTrafficModel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainTrafficModel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainTrafficModel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainTrafficModel.Size = New System.Drawing.Size(255, 122)
        Me.tblMainTrafficModel.TabIndex = 33
        '
        'XmLDropdown322
        '
        Me.XmLDropdown322.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLDropdown322.BackColor = System.Drawing.Color.Transparent
        Me.XmLDropdown322.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLDropdown322.ControlFontBold = False
        Me.XmLDropdown322.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLDropdown322.ControlForeColor = System.Drawing.Color.Black
        Me.XmLDropdown322.DesignLabelText = "[Traffic model]"
        Me.XmLDropdown322.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLDropdown322.ForceVisible = False
        Me.XmLDropdown322.LabelWidth = 90
        Me.XmLDropdown322.Location = New System.Drawing.Point(0, 0)
        Me.XmLDropdown322.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLDropdown322.Name = "XmLDropdown322"
        Me.XmLDropdown322.ShowUnits = True
        Me.XmLDropdown322.Size = New System.Drawing.Size(255, 24)
        Me.XmLDropdown322.TabIndex = 0
        Me.XmLDropdown322.Tag = "*/TRANSYTNetwork/NetworkOptions/TrafficOptions/TrafficModel"
        '
        'chkUseChileanPDM
        '
        Me.chkUseChileanPDM.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkUseChileanPDM.BackColor = System.Drawing.Color.Transparent
        Me.chkUseChileanPDM.ControlBackColor = System.Drawing.Color.Transparent
        Me.chkUseChileanPDM.ControlFontBold = False
        Me.chkUseChileanPDM.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.chkUseChileanPDM.ControlForeColor = System.Drawing.Color.Black
        Me.chkUseChileanPDM.DesignLabelText = "[Use Chilean PDM (TRANSYT 8S)]"
        Me.chkUseChileanPDM.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseChileanPDM.ForceVisible = False
        Me.chkUseChileanPDM.LabelWidth = 166
        Me.chkUseChileanPDM.Location = New System.Drawing.Point(0, 24)
        Me.chkUseChileanPDM.Margin = New System.Windows.Forms.Padding(0)
        Me.chkUseChileanPDM.Name = "chkUseChileanPDM"
        Me.chkUseChileanPDM.ShowUnits = False
        Me.chkUseChileanPDM.Size = New System.Drawing.Size(255, 24)
        Me.chkUseChileanPDM.TabIndex = 4
        Me.chkUseChileanPDM.Tag = "*/TRANSYTNetwork/NetworkOptions/TrafficOptions/UseChileanPDM"
        '
        'DataEditorDropdown1
        '
        Me.DataEditorDropdown1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataEditorDropdown1.BackColor = System.Drawing.Color.Transparent
        Me.DataEditorDropdown1.ControlBackColor = System.Drawing.Color.Transparent
        Me.DataEditorDropdown1.ControlFontBold = False
        Me.DataEditorDropdown1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.DataEditorDropdown1.ControlForeColor = System.Drawing.Color.Black
        Me.DataEditorDropdown1.DesignLabelText = "[CruiseTimesOrSpeeds]"
        Me.DataEditorDropdown1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataEditorDropdown1.ForceVisible = False
        Me.DataEditorDropdown1.LabelWidth = 130
        Me.DataEditorDropdown1.Location = New System.Drawing.Point(0, 96)
        Me.DataEditorDropdown1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 4)
        Me.DataEditorDropdown1.Name = "DataEditorDropdown1"
        Me.DataEditorDropdown1.ShowUnits = True
        Me.DataEditorDropdown1.Size = New System.Drawing.Size(255, 22)
        Me.DataEditorDropdown1.TabIndex = 3
        Me.DataEditorDropdown1.Tag = "*/TRANSYTNetwork/NetworkOptions/TrafficOptions/CruiseTimesOrSpeeds"
        '
        'XmLTextbox1228
        '
        Me.XmLTextbox1228.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLTextbox1228.BackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox1228.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox1228.ControlFontBold = False
        Me.XmLTextbox1228.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLTextbox1228.ControlForeColor = System.Drawing.Color.Black
        Me.XmLTextbox1228.DesignLabelText = "[Flow scaling factor]"
        Me.XmLTextbox1228.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLTextbox1228.ForceVisible = False
        Me.XmLTextbox1228.LabelWidth = 160
        Me.XmLTextbox1228.Location = New System.Drawing.Point(0, 48)
        Me.XmLTextbox1228.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLTextbox1228.Name = "XmLTextbox1228"
        Me.XmLTextbox1228.ShowUnits = True
        Me.XmLTextbox1228.Size = New System.Drawing.Size(255, 24)
        Me.XmLTextbox1228.TabIndex = 1
        Me.XmLTextbox1228.Tag = "*/TRANSYTNetwork/NetworkOptions/TrafficOptions/VehicleFlowScalingFactor"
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
        Me.XmlTextbox3.DesignLabelText = "[Pedestrian flow scaling factor]"
        Me.XmlTextbox3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlTextbox3.ForceVisible = False
        Me.XmlTextbox3.LabelWidth = 160
        Me.XmlTextbox3.Location = New System.Drawing.Point(0, 72)
        Me.XmlTextbox3.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox3.Name = "XmlTextbox3"
        Me.XmlTextbox3.ShowUnits = True
        Me.XmlTextbox3.Size = New System.Drawing.Size(255, 24)
        Me.XmlTextbox3.TabIndex = 2
        Me.XmlTextbox3.Tag = "*/TRANSYTNetwork/NetworkOptions/TrafficOptions/PedestrianFlowScalingFactor"
        '
        'lnkTrafficAdvanced
        '
        Me.lnkTrafficAdvanced.AutoSize = True
        Me.lnkTrafficAdvanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkTrafficAdvanced.Location = New System.Drawing.Point(197, 144)
        Me.lnkTrafficAdvanced.Name = "lnkTrafficAdvanced"
        Me.lnkTrafficAdvanced.Size = New System.Drawing.Size(67, 13)
        Me.lnkTrafficAdvanced.TabIndex = 36
        Me.lnkTrafficAdvanced.TabStop = True
        Me.lnkTrafficAdvanced.Text = "Advanced..."
        '
        'GroupBox7
        '
        Me.GroupBox7.AutoSize = True
        Me.GroupBox7.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox7.Controls.Add(Me.tblMainOptimisation)
        Me.GroupBox7.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox7.Location = New System.Drawing.Point(273, 57)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Padding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.GroupBox7.Size = New System.Drawing.Size(290, 110)
        Me.GroupBox7.TabIndex = 29
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Optimisation Options"
        '
        'tblMainOptimisation
        '
        Me.tblMainOptimisation.AutoSize = True
        Me.tblMainOptimisation.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMainOptimisation.ColumnCount = 2
        Me.tblMainOptimisation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tblMainOptimisation.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMainOptimisation.Controls.Add(Me.XmLCheckbox2213, 0, 2)
        Me.tblMainOptimisation.Controls.Add(Me.XmLDropdown1321, 0, 10)
        Me.tblMainOptimisation.Controls.Add(Me.XmLCheckbox2214, 0, 11)
        Me.tblMainOptimisation.Controls.Add(Me.XmlCheckbox1, 1, 2)
        Me.tblMainOptimisation.Controls.Add(Me.lnkAdvancedOptimisation, 1, 12)
        Me.tblMainOptimisation.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMainOptimisation.Location = New System.Drawing.Point(6, 18)
        Me.tblMainOptimisation.Name = "tblMainOptimisation"
        Me.tblMainOptimisation.RowCount = 13
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainOptimisation.Size = New System.Drawing.Size(281, 89)
        Me.tblMainOptimisation.TabIndex = 33
        '
        'XmLCheckbox2213
        '
        Me.XmLCheckbox2213.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLCheckbox2213.BackColor = System.Drawing.Color.Transparent
        Me.XmLCheckbox2213.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLCheckbox2213.ControlFontBold = False
        Me.XmLCheckbox2213.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLCheckbox2213.ControlForeColor = System.Drawing.Color.Black
        Me.XmLCheckbox2213.DesignLabelText = "[Enable optimisation]"
        Me.XmLCheckbox2213.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLCheckbox2213.ForceVisible = False
        Me.XmLCheckbox2213.LabelWidth = 110
        Me.XmLCheckbox2213.Location = New System.Drawing.Point(0, 0)
        Me.XmLCheckbox2213.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLCheckbox2213.Name = "XmLCheckbox2213"
        Me.XmLCheckbox2213.ShowUnits = False
        Me.XmLCheckbox2213.Size = New System.Drawing.Size(150, 24)
        Me.XmLCheckbox2213.TabIndex = 0
        Me.XmLCheckbox2213.Tag = "*/TRANSYTNetwork/NetworkOptions/OptimisationOptions/EnableOptimisation"
        '
        'XmLDropdown1321
        '
        Me.XmLDropdown1321.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLDropdown1321.BackColor = System.Drawing.Color.Transparent
        Me.tblMainOptimisation.SetColumnSpan(Me.XmLDropdown1321, 2)
        Me.XmLDropdown1321.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLDropdown1321.ControlFontBold = False
        Me.XmLDropdown1321.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLDropdown1321.ControlForeColor = System.Drawing.Color.Black
        Me.XmLDropdown1321.DesignLabelText = "[Optimisation level]"
        Me.XmLDropdown1321.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLDropdown1321.ForceVisible = False
        Me.XmLDropdown1321.LabelWidth = 110
        Me.XmLDropdown1321.Location = New System.Drawing.Point(0, 24)
        Me.XmLDropdown1321.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLDropdown1321.Name = "XmLDropdown1321"
        Me.XmLDropdown1321.ShowUnits = True
        Me.XmLDropdown1321.Size = New System.Drawing.Size(281, 24)
        Me.XmLDropdown1321.TabIndex = 2
        Me.XmLDropdown1321.Tag = "*/TRANSYTNetwork/NetworkOptions/OptimisationOptions/OptimisationLevel"
        '
        'XmLCheckbox2214
        '
        Me.XmLCheckbox2214.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLCheckbox2214.BackColor = System.Drawing.Color.Transparent
        Me.tblMainOptimisation.SetColumnSpan(Me.XmLCheckbox2214, 2)
        Me.XmLCheckbox2214.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLCheckbox2214.ControlFontBold = False
        Me.XmLCheckbox2214.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLCheckbox2214.ControlForeColor = System.Drawing.Color.Black
        Me.XmLCheckbox2214.DesignLabelText = "[Enable OUT profile accuracy]"
        Me.XmLCheckbox2214.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLCheckbox2214.ForceVisible = False
        Me.XmLCheckbox2214.LabelWidth = 160
        Me.XmLCheckbox2214.Location = New System.Drawing.Point(0, 48)
        Me.XmLCheckbox2214.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLCheckbox2214.Name = "XmLCheckbox2214"
        Me.XmLCheckbox2214.ShowUnits = False
        Me.XmLCheckbox2214.Size = New System.Drawing.Size(281, 20)
        Me.XmLCheckbox2214.TabIndex = 3
        Me.XmLCheckbox2214.Tag = "*/TRANSYTNetwork/NetworkOptions/OptimisationOptions/EnableOutProfileAccuracy"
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
        Me.XmlCheckbox1.DesignLabelText = "[Auto redistribute]"
        Me.XmlCheckbox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmlCheckbox1.ForceVisible = False
        Me.XmlCheckbox1.LabelWidth = 110
        Me.XmlCheckbox1.Location = New System.Drawing.Point(150, 0)
        Me.XmlCheckbox1.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlCheckbox1.Name = "XmlCheckbox1"
        Me.XmlCheckbox1.ShowUnits = False
        Me.XmlCheckbox1.Size = New System.Drawing.Size(131, 24)
        Me.XmlCheckbox1.TabIndex = 1
        Me.XmlCheckbox1.Tag = "*/TRANSYTNetwork/NetworkOptions/OptimisationOptions/AutoRedistribute"
        '
        'lnkAdvancedOptimisation
        '
        Me.lnkAdvancedOptimisation.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkAdvancedOptimisation.AutoSize = True
        Me.lnkAdvancedOptimisation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkAdvancedOptimisation.Location = New System.Drawing.Point(211, 68)
        Me.lnkAdvancedOptimisation.Margin = New System.Windows.Forms.Padding(3, 0, 3, 8)
        Me.lnkAdvancedOptimisation.Name = "lnkAdvancedOptimisation"
        Me.lnkAdvancedOptimisation.Size = New System.Drawing.Size(67, 13)
        Me.lnkAdvancedOptimisation.TabIndex = 33
        Me.lnkAdvancedOptimisation.TabStop = True
        Me.lnkAdvancedOptimisation.Text = "Advanced..."
        '
        'GroupBox18
        '
        Me.GroupBox18.AutoSize = True
        Me.GroupBox18.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox18.Controls.Add(Me.lnkSignalsAdvanced)
        Me.GroupBox18.Controls.Add(Me.tblSignalsOptions)
        Me.GroupBox18.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox18.Location = New System.Drawing.Point(273, 183)
        Me.GroupBox18.Margin = New System.Windows.Forms.Padding(3, 6, 3, 3)
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.Padding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.GroupBox18.Size = New System.Drawing.Size(290, 97)
        Me.GroupBox18.TabIndex = 31
        Me.GroupBox18.TabStop = False
        Me.GroupBox18.Text = "Signals Options"
        '
        'lnkSignalsAdvanced
        '
        Me.lnkSignalsAdvanced.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkSignalsAdvanced.AutoSize = True
        Me.lnkSignalsAdvanced.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkSignalsAdvanced.Location = New System.Drawing.Point(217, 66)
        Me.lnkSignalsAdvanced.Name = "lnkSignalsAdvanced"
        Me.lnkSignalsAdvanced.Size = New System.Drawing.Size(67, 13)
        Me.lnkSignalsAdvanced.TabIndex = 34
        Me.lnkSignalsAdvanced.TabStop = True
        Me.lnkSignalsAdvanced.Text = "Advanced..."
        '
        'tblSignalsOptions
        '
        Me.tblSignalsOptions.AutoSize = True
        Me.tblSignalsOptions.ColumnCount = 1
        Me.tblSignalsOptions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblSignalsOptions.Controls.Add(Me.XmlTextbox16, 0, 4)
        Me.tblSignalsOptions.Controls.Add(Me.XmlTextbox15, 0, 0)
        Me.tblSignalsOptions.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblSignalsOptions.Location = New System.Drawing.Point(6, 18)
        Me.tblSignalsOptions.Name = "tblSignalsOptions"
        Me.tblSignalsOptions.RowCount = 5
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblSignalsOptions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tblSignalsOptions.Size = New System.Drawing.Size(281, 48)
        Me.tblSignalsOptions.TabIndex = 3
        '
        'XmlTextbox16
        '
        Me.XmlTextbox16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox16.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox16.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox16.ControlFontBold = False
        Me.XmlTextbox16.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox16.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox16.DesignLabelText = "[End displacement]"
        Me.XmlTextbox16.ForceVisible = False
        Me.XmlTextbox16.LabelWidth = 110
        Me.XmlTextbox16.Location = New System.Drawing.Point(0, 24)
        Me.XmlTextbox16.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox16.Name = "XmlTextbox16"
        Me.XmlTextbox16.ShowUnits = True
        Me.XmlTextbox16.Size = New System.Drawing.Size(281, 24)
        Me.XmlTextbox16.TabIndex = 1
        Me.XmlTextbox16.Tag = "*/TRANSYTNetwork/NetworkOptions/SignalsOptions/EndDisplacement"
        '
        'XmlTextbox15
        '
        Me.XmlTextbox15.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmlTextbox15.BackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox15.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmlTextbox15.ControlFontBold = False
        Me.XmlTextbox15.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmlTextbox15.ControlForeColor = System.Drawing.Color.Black
        Me.XmlTextbox15.DesignLabelText = "[Start displacement]"
        Me.XmlTextbox15.ForceVisible = False
        Me.XmlTextbox15.LabelWidth = 110
        Me.XmlTextbox15.Location = New System.Drawing.Point(0, 0)
        Me.XmlTextbox15.Margin = New System.Windows.Forms.Padding(0)
        Me.XmlTextbox15.Name = "XmlTextbox15"
        Me.XmlTextbox15.ShowUnits = True
        Me.XmlTextbox15.Size = New System.Drawing.Size(281, 24)
        Me.XmlTextbox15.TabIndex = 0
        Me.XmlTextbox15.Tag = "*/TRANSYTNetwork/NetworkOptions/SignalsOptions/StartDisplacement"
        '
        'GroupBox5
        '
        Me.GroupBox5.AutoSize = True
        Me.GroupBox5.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox5.Controls.Add(Me.tblMainGeneral)
        Me.GroupBox5.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(3, 57)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Padding = New System.Windows.Forms.Padding(6, 3, 3, 3)
        Me.GroupBox5.Size = New System.Drawing.Size(264, 117)
        Me.GroupBox5.TabIndex = 2
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Network Timings"
        '
        'tblMainGeneral
        '
        Me.tblMainGeneral.AutoSize = True
        Me.tblMainGeneral.ColumnCount = 1
        Me.tblMainGeneral.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tblMainGeneral.Controls.Add(Me.XmLTextbox3321, 0, 5)
        Me.tblMainGeneral.Controls.Add(Me.XmLTextbox11321, 0, 4)
        Me.tblMainGeneral.Controls.Add(Me.XmLTextbox1232, 0, 3)
        Me.tblMainGeneral.Controls.Add(Me.XmLTextbox132, 0, 0)
        Me.tblMainGeneral.Dock = System.Windows.Forms.DockStyle.Top
        Me.tblMainGeneral.Location = New System.Drawing.Point(6, 18)
        Me.tblMainGeneral.Name = "tblMainGeneral"
        Me.tblMainGeneral.RowCount = 6
        Me.tblMainGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainGeneral.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tblMainGeneral.Size = New System.Drawing.Size(255, 96)
        Me.tblMainGeneral.TabIndex = 33
        '
        'XmLTextbox3321
        '
        Me.XmLTextbox3321.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLTextbox3321.BackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox3321.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox3321.ControlFontBold = False
        Me.XmLTextbox3321.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLTextbox3321.ControlForeColor = System.Drawing.Color.Black
        Me.XmLTextbox3321.DesignLabelText = "[Modelled time period]"
        Me.XmLTextbox3321.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLTextbox3321.ForceVisible = False
        Me.XmLTextbox3321.LabelWidth = 160
        Me.XmLTextbox3321.Location = New System.Drawing.Point(0, 72)
        Me.XmLTextbox3321.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLTextbox3321.Name = "XmLTextbox3321"
        Me.XmLTextbox3321.ShowUnits = True
        Me.XmLTextbox3321.Size = New System.Drawing.Size(255, 24)
        Me.XmLTextbox3321.TabIndex = 3
        Me.XmLTextbox3321.Tag = "*/TRANSYTNetwork/NetworkOptions/NetworkTimings/ModelledTimePeriod"
        '
        'XmLTextbox11321
        '
        Me.XmLTextbox11321.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLTextbox11321.BackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox11321.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox11321.ControlFontBold = False
        Me.XmLTextbox11321.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLTextbox11321.ControlForeColor = System.Drawing.Color.Black
        Me.XmLTextbox11321.DesignLabelText = "[Number of time segments]"
        Me.XmLTextbox11321.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLTextbox11321.ForceVisible = False
        Me.XmLTextbox11321.LabelWidth = 160
        Me.XmLTextbox11321.Location = New System.Drawing.Point(0, 48)
        Me.XmLTextbox11321.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLTextbox11321.Name = "XmLTextbox11321"
        Me.XmLTextbox11321.ShowUnits = True
        Me.XmLTextbox11321.Size = New System.Drawing.Size(255, 24)
        Me.XmLTextbox11321.TabIndex = 2
        Me.XmLTextbox11321.Tag = "*/TRANSYTNetwork/NetworkOptions/NetworkTimings/NumberOfTimeSegments"
        '
        'XmLTextbox1232
        '
        Me.XmLTextbox1232.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLTextbox1232.BackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox1232.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox1232.ControlFontBold = False
        Me.XmLTextbox1232.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLTextbox1232.ControlForeColor = System.Drawing.Color.Black
        Me.XmLTextbox1232.DesignLabelText = "[Time segment length]"
        Me.XmLTextbox1232.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLTextbox1232.ForceVisible = False
        Me.XmLTextbox1232.LabelWidth = 160
        Me.XmLTextbox1232.Location = New System.Drawing.Point(0, 24)
        Me.XmLTextbox1232.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLTextbox1232.Name = "XmLTextbox1232"
        Me.XmLTextbox1232.ShowUnits = True
        Me.XmLTextbox1232.Size = New System.Drawing.Size(255, 24)
        Me.XmLTextbox1232.TabIndex = 1
        Me.XmLTextbox1232.Tag = "*/TRANSYTNetwork/NetworkOptions/NetworkTimings/TimeSegmentLength"
        '
        'XmLTextbox132
        '
        Me.XmLTextbox132.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XmLTextbox132.BackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox132.ControlBackColor = System.Drawing.Color.Transparent
        Me.XmLTextbox132.ControlFontBold = False
        Me.XmLTextbox132.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.XmLTextbox132.ControlForeColor = System.Drawing.Color.Black
        Me.XmLTextbox132.DesignLabelText = "[Network cycle time]"
        Me.XmLTextbox132.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XmLTextbox132.ForceVisible = False
        Me.XmLTextbox132.LabelWidth = 160
        Me.XmLTextbox132.Location = New System.Drawing.Point(0, 0)
        Me.XmLTextbox132.Margin = New System.Windows.Forms.Padding(0)
        Me.XmLTextbox132.Name = "XmLTextbox132"
        Me.XmLTextbox132.ShowUnits = True
        Me.XmLTextbox132.Size = New System.Drawing.Size(255, 24)
        Me.XmLTextbox132.TabIndex = 0
        Me.XmLTextbox132.Tag = "*/TRANSYTNetwork/NetworkOptions/NetworkTimings/NetworkCycleTime"
        '
        'pnlTitle
        '
        Me.pnlTitle.AutoSize = True
        Me.pnlTitle.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tblMain.SetColumnSpan(Me.pnlTitle, 2)
        Me.pnlTitle.Controls.Add(Me.lnkFileDescription)
        Me.pnlTitle.Controls.Add(Me.DataEditorTextbox1)
        Me.pnlTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlTitle.Location = New System.Drawing.Point(3, 8)
        Me.pnlTitle.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.Padding = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.pnlTitle.Size = New System.Drawing.Size(560, 46)
        Me.pnlTitle.TabIndex = 32
        '
        'lnkFileDescription
        '
        Me.lnkFileDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkFileDescription.AutoSize = True
        Me.lnkFileDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkFileDescription.Location = New System.Drawing.Point(439, 12)
        Me.lnkFileDescription.Name = "lnkFileDescription"
        Me.lnkFileDescription.Size = New System.Drawing.Size(112, 13)
        Me.lnkFileDescription.TabIndex = 34
        Me.lnkFileDescription.TabStop = True
        Me.lnkFileDescription.Text = "More file properties..."
        '
        'DataEditorTextbox1
        '
        Me.DataEditorTextbox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataEditorTextbox1.BackColor = System.Drawing.Color.Transparent
        Me.DataEditorTextbox1.ControlBackColor = System.Drawing.Color.Transparent
        Me.DataEditorTextbox1.ControlFontBold = True
        Me.DataEditorTextbox1.ControlFontSize = FrameworkGui.Controls.XmlFields.XMLControl.FontSizeMode.Standard
        Me.DataEditorTextbox1.ControlForeColor = System.Drawing.Color.Black
        Me.DataEditorTextbox1.DesignLabelText = "[File Title]"
        Me.DataEditorTextbox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataEditorTextbox1.ForceVisible = False
        Me.DataEditorTextbox1.LabelWidth = 60
        Me.DataEditorTextbox1.Location = New System.Drawing.Point(3, 10)
        Me.DataEditorTextbox1.Margin = New System.Windows.Forms.Padding(0, 0, 0, 12)
        Me.DataEditorTextbox1.Name = "DataEditorTextbox1"
        Me.DataEditorTextbox1.ShowUnits = True
        Me.DataEditorTextbox1.Size = New System.Drawing.Size(433, 24)
        Me.DataEditorTextbox1.TabIndex = 1
        Me.DataEditorTextbox1.Tag = "*/FileDescription/Title"
        '
        'tabControlMain
        '
        Me.tabControlMain.Controls.Add(Me.tabMain)
        Me.tabControlMain.Controls.Add(Me.tabAnalysisSets)
        Me.tabControlMain.Controls.Add(Me.tabDemandSets)
        Me.tabControlMain.Controls.Add(Me.tabResults)
        Me.tabControlMain.Dock = System.Windows.Forms.DockStyle.Top
        Me.tabControlMain.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabControlMain.Location = New System.Drawing.Point(2, 2)
        Me.tabControlMain.Name = "tabControlMain"
        Me.tabControlMain.Padding = New System.Drawing.Point(6, 6)
        Me.tabControlMain.SelectedIndex = 0
        Me.tabControlMain.Size = New System.Drawing.Size(574, 396)
        Me.tabControlMain.TabIndex = 0
        '
        'frmMainData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 460)
        Me.Controls.Add(Me.tabControlMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmMainData"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.Controls.SetChildIndex(Me.tabControlMain, 0)
        Me.Controls.SetChildIndex(Me.fraTips, 0)
        Me.tabResults.ResumeLayout(False)
        Me.tabcontrolResults.ResumeLayout(False)
        Me.tabResultsSummary.ResumeLayout(False)
        Me.tabResultsSummary.PerformLayout()
        Me.TableLayoutPanel10.ResumeLayout(False)
        Me.TableLayoutPanel10.PerformLayout()
        Me.grpResults2.ResumeLayout(False)
        Me.grpResults2.PerformLayout()
        Me.tblResults2.ResumeLayout(False)
        Me.grpResults1.ResumeLayout(False)
        Me.grpResults1.PerformLayout()
        Me.tblResults1.ResumeLayout(False)
        Me.tabResultsVeh.ResumeLayout(False)
        Me.tabResultsVeh.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.grpVehicleSummaryResults2.ResumeLayout(False)
        Me.grpVehicleSummaryResults2.PerformLayout()
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.grpVehicleSummaryResults1.ResumeLayout(False)
        Me.grpVehicleSummaryResults1.PerformLayout()
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.tabResultsPed.ResumeLayout(False)
        Me.tabResultsPed.PerformLayout()
        Me.tblSide1Results.ResumeLayout(False)
        Me.tblSide1Results.PerformLayout()
        Me.grpPedestrianSummaryResults2.ResumeLayout(False)
        Me.grpPedestrianSummaryResults2.PerformLayout()
        Me.TableLayoutPanel13.ResumeLayout(False)
        Me.grpPedestrianSummaryResults1.ResumeLayout(False)
        Me.grpPedestrianSummaryResults1.PerformLayout()
        Me.TableLayoutPanel14.ResumeLayout(False)
        Me.tabDemandSets.ResumeLayout(False)
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.tabAnalysisSets.ResumeLayout(False)
        Me.tblLanes.ResumeLayout(False)
        Me.tabMain.ResumeLayout(False)
        Me.tabMain.PerformLayout()
        Me.tblMain.ResumeLayout(False)
        Me.tblMain.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.tblMainTrafficModel.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.tblMainOptimisation.ResumeLayout(False)
        Me.tblMainOptimisation.PerformLayout()
        Me.GroupBox18.ResumeLayout(False)
        Me.GroupBox18.PerformLayout()
        Me.tblSignalsOptions.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.tblMainGeneral.ResumeLayout(False)
        Me.pnlTitle.ResumeLayout(False)
        Me.pnlTitle.PerformLayout()
        Me.tabControlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
