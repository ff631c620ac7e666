Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommonTemplate
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.fraTips = New System.Windows.Forms.GroupBox()
        Me.lblTips = New System.Windows.Forms.Label()
        Me.fraTips.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTips
        '
        Me.lblTips.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTips.Location = New System.Drawing.Point(3, 16)
        Me.lblTips.Name = "lblTips"
        Me.lblTips.Size = New System.Drawing.Size(421, 41)
        Me.lblTips.TabIndex = 0
        '
        'fraTips
        '
        Me.fraTips.Controls.Add(Me.lblTips)
        Me.fraTips.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.fraTips.Location = New System.Drawing.Point(0, 292)
        Me.fraTips.Name = "fraTips"
        Me.fraTips.Size = New System.Drawing.Size(427, 60)
        Me.fraTips.TabIndex = 1000
        Me.fraTips.TabStop = False
        Me.fraTips.Text = "Tips"
        '
        'frmCommonTemplate
        '
        Me.Controls.Add(Me.fraTips)
        Me.Name = "frmCommonTemplate"
        Me.fraTips.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents fraTips As System.Windows.Forms.GroupBox
    Friend WithEvents lblTips As System.Windows.Forms.Label

End Class
End Namespace
