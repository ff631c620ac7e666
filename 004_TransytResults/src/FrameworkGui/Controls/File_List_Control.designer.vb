Namespace FrameworkGui.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class File_List_Control
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        cleanup()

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
        Me.picOpenFiles = New System.Windows.Forms.PictureBox
        Me.ctxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpenFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCloneFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCloseFile = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.picOpenFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'picOpenFiles
        '
        Me.picOpenFiles.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.picOpenFiles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picOpenFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.picOpenFiles.Location = New System.Drawing.Point(0, 0)
        Me.picOpenFiles.Name = "pic_open_files"
        Me.picOpenFiles.Size = New System.Drawing.Size(446, 91)
        Me.picOpenFiles.TabIndex = 0
        Me.picOpenFiles.TabStop = False
        '
        'ctxMenu
        '
        Me.ctxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpenFolder, Me.mnuCloneFile, Me.mnuCloseFile})
        Me.ctxMenu.Name = "ctx_Menu"
        Me.ctxMenu.Size = New System.Drawing.Size(199, 92)
        '
        'mnu_OpenFolder
        '
        Me.mnuOpenFolder.Name = "mnu_OpenFolder"
        Me.mnuOpenFolder.Size = New System.Drawing.Size(198, 22)
        Me.mnuOpenFolder.Text = "Open Containing Folder"
        '
        'mnu_CloneFile
        '
        Me.mnuCloneFile.Name = "mnu_CloneFile"
        Me.mnuCloneFile.Size = New System.Drawing.Size(198, 22)
        Me.mnuCloneFile.Text = "Copy Into New File"
        '
        'mnu_CloseFile
        '
        Me.mnuCloseFile.Name = "mnu_CloseFile"
        Me.mnuCloseFile.Size = New System.Drawing.Size(198, 22)
        Me.mnuCloseFile.Text = "Close"
        '
        'File_List_Control
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.picOpenFiles)
        Me.Name = "File_List_Control"
        Me.Size = New System.Drawing.Size(446, 91)
        CType(Me.picOpenFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picOpenFiles As System.Windows.Forms.PictureBox
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpenFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCloneFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCloseFile As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
