Namespace FrameworkGui.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XNodeList
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.listbox1 = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'listbox1
        '
        Me.listbox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listbox1.FormattingEnabled = True
        Me.listbox1.IntegralHeight = False
        Me.listbox1.Location = New System.Drawing.Point(0, 0)
        Me.listbox1.Name = "ctl_list_conflicts"
        Me.listbox1.Size = New System.Drawing.Size(150, 150)
        Me.listbox1.TabIndex = 103
        Me.listbox1.Tag = ""
        '
        'XNodeList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.listbox1)
        Me.Name = "XNodeList"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents listbox1 As System.Windows.Forms.ListBox
End Class
End Namespace
