Namespace TRANSYTNetcon.Netcon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManageTexts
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
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.llblDelete = New System.Windows.Forms.LinkLabel()
        Me.llblRename = New System.Windows.Forms.LinkLabel()
        Me.llblOverwrite = New System.Windows.Forms.LinkLabel()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.AllowUserToResizeRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(12, 48)
        Me.DataGridView1.Margin = New System.Windows.Forms.Padding(12, 12, 12, 6)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.RowTemplate.Height = 18
        Me.DataGridView1.Size = New System.Drawing.Size(368, 163)
        Me.DataGridView1.TabIndex = 8
        '
        'llblDelete
        '
        Me.llblDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblDelete.AutoSize = True
        Me.llblDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblDelete.Location = New System.Drawing.Point(73, 228)
        Me.llblDelete.Name = "llblDelete"
        Me.llblDelete.Size = New System.Drawing.Size(38, 13)
        Me.llblDelete.TabIndex = 17
        Me.llblDelete.TabStop = True
        Me.llblDelete.Text = "Delete"
        '
        'llblRename
        '
        Me.llblRename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblRename.AutoSize = True
        Me.llblRename.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblRename.Location = New System.Drawing.Point(11, 228)
        Me.llblRename.Name = "llblRename"
        Me.llblRename.Size = New System.Drawing.Size(46, 13)
        Me.llblRename.TabIndex = 16
        Me.llblRename.TabStop = True
        Me.llblRename.Text = "Rename"
        '
        'llblOverwrite
        '
        Me.llblOverwrite.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llblOverwrite.AutoSize = True
        Me.llblOverwrite.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblOverwrite.Location = New System.Drawing.Point(141, 228)
        Me.llblOverwrite.Name = "llblOverwrite"
        Me.llblOverwrite.Size = New System.Drawing.Size(157, 13)
        Me.llblOverwrite.TabIndex = 15
        Me.llblOverwrite.TabStop = True
        Me.llblOverwrite.Text = "Overwrite with current settings"
        '
        'PictureBox4
        '
        Me.PictureBox4.Image = Global.ProjectResources.ResourceAssets.pic_info
        Me.PictureBox4.Location = New System.Drawing.Point(12, 9)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(15, 15)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 26
        Me.PictureBox4.TabStop = False
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(36, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(344, 36)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "These diagram Text Sets are saved in your personal user preferences and can be ap" &
    "plied to any file."
        '
        'frmManageTexts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(396, 250)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.llblDelete)
        Me.Controls.Add(Me.llblRename)
        Me.Controls.Add(Me.llblOverwrite)
        Me.Controls.Add(Me.DataGridView1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmManageTexts"
        Me.Text = "Manage Text Sets"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents llblDelete As System.Windows.Forms.LinkLabel
    Friend WithEvents llblRename As System.Windows.Forms.LinkLabel
    Friend WithEvents llblOverwrite As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
End Namespace
