Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSignalsCheck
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSignalsCheck))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ctxSignalsLog = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuCopyImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyAsBitmap = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyAsMetafile = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkMeasuredOutline = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkMeasuredFilled = New System.Windows.Forms.CheckBox()
        Me.chkMaxFilled = New System.Windows.Forms.CheckBox()
        Me.chkMaxOutline = New System.Windows.Forms.CheckBox()
        Me.chkResultFilled = New System.Windows.Forms.CheckBox()
        Me.chkResultOutline = New System.Windows.Forms.CheckBox()
        Me.chkLongtermFilled = New System.Windows.Forms.CheckBox()
        Me.chkLongtermOutline = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkQueueFilled = New System.Windows.Forms.CheckBox()
        Me.chkQueueOutline = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.chkMeasuredDots = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkQueueDots = New System.Windows.Forms.CheckBox()
        Me.chkMaxDots = New System.Windows.Forms.CheckBox()
        Me.chkLongtermDots = New System.Windows.Forms.CheckBox()
        Me.chkResultDots = New System.Windows.Forms.CheckBox()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkFlows = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chkEffectiveGreens = New System.Windows.Forms.CheckBox()
        Me.pnlFlows = New System.Windows.Forms.Panel()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.chkTs4 = New System.Windows.Forms.CheckBox()
        Me.txtTs4Dest = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtTs4Src = New System.Windows.Forms.TextBox()
        Me.chkTs3 = New System.Windows.Forms.CheckBox()
        Me.txtTs3Dest = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtTs3Src = New System.Windows.Forms.TextBox()
        Me.chkTs2 = New System.Windows.Forms.CheckBox()
        Me.txtTs2Dest = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtTs2Src = New System.Windows.Forms.TextBox()
        Me.chkTs1 = New System.Windows.Forms.CheckBox()
        Me.txtTs1Dest = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtTs1Src = New System.Windows.Forms.TextBox()
        Me.txtController = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.ctxSignalsLog.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.pnlFlows.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = True
        Me.Panel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Panel1.ContextMenuStrip = Me.ctxSignalsLog
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Location = New System.Drawing.Point(3, 37)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(932, 289)
        Me.Panel1.TabIndex = 3
        '
        'ctxSignalsLog
        '
        Me.ctxSignalsLog.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyImage})
        Me.ctxSignalsLog.Name = "ctxSignalsLog"
        Me.ctxSignalsLog.Size = New System.Drawing.Size(139, 26)
        '
        'mnuCopyImage
        '
        Me.mnuCopyImage.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyAsBitmap, Me.mnuCopyAsMetafile})
        Me.mnuCopyImage.Name = "mnuCopyImage"
        Me.mnuCopyImage.Size = New System.Drawing.Size(138, 22)
        Me.mnuCopyImage.Text = "Copy Image"
        '
        'mnuCopyAsBitmap
        '
        Me.mnuCopyAsBitmap.Name = "mnuCopyAsBitmap"
        Me.mnuCopyAsBitmap.Size = New System.Drawing.Size(133, 22)
        Me.mnuCopyAsBitmap.Text = "As Bitmap"
        '
        'mnuCopyAsMetafile
        '
        Me.mnuCopyAsMetafile.Name = "mnuCopyAsMetafile"
        Me.mnuCopyAsMetafile.Size = New System.Drawing.Size(133, 22)
        Me.mnuCopyAsMetafile.Text = "As Metafile"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'chkMeasuredOutline
        '
        Me.chkMeasuredOutline.AutoSize = True
        Me.chkMeasuredOutline.Location = New System.Drawing.Point(177, 21)
        Me.chkMeasuredOutline.Name = "chkMeasuredOutline"
        Me.chkMeasuredOutline.Size = New System.Drawing.Size(15, 14)
        Me.chkMeasuredOutline.TabIndex = 4
        Me.chkMeasuredOutline.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(163, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Outline"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(210, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Filled"
        '
        'chkMeasuredFilled
        '
        Me.chkMeasuredFilled.AutoSize = True
        Me.chkMeasuredFilled.Location = New System.Drawing.Point(213, 21)
        Me.chkMeasuredFilled.Name = "chkMeasuredFilled"
        Me.chkMeasuredFilled.Size = New System.Drawing.Size(15, 14)
        Me.chkMeasuredFilled.TabIndex = 6
        Me.chkMeasuredFilled.UseVisualStyleBackColor = True
        '
        'chkMaxFilled
        '
        Me.chkMaxFilled.AutoSize = True
        Me.chkMaxFilled.Location = New System.Drawing.Point(213, 34)
        Me.chkMaxFilled.Name = "chkMaxFilled"
        Me.chkMaxFilled.Size = New System.Drawing.Size(15, 14)
        Me.chkMaxFilled.TabIndex = 10
        Me.chkMaxFilled.UseVisualStyleBackColor = True
        '
        'chkMaxOutline
        '
        Me.chkMaxOutline.AutoSize = True
        Me.chkMaxOutline.Location = New System.Drawing.Point(177, 34)
        Me.chkMaxOutline.Name = "chkMaxOutline"
        Me.chkMaxOutline.Size = New System.Drawing.Size(15, 14)
        Me.chkMaxOutline.TabIndex = 9
        Me.chkMaxOutline.UseVisualStyleBackColor = True
        '
        'chkResultFilled
        '
        Me.chkResultFilled.AutoSize = True
        Me.chkResultFilled.Location = New System.Drawing.Point(213, 47)
        Me.chkResultFilled.Name = "chkResultFilled"
        Me.chkResultFilled.Size = New System.Drawing.Size(15, 14)
        Me.chkResultFilled.TabIndex = 13
        Me.chkResultFilled.UseVisualStyleBackColor = True
        '
        'chkResultOutline
        '
        Me.chkResultOutline.AutoSize = True
        Me.chkResultOutline.Location = New System.Drawing.Point(177, 47)
        Me.chkResultOutline.Name = "chkResultOutline"
        Me.chkResultOutline.Size = New System.Drawing.Size(15, 14)
        Me.chkResultOutline.TabIndex = 12
        Me.chkResultOutline.UseVisualStyleBackColor = True
        '
        'chkLongtermFilled
        '
        Me.chkLongtermFilled.AutoSize = True
        Me.chkLongtermFilled.Location = New System.Drawing.Point(213, 60)
        Me.chkLongtermFilled.Name = "chkLongtermFilled"
        Me.chkLongtermFilled.Size = New System.Drawing.Size(15, 14)
        Me.chkLongtermFilled.TabIndex = 16
        Me.chkLongtermFilled.UseVisualStyleBackColor = True
        '
        'chkLongtermOutline
        '
        Me.chkLongtermOutline.AutoSize = True
        Me.chkLongtermOutline.Location = New System.Drawing.Point(177, 60)
        Me.chkLongtermOutline.Name = "chkLongtermOutline"
        Me.chkLongtermOutline.Size = New System.Drawing.Size(15, 14)
        Me.chkLongtermOutline.TabIndex = 15
        Me.chkLongtermOutline.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(65, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Queue"
        '
        'chkQueueFilled
        '
        Me.chkQueueFilled.AutoSize = True
        Me.chkQueueFilled.Checked = True
        Me.chkQueueFilled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkQueueFilled.Location = New System.Drawing.Point(213, 82)
        Me.chkQueueFilled.Name = "chkQueueFilled"
        Me.chkQueueFilled.Size = New System.Drawing.Size(15, 14)
        Me.chkQueueFilled.TabIndex = 19
        Me.chkQueueFilled.UseVisualStyleBackColor = True
        '
        'chkQueueOutline
        '
        Me.chkQueueOutline.AutoSize = True
        Me.chkQueueOutline.Location = New System.Drawing.Point(177, 82)
        Me.chkQueueOutline.Name = "chkQueueOutline"
        Me.chkQueueOutline.Size = New System.Drawing.Size(15, 14)
        Me.chkQueueOutline.TabIndex = 18
        Me.chkQueueOutline.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.Label17)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.chkMeasuredDots)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.chkQueueDots)
        Me.Panel2.Controls.Add(Me.chkMaxDots)
        Me.Panel2.Controls.Add(Me.chkLongtermDots)
        Me.Panel2.Controls.Add(Me.chkResultDots)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.chkMeasuredOutline)
        Me.Panel2.Controls.Add(Me.chkQueueFilled)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.chkQueueOutline)
        Me.Panel2.Controls.Add(Me.chkMeasuredFilled)
        Me.Panel2.Controls.Add(Me.chkLongtermFilled)
        Me.Panel2.Controls.Add(Me.chkMaxOutline)
        Me.Panel2.Controls.Add(Me.chkLongtermOutline)
        Me.Panel2.Controls.Add(Me.chkMaxFilled)
        Me.Panel2.Controls.Add(Me.chkResultFilled)
        Me.Panel2.Controls.Add(Me.chkResultOutline)
        Me.Panel2.Location = New System.Drawing.Point(9, 10)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(271, 111)
        Me.Panel2.TabIndex = 21
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(13, 40)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(34, 13)
        Me.Label17.TabIndex = 32
        Me.Label17.Text = "Flows"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(65, 60)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 13)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "Long-term"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(65, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 28
        Me.Label3.Text = "Measured"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(65, 47)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 30
        Me.Label5.Text = "Result"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(65, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(27, 13)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "Max"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Century Gothic", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(34, 12)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(42, 58)
        Me.Label16.TabIndex = 27
        Me.Label16.Text = "{"
        '
        'chkMeasuredDots
        '
        Me.chkMeasuredDots.AutoSize = True
        Me.chkMeasuredDots.Location = New System.Drawing.Point(139, 21)
        Me.chkMeasuredDots.Name = "chkMeasuredDots"
        Me.chkMeasuredDots.Size = New System.Drawing.Size(15, 14)
        Me.chkMeasuredDots.TabIndex = 21
        Me.chkMeasuredDots.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(128, 5)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 13)
        Me.Label9.TabIndex = 22
        Me.Label9.Text = "Dots"
        '
        'chkQueueDots
        '
        Me.chkQueueDots.AutoSize = True
        Me.chkQueueDots.Location = New System.Drawing.Point(139, 82)
        Me.chkQueueDots.Name = "chkQueueDots"
        Me.chkQueueDots.Size = New System.Drawing.Size(15, 14)
        Me.chkQueueDots.TabIndex = 26
        Me.chkQueueDots.UseVisualStyleBackColor = True
        '
        'chkMaxDots
        '
        Me.chkMaxDots.AutoSize = True
        Me.chkMaxDots.Location = New System.Drawing.Point(139, 34)
        Me.chkMaxDots.Name = "chkMaxDots"
        Me.chkMaxDots.Size = New System.Drawing.Size(15, 14)
        Me.chkMaxDots.TabIndex = 23
        Me.chkMaxDots.UseVisualStyleBackColor = True
        '
        'chkLongtermDots
        '
        Me.chkLongtermDots.AutoSize = True
        Me.chkLongtermDots.Location = New System.Drawing.Point(139, 60)
        Me.chkLongtermDots.Name = "chkLongtermDots"
        Me.chkLongtermDots.Size = New System.Drawing.Size(15, 14)
        Me.chkLongtermDots.TabIndex = 25
        Me.chkLongtermDots.UseVisualStyleBackColor = True
        '
        'chkResultDots
        '
        Me.chkResultDots.AutoSize = True
        Me.chkResultDots.Location = New System.Drawing.Point(139, 47)
        Me.chkResultDots.Name = "chkResultDots"
        Me.chkResultDots.Size = New System.Drawing.Size(15, 14)
        Me.chkResultDots.TabIndex = 24
        Me.chkResultDots.UseVisualStyleBackColor = True
        '
        'TrackBar1
        '
        Me.TrackBar1.AutoSize = False
        Me.TrackBar1.Location = New System.Drawing.Point(45, 5)
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(202, 20)
        Me.TrackBar1.TabIndex = 23
        Me.TrackBar1.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBar1.Value = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(7, 6)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(44, 13)
        Me.Label8.TabIndex = 24
        Me.Label8.Text = "Spacing"
        '
        'chkFlows
        '
        Me.chkFlows.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFlows.AutoSize = True
        Me.chkFlows.Location = New System.Drawing.Point(841, 6)
        Me.chkFlows.Name = "chkFlows"
        Me.chkFlows.Size = New System.Drawing.Size(82, 17)
        Me.chkFlows.TabIndex = 25
        Me.chkFlows.Text = "Show Flows"
        Me.chkFlows.UseVisualStyleBackColor = True
        Me.chkFlows.Visible = False
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.pnlFlows, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(938, 469)
        Me.TableLayoutPanel1.TabIndex = 26
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.chkEffectiveGreens)
        Me.Panel3.Controls.Add(Me.chkFlows)
        Me.Panel3.Controls.Add(Me.Label8)
        Me.Panel3.Controls.Add(Me.TrackBar1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(932, 28)
        Me.Panel3.TabIndex = 26
        '
        'chkEffectiveGreens
        '
        Me.chkEffectiveGreens.AutoSize = True
        Me.chkEffectiveGreens.Location = New System.Drawing.Point(267, 3)
        Me.chkEffectiveGreens.Name = "chkEffectiveGreens"
        Me.chkEffectiveGreens.Size = New System.Drawing.Size(134, 17)
        Me.chkEffectiveGreens.TabIndex = 26
        Me.chkEffectiveGreens.Text = "Show effective greens"
        Me.chkEffectiveGreens.UseVisualStyleBackColor = True
        '
        'pnlFlows
        '
        Me.pnlFlows.Controls.Add(Me.Label18)
        Me.pnlFlows.Controls.Add(Me.Label12)
        Me.pnlFlows.Controls.Add(Me.chkTs4)
        Me.pnlFlows.Controls.Add(Me.txtTs4Dest)
        Me.pnlFlows.Controls.Add(Me.Label15)
        Me.pnlFlows.Controls.Add(Me.txtTs4Src)
        Me.pnlFlows.Controls.Add(Me.chkTs3)
        Me.pnlFlows.Controls.Add(Me.txtTs3Dest)
        Me.pnlFlows.Controls.Add(Me.Label14)
        Me.pnlFlows.Controls.Add(Me.txtTs3Src)
        Me.pnlFlows.Controls.Add(Me.chkTs2)
        Me.pnlFlows.Controls.Add(Me.txtTs2Dest)
        Me.pnlFlows.Controls.Add(Me.Label10)
        Me.pnlFlows.Controls.Add(Me.txtTs2Src)
        Me.pnlFlows.Controls.Add(Me.chkTs1)
        Me.pnlFlows.Controls.Add(Me.txtTs1Dest)
        Me.pnlFlows.Controls.Add(Me.Label13)
        Me.pnlFlows.Controls.Add(Me.txtTs1Src)
        Me.pnlFlows.Controls.Add(Me.txtController)
        Me.pnlFlows.Controls.Add(Me.Label11)
        Me.pnlFlows.Controls.Add(Me.Panel2)
        Me.pnlFlows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFlows.Location = New System.Drawing.Point(3, 332)
        Me.pnlFlows.Name = "pnlFlows"
        Me.pnlFlows.Size = New System.Drawing.Size(932, 134)
        Me.pnlFlows.TabIndex = 27
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(581, 105)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(277, 13)
        Me.Label18.TabIndex = 52
        Me.Label18.Text = "'Do flow sampling' in Simulation options must be enabled."
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(581, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(328, 52)
        Me.Label12.TabIndex = 51
        Me.Label12.Text = resources.GetString("Label12.Text")
        '
        'chkTs4
        '
        Me.chkTs4.AutoCheck = False
        Me.chkTs4.AutoSize = True
        Me.chkTs4.Location = New System.Drawing.Point(310, 101)
        Me.chkTs4.Name = "chkTs4"
        Me.chkTs4.Size = New System.Drawing.Size(94, 17)
        Me.chkTs4.TabIndex = 50
        Me.chkTs4.Text = "Traffic Stream"
        Me.chkTs4.UseVisualStyleBackColor = True
        '
        'txtTs4Dest
        '
        Me.txtTs4Dest.Location = New System.Drawing.Point(500, 97)
        Me.txtTs4Dest.Name = "txtTs4Dest"
        Me.txtTs4Dest.Size = New System.Drawing.Size(61, 21)
        Me.txtTs4Dest.TabIndex = 49
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.Black
        Me.Label15.Location = New System.Drawing.Point(477, 102)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(17, 13)
        Me.Label15.TabIndex = 48
        Me.Label15.Text = "to"
        '
        'txtTs4Src
        '
        Me.txtTs4Src.Location = New System.Drawing.Point(410, 97)
        Me.txtTs4Src.Name = "txtTs4Src"
        Me.txtTs4Src.Size = New System.Drawing.Size(61, 21)
        Me.txtTs4Src.TabIndex = 47
        '
        'chkTs3
        '
        Me.chkTs3.AutoCheck = False
        Me.chkTs3.AutoSize = True
        Me.chkTs3.Location = New System.Drawing.Point(310, 74)
        Me.chkTs3.Name = "chkTs3"
        Me.chkTs3.Size = New System.Drawing.Size(94, 17)
        Me.chkTs3.TabIndex = 46
        Me.chkTs3.Text = "Traffic Stream"
        Me.chkTs3.UseVisualStyleBackColor = True
        '
        'txtTs3Dest
        '
        Me.txtTs3Dest.Location = New System.Drawing.Point(500, 70)
        Me.txtTs3Dest.Name = "txtTs3Dest"
        Me.txtTs3Dest.Size = New System.Drawing.Size(61, 21)
        Me.txtTs3Dest.TabIndex = 45
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.Black
        Me.Label14.Location = New System.Drawing.Point(477, 75)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(17, 13)
        Me.Label14.TabIndex = 44
        Me.Label14.Text = "to"
        '
        'txtTs3Src
        '
        Me.txtTs3Src.Location = New System.Drawing.Point(410, 70)
        Me.txtTs3Src.Name = "txtTs3Src"
        Me.txtTs3Src.Size = New System.Drawing.Size(61, 21)
        Me.txtTs3Src.TabIndex = 43
        '
        'chkTs2
        '
        Me.chkTs2.AutoCheck = False
        Me.chkTs2.AutoSize = True
        Me.chkTs2.Location = New System.Drawing.Point(310, 47)
        Me.chkTs2.Name = "chkTs2"
        Me.chkTs2.Size = New System.Drawing.Size(94, 17)
        Me.chkTs2.TabIndex = 42
        Me.chkTs2.Text = "Traffic Stream"
        Me.chkTs2.UseVisualStyleBackColor = True
        '
        'txtTs2Dest
        '
        Me.txtTs2Dest.Location = New System.Drawing.Point(500, 43)
        Me.txtTs2Dest.Name = "txtTs2Dest"
        Me.txtTs2Dest.Size = New System.Drawing.Size(61, 21)
        Me.txtTs2Dest.TabIndex = 41
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(477, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(17, 13)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "to"
        '
        'txtTs2Src
        '
        Me.txtTs2Src.Location = New System.Drawing.Point(410, 43)
        Me.txtTs2Src.Name = "txtTs2Src"
        Me.txtTs2Src.Size = New System.Drawing.Size(61, 21)
        Me.txtTs2Src.TabIndex = 39
        '
        'chkTs1
        '
        Me.chkTs1.AutoCheck = False
        Me.chkTs1.AutoSize = True
        Me.chkTs1.Location = New System.Drawing.Point(310, 20)
        Me.chkTs1.Name = "chkTs1"
        Me.chkTs1.Size = New System.Drawing.Size(94, 17)
        Me.chkTs1.TabIndex = 38
        Me.chkTs1.Text = "Traffic Stream"
        Me.chkTs1.UseVisualStyleBackColor = True
        '
        'txtTs1Dest
        '
        Me.txtTs1Dest.Location = New System.Drawing.Point(500, 16)
        Me.txtTs1Dest.Name = "txtTs1Dest"
        Me.txtTs1Dest.Size = New System.Drawing.Size(61, 21)
        Me.txtTs1Dest.TabIndex = 37
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.ForeColor = System.Drawing.Color.Black
        Me.Label13.Location = New System.Drawing.Point(477, 21)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(17, 13)
        Me.Label13.TabIndex = 36
        Me.Label13.Text = "to"
        '
        'txtTs1Src
        '
        Me.txtTs1Src.Location = New System.Drawing.Point(410, 16)
        Me.txtTs1Src.Name = "txtTs1Src"
        Me.txtTs1Src.Size = New System.Drawing.Size(61, 21)
        Me.txtTs1Src.TabIndex = 35
        '
        'txtController
        '
        Me.txtController.Location = New System.Drawing.Point(692, 15)
        Me.txtController.Name = "txtController"
        Me.txtController.Size = New System.Drawing.Size(106, 21)
        Me.txtController.TabIndex = 32
        Me.txtController.Text = "1"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Black
        Me.Label11.Location = New System.Drawing.Point(581, 19)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(105, 13)
        Me.Label11.TabIndex = 31
        Me.Label11.Text = "Controller Stream ID"
        '
        'frmSignalsCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(938, 469)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.KeyPreview = True
        Me.Name = "frmSignalsCheck"
        Me.Text = "Signals Log"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ctxSignalsLog.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.pnlFlows.ResumeLayout(False)
        Me.pnlFlows.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents chkMeasuredOutline As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents chkMeasuredFilled As CheckBox
    Friend WithEvents chkMaxFilled As CheckBox
    Friend WithEvents chkMaxOutline As CheckBox
    Friend WithEvents chkResultFilled As CheckBox
    Friend WithEvents chkResultOutline As CheckBox
    Friend WithEvents chkLongtermFilled As CheckBox
    Friend WithEvents chkLongtermOutline As CheckBox
    Friend WithEvents Label7 As Label
    Friend WithEvents chkQueueFilled As CheckBox
    Friend WithEvents chkQueueOutline As CheckBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents Label8 As Label
    Friend WithEvents chkFlows As CheckBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents pnlFlows As Panel
    Friend WithEvents chkMeasuredDots As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkQueueDots As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaxDots As System.Windows.Forms.CheckBox
    Friend WithEvents chkLongtermDots As System.Windows.Forms.CheckBox
    Friend WithEvents chkResultDots As System.Windows.Forms.CheckBox
    Friend WithEvents chkEffectiveGreens As System.Windows.Forms.CheckBox
    Friend WithEvents ctxSignalsLog As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCopyImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyAsBitmap As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyAsMetafile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtController As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkTs4 As System.Windows.Forms.CheckBox
    Friend WithEvents txtTs4Dest As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtTs4Src As System.Windows.Forms.TextBox
    Friend WithEvents chkTs3 As System.Windows.Forms.CheckBox
    Friend WithEvents txtTs3Dest As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtTs3Src As System.Windows.Forms.TextBox
    Friend WithEvents chkTs2 As System.Windows.Forms.CheckBox
    Friend WithEvents txtTs2Dest As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtTs2Src As System.Windows.Forms.TextBox
    Friend WithEvents chkTs1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtTs1Dest As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtTs1Src As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label

End Class
End Namespace
