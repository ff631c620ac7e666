Namespace FrameworkGui.Forms.AuditTrail
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmComments_AuditTrail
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
        Me.grpComments = New System.Windows.Forms.GroupBox()
        Me.txtComments = New System.Windows.Forms.TextBox()
        Me.lblComments = New System.Windows.Forms.Label()
        Me.txtEnumerator = New System.Windows.Forms.TextBox()
        Me.lblEnumerator = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.drpStatus = New System.Windows.Forms.ComboBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkPromptOnSaveFile = New System.Windows.Forms.CheckBox()
        Me.grpComments.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpComments
        '
        Me.grpComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpComments.Controls.Add(Me.txtComments)
        Me.grpComments.Controls.Add(Me.lblComments)
        Me.grpComments.Controls.Add(Me.txtEnumerator)
        Me.grpComments.Controls.Add(Me.lblEnumerator)
        Me.grpComments.Controls.Add(Me.lblStatus)
        Me.grpComments.Controls.Add(Me.drpStatus)
        Me.grpComments.Location = New System.Drawing.Point(2, -5)
        Me.grpComments.Name = "grpComments"
        Me.grpComments.Size = New System.Drawing.Size(368, 271)
        Me.grpComments.TabIndex = 0
        Me.grpComments.TabStop = False
        '
        'txtComments
        '
        Me.txtComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComments.Location = New System.Drawing.Point(87, 90)
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(275, 175)
        Me.txtComments.TabIndex = 5
        '
        'lblComments
        '
        Me.lblComments.AutoSize = True
        Me.lblComments.Location = New System.Drawing.Point(14, 90)
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Size = New System.Drawing.Size(61, 13)
        Me.lblComments.TabIndex = 4
        Me.lblComments.Text = "Comments:"
        '
        'txtEnumerator
        '
        Me.txtEnumerator.Location = New System.Drawing.Point(87, 21)
        Me.txtEnumerator.Name = "txtEnumerator"
        Me.txtEnumerator.Size = New System.Drawing.Size(195, 21)
        Me.txtEnumerator.TabIndex = 3
        '
        'lblEnumerator
        '
        Me.lblEnumerator.AutoSize = True
        Me.lblEnumerator.Location = New System.Drawing.Point(14, 24)
        Me.lblEnumerator.Name = "lblEnumerator"
        Me.lblEnumerator.Size = New System.Drawing.Size(33, 13)
        Me.lblEnumerator.TabIndex = 2
        Me.lblEnumerator.Text = "User:"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(14, 51)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(61, 13)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "File Status:"
        '
        'drpStatus
        '
        Me.drpStatus.FormattingEnabled = True
        Me.drpStatus.Location = New System.Drawing.Point(87, 48)
        Me.drpStatus.Name = "drpStatus"
        Me.drpStatus.Size = New System.Drawing.Size(195, 21)
        Me.drpStatus.TabIndex = 0
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnSave.Image = Global.FrameworkGui.Resources.pic_OK
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnSave.Location = New System.Drawing.Point(201, 272)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(83, 41)
        Me.btnSave.TabIndex = 1
        Me.btnSave.Text = "&Save"
        Me.btnSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Image = Global.FrameworkGui.Resources.pic_RedCross
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCancel.Location = New System.Drawing.Point(287, 272)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(83, 41)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chk_prompt_on_save_file
        '
        Me.chkPromptOnSaveFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkPromptOnSaveFile.AutoSize = True
        Me.chkPromptOnSaveFile.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPromptOnSaveFile.Location = New System.Drawing.Point(2, 285)
        Me.chkPromptOnSaveFile.Name = "chk_prompt_on_save_file"
        Me.chkPromptOnSaveFile.Size = New System.Drawing.Size(145, 17)
        Me.chkPromptOnSaveFile.TabIndex = 3
        Me.chkPromptOnSaveFile.Text = "Prompt on each save"
        Me.chkPromptOnSaveFile.UseVisualStyleBackColor = True
        '
        'frmComments_AuditTrail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(375, 325)
        Me.Controls.Add(Me.chkPromptOnSaveFile)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpComments)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(382, 337)
        Me.Name = "frmComments_AuditTrail"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Audit Trail - File Status and Comments"
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.grpComments.ResumeLayout(False)
        Me.grpComments.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpComments As Windows.Forms.GroupBox
    Friend WithEvents txtComments As Windows.Forms.TextBox
    Friend WithEvents lblComments As Windows.Forms.Label
    Friend WithEvents txtEnumerator As Windows.Forms.TextBox
    Friend WithEvents lblEnumerator As Windows.Forms.Label
    Friend WithEvents lblStatus As Windows.Forms.Label
    Friend WithEvents btnSave As Windows.Forms.Button
    Friend WithEvents btnCancel As Windows.Forms.Button
    Protected Friend WithEvents drpStatus As Windows.Forms.ComboBox
    Protected Friend WithEvents chkPromptOnSaveFile As Windows.Forms.CheckBox
End Class
End Namespace
