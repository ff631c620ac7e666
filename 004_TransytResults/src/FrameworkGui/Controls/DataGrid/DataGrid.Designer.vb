Namespace FrameworkGui.Controls.DataGrid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        UnlinkDataFile()
        Try
            If disposing AndAlso components Is Nothing = False Then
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
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me._datagridview = New GridControls.NavigatingDataGridView()
        Me.ctxCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMultiSelected = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEditAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me._refreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.lblMessage = New System.Windows.Forms.Label()
        Me._tooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        CType(Me._datagridview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctxMultiSelected.SuspendLayout()
        Me.SuspendLayout()
        '
        '_datagridview
        '
        Me._datagridview.BackgroundColor = System.Drawing.Color.LightSlateGray
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.DarkGray
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me._datagridview.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me._datagridview.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.Color.DarkGray
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me._datagridview.DefaultCellStyle = DataGridViewCellStyle2
        Me._datagridview.DisableColumnSizing = False
        Me._datagridview.Dock = System.Windows.Forms.DockStyle.Fill
        Me._datagridview.Location = New System.Drawing.Point(0, 0)
        Me._datagridview.Name = "_datagridview"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.DarkGray
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me._datagridview.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me._datagridview.Size = New System.Drawing.Size(448, 320)
        Me._datagridview.TabIndex = 0
        '
        'ctxCopy
        '
        Me.ctxCopy.Name = "ctxCopy"
        Me.ctxCopy.Size = New System.Drawing.Size(150, 22)
        Me.ctxCopy.Text = "Copy All Rows"
        '
        'ctxPaste
        '
        Me.ctxPaste.Name = "ctxPaste"
        Me.ctxPaste.Size = New System.Drawing.Size(150, 22)
        Me.ctxPaste.Text = "Paste All Rows"
        '
        'ctxMultiSelected
        '
        Me.ctxMultiSelected.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopy, Me.mnuPaste, Me.ToolStripSeparator1, Me.mnuEditAll})
        Me.ctxMultiSelected.Name = "ctx_multi_selected"
        Me.ctxMultiSelected.Size = New System.Drawing.Size(153, 98)
        '
        'mnuEditAll
        '
        Me.mnuEditAll.Name = "mnuEditAll"
        Me.mnuEditAll.Size = New System.Drawing.Size(152, 22)
        Me.mnuEditAll.Text = "Edit All"
        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(152, 22)
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Name = "mnuPaste"
        Me.mnuPaste.Size = New System.Drawing.Size(152, 22)
        Me.mnuPaste.Text = "Paste"
        '
        'lblMessage
        '
        Me.lblMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(0, 0)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(448, 320)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "Label1"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMessage.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        'DataGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ContextMenuStrip = Me.ctxMultiSelected
        Me.Controls.Add(Me._datagridview)
        Me.Controls.Add(Me.lblMessage)
        Me.Name = "DataGrid"
        Me.Size = New System.Drawing.Size(448, 320)
        CType(Me._datagridview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctxMultiSelected.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Protected WithEvents _datagridview As GridControls.NavigatingDataGridView
    Friend WithEvents ctxCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents _refreshTimer As System.Windows.Forms.Timer
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents _tooltip As System.Windows.Forms.ToolTip
    Friend WithEvents ctxMultiSelected As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuEditAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
