Namespace Dialogues
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TRANED_FlowgroupSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TRANED_FlowgroupSelect))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstFlowGroups = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(136, 69)
        Me.cmdOK.Name = "cmd_OK"
        Me.cmdOK.Size = New System.Drawing.Size(90, 28)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(209, 31)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Select the flow group you would like to import from the TranED 2 File"
        '
        'lstFlowGroups
        '
        Me.lstFlowGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstFlowGroups.FormattingEnabled = True
        Me.lstFlowGroups.Location = New System.Drawing.Point(16, 42)
        Me.lstFlowGroups.Name = "lst_FlowGroups"
        Me.lstFlowGroups.Size = New System.Drawing.Size(207, 21)
        Me.lstFlowGroups.TabIndex = 3
        '
        'TRANED_FlowgroupSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(238, 106)
        Me.Controls.Add(Me.lstFlowGroups)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TRANED_FlowgroupSelect"
        Me.Text = "Select Flow Group"
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lstFlowGroups As System.Windows.Forms.ComboBox
End Class
End Namespace
