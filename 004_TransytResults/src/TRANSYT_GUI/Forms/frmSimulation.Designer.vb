Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmSimulation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSimulation))
        Me.lblTimeElapsed = New System.Windows.Forms.Label()
        Me.lblTotalTrials = New System.Windows.Forms.Label()
        Me.TabControl1 = New FrameworkGui.Controls.HideableTabControl()
        Me.tabVisualisation = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.animationControl = New LaneSimulationUi.cntLaneSimulationAnimationControlTRANSYT()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.grpIndividualVeh = New System.Windows.Forms.GroupBox()
        Me.chkBackOfQueueHolesSolid = New System.Windows.Forms.CheckBox()
        Me.chkShowMovingVehs = New System.Windows.Forms.CheckBox()
        Me.chkOutlines = New System.Windows.Forms.CheckBox()
        Me.chkShowPathIDs = New System.Windows.Forms.CheckBox()
        Me.chkShowBackOfQueue = New System.Windows.Forms.CheckBox()
        Me.chkIndicateOverflow = New System.Windows.Forms.CheckBox()
        Me.rbNone = New System.Windows.Forms.RadioButton()
        Me.rbIndividualVehicles = New System.Windows.Forms.RadioButton()
        Me.rbSinglePercentileQueues = New System.Windows.Forms.RadioButton()
        Me.rbShadedVariationQueues = New System.Windows.Forms.RadioButton()
        Me.rbAverageQueues = New System.Windows.Forms.RadioButton()
        Me.sldQueuePercentile = New FrameworkGui.Controls.ThemedTrackBar()
        Me.tabIndVehOptions = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.grpFiltering = New System.Windows.Forms.GroupBox()
        Me.chkDrawOthersWhite = New System.Windows.Forms.CheckBox()
        Me.chkFilterEvery10th = New System.Windows.Forms.CheckBox()
        Me.chkDrawOthers = New System.Windows.Forms.CheckBox()
        Me.optFilterNone = New System.Windows.Forms.RadioButton()
        Me.optFilterToLocation = New System.Windows.Forms.RadioButton()
        Me.optFilterFromLocation = New System.Windows.Forms.RadioButton()
        Me.optFilterPath = New System.Windows.Forms.RadioButton()
        Me.grpColourCoding = New System.Windows.Forms.GroupBox()
        Me.optColorDelay = New System.Windows.Forms.RadioButton()
        Me.optColourNone = New System.Windows.Forms.RadioButton()
        Me.optColourByLocationDest = New System.Windows.Forms.RadioButton()
        Me.optColourByLocationOrigin = New System.Windows.Forms.RadioButton()
        Me.btnRunLaneAnalysis = New System.Windows.Forms.Button()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.linklabelConvergenceTotal = New System.Windows.Forms.LinkLabel()
        Me.LinkLabelSignals = New System.Windows.Forms.LinkLabel()
        Me.LinkLabelConvergenceXofY = New System.Windows.Forms.LinkLabel()
        Me.chkDrawConvergenceOverlay = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.tabVisualisation.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpIndividualVeh.SuspendLayout()
        CType(Me.sldQueuePercentile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabIndVehOptions.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.grpFiltering.SuspendLayout()
        Me.grpColourCoding.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTimeElapsed
        '
        Me.lblTimeElapsed.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimeElapsed.ForeColor = System.Drawing.Color.Navy
        Me.lblTimeElapsed.Location = New System.Drawing.Point(305, 27)
        Me.lblTimeElapsed.Name = "lblTimeElapsed"
        Me.lblTimeElapsed.Size = New System.Drawing.Size(197, 28)
        Me.lblTimeElapsed.TabIndex = 19
        Me.lblTimeElapsed.Text = "[Time]"
        '
        'lblTotalTrials
        '
        Me.lblTotalTrials.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalTrials.ForeColor = System.Drawing.Color.Navy
        Me.lblTotalTrials.Location = New System.Drawing.Point(305, 5)
        Me.lblTotalTrials.Name = "lblTotalTrials"
        Me.lblTotalTrials.Size = New System.Drawing.Size(197, 28)
        Me.lblTotalTrials.TabIndex = 17
        Me.lblTotalTrials.Text = "[Trials]"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabVisualisation)
        Me.TabControl1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(1, 60)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(466, 362)
        Me.TabControl1.TabIndex = 4
        '
        'tabVisualisation
        '
        Me.tabVisualisation.Controls.Add(Me.TableLayoutPanel1)
        Me.tabVisualisation.Location = New System.Drawing.Point(4, 23)
        Me.tabVisualisation.Name = "tabVisualisation"
        Me.tabVisualisation.Padding = New System.Windows.Forms.Padding(3)
        Me.tabVisualisation.Size = New System.Drawing.Size(458, 335)
        Me.tabVisualisation.TabIndex = 0
        Me.tabVisualisation.Text = "Animation"
        Me.tabVisualisation.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 465.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.animationControl, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TabControl2, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 85.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(452, 329)
        Me.TableLayoutPanel1.TabIndex = 36
        '
        'animationControl
        '
        Me.animationControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.animationControl.Location = New System.Drawing.Point(3, 3)
        Me.animationControl.Name = "animationControl"
        Me.animationControl.Size = New System.Drawing.Size(459, 79)
        Me.animationControl.TabIndex = 21
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage1)
        Me.TabControl2.Controls.Add(Me.tabIndVehOptions)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.Location = New System.Drawing.Point(0, 95)
        Me.TabControl2.Margin = New System.Windows.Forms.Padding(0, 10, 0, 0)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(465, 234)
        Me.TabControl2.TabIndex = 36
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(457, 207)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Animation type"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.grpIndividualVeh)
        Me.GroupBox1.Controls.Add(Me.chkIndicateOverflow)
        Me.GroupBox1.Controls.Add(Me.rbNone)
        Me.GroupBox1.Controls.Add(Me.rbIndividualVehicles)
        Me.GroupBox1.Controls.Add(Me.rbSinglePercentileQueues)
        Me.GroupBox1.Controls.Add(Me.rbShadedVariationQueues)
        Me.GroupBox1.Controls.Add(Me.rbAverageQueues)
        Me.GroupBox1.Controls.Add(Me.sldQueuePercentile)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(0)
        Me.GroupBox1.Size = New System.Drawing.Size(451, 201)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        '
        'grpIndividualVeh
        '
        Me.grpIndividualVeh.Controls.Add(Me.chkBackOfQueueHolesSolid)
        Me.grpIndividualVeh.Controls.Add(Me.chkShowMovingVehs)
        Me.grpIndividualVeh.Controls.Add(Me.chkOutlines)
        Me.grpIndividualVeh.Controls.Add(Me.chkShowPathIDs)
        Me.grpIndividualVeh.Controls.Add(Me.chkShowBackOfQueue)
        Me.grpIndividualVeh.Location = New System.Drawing.Point(3, 94)
        Me.grpIndividualVeh.Name = "grpIndividualVeh"
        Me.grpIndividualVeh.Size = New System.Drawing.Size(407, 91)
        Me.grpIndividualVeh.TabIndex = 36
        Me.grpIndividualVeh.TabStop = False
        Me.grpIndividualVeh.Text = "Individual vehicle options"
        '
        'chkBackOfQueueHolesSolid
        '
        Me.chkBackOfQueueHolesSolid.AutoSize = True
        Me.chkBackOfQueueHolesSolid.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBackOfQueueHolesSolid.Location = New System.Drawing.Point(20, 69)
        Me.chkBackOfQueueHolesSolid.Name = "chkBackOfQueueHolesSolid"
        Me.chkBackOfQueueHolesSolid.Size = New System.Drawing.Size(124, 17)
        Me.chkBackOfQueueHolesSolid.TabIndex = 36
        Me.chkBackOfQueueHolesSolid.Text = "...with white interior"
        Me.chkBackOfQueueHolesSolid.UseVisualStyleBackColor = True
        '
        'chkShowMovingVehs
        '
        Me.chkShowMovingVehs.AutoSize = True
        Me.chkShowMovingVehs.Checked = True
        Me.chkShowMovingVehs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowMovingVehs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowMovingVehs.Location = New System.Drawing.Point(20, 29)
        Me.chkShowMovingVehs.Name = "chkShowMovingVehs"
        Me.chkShowMovingVehs.Size = New System.Drawing.Size(130, 17)
        Me.chkShowMovingVehs.TabIndex = 28
        Me.chkShowMovingVehs.Text = "Show moving vehicles"
        Me.chkShowMovingVehs.UseVisualStyleBackColor = True
        '
        'chkOutlines
        '
        Me.chkOutlines.AutoSize = True
        Me.chkOutlines.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOutlines.Location = New System.Drawing.Point(180, 29)
        Me.chkOutlines.Name = "chkOutlines"
        Me.chkOutlines.Size = New System.Drawing.Size(91, 17)
        Me.chkOutlines.TabIndex = 30
        Me.chkOutlines.Text = "Draw outlines"
        Me.chkOutlines.UseVisualStyleBackColor = True
        '
        'chkShowPathIDs
        '
        Me.chkShowPathIDs.AutoSize = True
        Me.chkShowPathIDs.Checked = True
        Me.chkShowPathIDs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowPathIDs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowPathIDs.Location = New System.Drawing.Point(180, 51)
        Me.chkShowPathIDs.Name = "chkShowPathIDs"
        Me.chkShowPathIDs.Size = New System.Drawing.Size(96, 17)
        Me.chkShowPathIDs.TabIndex = 32
        Me.chkShowPathIDs.Text = "Show path IDs"
        Me.chkShowPathIDs.UseVisualStyleBackColor = True
        '
        'chkShowBackOfQueue
        '
        Me.chkShowBackOfQueue.AutoSize = True
        Me.chkShowBackOfQueue.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowBackOfQueue.Location = New System.Drawing.Point(20, 50)
        Me.chkShowBackOfQueue.Name = "chkShowBackOfQueue"
        Me.chkShowBackOfQueue.Size = New System.Drawing.Size(123, 17)
        Me.chkShowBackOfQueue.TabIndex = 35
        Me.chkShowBackOfQueue.Text = "Show back of queue"
        Me.chkShowBackOfQueue.UseVisualStyleBackColor = True
        '
        'chkIndicateOverflow
        '
        Me.chkIndicateOverflow.AutoSize = True
        Me.chkIndicateOverflow.Checked = True
        Me.chkIndicateOverflow.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkIndicateOverflow.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIndicateOverflow.ForeColor = System.Drawing.Color.Red
        Me.chkIndicateOverflow.Location = New System.Drawing.Point(23, 186)
        Me.chkIndicateOverflow.Name = "chkIndicateOverflow"
        Me.chkIndicateOverflow.Size = New System.Drawing.Size(186, 17)
        Me.chkIndicateOverflow.TabIndex = 29
        Me.chkIndicateOverflow.Text = "Indicate overflow (black vehicles)"
        Me.chkIndicateOverflow.UseVisualStyleBackColor = True
        Me.chkIndicateOverflow.Visible = False
        '
        'rbNone
        '
        Me.rbNone.AutoSize = True
        Me.rbNone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbNone.Location = New System.Drawing.Point(13, 17)
        Me.rbNone.Name = "rbNone"
        Me.rbNone.Size = New System.Drawing.Size(50, 17)
        Me.rbNone.TabIndex = 27
        Me.rbNone.TabStop = True
        Me.rbNone.Text = "None"
        Me.rbNone.UseVisualStyleBackColor = True
        '
        'rbIndividualVehicles
        '
        Me.rbIndividualVehicles.AutoSize = True
        Me.rbIndividualVehicles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbIndividualVehicles.Location = New System.Drawing.Point(13, 39)
        Me.rbIndividualVehicles.Name = "rbIndividualVehicles"
        Me.rbIndividualVehicles.Size = New System.Drawing.Size(112, 17)
        Me.rbIndividualVehicles.TabIndex = 26
        Me.rbIndividualVehicles.TabStop = True
        Me.rbIndividualVehicles.Text = "Individual vehicles"
        Me.rbIndividualVehicles.UseVisualStyleBackColor = True
        '
        'rbSinglePercentileQueues
        '
        Me.rbSinglePercentileQueues.AutoSize = True
        Me.rbSinglePercentileQueues.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSinglePercentileQueues.Location = New System.Drawing.Point(208, 40)
        Me.rbSinglePercentileQueues.Name = "rbSinglePercentileQueues"
        Me.rbSinglePercentileQueues.Size = New System.Drawing.Size(184, 17)
        Me.rbSinglePercentileQueues.TabIndex = 19
        Me.rbSinglePercentileQueues.TabStop = True
        Me.rbSinglePercentileQueues.Text = "Single percentile queues at XX%:"
        Me.rbSinglePercentileQueues.UseVisualStyleBackColor = True
        '
        'rbShadedVariationQueues
        '
        Me.rbShadedVariationQueues.AutoSize = True
        Me.rbShadedVariationQueues.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbShadedVariationQueues.Location = New System.Drawing.Point(208, 17)
        Me.rbShadedVariationQueues.Name = "rbShadedVariationQueues"
        Me.rbShadedVariationQueues.Size = New System.Drawing.Size(149, 17)
        Me.rbShadedVariationQueues.TabIndex = 18
        Me.rbShadedVariationQueues.TabStop = True
        Me.rbShadedVariationQueues.Text = "Shaded percentile queues"
        Me.rbShadedVariationQueues.UseVisualStyleBackColor = True
        '
        'rbAverageQueues
        '
        Me.rbAverageQueues.AutoSize = True
        Me.rbAverageQueues.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAverageQueues.Location = New System.Drawing.Point(13, 60)
        Me.rbAverageQueues.Name = "rbAverageQueues"
        Me.rbAverageQueues.Size = New System.Drawing.Size(104, 17)
        Me.rbAverageQueues.TabIndex = 17
        Me.rbAverageQueues.TabStop = True
        Me.rbAverageQueues.Text = "Average queues"
        Me.rbAverageQueues.UseVisualStyleBackColor = True
        '
        'sldQueuePercentile
        '
        Me.sldQueuePercentile.AutoSize = False
        Me.sldQueuePercentile.Location = New System.Drawing.Point(268, 60)
        Me.sldQueuePercentile.Maximum = 99
        Me.sldQueuePercentile.Minimum = 50
        Me.sldQueuePercentile.Name = "sldQueuePercentile"
        Me.sldQueuePercentile.Size = New System.Drawing.Size(142, 17)
        Me.sldQueuePercentile.Small = True
        Me.sldQueuePercentile.TabIndex = 21
        Me.sldQueuePercentile.TickStyle = System.Windows.Forms.TickStyle.None
        Me.sldQueuePercentile.Value = 50
        '
        'tabIndVehOptions
        '
        Me.tabIndVehOptions.Controls.Add(Me.Panel1)
        Me.tabIndVehOptions.Location = New System.Drawing.Point(4, 23)
        Me.tabIndVehOptions.Name = "tabIndVehOptions"
        Me.tabIndVehOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.tabIndVehOptions.Size = New System.Drawing.Size(457, 207)
        Me.tabIndVehOptions.TabIndex = 1
        Me.tabIndVehOptions.Text = "More individual vehicle options"
        Me.tabIndVehOptions.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.grpFiltering)
        Me.Panel1.Controls.Add(Me.grpColourCoding)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(451, 201)
        Me.Panel1.TabIndex = 35
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(288, 173)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 33)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "NOTE:  some options only take effect as animation plays"
        '
        'grpFiltering
        '
        Me.grpFiltering.Controls.Add(Me.chkDrawOthersWhite)
        Me.grpFiltering.Controls.Add(Me.chkFilterEvery10th)
        Me.grpFiltering.Controls.Add(Me.chkDrawOthers)
        Me.grpFiltering.Controls.Add(Me.optFilterNone)
        Me.grpFiltering.Controls.Add(Me.optFilterToLocation)
        Me.grpFiltering.Controls.Add(Me.optFilterFromLocation)
        Me.grpFiltering.Controls.Add(Me.optFilterPath)
        Me.grpFiltering.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpFiltering.Location = New System.Drawing.Point(15, 9)
        Me.grpFiltering.Name = "grpFiltering"
        Me.grpFiltering.Size = New System.Drawing.Size(415, 93)
        Me.grpFiltering.TabIndex = 26
        Me.grpFiltering.TabStop = False
        Me.grpFiltering.Text = "Filtering"
        '
        'chkDrawOthersWhite
        '
        Me.chkDrawOthersWhite.AutoSize = True
        Me.chkDrawOthersWhite.Checked = True
        Me.chkDrawOthersWhite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDrawOthersWhite.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDrawOthersWhite.Location = New System.Drawing.Point(181, 57)
        Me.chkDrawOthersWhite.Name = "chkDrawOthersWhite"
        Me.chkDrawOthersWhite.Size = New System.Drawing.Size(124, 17)
        Me.chkDrawOthersWhite.TabIndex = 32
        Me.chkDrawOthersWhite.Text = "...with white interior"
        Me.chkDrawOthersWhite.UseVisualStyleBackColor = True
        '
        'chkFilterEvery10th
        '
        Me.chkFilterEvery10th.AutoSize = True
        Me.chkFilterEvery10th.Checked = True
        Me.chkFilterEvery10th.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFilterEvery10th.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFilterEvery10th.Location = New System.Drawing.Point(181, 20)
        Me.chkFilterEvery10th.Name = "chkFilterEvery10th"
        Me.chkFilterEvery10th.Size = New System.Drawing.Size(138, 17)
        Me.chkFilterEvery10th.TabIndex = 31
        Me.chkFilterEvery10th.Text = "Every 10th vehicle only"
        Me.chkFilterEvery10th.UseVisualStyleBackColor = True
        '
        'chkDrawOthers
        '
        Me.chkDrawOthers.AutoSize = True
        Me.chkDrawOthers.Checked = True
        Me.chkDrawOthers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDrawOthers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDrawOthers.Location = New System.Drawing.Point(181, 39)
        Me.chkDrawOthers.Name = "chkDrawOthers"
        Me.chkDrawOthers.Size = New System.Drawing.Size(107, 17)
        Me.chkDrawOthers.TabIndex = 30
        Me.chkDrawOthers.Text = "Show other vehs"
        Me.chkDrawOthers.UseVisualStyleBackColor = True
        '
        'optFilterNone
        '
        Me.optFilterNone.AutoSize = True
        Me.optFilterNone.Checked = True
        Me.optFilterNone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFilterNone.Location = New System.Drawing.Point(13, 15)
        Me.optFilterNone.Name = "optFilterNone"
        Me.optFilterNone.Size = New System.Drawing.Size(50, 17)
        Me.optFilterNone.TabIndex = 4
        Me.optFilterNone.TabStop = True
        Me.optFilterNone.Text = "None"
        Me.optFilterNone.UseVisualStyleBackColor = True
        '
        'optFilterToLocation
        '
        Me.optFilterToLocation.AutoSize = True
        Me.optFilterToLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFilterToLocation.Location = New System.Drawing.Point(13, 69)
        Me.optFilterToLocation.Name = "optFilterToLocation"
        Me.optFilterToLocation.Size = New System.Drawing.Size(115, 17)
        Me.optFilterToLocation.TabIndex = 2
        Me.optFilterToLocation.Text = "To current location"
        Me.optFilterToLocation.UseVisualStyleBackColor = True
        '
        'optFilterFromLocation
        '
        Me.optFilterFromLocation.AutoSize = True
        Me.optFilterFromLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFilterFromLocation.Location = New System.Drawing.Point(13, 51)
        Me.optFilterFromLocation.Name = "optFilterFromLocation"
        Me.optFilterFromLocation.Size = New System.Drawing.Size(127, 17)
        Me.optFilterFromLocation.TabIndex = 1
        Me.optFilterFromLocation.Text = "From current location"
        Me.optFilterFromLocation.UseVisualStyleBackColor = True
        '
        'optFilterPath
        '
        Me.optFilterPath.AutoSize = True
        Me.optFilterPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFilterPath.Location = New System.Drawing.Point(13, 33)
        Me.optFilterPath.Name = "optFilterPath"
        Me.optFilterPath.Size = New System.Drawing.Size(87, 17)
        Me.optFilterPath.TabIndex = 0
        Me.optFilterPath.Text = "Current path"
        Me.optFilterPath.UseVisualStyleBackColor = True
        '
        'grpColourCoding
        '
        Me.grpColourCoding.Controls.Add(Me.optColorDelay)
        Me.grpColourCoding.Controls.Add(Me.optColourNone)
        Me.grpColourCoding.Controls.Add(Me.optColourByLocationDest)
        Me.grpColourCoding.Controls.Add(Me.optColourByLocationOrigin)
        Me.grpColourCoding.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpColourCoding.Location = New System.Drawing.Point(15, 108)
        Me.grpColourCoding.Name = "grpColourCoding"
        Me.grpColourCoding.Size = New System.Drawing.Size(167, 95)
        Me.grpColourCoding.TabIndex = 27
        Me.grpColourCoding.TabStop = False
        Me.grpColourCoding.Text = "Colour coding"
        '
        'optColorDelay
        '
        Me.optColorDelay.AutoSize = True
        Me.optColorDelay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optColorDelay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optColorDelay.Location = New System.Drawing.Point(13, 71)
        Me.optColorDelay.Name = "optColorDelay"
        Me.optColorDelay.Size = New System.Drawing.Size(91, 17)
        Me.optColorDelay.TabIndex = 4
        Me.optColorDelay.Text = "Time in queue"
        Me.optColorDelay.UseVisualStyleBackColor = True
        '
        'optColourNone
        '
        Me.optColourNone.AutoSize = True
        Me.optColourNone.Checked = True
        Me.optColourNone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optColourNone.Location = New System.Drawing.Point(13, 17)
        Me.optColourNone.Name = "optColourNone"
        Me.optColourNone.Size = New System.Drawing.Size(50, 17)
        Me.optColourNone.TabIndex = 3
        Me.optColourNone.TabStop = True
        Me.optColourNone.Text = "None"
        Me.optColourNone.UseVisualStyleBackColor = True
        '
        'optColourByLocationDest
        '
        Me.optColourByLocationDest.AutoSize = True
        Me.optColourByLocationDest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optColourByLocationDest.Location = New System.Drawing.Point(13, 53)
        Me.optColourByLocationDest.Name = "optColourByLocationDest"
        Me.optColourByLocationDest.Size = New System.Drawing.Size(133, 17)
        Me.optColourByLocationDest.TabIndex = 2
        Me.optColourByLocationDest.Text = "By location destination"
        Me.optColourByLocationDest.UseVisualStyleBackColor = True
        '
        'optColourByLocationOrigin
        '
        Me.optColourByLocationOrigin.AutoSize = True
        Me.optColourByLocationOrigin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optColourByLocationOrigin.Location = New System.Drawing.Point(13, 35)
        Me.optColourByLocationOrigin.Name = "optColourByLocationOrigin"
        Me.optColourByLocationOrigin.Size = New System.Drawing.Size(112, 17)
        Me.optColourByLocationOrigin.TabIndex = 1
        Me.optColourByLocationOrigin.Text = "By location source"
        Me.optColourByLocationOrigin.UseVisualStyleBackColor = True
        '
        'btnRunLaneAnalysis
        '
        Me.btnRunLaneAnalysis.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRunLaneAnalysis.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRunLaneAnalysis.Image = CType(resources.GetObject("btnRunLaneAnalysis.Image"), System.Drawing.Image)
        Me.btnRunLaneAnalysis.Location = New System.Drawing.Point(4, 4)
        Me.btnRunLaneAnalysis.Name = "btnRunLaneAnalysis"
        Me.btnRunLaneAnalysis.Size = New System.Drawing.Size(146, 47)
        Me.btnRunLaneAnalysis.TabIndex = 1
        Me.btnRunLaneAnalysis.Text = "Start simulation"
        Me.btnRunLaneAnalysis.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRunLaneAnalysis.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnStop.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
        Me.btnStop.Location = New System.Drawing.Point(154, 4)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(141, 47)
        Me.btnStop.TabIndex = 2
        Me.btnStop.Text = "Stop simulation"
        Me.btnStop.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'linklabelConvergenceTotal
        '
        Me.linklabelConvergenceTotal.AutoSize = True
        Me.linklabelConvergenceTotal.ForeColor = System.Drawing.Color.Navy
        Me.linklabelConvergenceTotal.LinkColor = System.Drawing.Color.Navy
        Me.linklabelConvergenceTotal.Location = New System.Drawing.Point(425, 33)
        Me.linklabelConvergenceTotal.Name = "linklabelConvergenceTotal"
        Me.linklabelConvergenceTotal.Size = New System.Drawing.Size(77, 13)
        Me.linklabelConvergenceTotal.TabIndex = 21
        Me.linklabelConvergenceTotal.TabStop = True
        Me.linklabelConvergenceTotal.Text = "[convergence]"
        Me.linklabelConvergenceTotal.Visible = False
        '
        'LinkLabelSignals
        '
        Me.LinkLabelSignals.AutoSize = True
        Me.LinkLabelSignals.Location = New System.Drawing.Point(100, 61)
        Me.LinkLabelSignals.Name = "LinkLabelSignals"
        Me.LinkLabelSignals.Size = New System.Drawing.Size(57, 13)
        Me.LinkLabelSignals.TabIndex = 36
        Me.LinkLabelSignals.TabStop = True
        Me.LinkLabelSignals.Text = "Signals log"
        '
        'LinkLabelConvergenceXofY
        '
        Me.LinkLabelConvergenceXofY.AutoSize = True
        Me.LinkLabelConvergenceXofY.ForeColor = System.Drawing.Color.Navy
        Me.LinkLabelConvergenceXofY.LinkColor = System.Drawing.Color.Navy
        Me.LinkLabelConvergenceXofY.Location = New System.Drawing.Point(305, 50)
        Me.LinkLabelConvergenceXofY.Name = "LinkLabelConvergenceXofY"
        Me.LinkLabelConvergenceXofY.Size = New System.Drawing.Size(108, 13)
        Me.LinkLabelConvergenceXofY.TabIndex = 37
        Me.LinkLabelConvergenceXofY.TabStop = True
        Me.LinkLabelConvergenceXofY.Text = "[convergence x of y]"
        '
        'chkDrawConvergenceOverlay
        '
        Me.chkDrawConvergenceOverlay.AutoSize = True
        Me.chkDrawConvergenceOverlay.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkDrawConvergenceOverlay.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDrawConvergenceOverlay.Location = New System.Drawing.Point(305, 66)
        Me.chkDrawConvergenceOverlay.Name = "chkDrawConvergenceOverlay"
        Me.chkDrawConvergenceOverlay.Size = New System.Drawing.Size(106, 15)
        Me.chkDrawConvergenceOverlay.TabIndex = 38
        Me.chkDrawConvergenceOverlay.Text = "Indicate on diagram"
        Me.chkDrawConvergenceOverlay.UseVisualStyleBackColor = True
        '
        'frmSimulation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(467, 419)
        Me.Controls.Add(Me.chkDrawConvergenceOverlay)
        Me.Controls.Add(Me.LinkLabelConvergenceXofY)
        Me.Controls.Add(Me.LinkLabelSignals)
        Me.Controls.Add(Me.linklabelConvergenceTotal)
        Me.Controls.Add(Me.lblTimeElapsed)
        Me.Controls.Add(Me.lblTotalTrials)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnRunLaneAnalysis)
        Me.Controls.Add(Me.btnStop)
        Me.MinimumSize = New System.Drawing.Size(483, 270)
        Me.Name = "frmSimulation"
        Me.Text = "Simulation"
        Me.TabControl1.ResumeLayout(False)
        Me.tabVisualisation.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpIndividualVeh.ResumeLayout(False)
        Me.grpIndividualVeh.PerformLayout()
        CType(Me.sldQueuePercentile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabIndVehOptions.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.grpFiltering.ResumeLayout(False)
        Me.grpFiltering.PerformLayout()
        Me.grpColourCoding.ResumeLayout(False)
        Me.grpColourCoding.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnRunLaneAnalysis As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As FrameworkGui.Controls.HideableTabControl
    Friend WithEvents tabVisualisation As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbNone As System.Windows.Forms.RadioButton
    Friend WithEvents rbIndividualVehicles As System.Windows.Forms.RadioButton
    Friend WithEvents sldQueuePercentile As FrameworkGui.Controls.ThemedTrackBar
    Friend WithEvents rbSinglePercentileQueues As System.Windows.Forms.RadioButton
    Friend WithEvents rbShadedVariationQueues As System.Windows.Forms.RadioButton
    Friend WithEvents rbAverageQueues As System.Windows.Forms.RadioButton
    Friend WithEvents animationControl As LaneSimulationUi.cntLaneSimulationAnimationControlTRANSYT
    Friend WithEvents lblTotalTrials As System.Windows.Forms.Label
    Friend WithEvents lblTimeElapsed As System.Windows.Forms.Label
    Friend WithEvents linklabelConvergenceTotal As System.Windows.Forms.LinkLabel
    Friend WithEvents grpColourCoding As System.Windows.Forms.GroupBox
    Friend WithEvents optColourByLocationDest As System.Windows.Forms.RadioButton
    Friend WithEvents optColourByLocationOrigin As System.Windows.Forms.RadioButton
    Friend WithEvents grpFiltering As System.Windows.Forms.GroupBox
    Friend WithEvents optFilterToLocation As System.Windows.Forms.RadioButton
    Friend WithEvents optFilterFromLocation As System.Windows.Forms.RadioButton
    Friend WithEvents optFilterPath As System.Windows.Forms.RadioButton
    Friend WithEvents chkIndicateOverflow As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowMovingVehs As System.Windows.Forms.CheckBox
    Friend WithEvents chkOutlines As System.Windows.Forms.CheckBox
    Friend WithEvents optColourNone As System.Windows.Forms.RadioButton
    Friend WithEvents chkDrawOthers As System.Windows.Forms.CheckBox
    Friend WithEvents optFilterNone As System.Windows.Forms.RadioButton
    Friend WithEvents chkFilterEvery10th As System.Windows.Forms.CheckBox
    Friend WithEvents chkDrawOthersWhite As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowPathIDs As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LinkLabelSignals As System.Windows.Forms.LinkLabel
    Friend WithEvents optColorDelay As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tabIndVehOptions As System.Windows.Forms.TabPage
    Friend WithEvents chkShowBackOfQueue As System.Windows.Forms.CheckBox
    Friend WithEvents grpIndividualVeh As System.Windows.Forms.GroupBox
    Friend WithEvents chkBackOfQueueHolesSolid As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabelConvergenceXofY As LinkLabel
    Friend WithEvents chkDrawConvergenceOverlay As CheckBox
End Class
End Namespace
