Namespace FrameworkGui.Controls.XmlFields
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLTextbox
    Inherits FrameworkGui.Controls.XmlFields.XMLControl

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
        Me.InputBox = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        '_label
        '
        Me._label.BackColor = System.Drawing.Color.Transparent
        Me._label.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
        Me._label.Location = New System.Drawing.Point(0, 4)
        Me._label.Size = New System.Drawing.Size(50, 13)
        Me._label.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'InputBox
        '
        Me.InputBox.AllowDrop = True
        Me.InputBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputBox.Enabled = False
        Me.InputBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputBox.Location = New System.Drawing.Point(124, 0)
        Me.InputBox.Name = "_text"
        Me.InputBox.Size = New System.Drawing.Size(113, 18)
        Me.InputBox.TabIndex = 3
        '
        'XMLTextbox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.InputBox)
        Me.Name = "XMLTextbox"
        Me.Controls.SetChildIndex(Me._label, 0)
        Me.Controls.SetChildIndex(Me.InputBox, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents InputBox As System.Windows.Forms.TextBox

End Class
End Namespace
