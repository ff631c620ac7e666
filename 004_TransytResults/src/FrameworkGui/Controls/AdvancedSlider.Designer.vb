Namespace FrameworkGui.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedSlider
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.labelCaption = New System.Windows.Forms.Label()
        Me.labelValue = New System.Windows.Forms.Label()
        Me.trackBarValue = New ThemedTrackBar()
        CType(Me.trackBarValue, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelCaption
        '
        Me.labelCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelCaption.AutoSize = True
        Me.labelCaption.Location = New System.Drawing.Point(7, 6)
        Me.labelCaption.Name = "labelCaption"
        Me.labelCaption.Size = New System.Drawing.Size(39, 13)
        Me.labelCaption.TabIndex = 7
        Me.labelCaption.Text = "Label1"
        '
        'labelValue
        '
        Me.labelValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelValue.AutoSize = True
        Me.labelValue.Location = New System.Drawing.Point(256, 4)
        Me.labelValue.Name = "labelValue"
        Me.labelValue.Size = New System.Drawing.Size(10, 13)
        Me.labelValue.TabIndex = 8
        Me.labelValue.Text = "-"
        '
        'trackBarValue
        '
        Me.trackBarValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trackBarValue.AutoSize = False
        Me.trackBarValue.Location = New System.Drawing.Point(94, 2)
        Me.trackBarValue.Maximum = 100
        Me.trackBarValue.Name = "trackBarValue"
        Me.trackBarValue.Size = New System.Drawing.Size(156, 20)
        Me.trackBarValue.TabIndex = 6
        Me.trackBarValue.TickFrequency = 10
        '
        'AdvancedSlider
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.labelValue)
        Me.Controls.Add(Me.labelCaption)
        Me.Controls.Add(Me.trackBarValue)
        Me.Name = "AdvancedSlider"
        Me.Size = New System.Drawing.Size(298, 25)
        CType(Me.trackBarValue, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents trackBarValue As ThemedTrackBar
    Friend WithEvents labelCaption As Label
    Friend WithEvents labelValue As Label
End Class
End Namespace
