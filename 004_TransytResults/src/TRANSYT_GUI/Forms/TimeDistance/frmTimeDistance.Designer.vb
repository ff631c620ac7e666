Namespace TRANSYT_GUI.Forms.TimeDistance
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimeDistance
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTimeDistance))
        Me.chkLockTimeSegment = New System.Windows.Forms.CheckBox()
        Me.oVerticalScroll = New System.Windows.Forms.VScrollBar()
        Me.chkShowAllLinks = New System.Windows.Forms.CheckBox()
        Me.cboDisplayedLinks = New System.Windows.Forms.ComboBox()
        Me.lblLink = New System.Windows.Forms.Label()
        Me.lblFlowMode = New System.Windows.Forms.Label()
        Me.lblTrafficMode = New System.Windows.Forms.Label()
        Me.cboPlotMode = New System.Windows.Forms.ComboBox()
        Me.cmdPreviousLink = New System.Windows.Forms.LinkLabel()
        Me.cmdNextLink = New System.Windows.Forms.LinkLabel()
        Me.trkHorizontalOffset = New System.Windows.Forms.TrackBar()
        Me.trkVerticalScale = New System.Windows.Forms.TrackBar()
        Me.trkVerticalOffset = New System.Windows.Forms.TrackBar()
        Me.lblOffset = New System.Windows.Forms.Label()
        Me.lblScale = New System.Windows.Forms.Label()
        Me.chkShowDispersion = New System.Windows.Forms.CheckBox()
        Me.cboNumberOfCycles = New System.Windows.Forms.ComboBox()
        Me.cmbGreenStyle = New System.Windows.Forms.ComboBox()
        Me.txtFlowThreshold = New System.Windows.Forms.TextBox()
        Me.lblFlowThreshold = New System.Windows.Forms.Label()
        Me.lblNoOfCycles = New System.Windows.Forms.Label()
        Me.pdlMain = New PadlockControls.PadlockControl()
        Me.picRedraw = New System.Windows.Forms.PictureBox()
        Me.cboTrafficMode = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.cboOrientation = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.ctlGraph = New TddPlotting.TddControl()
        CType(Me.trkHorizontalOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkVerticalScale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkVerticalOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picRedraw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkLockTimeSegment
        '
        Me.chkLockTimeSegment.AutoSize = True
        Me.chkLockTimeSegment.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkLockTimeSegment.Location = New System.Drawing.Point(463, 3)
        Me.chkLockTimeSegment.MaximumSize = New System.Drawing.Size(9000, 20)
        Me.chkLockTimeSegment.Name = "chkLockTimeSegment"
        Me.chkLockTimeSegment.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkLockTimeSegment.Size = New System.Drawing.Size(165, 20)
        Me.chkLockTimeSegment.TabIndex = 30
        Me.chkLockTimeSegment.Text = "Lock to current time segment"
        Me.chkLockTimeSegment.UseVisualStyleBackColor = True
        '
        'oVerticalScroll
        '
        Me.oVerticalScroll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.oVerticalScroll.Location = New System.Drawing.Point(617, 6)
        Me.oVerticalScroll.Name = "oVerticalScroll"
        Me.oVerticalScroll.Size = New System.Drawing.Size(14, 348)
        Me.oVerticalScroll.TabIndex = 1
        Me.oVerticalScroll.Visible = False
        '
        'chkShowAllLinks
        '
        Me.chkShowAllLinks.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkShowAllLinks.Location = New System.Drawing.Point(285, 306)
        Me.chkShowAllLinks.Name = "chkShowAllLinks"
        Me.chkShowAllLinks.Size = New System.Drawing.Size(116, 17)
        Me.chkShowAllLinks.TabIndex = 33
        Me.chkShowAllLinks.Text = "Show All Links"
        Me.chkShowAllLinks.UseVisualStyleBackColor = True
        Me.chkShowAllLinks.Visible = False
        '
        'cboDisplayedLinks
        '
        Me.cboDisplayedLinks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDisplayedLinks.FormattingEnabled = True
        Me.cboDisplayedLinks.Location = New System.Drawing.Point(336, 305)
        Me.cboDisplayedLinks.Name = "cboDisplayedLinks"
        Me.cboDisplayedLinks.Size = New System.Drawing.Size(43, 21)
        Me.cboDisplayedLinks.TabIndex = 34
        Me.cboDisplayedLinks.Visible = False
        '
        'lblLink
        '
        Me.lblLink.AutoSize = True
        Me.lblLink.Location = New System.Drawing.Point(258, 311)
        Me.lblLink.Name = "lblLink"
        Me.lblLink.Size = New System.Drawing.Size(72, 13)
        Me.lblLink.TabIndex = 35
        Me.lblLink.Text = "Links to Show"
        Me.lblLink.Visible = False
        '
        'lblFlowMode
        '
        Me.lblFlowMode.AutoSize = True
        Me.lblFlowMode.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblFlowMode.Location = New System.Drawing.Point(3, 0)
        Me.lblFlowMode.Name = "lblFlowMode"
        Me.lblFlowMode.Size = New System.Drawing.Size(54, 27)
        Me.lblFlowMode.TabIndex = 39
        Me.lblFlowMode.Text = "Plot Mode"
        Me.lblFlowMode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTrafficMode
        '
        Me.lblTrafficMode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTrafficMode.Location = New System.Drawing.Point(243, 0)
        Me.lblTrafficMode.Name = "lblTrafficMode"
        Me.lblTrafficMode.Size = New System.Drawing.Size(80, 27)
        Me.lblTrafficMode.TabIndex = 39
        Me.lblTrafficMode.Text = "Traffic Mode"
        Me.lblTrafficMode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cboPlotMode
        '
        Me.cboPlotMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.cboPlotMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPlotMode.FormattingEnabled = True
        Me.cboPlotMode.Location = New System.Drawing.Point(63, 3)
        Me.cboPlotMode.Name = "cboPlotMode"
        Me.cboPlotMode.Size = New System.Drawing.Size(174, 21)
        Me.cboPlotMode.TabIndex = 38
        '
        'cmdPreviousLink
        '
        Me.cmdPreviousLink.AutoSize = True
        Me.cmdPreviousLink.Location = New System.Drawing.Point(380, 303)
        Me.cmdPreviousLink.Name = "cmdPreviousLink"
        Me.cmdPreviousLink.Size = New System.Drawing.Size(48, 13)
        Me.cmdPreviousLink.TabIndex = 40
        Me.cmdPreviousLink.TabStop = True
        Me.cmdPreviousLink.Text = "Previous"
        Me.cmdPreviousLink.Visible = False
        '
        'cmdNextLink
        '
        Me.cmdNextLink.AutoSize = True
        Me.cmdNextLink.Location = New System.Drawing.Point(434, 303)
        Me.cmdNextLink.Name = "cmdNextLink"
        Me.cmdNextLink.Size = New System.Drawing.Size(30, 13)
        Me.cmdNextLink.TabIndex = 41
        Me.cmdNextLink.TabStop = True
        Me.cmdNextLink.Text = "Next"
        Me.cmdNextLink.Visible = False
        '
        'trkHorizontalOffset
        '
        Me.trkHorizontalOffset.AutoSize = False
        Me.trkHorizontalOffset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trkHorizontalOffset.Location = New System.Drawing.Point(215, 13)
        Me.trkHorizontalOffset.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.trkHorizontalOffset.MaximumSize = New System.Drawing.Size(9000, 20)
        Me.trkHorizontalOffset.Name = "trkHorizontalOffset"
        Me.trkHorizontalOffset.Size = New System.Drawing.Size(180, 20)
        Me.trkHorizontalOffset.TabIndex = 24
        Me.trkHorizontalOffset.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'trkVerticalScale
        '
        Me.trkVerticalScale.AutoSize = False
        Me.trkVerticalScale.Dock = System.Windows.Forms.DockStyle.Top
        Me.trkVerticalScale.Location = New System.Drawing.Point(309, 3)
        Me.trkVerticalScale.Maximum = 1000
        Me.trkVerticalScale.MaximumSize = New System.Drawing.Size(9000, 20)
        Me.trkVerticalScale.Minimum = 100
        Me.trkVerticalScale.Name = "trkVerticalScale"
        Me.trkVerticalScale.Size = New System.Drawing.Size(148, 20)
        Me.trkVerticalScale.TabIndex = 42
        Me.trkVerticalScale.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trkVerticalScale.Value = 100
        '
        'trkVerticalOffset
        '
        Me.trkVerticalOffset.Dock = System.Windows.Forms.DockStyle.Left
        Me.trkVerticalOffset.Location = New System.Drawing.Point(613, 3)
        Me.trkVerticalOffset.Maximum = 100
        Me.trkVerticalOffset.MaximumSize = New System.Drawing.Size(20, 9000)
        Me.trkVerticalOffset.Name = "trkVerticalOffset"
        Me.trkVerticalOffset.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.trkVerticalOffset.Size = New System.Drawing.Size(20, 353)
        Me.trkVerticalOffset.TabIndex = 43
        Me.trkVerticalOffset.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'lblOffset
        '
        Me.lblOffset.AutoSize = True
        Me.lblOffset.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblOffset.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOffset.Location = New System.Drawing.Point(161, 0)
        Me.lblOffset.Margin = New System.Windows.Forms.Padding(50, 0, 3, 0)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Size = New System.Drawing.Size(48, 43)
        Me.lblOffset.TabIndex = 44
        Me.lblOffset.Text = "Rotation"
        Me.lblOffset.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblScale
        '
        Me.lblScale.AutoSize = True
        Me.lblScale.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblScale.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScale.Location = New System.Drawing.Point(227, 0)
        Me.lblScale.Margin = New System.Windows.Forms.Padding(50, 0, 3, 0)
        Me.lblScale.Name = "lblScale"
        Me.lblScale.Size = New System.Drawing.Size(76, 27)
        Me.lblScale.TabIndex = 45
        Me.lblScale.Text = "Distance Scale"
        Me.lblScale.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkShowDispersion
        '
        Me.chkShowDispersion.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkShowDispersion.Dock = System.Windows.Forms.DockStyle.Left
        Me.chkShowDispersion.Location = New System.Drawing.Point(3, 3)
        Me.chkShowDispersion.MinimumSize = New System.Drawing.Size(100, 0)
        Me.chkShowDispersion.Name = "chkShowDispersion"
        Me.chkShowDispersion.Size = New System.Drawing.Size(105, 37)
        Me.chkShowDispersion.TabIndex = 46
        Me.chkShowDispersion.Text = "Show Dispersion"
        Me.chkShowDispersion.UseVisualStyleBackColor = True
        '
        'cboNumberOfCycles
        '
        Me.cboNumberOfCycles.Dock = System.Windows.Forms.DockStyle.Top
        Me.cboNumberOfCycles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboNumberOfCycles.FormattingEnabled = True
        Me.cboNumberOfCycles.Location = New System.Drawing.Point(492, 3)
        Me.cboNumberOfCycles.MaximumSize = New System.Drawing.Size(30, 0)
        Me.cboNumberOfCycles.Name = "cboNumberOfCycles"
        Me.cboNumberOfCycles.Size = New System.Drawing.Size(30, 21)
        Me.cboNumberOfCycles.TabIndex = 47
        '
        'cmbGreenStyle
        '
        Me.cmbGreenStyle.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbGreenStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGreenStyle.FormattingEnabled = True
        Me.cmbGreenStyle.Items.AddRange(New Object() {"ActualGreen", "EffectiveGreen"})
        Me.cmbGreenStyle.Location = New System.Drawing.Point(528, 3)
        Me.cmbGreenStyle.MaximumSize = New System.Drawing.Size(100, 0)
        Me.cmbGreenStyle.Name = "cmbGreenStyle"
        Me.cmbGreenStyle.Size = New System.Drawing.Size(100, 21)
        Me.cmbGreenStyle.TabIndex = 32
        '
        'txtFlowThreshold
        '
        Me.txtFlowThreshold.Dock = System.Windows.Forms.DockStyle.Top
        Me.txtFlowThreshold.Location = New System.Drawing.Point(134, 3)
        Me.txtFlowThreshold.MaximumSize = New System.Drawing.Size(40, 20)
        Me.txtFlowThreshold.Name = "txtFlowThreshold"
        Me.txtFlowThreshold.Size = New System.Drawing.Size(40, 20)
        Me.txtFlowThreshold.TabIndex = 48
        '
        'lblFlowThreshold
        '
        Me.lblFlowThreshold.AutoSize = True
        Me.lblFlowThreshold.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblFlowThreshold.Location = New System.Drawing.Point(3, 0)
        Me.lblFlowThreshold.Name = "lblFlowThreshold"
        Me.lblFlowThreshold.Size = New System.Drawing.Size(125, 27)
        Me.lblFlowThreshold.TabIndex = 49
        Me.lblFlowThreshold.Text = "Flow Threshold (PCU/Hr)"
        Me.lblFlowThreshold.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNoOfCycles
        '
        Me.lblNoOfCycles.AutoSize = True
        Me.lblNoOfCycles.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblNoOfCycles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoOfCycles.Location = New System.Drawing.Point(415, 0)
        Me.lblNoOfCycles.Name = "lblNoOfCycles"
        Me.lblNoOfCycles.Size = New System.Drawing.Size(71, 27)
        Me.lblNoOfCycles.TabIndex = 51
        Me.lblNoOfCycles.Text = "No. of Cycles"
        Me.lblNoOfCycles.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pdlMain
        '
        Me.pdlMain.BackColor = System.Drawing.Color.Transparent
        Me.pdlMain.BackgroundImage = CType(resources.GetObject("pdlMain.BackgroundImage"), System.Drawing.Image)
        Me.pdlMain.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pdlMain.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pdlMain.Dock = System.Windows.Forms.DockStyle.Right
        Me.pdlMain.IconSize = PadlockControls.PadlockControl.PadlockIconSize.Small
        Me.pdlMain.Location = New System.Drawing.Point(601, 3)
        Me.pdlMain.LockedTooltip = "The screen is locked to the current item.  Click the padlock again to unlock it."
        Me.pdlMain.Name = "pdlMain"
        Me.pdlMain.Size = New System.Drawing.Size(33, 37)
        Me.pdlMain.TabIndex = 52
        Me.pdlMain.UnlockedTooltip = "Click the padlock to lock the screen to the current item."
        '
        'picRedraw
        '
        Me.picRedraw.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picRedraw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picRedraw.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picRedraw.Image = CType(resources.GetObject("picRedraw.Image"), System.Drawing.Image)
        Me.picRedraw.Location = New System.Drawing.Point(470, 411)
        Me.picRedraw.Name = "picRedraw"
        Me.picRedraw.Size = New System.Drawing.Size(22, 22)
        Me.picRedraw.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picRedraw.TabIndex = 55
        Me.picRedraw.TabStop = False
        Me.picRedraw.Visible = False
        '
        'cboTrafficMode
        '
        Me.cboTrafficMode.Dock = System.Windows.Forms.DockStyle.Top
        Me.cboTrafficMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTrafficMode.Location = New System.Drawing.Point(329, 3)
        Me.cboTrafficMode.MaximumSize = New System.Drawing.Size(80, 0)
        Me.cboTrafficMode.Name = "cboTrafficMode"
        Me.cboTrafficMode.Size = New System.Drawing.Size(80, 21)
        Me.cboTrafficMode.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel4, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel7, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 365)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(637, 97)
        Me.TableLayoutPanel1.TabIndex = 56
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel4.ColumnCount = 5
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 49.52681!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.Controls.Add(Me.lblFlowThreshold, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.txtFlowThreshold, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lblScale, 2, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.chkLockTimeSegment, 4, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.trkVerticalScale, 3, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(3, 70)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(631, 27)
        Me.TableLayoutPanel4.TabIndex = 57
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 7
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 180.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.lblFlowMode, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cboTrafficMode, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cboPlotMode, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbGreenStyle, 6, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblNoOfCycles, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lblTrafficMode, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cboNumberOfCycles, 5, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 0)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(631, 27)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.AutoSize = True
        Me.TableLayoutPanel7.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 39.0!))
        Me.TableLayoutPanel7.Controls.Add(Me.pdlMain, 1, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(0, 27)
        Me.TableLayoutPanel7.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(637, 43)
        Me.TableLayoutPanel7.TabIndex = 58
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel3.ColumnCount = 6
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.chkShowDispersion, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lblOffset, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.trkHorizontalOffset, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.cboOrientation, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label1, 3, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 0)
        Me.TableLayoutPanel3.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(592, 43)
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'cboOrientation
        '
        Me.cboOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrientation.FormattingEnabled = True
        Me.cboOrientation.Location = New System.Drawing.Point(468, 13)
        Me.cboOrientation.Margin = New System.Windows.Forms.Padding(3, 13, 3, 3)
        Me.cboOrientation.Name = "cboOrientation"
        Me.cboOrientation.Size = New System.Drawing.Size(121, 21)
        Me.cboOrientation.TabIndex = 48
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(401, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(61, 43)
        Me.Label1.TabIndex = 47
        Me.Label1.Text = "Orientation"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.TableLayoutPanel1, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.TableLayoutPanel6, 0, 0)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(643, 462)
        Me.TableLayoutPanel5.TabIndex = 57
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.ctlGraph, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.trkVerticalOffset, 1, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 1
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(637, 359)
        Me.TableLayoutPanel6.TabIndex = 57
        '
        'ctlGraph
        '
        Me.ctlGraph.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlGraph.BitmapScale = 1.0R
        Me.ctlGraph.ClientRect = New System.Drawing.Rectangle(0, 0, 0, 0)
        Me.ctlGraph.DisplayMessage = Nothing
        Me.ctlGraph.FlowMode = TddPlotting.Weight.Normal
        Me.ctlGraph.FlowThreshold = 0.0R
        Me.ctlGraph.Footnote = ""
        Me.ctlGraph.GraphRectangle = New System.Drawing.Rectangle(0, 0, 0, 0)
        Me.ctlGraph.GraphTitle = Nothing
        Me.ctlGraph.HorizontalOffset = 0
        Me.ctlGraph.KeyPosition = Graphing.ctrGraphBase.LegendPosition.Left
        Me.ctlGraph.Location = New System.Drawing.Point(3, 3)
        Me.ctlGraph.LockedTimeSegmentNumber = 0
        Me.ctlGraph.LockTimeSegment = False
        Me.ctlGraph.Name = "ctlGraph"
        Me.ctlGraph.numberOfCyclesToDisplay = 1
        Me.ctlGraph.Offset = 0
        Me.ctlGraph.OffsetXAxisLabel = 0.0R
        Me.ctlGraph.OffsetYAxisLabel = 0.0R
        Me.ctlGraph.Orientation = TddPlotting.TddOrientation.TopLeft
        Me.ctlGraph.PreDefinedHorizontalScale = Nothing
        Me.ctlGraph.PreDefinedVerticalScale = Nothing
        Me.ctlGraph.ShowDispersion = False
        Me.ctlGraph.ShowFlowThreshold = False
        Me.ctlGraph.ShowHorizontalAxisLabel = True
        Me.ctlGraph.ShowHorizontalAxisScale = True
        Me.ctlGraph.ShowHorizontalGridLines = True
        Me.ctlGraph.ShowKey = True
        Me.ctlGraph.ShowMousePositionVerticalLine = True
        Me.ctlGraph.ShowToolTip = True
        Me.ctlGraph.ShowVerticalAxisLabel = True
        Me.ctlGraph.ShowVerticalAxisScale = True
        Me.ctlGraph.ShowVerticalGridLines = True
        Me.ctlGraph.Size = New System.Drawing.Size(604, 353)
        Me.ctlGraph.TabIndex = 0
        Me.ctlGraph.Title = Nothing
        Me.ctlGraph.UseEffectiveGreens = False
        Me.ctlGraph.VerticalOffset = 0.0R
        Me.ctlGraph.XAxisNumberFormat = Nothing
        Me.ctlGraph.XLabel = Nothing
        Me.ctlGraph.YAxisNumberFormat = Nothing
        Me.ctlGraph.YLabel = Nothing
        '
        'frmTimeDistance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 462)
        Me.Controls.Add(Me.TableLayoutPanel5)
        Me.Controls.Add(Me.picRedraw)
        Me.Controls.Add(Me.cmdPreviousLink)
        Me.Controls.Add(Me.cmdNextLink)
        Me.Controls.Add(Me.lblLink)
        Me.Controls.Add(Me.cboDisplayedLinks)
        Me.Controls.Add(Me.chkShowAllLinks)
        Me.Controls.Add(Me.oVerticalScroll)
        Me.MinimumSize = New System.Drawing.Size(458, 288)
        Me.Name = "frmTimeDistance"
        Me.Text = "Time Distance Diagram (TDD)"
        CType(Me.trkHorizontalOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkVerticalScale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkVerticalOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picRedraw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkLockTimeSegment As System.Windows.Forms.CheckBox
    Friend WithEvents ctlGraph As TddPlotting.TddControl

    Friend WithEvents oVerticalScroll As System.Windows.Forms.VScrollBar
    Friend WithEvents chkShowAllLinks As System.Windows.Forms.CheckBox
    Friend WithEvents cboDisplayedLinks As System.Windows.Forms.ComboBox
    Friend WithEvents lblLink As System.Windows.Forms.Label
    Friend WithEvents lblFlowMode As System.Windows.Forms.Label
    Friend WithEvents lblTrafficMode As System.Windows.Forms.Label
    Friend WithEvents cboPlotMode As System.Windows.Forms.ComboBox
    Friend WithEvents cmdPreviousLink As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdNextLink As System.Windows.Forms.LinkLabel
    Friend WithEvents trkHorizontalOffset As System.Windows.Forms.TrackBar
    Friend WithEvents trkVerticalScale As System.Windows.Forms.TrackBar
    Friend WithEvents trkVerticalOffset As System.Windows.Forms.TrackBar
    Friend WithEvents lblOffset As System.Windows.Forms.Label
    Friend WithEvents lblScale As System.Windows.Forms.Label
    Friend WithEvents chkShowDispersion As System.Windows.Forms.CheckBox
    Friend WithEvents cboNumberOfCycles As System.Windows.Forms.ComboBox
    Friend WithEvents txtFlowThreshold As System.Windows.Forms.TextBox
    Friend WithEvents lblFlowThreshold As System.Windows.Forms.Label
    Friend WithEvents lblNoOfCycles As System.Windows.Forms.Label
    Friend WithEvents cmbGreenStyle As System.Windows.Forms.ComboBox
    Friend WithEvents pdlMain As PadlockControls.PadlockControl
    Friend WithEvents picRedraw As System.Windows.Forms.PictureBox
    Friend WithEvents cboTrafficMode As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cboOrientation As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
End Namespace
