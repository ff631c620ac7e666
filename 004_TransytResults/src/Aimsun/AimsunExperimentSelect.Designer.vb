Namespace Aimsun
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AimsunExperimentSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AimsunExperimentSelect))
        Me.comboControlPlan = New System.Windows.Forms.ComboBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.comboCycletimes = New System.Windows.Forms.ComboBox()
        Me.selectExperimentLabel = New System.Windows.Forms.Label()
        Me.selectCycleTimeLabel = New System.Windows.Forms.Label()
        Me.comboExperiment = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.listControllers = New System.Windows.Forms.CheckedListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'comboControlPlan
        '
        Me.comboControlPlan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboControlPlan.Enabled = False
        Me.comboControlPlan.FormattingEnabled = True
        Me.comboControlPlan.Location = New System.Drawing.Point(123, 45)
        Me.comboControlPlan.Name = "comboControlPlan"
        Me.comboControlPlan.Size = New System.Drawing.Size(267, 21)
        Me.comboControlPlan.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Enabled = False
        Me.btnOK.Location = New System.Drawing.Point(225, 282)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 24)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'comboCycletimes
        '
        Me.comboCycletimes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCycletimes.Enabled = False
        Me.comboCycletimes.FormattingEnabled = True
        Me.comboCycletimes.Location = New System.Drawing.Point(245, 72)
        Me.comboCycletimes.Name = "comboCycletimes"
        Me.comboCycletimes.Size = New System.Drawing.Size(145, 21)
        Me.comboCycletimes.TabIndex = 3
        '
        'selectExperimentLabel
        '
        Me.selectExperimentLabel.AutoSize = True
        Me.selectExperimentLabel.Location = New System.Drawing.Point(12, 48)
        Me.selectExperimentLabel.Name = "selectExperimentLabel"
        Me.selectExperimentLabel.Size = New System.Drawing.Size(97, 13)
        Me.selectExperimentLabel.TabIndex = 5
        Me.selectExperimentLabel.Text = "Select Control Plan"
        '
        'selectCycleTimeLabel
        '
        Me.selectCycleTimeLabel.AutoSize = True
        Me.selectCycleTimeLabel.Location = New System.Drawing.Point(12, 76)
        Me.selectCycleTimeLabel.Name = "selectCycleTimeLabel"
        Me.selectCycleTimeLabel.Size = New System.Drawing.Size(124, 13)
        Me.selectCycleTimeLabel.TabIndex = 6
        Me.selectCycleTimeLabel.Text = "Quick Controller Selector"
        '
        'comboExperiment
        '
        Me.comboExperiment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboExperiment.Enabled = False
        Me.comboExperiment.FormattingEnabled = True
        Me.comboExperiment.Location = New System.Drawing.Point(123, 18)
        Me.comboExperiment.Name = "comboExperiment"
        Me.comboExperiment.Size = New System.Drawing.Size(267, 21)
        Me.comboExperiment.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Select Experiment"
        '
        'listControllers
        '
        Me.listControllers.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listControllers.FormattingEnabled = True
        Me.listControllers.Location = New System.Drawing.Point(123, 103)
        Me.listControllers.Name = "listControllers"
        Me.listControllers.Size = New System.Drawing.Size(267, 169)
        Me.listControllers.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Select Controllers"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(306, 282)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(84, 25)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'AimsunExperimentSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(402, 315)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.listControllers)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.comboExperiment)
        Me.Controls.Add(Me.selectCycleTimeLabel)
        Me.Controls.Add(Me.selectExperimentLabel)
        Me.Controls.Add(Me.comboCycletimes)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.comboControlPlan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AimsunExperimentSelect"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "AIMSUN Experiment Select"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents comboControlPlan As System.Windows.Forms.ComboBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents comboCycletimes As System.Windows.Forms.ComboBox
    Friend WithEvents selectExperimentLabel As System.Windows.Forms.Label
    Friend WithEvents selectCycleTimeLabel As System.Windows.Forms.Label
    Friend WithEvents comboExperiment As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents listControllers As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As Button
End Class
End Namespace
