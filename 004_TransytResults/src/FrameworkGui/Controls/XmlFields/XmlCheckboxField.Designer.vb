Namespace FrameworkGui.Controls.XmlFields
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XmlCheckboxField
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
        Me._check = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        '_label
        '
        Me._label.BackColor = System.Drawing.Color.Transparent
        Me._label.Font = New Font("Tahoma", 8.0!, FontStyle.Bold)
        Me._label.ForeColor = System.Drawing.Color.Navy
        Me._label.Location = New System.Drawing.Point(3, 0)
        Me._label.Size = New System.Drawing.Size(50, 25)
        Me._label.TextAlign = ContentAlignment.TopLeft

        '
        '_check
        '
        Me._check.Enabled = False
        Me._check.Location = New System.Drawing.Point(119, 0)
        Me._check.Name = "_check"
        Me._check.Size = New System.Drawing.Size(16, 20)
        Me._check.TabIndex = 0
        Me._check.UseVisualStyleBackColor = True

        '
        'XmlCheckboxField
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me._check)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "XMLCheckbox"
        Me.Controls.SetChildIndex(Me._label, 0)
        Me.Controls.SetChildIndex(Me._check, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _check As System.Windows.Forms.CheckBox

End Class
End Namespace
