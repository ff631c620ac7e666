Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWelcomeWizard
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWelcomeWizard))
        Me.optBasic = New System.Windows.Forms.RadioButton()
        Me.optAdvanced = New System.Windows.Forms.RadioButton()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnUK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnUSA = New System.Windows.Forms.Button()
        Me.pnlBasicAdvanced = New System.Windows.Forms.Panel()
        Me.grpBasicAdvance = New System.Windows.Forms.GroupBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.lblAdvanceBasicTitle = New System.Windows.Forms.Label()
        Me.lblAdvanceMode = New System.Windows.Forms.Label()
        Me.lblBasicMode = New System.Windows.Forms.Label()
        Me.pnlCountry = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnChile = New System.Windows.Forms.Button()
        Me.grpStages = New System.Windows.Forms.GroupBox()
        Me.radioBtnStagesIDLetters = New System.Windows.Forms.RadioButton()
        Me.radioBtnStagesIDNumber = New System.Windows.Forms.RadioButton()
        Me.grpPhases = New System.Windows.Forms.GroupBox()
        Me.radioBtnPhaseLetters = New System.Windows.Forms.RadioButton()
        Me.radioBtnPhaseNumber = New System.Windows.Forms.RadioButton()
        Me.grpSignalTerminology = New System.Windows.Forms.GroupBox()
        Me.radioBtnSignalGroupAndStage = New System.Windows.Forms.RadioButton()
        Me.radioBtnPhaseAndStage = New System.Windows.Forms.RadioButton()
        Me.radioBtnSignalGroupAndPhase = New System.Windows.Forms.RadioButton()
        Me.grpCostUnit = New System.Windows.Forms.GroupBox()
        Me.lblCostUnit = New System.Windows.Forms.Label()
        Me.txtCostUnit = New System.Windows.Forms.TextBox()
        Me.grpTrafficModel = New System.Windows.Forms.GroupBox()
        Me.chkUseChileanPDM = New System.Windows.Forms.CheckBox()
        Me.chkShowTxCValue = New System.Windows.Forms.CheckBox()
        Me.chkSCATSSplitTime = New System.Windows.Forms.CheckBox()
        Me.grpDrivingSide = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.optLeft = New System.Windows.Forms.RadioButton()
        Me.optRight = New System.Windows.Forms.RadioButton()
        Me.grpTerminology = New System.Windows.Forms.GroupBox()
        Me.optBritish = New System.Windows.Forms.RadioButton()
        Me.optUS = New System.Windows.Forms.RadioButton()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnPrev = New System.Windows.Forms.Button()
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlLibraryFiles = New System.Windows.Forms.Panel()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.lblUnitDescription = New System.Windows.Forms.Label()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.btnBrowseLibraryFolder = New System.Windows.Forms.Button()
        Me.txtLibraryFiles = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlWelcome = New System.Windows.Forms.Panel()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.picBoxMainScreenIcon = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnlBasicAdvanced.SuspendLayout()
        Me.grpBasicAdvance.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlCountry.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.grpStages.SuspendLayout()
        Me.grpPhases.SuspendLayout()
        Me.grpSignalTerminology.SuspendLayout()
        Me.grpCostUnit.SuspendLayout()
        Me.grpTrafficModel.SuspendLayout()
        Me.grpDrivingSide.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTerminology.SuspendLayout()
        Me.pnlLibraryFiles.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlWelcome.SuspendLayout()
        CType(Me.picBoxMainScreenIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'optBasic
        '
        Me.optBasic.AutoSize = True
        Me.optBasic.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optBasic.Location = New System.Drawing.Point(37, 95)
        Me.optBasic.Name = "optBasic"
        Me.optBasic.Size = New System.Drawing.Size(59, 20)
        Me.optBasic.TabIndex = 0
        Me.optBasic.TabStop = True
        Me.optBasic.Text = "Basic"
        Me.optBasic.UseVisualStyleBackColor = True
        '
        'optAdvanced
        '
        Me.optAdvanced.AutoSize = True
        Me.optAdvanced.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAdvanced.Location = New System.Drawing.Point(37, 176)
        Me.optAdvanced.Name = "optAdvanced"
        Me.optAdvanced.Size = New System.Drawing.Size(91, 20)
        Me.optAdvanced.TabIndex = 1
        Me.optAdvanced.TabStop = True
        Me.optAdvanced.Text = "Advanced"
        Me.optAdvanced.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCancel.Location = New System.Drawing.Point(541, 11)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 29)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnUK
        '
        Me.btnUK.BackColor = System.Drawing.SystemColors.Control
        Me.btnUK.Location = New System.Drawing.Point(208, 3)
        Me.btnUK.Name = "btnUK"
        Me.btnUK.Size = New System.Drawing.Size(107, 30)
        Me.btnUK.TabIndex = 7
        Me.btnUK.Text = "UK"
        Me.btnUK.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(199, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Set options on this page to defaults for:"
        '
        'btnUSA
        '
        Me.btnUSA.BackColor = System.Drawing.SystemColors.Control
        Me.btnUSA.Location = New System.Drawing.Point(321, 3)
        Me.btnUSA.Name = "btnUSA"
        Me.btnUSA.Size = New System.Drawing.Size(107, 30)
        Me.btnUSA.TabIndex = 9
        Me.btnUSA.Text = "North America"
        Me.btnUSA.UseVisualStyleBackColor = False
        '
        'pnlBasicAdvanced
        '
        Me.pnlBasicAdvanced.BackColor = System.Drawing.Color.White
        Me.pnlBasicAdvanced.Controls.Add(Me.grpBasicAdvance)
        Me.pnlBasicAdvanced.Location = New System.Drawing.Point(684, 5)
        Me.pnlBasicAdvanced.Name = "pnlBasicAdvanced"
        Me.pnlBasicAdvanced.Size = New System.Drawing.Size(612, 277)
        Me.pnlBasicAdvanced.TabIndex = 10
        Me.pnlBasicAdvanced.Visible = False
        '
        'grpBasicAdvance
        '
        Me.grpBasicAdvance.Controls.Add(Me.PictureBox2)
        Me.grpBasicAdvance.Controls.Add(Me.lblAdvanceBasicTitle)
        Me.grpBasicAdvance.Controls.Add(Me.lblAdvanceMode)
        Me.grpBasicAdvance.Controls.Add(Me.lblBasicMode)
        Me.grpBasicAdvance.Controls.Add(Me.optBasic)
        Me.grpBasicAdvance.Controls.Add(Me.optAdvanced)
        Me.grpBasicAdvance.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBasicAdvance.Location = New System.Drawing.Point(10, 9)
        Me.grpBasicAdvance.Name = "grpBasicAdvance"
        Me.grpBasicAdvance.Size = New System.Drawing.Size(589, 265)
        Me.grpBasicAdvance.TabIndex = 11
        Me.grpBasicAdvance.TabStop = False
        Me.grpBasicAdvance.Text = "Basic or Advanced Mode"
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(13, 19)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox2.TabIndex = 18
        Me.PictureBox2.TabStop = False
        '
        'lblAdvanceBasicTitle
        '
        Me.lblAdvanceBasicTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdvanceBasicTitle.Location = New System.Drawing.Point(37, 19)
        Me.lblAdvanceBasicTitle.Name = "lblAdvanceBasicTitle"
        Me.lblAdvanceBasicTitle.Size = New System.Drawing.Size(537, 73)
        Me.lblAdvanceBasicTitle.TabIndex = 4
        Me.lblAdvanceBasicTitle.Text = "{0} allows you to hide some of its more advanced features until you are ready to " &
    "use them.  " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "The option you choose below will be applied to all new files.  "
        '
        'lblAdvanceMode
        '
        Me.lblAdvanceMode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdvanceMode.Location = New System.Drawing.Point(148, 175)
        Me.lblAdvanceMode.Name = "lblAdvanceMode"
        Me.lblAdvanceMode.Size = New System.Drawing.Size(423, 87)
        Me.lblAdvanceMode.TabIndex = 3
        Me.lblAdvanceMode.Text = resources.GetString("lblAdvanceMode.Text")
        '
        'lblBasicMode
        '
        Me.lblBasicMode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasicMode.Location = New System.Drawing.Point(148, 95)
        Me.lblBasicMode.Name = "lblBasicMode"
        Me.lblBasicMode.Size = New System.Drawing.Size(426, 72)
        Me.lblBasicMode.TabIndex = 2
        Me.lblBasicMode.Text = resources.GetString("lblBasicMode.Text")
        '
        'pnlCountry
        '
        Me.pnlCountry.BackColor = System.Drawing.Color.White
        Me.pnlCountry.Controls.Add(Me.FlowLayoutPanel1)
        Me.pnlCountry.Controls.Add(Me.grpStages)
        Me.pnlCountry.Controls.Add(Me.grpPhases)
        Me.pnlCountry.Controls.Add(Me.grpSignalTerminology)
        Me.pnlCountry.Controls.Add(Me.grpCostUnit)
        Me.pnlCountry.Controls.Add(Me.grpTrafficModel)
        Me.pnlCountry.Controls.Add(Me.grpDrivingSide)
        Me.pnlCountry.Controls.Add(Me.grpTerminology)
        Me.pnlCountry.Location = New System.Drawing.Point(-2, 2)
        Me.pnlCountry.Name = "pnlCountry"
        Me.pnlCountry.Size = New System.Drawing.Size(623, 277)
        Me.pnlCountry.TabIndex = 3
        Me.pnlCountry.Visible = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.Label1)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnUK)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnUSA)
        Me.FlowLayoutPanel1.Controls.Add(Me.btnChile)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(6, 4)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(577, 42)
        Me.FlowLayoutPanel1.TabIndex = 17
        '
        'btnChile
        '
        Me.btnChile.BackColor = System.Drawing.SystemColors.Control
        Me.btnChile.Location = New System.Drawing.Point(434, 3)
        Me.btnChile.Name = "btnChile"
        Me.btnChile.Size = New System.Drawing.Size(107, 30)
        Me.btnChile.TabIndex = 10
        Me.btnChile.Text = "Chile"
        Me.btnChile.UseVisualStyleBackColor = False
        '
        'grpStages
        '
        Me.grpStages.Controls.Add(Me.radioBtnStagesIDLetters)
        Me.grpStages.Controls.Add(Me.radioBtnStagesIDNumber)
        Me.grpStages.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpStages.Location = New System.Drawing.Point(534, 147)
        Me.grpStages.Margin = New System.Windows.Forms.Padding(0)
        Me.grpStages.Name = "grpStages"
        Me.grpStages.Padding = New System.Windows.Forms.Padding(0)
        Me.grpStages.Size = New System.Drawing.Size(84, 94)
        Me.grpStages.TabIndex = 16
        Me.grpStages.TabStop = False
        Me.grpStages.Text = "Stage"
        '
        'radioBtnStagesIDLetters
        '
        Me.radioBtnStagesIDLetters.AutoSize = True
        Me.radioBtnStagesIDLetters.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnStagesIDLetters.Location = New System.Drawing.Point(3, 19)
        Me.radioBtnStagesIDLetters.Name = "radioBtnStagesIDLetters"
        Me.radioBtnStagesIDLetters.Size = New System.Drawing.Size(59, 17)
        Me.radioBtnStagesIDLetters.TabIndex = 5
        Me.radioBtnStagesIDLetters.TabStop = True
        Me.radioBtnStagesIDLetters.Text = "Letters"
        Me.radioBtnStagesIDLetters.UseVisualStyleBackColor = True
        '
        'radioBtnStagesIDNumber
        '
        Me.radioBtnStagesIDNumber.AutoSize = True
        Me.radioBtnStagesIDNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnStagesIDNumber.Location = New System.Drawing.Point(3, 42)
        Me.radioBtnStagesIDNumber.Name = "radioBtnStagesIDNumber"
        Me.radioBtnStagesIDNumber.Size = New System.Drawing.Size(67, 17)
        Me.radioBtnStagesIDNumber.TabIndex = 4
        Me.radioBtnStagesIDNumber.TabStop = True
        Me.radioBtnStagesIDNumber.Text = "Numbers"
        Me.radioBtnStagesIDNumber.UseVisualStyleBackColor = True
        '
        'grpPhases
        '
        Me.grpPhases.Controls.Add(Me.radioBtnPhaseLetters)
        Me.grpPhases.Controls.Add(Me.radioBtnPhaseNumber)
        Me.grpPhases.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpPhases.Location = New System.Drawing.Point(446, 147)
        Me.grpPhases.Margin = New System.Windows.Forms.Padding(0)
        Me.grpPhases.Name = "grpPhases"
        Me.grpPhases.Padding = New System.Windows.Forms.Padding(0)
        Me.grpPhases.Size = New System.Drawing.Size(87, 94)
        Me.grpPhases.TabIndex = 15
        Me.grpPhases.TabStop = False
        Me.grpPhases.Text = "Phase"
        '
        'radioBtnPhaseLetters
        '
        Me.radioBtnPhaseLetters.AutoSize = True
        Me.radioBtnPhaseLetters.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnPhaseLetters.Location = New System.Drawing.Point(3, 19)
        Me.radioBtnPhaseLetters.Name = "radioBtnPhaseLetters"
        Me.radioBtnPhaseLetters.Size = New System.Drawing.Size(59, 17)
        Me.radioBtnPhaseLetters.TabIndex = 5
        Me.radioBtnPhaseLetters.TabStop = True
        Me.radioBtnPhaseLetters.Text = "Letters"
        Me.radioBtnPhaseLetters.UseVisualStyleBackColor = True
        '
        'radioBtnPhaseNumber
        '
        Me.radioBtnPhaseNumber.AutoSize = True
        Me.radioBtnPhaseNumber.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnPhaseNumber.Location = New System.Drawing.Point(3, 42)
        Me.radioBtnPhaseNumber.Name = "radioBtnPhaseNumber"
        Me.radioBtnPhaseNumber.Size = New System.Drawing.Size(67, 17)
        Me.radioBtnPhaseNumber.TabIndex = 4
        Me.radioBtnPhaseNumber.TabStop = True
        Me.radioBtnPhaseNumber.Text = "Numbers"
        Me.radioBtnPhaseNumber.UseVisualStyleBackColor = True
        '
        'grpSignalTerminology
        '
        Me.grpSignalTerminology.Controls.Add(Me.radioBtnSignalGroupAndStage)
        Me.grpSignalTerminology.Controls.Add(Me.radioBtnPhaseAndStage)
        Me.grpSignalTerminology.Controls.Add(Me.radioBtnSignalGroupAndPhase)
        Me.grpSignalTerminology.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSignalTerminology.Location = New System.Drawing.Point(4, 147)
        Me.grpSignalTerminology.Margin = New System.Windows.Forms.Padding(0)
        Me.grpSignalTerminology.Name = "grpSignalTerminology"
        Me.grpSignalTerminology.Padding = New System.Windows.Forms.Padding(0)
        Me.grpSignalTerminology.Size = New System.Drawing.Size(215, 94)
        Me.grpSignalTerminology.TabIndex = 14
        Me.grpSignalTerminology.TabStop = False
        Me.grpSignalTerminology.Text = "Signal Terminology"
        '
        'radioBtnSignalGroupAndStage
        '
        Me.radioBtnSignalGroupAndStage.AutoSize = True
        Me.radioBtnSignalGroupAndStage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnSignalGroupAndStage.Location = New System.Drawing.Point(3, 66)
        Me.radioBtnSignalGroupAndStage.Name = "radioBtnSignalGroupAndStage"
        Me.radioBtnSignalGroupAndStage.Size = New System.Drawing.Size(145, 17)
        Me.radioBtnSignalGroupAndStage.TabIndex = 4
        Me.radioBtnSignalGroupAndStage.TabStop = True
        Me.radioBtnSignalGroupAndStage.Text = "'Signal Group' and 'Stage'"
        Me.radioBtnSignalGroupAndStage.UseVisualStyleBackColor = True
        '
        'radioBtnPhaseAndStage
        '
        Me.radioBtnPhaseAndStage.AutoSize = True
        Me.radioBtnPhaseAndStage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnPhaseAndStage.Location = New System.Drawing.Point(3, 20)
        Me.radioBtnPhaseAndStage.Name = "radioBtnPhaseAndStage"
        Me.radioBtnPhaseAndStage.Size = New System.Drawing.Size(114, 17)
        Me.radioBtnPhaseAndStage.TabIndex = 3
        Me.radioBtnPhaseAndStage.TabStop = True
        Me.radioBtnPhaseAndStage.Text = "'Phase' and 'Stage'"
        Me.radioBtnPhaseAndStage.UseVisualStyleBackColor = True
        '
        'radioBtnSignalGroupAndPhase
        '
        Me.radioBtnSignalGroupAndPhase.AutoSize = True
        Me.radioBtnSignalGroupAndPhase.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radioBtnSignalGroupAndPhase.Location = New System.Drawing.Point(3, 43)
        Me.radioBtnSignalGroupAndPhase.Name = "radioBtnSignalGroupAndPhase"
        Me.radioBtnSignalGroupAndPhase.Size = New System.Drawing.Size(146, 17)
        Me.radioBtnSignalGroupAndPhase.TabIndex = 2
        Me.radioBtnSignalGroupAndPhase.TabStop = True
        Me.radioBtnSignalGroupAndPhase.Text = "'Signal Group' and 'Phase'"
        Me.radioBtnSignalGroupAndPhase.UseVisualStyleBackColor = True
        '
        'grpCostUnit
        '
        Me.grpCostUnit.Controls.Add(Me.lblCostUnit)
        Me.grpCostUnit.Controls.Add(Me.txtCostUnit)
        Me.grpCostUnit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpCostUnit.Location = New System.Drawing.Point(446, 62)
        Me.grpCostUnit.Name = "grpCostUnit"
        Me.grpCostUnit.Size = New System.Drawing.Size(172, 85)
        Me.grpCostUnit.TabIndex = 13
        Me.grpCostUnit.TabStop = False
        Me.grpCostUnit.Text = "Cost Unit"
        '
        'lblCostUnit
        '
        Me.lblCostUnit.AutoSize = True
        Me.lblCostUnit.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblCostUnit.Location = New System.Drawing.Point(6, 29)
        Me.lblCostUnit.Name = "lblCostUnit"
        Me.lblCostUnit.Size = New System.Drawing.Size(51, 13)
        Me.lblCostUnit.TabIndex = 1
        Me.lblCostUnit.Text = "Cost Unit"
        '
        'txtCostUnit
        '
        Me.txtCostUnit.Location = New System.Drawing.Point(70, 24)
        Me.txtCostUnit.Name = "txtCostUnit"
        Me.txtCostUnit.Size = New System.Drawing.Size(38, 23)
        Me.txtCostUnit.TabIndex = 0
        Me.txtCostUnit.Text = "£"
        '
        'grpTrafficModel
        '
        Me.grpTrafficModel.Controls.Add(Me.chkUseChileanPDM)
        Me.grpTrafficModel.Controls.Add(Me.chkShowTxCValue)
        Me.grpTrafficModel.Controls.Add(Me.chkSCATSSplitTime)
        Me.grpTrafficModel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTrafficModel.Location = New System.Drawing.Point(222, 147)
        Me.grpTrafficModel.Name = "grpTrafficModel"
        Me.grpTrafficModel.Size = New System.Drawing.Size(222, 94)
        Me.grpTrafficModel.TabIndex = 12
        Me.grpTrafficModel.TabStop = False
        Me.grpTrafficModel.Text = "Traffic Model"
        '
        'chkUseChileanPDM
        '
        Me.chkUseChileanPDM.AutoSize = True
        Me.chkUseChileanPDM.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.chkUseChileanPDM.Location = New System.Drawing.Point(6, 66)
        Me.chkUseChileanPDM.Name = "chkUseChileanPDM"
        Me.chkUseChileanPDM.Size = New System.Drawing.Size(182, 17)
        Me.chkUseChileanPDM.TabIndex = 6
        Me.chkUseChileanPDM.Text = "Use Triangular PDM and defaults"
        Me.chkUseChileanPDM.UseVisualStyleBackColor = True
        '
        'chkShowTxCValue
        '
        Me.chkShowTxCValue.AutoSize = True
        Me.chkShowTxCValue.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.chkShowTxCValue.Location = New System.Drawing.Point(6, 44)
        Me.chkShowTxCValue.Name = "chkShowTxCValue"
        Me.chkShowTxCValue.Size = New System.Drawing.Size(108, 17)
        Me.chkShowTxCValue.TabIndex = 5
        Me.chkShowTxCValue.Text = "Show TxC values"
        Me.chkShowTxCValue.UseVisualStyleBackColor = True
        '
        'chkSCATSSplitTime
        '
        Me.chkSCATSSplitTime.AutoSize = True
        Me.chkSCATSSplitTime.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.chkSCATSSplitTime.Location = New System.Drawing.Point(6, 22)
        Me.chkSCATSSplitTime.Name = "chkSCATSSplitTime"
        Me.chkSCATSSplitTime.Size = New System.Drawing.Size(103, 17)
        Me.chkSCATSSplitTime.TabIndex = 4
        Me.chkSCATSSplitTime.Text = "SCATS split time"
        Me.chkSCATSSplitTime.UseVisualStyleBackColor = True
        '
        'grpDrivingSide
        '
        Me.grpDrivingSide.AutoSize = True
        Me.grpDrivingSide.Controls.Add(Me.PictureBox1)
        Me.grpDrivingSide.Controls.Add(Me.Label2)
        Me.grpDrivingSide.Controls.Add(Me.optLeft)
        Me.grpDrivingSide.Controls.Add(Me.optRight)
        Me.grpDrivingSide.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpDrivingSide.Location = New System.Drawing.Point(4, 62)
        Me.grpDrivingSide.Margin = New System.Windows.Forms.Padding(0)
        Me.grpDrivingSide.Name = "grpDrivingSide"
        Me.grpDrivingSide.Padding = New System.Windows.Forms.Padding(0)
        Me.grpDrivingSide.Size = New System.Drawing.Size(215, 85)
        Me.grpDrivingSide.TabIndex = 11
        Me.grpDrivingSide.TabStop = False
        Me.grpDrivingSide.Text = "Driving Side for new files"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(63, 21)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(84, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(108, 47)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "The driving side can also be set for individual files." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'optLeft
        '
        Me.optLeft.AutoSize = True
        Me.optLeft.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optLeft.Location = New System.Drawing.Point(3, 20)
        Me.optLeft.Name = "optLeft"
        Me.optLeft.Size = New System.Drawing.Size(44, 17)
        Me.optLeft.TabIndex = 2
        Me.optLeft.TabStop = True
        Me.optLeft.Text = "Left"
        Me.optLeft.UseVisualStyleBackColor = True
        '
        'optRight
        '
        Me.optRight.AutoSize = True
        Me.optRight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optRight.Location = New System.Drawing.Point(3, 43)
        Me.optRight.Name = "optRight"
        Me.optRight.Size = New System.Drawing.Size(50, 17)
        Me.optRight.TabIndex = 3
        Me.optRight.TabStop = True
        Me.optRight.Text = "Right"
        Me.optRight.UseVisualStyleBackColor = True
        '
        'grpTerminology
        '
        Me.grpTerminology.Controls.Add(Me.optBritish)
        Me.grpTerminology.Controls.Add(Me.optUS)
        Me.grpTerminology.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpTerminology.Location = New System.Drawing.Point(222, 62)
        Me.grpTerminology.Margin = New System.Windows.Forms.Padding(0)
        Me.grpTerminology.Name = "grpTerminology"
        Me.grpTerminology.Padding = New System.Windows.Forms.Padding(0)
        Me.grpTerminology.Size = New System.Drawing.Size(222, 85)
        Me.grpTerminology.TabIndex = 10
        Me.grpTerminology.TabStop = False
        Me.grpTerminology.Text = "Terminology"
        '
        'optBritish
        '
        Me.optBritish.AutoSize = True
        Me.optBritish.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optBritish.Location = New System.Drawing.Point(3, 19)
        Me.optBritish.Name = "optBritish"
        Me.optBritish.Size = New System.Drawing.Size(180, 17)
        Me.optBritish.TabIndex = 4
        Me.optBritish.TabStop = True
        Me.optBritish.Text = "British (e.g. Junction, Give-way)"
        Me.optBritish.UseVisualStyleBackColor = True
        '
        'optUS
        '
        Me.optUS.AutoSize = True
        Me.optUS.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optUS.Location = New System.Drawing.Point(3, 42)
        Me.optUS.Name = "optUS"
        Me.optUS.Size = New System.Drawing.Size(159, 17)
        Me.optUS.TabIndex = 5
        Me.optUS.TabStop = True
        Me.optUS.Text = "US (e.g. Intersection, Yield)"
        Me.optUS.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnNext.Location = New System.Drawing.Point(453, 11)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(75, 29)
        Me.btnNext.TabIndex = 11
        Me.btnNext.Text = "Next"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnPrev
        '
        Me.btnPrev.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrev.Location = New System.Drawing.Point(372, 11)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.Size = New System.Drawing.Size(75, 29)
        Me.btnPrev.TabIndex = 12
        Me.btnPrev.Text = "Back"
        Me.btnPrev.UseVisualStyleBackColor = True
        '
        'btnFinish
        '
        Me.btnFinish.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnFinish.Location = New System.Drawing.Point(246, 11)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(75, 29)
        Me.btnFinish.TabIndex = 13
        Me.btnFinish.Text = "Finish"
        Me.btnFinish.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "{0} Options"
        '
        'pnlLibraryFiles
        '
        Me.pnlLibraryFiles.BackColor = System.Drawing.Color.White
        Me.pnlLibraryFiles.Controls.Add(Me.GroupBox6)
        Me.pnlLibraryFiles.Controls.Add(Me.GroupBox5)
        Me.pnlLibraryFiles.Location = New System.Drawing.Point(684, 312)
        Me.pnlLibraryFiles.Name = "pnlLibraryFiles"
        Me.pnlLibraryFiles.Size = New System.Drawing.Size(612, 277)
        Me.pnlLibraryFiles.TabIndex = 14
        Me.pnlLibraryFiles.Visible = False
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.PictureBox6)
        Me.GroupBox6.Controls.Add(Me.lblUnitDescription)
        Me.GroupBox6.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox6.Location = New System.Drawing.Point(10, 162)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(589, 102)
        Me.GroupBox6.TabIndex = 14
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Units"
        '
        'PictureBox6
        '
        Me.PictureBox6.Image = CType(resources.GetObject("PictureBox6.Image"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(27, 25)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox6.TabIndex = 20
        Me.PictureBox6.TabStop = False
        '
        'lblUnitDescription
        '
        Me.lblUnitDescription.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnitDescription.Location = New System.Drawing.Point(48, 25)
        Me.lblUnitDescription.Name = "lblUnitDescription"
        Me.lblUnitDescription.Size = New System.Drawing.Size(514, 73)
        Me.lblUnitDescription.TabIndex = 19
        Me.lblUnitDescription.Text = resources.GetString("lblUnitDescription.Text")
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.PictureBox5)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.btnBrowseLibraryFolder)
        Me.GroupBox5.Controls.Add(Me.txtLibraryFiles)
        Me.GroupBox5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox5.Location = New System.Drawing.Point(10, 14)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(589, 151)
        Me.GroupBox5.TabIndex = 13
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Location for User Library Files"
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(25, 21)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox5.TabIndex = 20
        Me.PictureBox5.TabStop = False
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(50, 21)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(533, 85)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = resources.GetString("Label7.Text")
        '
        'btnBrowseLibraryFolder
        '
        Me.btnBrowseLibraryFolder.AutoEllipsis = True
        Me.btnBrowseLibraryFolder.BackColor = System.Drawing.SystemColors.Control
        Me.btnBrowseLibraryFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowseLibraryFolder.Location = New System.Drawing.Point(539, 109)
        Me.btnBrowseLibraryFolder.Name = "btnBrowseLibraryFolder"
        Me.btnBrowseLibraryFolder.Size = New System.Drawing.Size(24, 20)
        Me.btnBrowseLibraryFolder.TabIndex = 4
        Me.btnBrowseLibraryFolder.Text = "..."
        Me.btnBrowseLibraryFolder.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBrowseLibraryFolder.UseVisualStyleBackColor = False
        '
        'txtLibraryFiles
        '
        Me.txtLibraryFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLibraryFiles.Location = New System.Drawing.Point(51, 109)
        Me.txtLibraryFiles.Name = "txtLibraryFiles"
        Me.txtLibraryFiles.ReadOnly = True
        Me.txtLibraryFiles.Size = New System.Drawing.Size(482, 21)
        Me.txtLibraryFiles.TabIndex = 3
        '
        'pnlWelcome
        '
        Me.pnlWelcome.BackColor = System.Drawing.Color.White
        Me.pnlWelcome.Controls.Add(Me.Label15)
        Me.pnlWelcome.Controls.Add(Me.Label14)
        Me.pnlWelcome.Controls.Add(Me.Label13)
        Me.pnlWelcome.Controls.Add(Me.Label10)
        Me.pnlWelcome.Controls.Add(Me.picBoxMainScreenIcon)
        Me.pnlWelcome.Location = New System.Drawing.Point(684, 613)
        Me.pnlWelcome.Name = "pnlWelcome"
        Me.pnlWelcome.Size = New System.Drawing.Size(612, 277)
        Me.pnlWelcome.TabIndex = 15
        Me.pnlWelcome.Visible = False
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(308, 164)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(286, 74)
        Me.Label15.TabIndex = 4
        Me.Label15.Text = "All settings can also be changed at any time from within {0} by using the File>Pre" &
    "ferences screen. "
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(311, 241)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(185, 13)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "Press the 'Next' button to start."
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(308, 67)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(286, 88)
        Me.Label13.TabIndex = 2
        Me.Label13.Text = "Before you start using {0}, please take a moment to review the options on the foll" &
    "owing pages and choose your preferred options."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(307, 33)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(166, 23)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "Welcome to {0}"
        '
        'picBoxMainScreenIcon
        '
        Me.picBoxMainScreenIcon.Image = Global.GuiResources.UiResources.TRANSYT_balls_
        Me.picBoxMainScreenIcon.Location = New System.Drawing.Point(4, 33)
        Me.picBoxMainScreenIcon.Name = "picBoxMainScreenIcon"
        Me.picBoxMainScreenIcon.Size = New System.Drawing.Size(300, 221)
        Me.picBoxMainScreenIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picBoxMainScreenIcon.TabIndex = 0
        Me.picBoxMainScreenIcon.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnNext)
        Me.Panel1.Controls.Add(Me.btnPrev)
        Me.Panel1.Controls.Add(Me.btnFinish)
        Me.Panel1.Location = New System.Drawing.Point(-2, 285)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(623, 52)
        Me.Panel1.TabIndex = 16
        '
        'frmWelcomeWizard
        '
        Me.AcceptButton = Me.btnNext
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(620, 329)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlWelcome)
        Me.Controls.Add(Me.pnlBasicAdvanced)
        Me.Controls.Add(Me.pnlLibraryFiles)
        Me.Controls.Add(Me.pnlCountry)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmWelcomeWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enter App Name Here"
        Me.pnlBasicAdvanced.ResumeLayout(False)
        Me.grpBasicAdvance.ResumeLayout(False)
        Me.grpBasicAdvance.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlCountry.ResumeLayout(False)
        Me.pnlCountry.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.grpStages.ResumeLayout(False)
        Me.grpStages.PerformLayout()
        Me.grpPhases.ResumeLayout(False)
        Me.grpPhases.PerformLayout()
        Me.grpSignalTerminology.ResumeLayout(False)
        Me.grpSignalTerminology.PerformLayout()
        Me.grpCostUnit.ResumeLayout(False)
        Me.grpCostUnit.PerformLayout()
        Me.grpTrafficModel.ResumeLayout(False)
        Me.grpTrafficModel.PerformLayout()
        Me.grpDrivingSide.ResumeLayout(False)
        Me.grpDrivingSide.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTerminology.ResumeLayout(False)
        Me.grpTerminology.PerformLayout()
        Me.pnlLibraryFiles.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlWelcome.ResumeLayout(False)
        Me.pnlWelcome.PerformLayout()
        CType(Me.picBoxMainScreenIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents optBasic As System.Windows.Forms.RadioButton
    Friend WithEvents optAdvanced As System.Windows.Forms.RadioButton
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnUSA As System.Windows.Forms.Button
    Friend WithEvents pnlBasicAdvanced As System.Windows.Forms.Panel
    Friend WithEvents pnlCountry As System.Windows.Forms.Panel
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnPrev As System.Windows.Forms.Button
    Friend WithEvents btnFinish As System.Windows.Forms.Button
    Friend WithEvents grpTerminology As System.Windows.Forms.GroupBox
    Friend WithEvents optBritish As System.Windows.Forms.RadioButton
    Friend WithEvents optUS As System.Windows.Forms.RadioButton
    Friend WithEvents grpDrivingSide As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents optLeft As System.Windows.Forms.RadioButton
    Friend WithEvents optRight As System.Windows.Forms.RadioButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents grpBasicAdvance As System.Windows.Forms.GroupBox
    Friend WithEvents lblAdvanceBasicTitle As System.Windows.Forms.Label
    Friend WithEvents lblAdvanceMode As System.Windows.Forms.Label
    Friend WithEvents lblBasicMode As System.Windows.Forms.Label
    Friend WithEvents pnlLibraryFiles As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents txtLibraryFiles As System.Windows.Forms.TextBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnBrowseLibraryFolder As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents lblUnitDescription As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents pnlWelcome As System.Windows.Forms.Panel
    Friend WithEvents picBoxMainScreenIcon As System.Windows.Forms.PictureBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents grpTrafficModel As System.Windows.Forms.GroupBox
    Friend WithEvents grpSignalTerminology As System.Windows.Forms.GroupBox
    Friend WithEvents radioBtnPhaseAndStage As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnSignalGroupAndPhase As System.Windows.Forms.RadioButton
    Friend WithEvents grpCostUnit As System.Windows.Forms.GroupBox
    Friend WithEvents radioBtnSignalGroupAndStage As System.Windows.Forms.RadioButton
    Friend WithEvents lblCostUnit As System.Windows.Forms.Label
    Friend WithEvents txtCostUnit As System.Windows.Forms.TextBox
    Friend WithEvents chkShowTxCValue As System.Windows.Forms.CheckBox
    Friend WithEvents chkSCATSSplitTime As System.Windows.Forms.CheckBox
    Friend WithEvents grpStages As System.Windows.Forms.GroupBox
    Friend WithEvents radioBtnStagesIDLetters As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnStagesIDNumber As System.Windows.Forms.RadioButton
    Friend WithEvents grpPhases As System.Windows.Forms.GroupBox
    Friend WithEvents radioBtnPhaseLetters As System.Windows.Forms.RadioButton
    Friend WithEvents radioBtnPhaseNumber As System.Windows.Forms.RadioButton
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnChile As System.Windows.Forms.Button
    Friend WithEvents chkUseChileanPDM As System.Windows.Forms.CheckBox
End Class
End Namespace
