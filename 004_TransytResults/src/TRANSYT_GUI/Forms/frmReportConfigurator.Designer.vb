Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportConfigurator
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReportConfigurator))
        Me.btnGenerateReport = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.tabReportControl = New System.Windows.Forms.TabControl()
        Me.tabReportSections = New System.Windows.Forms.TabPage()
        Me.tvReportSections = New System.Windows.Forms.TreeView()
        Me.tabOptions = New System.Windows.Forms.TabPage()
        Me.lvStyles = New System.Windows.Forms.ListView()
        Me.tabLayouts = New System.Windows.Forms.TabPage()
        Me.tlpLayoutManager = New System.Windows.Forms.TableLayoutPanel()
        Me.grpLayoutList = New System.Windows.Forms.GroupBox()
        Me.btnSaveAs = New System.Windows.Forms.Button()
        Me.llblDelete = New System.Windows.Forms.LinkLabel()
        Me.llSetDefault = New System.Windows.Forms.LinkLabel()
        Me.llblRename = New System.Windows.Forms.LinkLabel()
        Me.gdView = New System.Windows.Forms.DataGridView()
        Me.llblSaveLayout = New System.Windows.Forms.LinkLabel()
        Me.llCustomDgViewManager = New System.Windows.Forms.LinkLabel()
        Me.lblLastLayout = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.drpReportLayouts = New System.Windows.Forms.ComboBox()
        Me.tabReportControl.SuspendLayout()
        Me.tabReportSections.SuspendLayout()
        Me.tabOptions.SuspendLayout()
        Me.tabLayouts.SuspendLayout()
        Me.tlpLayoutManager.SuspendLayout()
        Me.grpLayoutList.SuspendLayout()
        CType(Me.gdView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnGenerateReport
        '
        Me.btnGenerateReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGenerateReport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.btnGenerateReport.Image = Global.GuiResources.UiResources.pic_OK
        Me.btnGenerateReport.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnGenerateReport.Location = New System.Drawing.Point(260, 369)
        Me.btnGenerateReport.Name = "btnGenerateReport"
        Me.btnGenerateReport.Size = New System.Drawing.Size(116, 44)
        Me.btnGenerateReport.TabIndex = 1
        Me.btnGenerateReport.Text = "Generate Report"
        Me.btnGenerateReport.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnGenerateReport.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Image = Global.GuiResources.UiResources.redcross
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnClose.Location = New System.Drawing.Point(382, 369)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(70, 44)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'tabReportControl
        '
        Me.tabReportControl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tabReportControl.Controls.Add(Me.tabReportSections)
        Me.tabReportControl.Controls.Add(Me.tabOptions)
        Me.tabReportControl.Controls.Add(Me.tabLayouts)
        Me.tabReportControl.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabReportControl.Location = New System.Drawing.Point(1, 1)
        Me.tabReportControl.Name = "tabReportControl"
        Me.tabReportControl.SelectedIndex = 0
        Me.tabReportControl.Size = New System.Drawing.Size(457, 366)
        Me.tabReportControl.TabIndex = 0
        '
        'tabReportSections
        '
        Me.tabReportSections.BackColor = System.Drawing.Color.Transparent
        Me.tabReportSections.Controls.Add(Me.tvReportSections)
        Me.tabReportSections.Location = New System.Drawing.Point(4, 23)
        Me.tabReportSections.Name = "tabReportSections"
        Me.tabReportSections.Padding = New System.Windows.Forms.Padding(3)
        Me.tabReportSections.Size = New System.Drawing.Size(449, 339)
        Me.tabReportSections.TabIndex = 0
        Me.tabReportSections.Text = "Sections"
        '
        'tvReportSections
        '
        Me.tvReportSections.BackColor = System.Drawing.SystemColors.Window
        Me.tvReportSections.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tvReportSections.CheckBoxes = True
        Me.tvReportSections.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvReportSections.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvReportSections.Location = New System.Drawing.Point(3, 3)
        Me.tvReportSections.Name = "tvReportSections"
        Me.tvReportSections.Size = New System.Drawing.Size(443, 333)
        Me.tvReportSections.TabIndex = 0
        '
        'tabOptions
        '
        Me.tabOptions.BackColor = System.Drawing.Color.Transparent
        Me.tabOptions.Controls.Add(Me.lvStyles)
        Me.tabOptions.Location = New System.Drawing.Point(4, 23)
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.tabOptions.Size = New System.Drawing.Size(449, 339)
        Me.tabOptions.TabIndex = 1
        Me.tabOptions.Text = "Options"
        '
        'lvStyles
        '
        Me.lvStyles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvStyles.CheckBoxes = True
        Me.lvStyles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvStyles.Location = New System.Drawing.Point(7, 6)
        Me.lvStyles.Name = "lvStyles"
        Me.lvStyles.Size = New System.Drawing.Size(434, 317)
        Me.lvStyles.TabIndex = 0
        Me.lvStyles.UseCompatibleStateImageBehavior = False
        Me.lvStyles.View = System.Windows.Forms.View.List
        '
        'tabLayouts
        '
        Me.tabLayouts.BackColor = System.Drawing.Color.Transparent
        Me.tabLayouts.Controls.Add(Me.tlpLayoutManager)
        Me.tabLayouts.Location = New System.Drawing.Point(4, 23)
        Me.tabLayouts.Name = "tabLayouts"
        Me.tabLayouts.Size = New System.Drawing.Size(449, 339)
        Me.tabLayouts.TabIndex = 2
        Me.tabLayouts.Text = "Manage configurations"
        '
        'tlpLayoutManager
        '
        Me.tlpLayoutManager.ColumnCount = 1
        Me.tlpLayoutManager.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLayoutManager.Controls.Add(Me.grpLayoutList, 0, 1)
        Me.tlpLayoutManager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpLayoutManager.Location = New System.Drawing.Point(0, 0)
        Me.tlpLayoutManager.Name = "tlpLayoutManager"
        Me.tlpLayoutManager.RowCount = 2
        Me.tlpLayoutManager.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9.0!))
        Me.tlpLayoutManager.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpLayoutManager.Size = New System.Drawing.Size(449, 339)
        Me.tlpLayoutManager.TabIndex = 7
        '
        'grpLayoutList
        '
        Me.grpLayoutList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLayoutList.Controls.Add(Me.btnSaveAs)
        Me.grpLayoutList.Controls.Add(Me.llblDelete)
        Me.grpLayoutList.Controls.Add(Me.llSetDefault)
        Me.grpLayoutList.Controls.Add(Me.llblRename)
        Me.grpLayoutList.Controls.Add(Me.gdView)
        Me.grpLayoutList.Controls.Add(Me.llblSaveLayout)
        Me.grpLayoutList.Location = New System.Drawing.Point(3, 12)
        Me.grpLayoutList.Name = "grpLayoutList"
        Me.grpLayoutList.Size = New System.Drawing.Size(443, 324)
        Me.grpLayoutList.TabIndex = 11
        Me.grpLayoutList.TabStop = False
        '
        'btnSaveAs
        '
        Me.btnSaveAs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveAs.Location = New System.Drawing.Point(6, 21)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(291, 27)
        Me.btnSaveAs.TabIndex = 17
        Me.btnSaveAs.Text = "Save current settings as a new configuration..."
        Me.btnSaveAs.UseVisualStyleBackColor = True
        '
        'llblDelete
        '
        Me.llblDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblDelete.AutoSize = True
        Me.llblDelete.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblDelete.Location = New System.Drawing.Point(160, 281)
        Me.llblDelete.Name = "llblDelete"
        Me.llblDelete.Size = New System.Drawing.Size(38, 13)
        Me.llblDelete.TabIndex = 14
        Me.llblDelete.TabStop = True
        Me.llblDelete.Text = "Delete"
        '
        'llSetDefault
        '
        Me.llSetDefault.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llSetDefault.AutoSize = True
        Me.llSetDefault.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llSetDefault.Location = New System.Drawing.Point(6, 281)
        Me.llSetDefault.Name = "llSetDefault"
        Me.llSetDefault.Size = New System.Drawing.Size(76, 13)
        Me.llSetDefault.TabIndex = 15
        Me.llSetDefault.TabStop = True
        Me.llSetDefault.Text = "Use as default"
        '
        'llblRename
        '
        Me.llblRename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llblRename.AutoSize = True
        Me.llblRename.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblRename.Location = New System.Drawing.Point(98, 281)
        Me.llblRename.Name = "llblRename"
        Me.llblRename.Size = New System.Drawing.Size(46, 13)
        Me.llblRename.TabIndex = 13
        Me.llblRename.TabStop = True
        Me.llblRename.Text = "Rename"
        '
        'gdView
        '
        Me.gdView.AllowUserToAddRows = False
        Me.gdView.AllowUserToDeleteRows = False
        Me.gdView.AllowUserToOrderColumns = True
        Me.gdView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gdView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.gdView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gdView.Location = New System.Drawing.Point(6, 80)
        Me.gdView.MultiSelect = False
        Me.gdView.Name = "gdView"
        Me.gdView.ReadOnly = True
        Me.gdView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.gdView.Size = New System.Drawing.Size(417, 188)
        Me.gdView.TabIndex = 12
        '
        'llblSaveLayout
        '
        Me.llblSaveLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llblSaveLayout.AutoSize = True
        Me.llblSaveLayout.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblSaveLayout.Location = New System.Drawing.Point(218, 281)
        Me.llblSaveLayout.Name = "llblSaveLayout"
        Me.llblSaveLayout.Size = New System.Drawing.Size(157, 13)
        Me.llblSaveLayout.TabIndex = 5
        Me.llblSaveLayout.TabStop = True
        Me.llblSaveLayout.Text = "Overwrite with current settings"
        '
        'llCustomDgViewManager
        '
        Me.llCustomDgViewManager.AutoSize = True
        Me.llCustomDgViewManager.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llCustomDgViewManager.ForeColor = System.Drawing.Color.Red
        Me.llCustomDgViewManager.LinkColor = System.Drawing.Color.Red
        Me.llCustomDgViewManager.Location = New System.Drawing.Point(155, 396)
        Me.llCustomDgViewManager.Name = "llCustomDgViewManager"
        Me.llCustomDgViewManager.Size = New System.Drawing.Size(109, 13)
        Me.llCustomDgViewManager.TabIndex = 19
        Me.llCustomDgViewManager.TabStop = True
        Me.llCustomDgViewManager.Text = "Custom grid manager"
        Me.llCustomDgViewManager.Visible = False
        '
        'lblLastLayout
        '
        Me.lblLastLayout.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLastLayout.AutoSize = True
        Me.lblLastLayout.Location = New System.Drawing.Point(2, 396)
        Me.lblLastLayout.Name = "lblLastLayout"
        Me.lblLastLayout.Size = New System.Drawing.Size(0, 13)
        Me.lblLastLayout.TabIndex = 8
        Me.lblLastLayout.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.drpReportLayouts)
        Me.Panel1.Location = New System.Drawing.Point(5, 379)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(182, 24)
        Me.Panel1.TabIndex = 9
        '
        'drpReportLayouts
        '
        Me.drpReportLayouts.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.drpReportLayouts.BackColor = System.Drawing.SystemColors.Window
        Me.drpReportLayouts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.drpReportLayouts.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.drpReportLayouts.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.drpReportLayouts.FormattingEnabled = True
        Me.drpReportLayouts.ItemHeight = 13
        Me.drpReportLayouts.Location = New System.Drawing.Point(4, 2)
        Me.drpReportLayouts.Name = "drpReportLayouts"
        Me.drpReportLayouts.Size = New System.Drawing.Size(177, 21)
        Me.drpReportLayouts.TabIndex = 7
        '
        'frmReportConfigurator
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(458, 415)
        Me.Controls.Add(Me.llCustomDgViewManager)
        Me.Controls.Add(Me.tabReportControl)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblLastLayout)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnGenerateReport)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(315, 300)
        Me.Name = "frmReportConfigurator"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Report Configurator"
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.tabReportControl.ResumeLayout(False)
        Me.tabReportSections.ResumeLayout(False)
        Me.tabOptions.ResumeLayout(False)
        Me.tabLayouts.ResumeLayout(False)
        Me.tlpLayoutManager.ResumeLayout(False)
        Me.grpLayoutList.ResumeLayout(False)
        Me.grpLayoutList.PerformLayout()
        CType(Me.gdView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
    Friend WithEvents btnGenerateReport As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents tabReportControl As System.Windows.Forms.TabControl
    Friend WithEvents tabReportSections As System.Windows.Forms.TabPage
    Friend WithEvents tvReportSections As TreeView
    Friend WithEvents tabOptions As System.Windows.Forms.TabPage
    Friend WithEvents lvStyles As ListView
    Friend WithEvents tabLayouts As System.Windows.Forms.TabPage
    Friend WithEvents lblLastLayout As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents drpReportLayouts As System.Windows.Forms.ComboBox
    Friend WithEvents tlpLayoutManager As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents grpLayoutList As System.Windows.Forms.GroupBox
    Friend WithEvents llblSaveLayout As System.Windows.Forms.LinkLabel
    Friend WithEvents llblDelete As System.Windows.Forms.LinkLabel
    Friend WithEvents llSetDefault As System.Windows.Forms.LinkLabel
    Friend WithEvents llblRename As System.Windows.Forms.LinkLabel
    Friend WithEvents gdView As System.Windows.Forms.DataGridView
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    Friend WithEvents llCustomDgViewManager As System.Windows.Forms.LinkLabel
End Class
End Namespace
