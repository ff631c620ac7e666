Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTranslator
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.tabs = New System.Windows.Forms.TabControl()
        Me.tabALL = New System.Windows.Forms.TabPage()
        Me.dataGridViewAll = New System.Windows.Forms.DataGridView()
        Me.tabMissing = New System.Windows.Forms.TabPage()
        Me.dataGridViewMissing = New System.Windows.Forms.DataGridView()
        Me.tabActive = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.dataGridViewActiveGathering = New System.Windows.Forms.DataGridView()
        Me.btnResetActive = New System.Windows.Forms.Button()
        Me.tabUnsaved = New System.Windows.Forms.TabPage()
        Me.dataGridViewUnsaved = New System.Windows.Forms.DataGridView()
        Me.tabHidden = New System.Windows.Forms.TabPage()
        Me.dataGridViewHidden = New System.Windows.Forms.DataGridView()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtFilterEnglish = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnClearFilter = New System.Windows.Forms.Button()
        Me.txtFilterTranslation = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnExportStrings = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tabs.SuspendLayout()
        Me.tabALL.SuspendLayout()
        CType(Me.dataGridViewAll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMissing.SuspendLayout()
        CType(Me.dataGridViewMissing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabActive.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.dataGridViewActiveGathering, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabUnsaved.SuspendLayout()
        CType(Me.dataGridViewUnsaved, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabHidden.SuspendLayout()
        CType(Me.dataGridViewHidden, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.tabs, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel4, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(528, 352)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'tabs
        '
        Me.tabs.Controls.Add(Me.tabALL)
        Me.tabs.Controls.Add(Me.tabMissing)
        Me.tabs.Controls.Add(Me.tabActive)
        Me.tabs.Controls.Add(Me.tabUnsaved)
        Me.tabs.Controls.Add(Me.tabHidden)
        Me.tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabs.Location = New System.Drawing.Point(3, 38)
        Me.tabs.Name = "tabs"
        Me.tabs.SelectedIndex = 0
        Me.tabs.Size = New System.Drawing.Size(522, 281)
        Me.tabs.TabIndex = 1
        '
        'tab_ALL
        '
        Me.tabALL.Controls.Add(Me.dataGridViewAll)
        Me.tabALL.Location = New System.Drawing.Point(4, 22)
        Me.tabALL.Name = "tab_ALL"
        Me.tabALL.Padding = New System.Windows.Forms.Padding(3)
        Me.tabALL.Size = New System.Drawing.Size(514, 255)
        Me.tabALL.TabIndex = 0
        Me.tabALL.Text = "All"
        Me.tabALL.UseVisualStyleBackColor = True
        '
        'dataGridViewAll
        '
        Me.dataGridViewAll.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewAll.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewAll.Location = New System.Drawing.Point(3, 3)
        Me.dataGridViewAll.Name = "dataGridViewAll"
        Me.dataGridViewAll.Size = New System.Drawing.Size(508, 249)
        Me.dataGridViewAll.TabIndex = 0
        '
        'tab_Missing
        '
        Me.tabMissing.Controls.Add(Me.dataGridViewMissing)
        Me.tabMissing.Location = New System.Drawing.Point(4, 22)
        Me.tabMissing.Name = "tab_Missing"
        Me.tabMissing.Padding = New System.Windows.Forms.Padding(3)
        Me.tabMissing.Size = New System.Drawing.Size(514, 255)
        Me.tabMissing.TabIndex = 1
        Me.tabMissing.Text = "New / Missing"
        Me.tabMissing.UseVisualStyleBackColor = True
        '
        'dataGridViewMissing
        '
        Me.dataGridViewMissing.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewMissing.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewMissing.Location = New System.Drawing.Point(3, 3)
        Me.dataGridViewMissing.Name = "dataGridViewMissing"
        Me.dataGridViewMissing.Size = New System.Drawing.Size(508, 249)
        Me.dataGridViewMissing.TabIndex = 1
        '
        'tab_Active
        '
        Me.tabActive.Controls.Add(Me.TableLayoutPanel2)
        Me.tabActive.Location = New System.Drawing.Point(4, 22)
        Me.tabActive.Name = "tab_Active"
        Me.tabActive.Padding = New System.Windows.Forms.Padding(3)
        Me.tabActive.Size = New System.Drawing.Size(514, 255)
        Me.tabActive.TabIndex = 2
        Me.tabActive.Text = "Active"
        Me.tabActive.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.dataGridViewActiveGathering, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnResetActive, 0, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(508, 249)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'dataGridViewActiveGathering
        '
        Me.dataGridViewActiveGathering.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewActiveGathering.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewActiveGathering.Location = New System.Drawing.Point(3, 3)
        Me.dataGridViewActiveGathering.Name = "dataGridViewActiveGathering"
        Me.dataGridViewActiveGathering.Size = New System.Drawing.Size(502, 212)
        Me.dataGridViewActiveGathering.TabIndex = 1
        '
        'btnResetActive
        '
        Me.btnResetActive.Location = New System.Drawing.Point(3, 221)
        Me.btnResetActive.Name = "btnResetActive"
        Me.btnResetActive.Size = New System.Drawing.Size(89, 25)
        Me.btnResetActive.TabIndex = 2
        Me.btnResetActive.Text = "Reset"
        Me.btnResetActive.UseVisualStyleBackColor = True
        '
        'tab_Unsaved
        '
        Me.tabUnsaved.Controls.Add(Me.dataGridViewUnsaved)
        Me.tabUnsaved.Location = New System.Drawing.Point(4, 22)
        Me.tabUnsaved.Name = "tab_Unsaved"
        Me.tabUnsaved.Size = New System.Drawing.Size(514, 255)
        Me.tabUnsaved.TabIndex = 4
        Me.tabUnsaved.Text = "Unsaved"
        Me.tabUnsaved.UseVisualStyleBackColor = True
        '
        'dataGridViewUnsaved
        '
        Me.dataGridViewUnsaved.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewUnsaved.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewUnsaved.Location = New System.Drawing.Point(0, 0)
        Me.dataGridViewUnsaved.Name = "dataGridViewUnsaved"
        Me.dataGridViewUnsaved.Size = New System.Drawing.Size(514, 255)
        Me.dataGridViewUnsaved.TabIndex = 2
        '
        'tab_Hidden
        '
        Me.tabHidden.Controls.Add(Me.dataGridViewHidden)
        Me.tabHidden.Location = New System.Drawing.Point(4, 22)
        Me.tabHidden.Name = "tab_Hidden"
        Me.tabHidden.Padding = New System.Windows.Forms.Padding(3)
        Me.tabHidden.Size = New System.Drawing.Size(514, 255)
        Me.tabHidden.TabIndex = 3
        Me.tabHidden.Text = "Hidden / Deleted"
        Me.tabHidden.UseVisualStyleBackColor = True
        '
        'dataGridViewHidden
        '
        Me.dataGridViewHidden.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewHidden.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewHidden.Location = New System.Drawing.Point(3, 3)
        Me.dataGridViewHidden.Name = "dataGridViewHidden"
        Me.dataGridViewHidden.Size = New System.Drawing.Size(508, 249)
        Me.dataGridViewHidden.TabIndex = 1
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 79.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 98.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 81.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label2, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtFilterEnglish, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnClearFilter, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.txtFilterTranslation, 3, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(522, 29)
        Me.TableLayoutPanel3.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label2.Location = New System.Drawing.Point(214, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(92, 29)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Filter Translation:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFilterEnglish
        '
        Me.txtFilterEnglish.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilterEnglish.Location = New System.Drawing.Point(82, 3)
        Me.txtFilterEnglish.Name = "txtFilterEnglish"
        Me.txtFilterEnglish.Size = New System.Drawing.Size(126, 21)
        Me.txtFilterEnglish.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 29)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Filter English:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnClearFilter
        '
        Me.btnClearFilter.Location = New System.Drawing.Point(444, 3)
        Me.btnClearFilter.Name = "btnClearFilter"
        Me.btnClearFilter.Size = New System.Drawing.Size(74, 23)
        Me.btnClearFilter.TabIndex = 0
        Me.btnClearFilter.Text = "Clear Filters"
        Me.btnClearFilter.UseVisualStyleBackColor = True
        '
        'txtFilterTranslation
        '
        Me.txtFilterTranslation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtFilterTranslation.Location = New System.Drawing.Point(312, 3)
        Me.txtFilterTranslation.Name = "txtFilterTranslation"
        Me.txtFilterTranslation.Size = New System.Drawing.Size(126, 21)
        Me.txtFilterTranslation.TabIndex = 2
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 5
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.Button2, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnUpdate, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.Button1, 1, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnSave, 3, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnExportStrings, 4, 0)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 322)
        Me.TableLayoutPanel4.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(528, 30)
        Me.TableLayoutPanel4.TabIndex = 3
        '
        'Button2
        '
        Me.Button2.AutoSize = True
        Me.Button2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Button2.Location = New System.Drawing.Point(125, 3)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(48, 24)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Delete"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.btnUpdate.AutoSize = True
        Me.btnUpdate.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnUpdate.Location = New System.Drawing.Point(3, 3)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(116, 24)
        Me.btnUpdate.TabIndex = 4
        Me.btnUpdate.Text = "Update From Web"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Button1.Location = New System.Drawing.Point(179, 3)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(86, 24)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "View History"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnSave.Location = New System.Drawing.Point(271, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(182, 24)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save To Web"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnExportStrings
        '
        Me.btnExportStrings.AutoSize = True
        Me.btnExportStrings.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnExportStrings.Location = New System.Drawing.Point(464, 3)
        Me.btnExportStrings.Name = "btnExportStrings"
        Me.btnExportStrings.Size = New System.Drawing.Size(61, 24)
        Me.btnExportStrings.TabIndex = 7
        Me.btnExportStrings.Text = "Export"
        Me.btnExportStrings.UseVisualStyleBackColor = True
        '
        'frmTranslator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(528, 352)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "frmTranslator"
        Me.Text = "Translator"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.tabs.ResumeLayout(False)
        Me.tabALL.ResumeLayout(False)
        CType(Me.dataGridViewAll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMissing.ResumeLayout(False)
        CType(Me.dataGridViewMissing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabActive.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.dataGridViewActiveGathering, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabUnsaved.ResumeLayout(False)
        CType(Me.dataGridViewUnsaved, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabHidden.ResumeLayout(False)
        CType(Me.dataGridViewHidden, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents dataGridViewAll As System.Windows.Forms.DataGridView
    Friend WithEvents tabs As System.Windows.Forms.TabControl
    Friend WithEvents tabALL As System.Windows.Forms.TabPage
    Friend WithEvents tabMissing As System.Windows.Forms.TabPage
    Friend WithEvents dataGridViewMissing As System.Windows.Forms.DataGridView
    Friend WithEvents tabActive As System.Windows.Forms.TabPage
    Friend WithEvents dataGridViewActiveGathering As System.Windows.Forms.DataGridView
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnResetActive As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnClearFilter As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFilterTranslation As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFilterEnglish As System.Windows.Forms.TextBox
    Friend WithEvents tabHidden As System.Windows.Forms.TabPage
    Friend WithEvents dataGridViewHidden As System.Windows.Forms.DataGridView
    Friend WithEvents tabUnsaved As System.Windows.Forms.TabPage
    Friend WithEvents dataGridViewUnsaved As System.Windows.Forms.DataGridView
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents btnExportStrings As System.Windows.Forms.Button

End Class
End Namespace
