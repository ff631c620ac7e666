Namespace MdiLayout
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dockable_Form
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not (Me.Dock = DockStyle.None) Then Me.SetDockState(Nothing, DockStyle.None, -1, False)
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
        Me.ctxUndock = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UndockToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDock = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DockLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FillToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DockRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FillToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DockTopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MiddleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DockBottomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LeftToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MiddleToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DockFillToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxUndock.SuspendLayout()
        Me.ctxDock.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctxUndock
        '
        Me.ctxUndock.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndockToolStripMenuItem})
        Me.ctxUndock.Name = "ContextMenuStrip2"
        Me.ctxUndock.Size = New System.Drawing.Size(121, 26)
        '
        'UndockToolStripMenuItem
        '
        Me.UndockToolStripMenuItem.Name = "UndockToolStripMenuItem"
        Me.UndockToolStripMenuItem.Size = New System.Drawing.Size(120, 22)
        Me.UndockToolStripMenuItem.Text = "Undock"
        '
        'ctxDock
        '
        Me.ctxDock.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DockLeftToolStripMenuItem, Me.DockRightToolStripMenuItem, Me.DockTopToolStripMenuItem, Me.DockBottomToolStripMenuItem, Me.DockFillToolStripMenuItem})
        Me.ctxDock.Name = "ContextMenuStrip1"
        Me.ctxDock.Size = New System.Drawing.Size(153, 136)
        '
        'DockLeftToolStripMenuItem
        '
        Me.DockLeftToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TopToolStripMenuItem, Me.FillToolStripMenuItem, Me.BottomToolStripMenuItem})
        Me.DockLeftToolStripMenuItem.Name = "DockLeftToolStripMenuItem"
        Me.DockLeftToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DockLeftToolStripMenuItem.Text = "Dock Left"
        '
        'TopToolStripMenuItem
        '
        Me.TopToolStripMenuItem.Name = "TopToolStripMenuItem"
        Me.TopToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.TopToolStripMenuItem.Text = "Top"
        '
        'FillToolStripMenuItem
        '
        Me.FillToolStripMenuItem.Name = "FillToolStripMenuItem"
        Me.FillToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.FillToolStripMenuItem.Text = "Fill"
        '
        'BottomToolStripMenuItem
        '
        Me.BottomToolStripMenuItem.Name = "BottomToolStripMenuItem"
        Me.BottomToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.BottomToolStripMenuItem.Text = "Bottom"
        '
        'DockRightToolStripMenuItem
        '
        Me.DockRightToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TopToolStripMenuItem1, Me.FillToolStripMenuItem1, Me.BottomToolStripMenuItem1})
        Me.DockRightToolStripMenuItem.Name = "DockRightToolStripMenuItem"
        Me.DockRightToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DockRightToolStripMenuItem.Text = "Dock Right"
        '
        'TopToolStripMenuItem1
        '
        Me.TopToolStripMenuItem1.Name = "TopToolStripMenuItem1"
        Me.TopToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.TopToolStripMenuItem1.Text = "Top"
        '
        'FillToolStripMenuItem1
        '
        Me.FillToolStripMenuItem1.Name = "FillToolStripMenuItem1"
        Me.FillToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.FillToolStripMenuItem1.Text = "Fill"
        '
        'BottomToolStripMenuItem1
        '
        Me.BottomToolStripMenuItem1.Name = "BottomToolStripMenuItem1"
        Me.BottomToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.BottomToolStripMenuItem1.Text = "Bottom"
        '
        'DockTopToolStripMenuItem
        '
        Me.DockTopToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LeftToolStripMenuItem, Me.MiddleToolStripMenuItem, Me.RightToolStripMenuItem})
        Me.DockTopToolStripMenuItem.Name = "DockTopToolStripMenuItem"
        Me.DockTopToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DockTopToolStripMenuItem.Text = "Dock Top"
        '
        'LeftToolStripMenuItem
        '
        Me.LeftToolStripMenuItem.Name = "LeftToolStripMenuItem"
        Me.LeftToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.LeftToolStripMenuItem.Text = "Left"
        '
        'MiddleToolStripMenuItem
        '
        Me.MiddleToolStripMenuItem.Name = "MiddleToolStripMenuItem"
        Me.MiddleToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.MiddleToolStripMenuItem.Text = "Middle"
        '
        'RightToolStripMenuItem
        '
        Me.RightToolStripMenuItem.Name = "RightToolStripMenuItem"
        Me.RightToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RightToolStripMenuItem.Text = "Right"
        '
        'DockBottomToolStripMenuItem
        '
        Me.DockBottomToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LeftToolStripMenuItem1, Me.MiddleToolStripMenuItem1, Me.RightToolStripMenuItem1})
        Me.DockBottomToolStripMenuItem.Name = "DockBottomToolStripMenuItem"
        Me.DockBottomToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DockBottomToolStripMenuItem.Text = "Dock Bottom"
        '
        'LeftToolStripMenuItem1
        '
        Me.LeftToolStripMenuItem1.Name = "LeftToolStripMenuItem1"
        Me.LeftToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.LeftToolStripMenuItem1.Text = "Left"
        '
        'MiddleToolStripMenuItem1
        '
        Me.MiddleToolStripMenuItem1.Name = "MiddleToolStripMenuItem1"
        Me.MiddleToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.MiddleToolStripMenuItem1.Text = "Middle"
        '
        'RightToolStripMenuItem1
        '
        Me.RightToolStripMenuItem1.Name = "RightToolStripMenuItem1"
        Me.RightToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.RightToolStripMenuItem1.Text = "Right"
        '
        'DockFillToolStripMenuItem
        '
        Me.DockFillToolStripMenuItem.Name = "DockFillToolStripMenuItem"
        Me.DockFillToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.DockFillToolStripMenuItem.Text = "Dock Fill"
        '
        'Dockable_Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "Dockable_Form"
        Me.Text = "Form1"
        Me.ctxUndock.ResumeLayout(False)
        Me.ctxDock.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ctxUndock As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents UndockToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDock As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DockLeftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DockRightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DockTopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DockBottomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DockFillToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FillToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BottomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TopToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FillToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BottomToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LeftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MiddleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LeftToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MiddleToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RightToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
