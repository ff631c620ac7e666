Namespace FrameworkGui.Controls.DataGridFileBound
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataGridFileBound
    Inherits FrameworkGui.Controls.DataGrid.DataGrid


    'NOTE: The following procedure is required by the Windows Form Designer
    'Do NOT modify it using the code editor.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Me.ReleaseBindings()
        Try
            If disposing AndAlso Me.components IsNot Nothing Then
                Me.components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do NOT modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me._contextMenuTopLeftHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me._contextMenuRowHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxAddNew = New System.Windows.Forms.ToolStripMenuItem()
        Me._contextMenuColumnHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxAddField = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxDelField = New System.Windows.Forms.ToolStripMenuItem()
        Me._contextMenuRowHeader.SuspendLayout()
        Me._contextMenuColumnHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        '_context_menu_topleft_header
        '
        Me._contextMenuTopLeftHeader.Name = "_context_menu_topleft_header"
        Me._contextMenuTopLeftHeader.Size = New System.Drawing.Size(61, 4)
        '
        '_context_menu_row_header
        '
        Me._contextMenuRowHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxAdd, Me.ctxDel, Me.ToolStripSeparator1, Me.ctxAddNew})
        Me._contextMenuRowHeader.Name = "ContextMenuStrip1"
        Me._contextMenuRowHeader.Size = New System.Drawing.Size(168, 98)
        '
        'ctx_add
        '
        Me.ctxAdd.Name = "ctx_add"
        Me.ctxAdd.Size = New System.Drawing.Size(167, 22)
        Me.ctxAdd.Text = "<<ADD>>"
        '
        'ctx_del
        '
        Me.ctxDel.Name = "ctx_del"
        Me.ctxDel.Size = New System.Drawing.Size(167, 22)
        Me.ctxDel.Text = "<<DEL>>"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(164, 6)
        '
        'ctx_addnew
        '
        Me.ctxAddNew.Name = "ctx_addnew"
        Me.ctxAddNew.Size = New System.Drawing.Size(167, 22)
        Me.ctxAddNew.Text = "<<ADD NEW>>"
        '
        '_context_menu_column_header
        '
        Me._contextMenuColumnHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxAddField, Me.ctxDelField})
        Me._contextMenuColumnHeader.Name = "_context_menu_column_header"
        Me._contextMenuColumnHeader.Size = New System.Drawing.Size(153, 48)
        '
        'ctx_AddField
        '
        Me.ctxAddField.Name = "ctx_AddField"
        Me.ctxAddField.Size = New System.Drawing.Size(152, 22)
        Me.ctxAddField.Text = "Add"
        '
        'ctx_DelField
        '
        Me.ctxDelField.Name = "ctx_DelField"
        Me.ctxDelField.Size = New System.Drawing.Size(152, 22)
        Me.ctxDelField.Text = "<<REMOVE>>"
        '
        'DataGrid_XML
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "DataGrid_XML"
        Me._contextMenuRowHeader.ResumeLayout(False)
        Me._contextMenuColumnHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents _contextMenuTopLeftHeader As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents _contextMenuRowHeader As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctxAddNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _contextMenuColumnHeader As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxAddField As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDelField As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
