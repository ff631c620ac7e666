Namespace FrameworkGui.Controls.XmlFields
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then ReleaseReferences()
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
        Me.components = New System.ComponentModel.Container()
        Me._label = New System.Windows.Forms.Label()
        Me._icon = New System.Windows.Forms.PictureBox()
        Me._tooltip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me._icon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_label
        '
        Me._label.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._label.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._label.ForeColor = System.Drawing.Color.DarkBlue
        Me._label.Location = New System.Drawing.Point(0, 0)
        Me._label.Name = "_label"
        Me._label.Size = New System.Drawing.Size(110, 20)
        Me._label.TabIndex = 2
        Me._label.Text = "Label1"
        Me._label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_icon
        '
        Me._icon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._icon.BackColor = System.Drawing.Color.Transparent
        Me._icon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me._icon.Cursor = System.Windows.Forms.Cursors.Hand
        Me._icon.Image = Global.FrameworkGui.Resources.analysis_set_grey
        Me._icon.Location = New System.Drawing.Point(235, 0)
        Me._icon.Name = "_icon"
        Me._icon.Size = New System.Drawing.Size(23, 19)
        Me._icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me._icon.TabIndex = 3
        Me._icon.TabStop = False
        '
        '_tooltip
        '
        Me._tooltip.IsBalloon = True
        Me._tooltip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        '
        'XMLControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me._icon)
        Me.Controls.Add(Me._label)
        Me.Name = "XMLControl"
        Me.Size = New System.Drawing.Size(259, 23)
        CType(Me._icon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _label As System.Windows.Forms.Label
    Friend WithEvents _icon As System.Windows.Forms.PictureBox
    Friend WithEvents _tooltip As System.Windows.Forms.ToolTip
End Class
End Namespace
