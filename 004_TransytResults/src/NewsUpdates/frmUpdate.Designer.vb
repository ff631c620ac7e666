Namespace NewsUpdates
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdate))
        Me.updateInfo = New NewsUpdates.UpdateInfo
        Me.chkDontShowAgain = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'updateInfo
        '
        Me.updateInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.updateInfo.AutoSize = True
        Me.updateInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.updateInfo.Location = New System.Drawing.Point(0, 0)
        Me.updateInfo.Name = "updateInfo"
        Me.updateInfo.Size = New System.Drawing.Size(468, 371)
        Me.updateInfo.TabIndex = 0
        '
        'chkDontShowAgain
        '
        Me.chkDontShowAgain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDontShowAgain.AutoSize = True
        Me.chkDontShowAgain.BackColor = System.Drawing.Color.Transparent
        Me.chkDontShowAgain.Location = New System.Drawing.Point(4, 377)
        Me.chkDontShowAgain.Name = "chkDontShowAgain"
        Me.chkDontShowAgain.Size = New System.Drawing.Size(108, 17)
        Me.chkDontShowAgain.TabIndex = 1
        Me.chkDontShowAgain.Text = "Don't show again"
        Me.chkDontShowAgain.UseVisualStyleBackColor = False
        '
        'frmUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(468, 395)
        Me.Controls.Add(Me.chkDontShowAgain)
        Me.Controls.Add(Me.updateInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "frmUpdate"
        Me.Text = "News Update"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents updateInfo As NewsUpdates.UpdateInfo
    Friend WithEvents chkDontShowAgain As System.Windows.Forms.CheckBox
End Class
End Namespace
