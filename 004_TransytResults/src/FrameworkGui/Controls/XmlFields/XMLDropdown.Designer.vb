Namespace FrameworkGui.Controls.XmlFields
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLDropdown
    Inherits XMLControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Me._combo = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        '_label
        '
        Me._label.BackColor = System.Drawing.Color.Transparent
        Me._label.Font = New Font("Tahoma", 8.0!, FontStyle.Bold)
        Me._label.Location = New System.Drawing.Point(0, 4)
        Me._label.Size = New System.Drawing.Size(50, 25)
        Me._label.TextAlign = ContentAlignment.TopLeft

        '
        '_combo
        '
        Me._combo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._combo.Enabled = False
        Me._combo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._combo.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._combo.FormattingEnabled = True
        Me._combo.IntegralHeight = False
        Me._combo.Location = New System.Drawing.Point(120, 4)
        Me._combo.Margin = New System.Windows.Forms.Padding(0)
        Me._combo.MaxDropDownItems = 15
        Me._combo.Name = "_combo"
        Me._combo.Size = New System.Drawing.Size(114, 19)
        Me._combo.TabIndex = 0
        '
        'XMLDropdown
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._combo)
        Me.Name = "XMLDropdown"
        Me.Controls.SetChildIndex(Me._label, 0)
        Me.Controls.SetChildIndex(Me._combo, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _combo As System.Windows.Forms.ComboBox

End Class
End Namespace
