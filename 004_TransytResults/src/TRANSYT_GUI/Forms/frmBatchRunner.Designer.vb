Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBatchRunner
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBatchRunner))
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.dgvOutput = New System.Windows.Forms.DataGridView()
        Me.btnSelectfiles = New System.Windows.Forms.Button()
        Me.btnDoBatchRun = New System.Windows.Forms.Button()
        Me.msRunOptions = New System.Windows.Forms.MenuStrip()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveFiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuResults = New System.Windows.Forms.ToolStripMenuItem()
        Me.CycleTimeMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PIunweightedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TotalNetworkDelayToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.HighestDOSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PercentageOfItemsOversaturatedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WithinCapacityToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.dgvOutput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.msRunOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCopy
        '
        Me.btnCopy.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnCopy.AutoSize = True
        Me.btnCopy.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(685, 5)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(96, 30)
        Me.btnCopy.TabIndex = 8
        Me.btnCopy.Text = "Copy Results"
        Me.btnCopy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCopy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'lblProgress
        '
        Me.lblProgress.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblProgress.AutoSize = True
        Me.lblProgress.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.lblProgress.Location = New System.Drawing.Point(177, 13)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(0, 13)
        Me.lblProgress.TabIndex = 7
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.dgvOutput, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnSelectfiles, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnDoBatchRun, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblProgress, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCopy, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 24)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(784, 238)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'dgvOutput
        '
        Me.dgvOutput.AllowUserToAddRows = False
        Me.dgvOutput.AllowUserToDeleteRows = False
        Me.dgvOutput.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TableLayoutPanel1.SetColumnSpan(Me.dgvOutput, 4)
        Me.dgvOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOutput.Location = New System.Drawing.Point(3, 43)
        Me.dgvOutput.Name = "dgvOutput"
        Me.dgvOutput.ReadOnly = True
        Me.dgvOutput.RowHeadersVisible = False
        Me.dgvOutput.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.dgvOutput.Size = New System.Drawing.Size(778, 192)
        Me.dgvOutput.TabIndex = 9
        '
        'btnSelectfiles
        '
        Me.btnSelectfiles.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnSelectfiles.AutoSize = True
        Me.btnSelectfiles.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.btnSelectfiles.Image = Global.GuiResources.UiResources.openfolderHS
        Me.btnSelectfiles.Location = New System.Drawing.Point(3, 5)
        Me.btnSelectfiles.Name = "btnSelectfiles"
        Me.btnSelectfiles.Size = New System.Drawing.Size(86, 29)
        Me.btnSelectfiles.TabIndex = 10
        Me.btnSelectfiles.Text = "Select Files"
        Me.btnSelectfiles.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSelectfiles.UseVisualStyleBackColor = True
        '
        'btnDoBatchRun
        '
        Me.btnDoBatchRun.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.btnDoBatchRun.AutoSize = True
        Me.btnDoBatchRun.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.btnDoBatchRun.Image = Global.GuiResources.UiResources.pic_run
        Me.btnDoBatchRun.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDoBatchRun.Location = New System.Drawing.Point(95, 5)
        Me.btnDoBatchRun.Name = "btnDoBatchRun"
        Me.btnDoBatchRun.Size = New System.Drawing.Size(76, 29)
        Me.btnDoBatchRun.TabIndex = 4
        Me.btnDoBatchRun.Text = "Run Files"
        Me.btnDoBatchRun.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDoBatchRun.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDoBatchRun.UseVisualStyleBackColor = True
        '
        'msRunOptions
        '
        Me.msRunOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.mnuResults})
        Me.msRunOptions.Location = New System.Drawing.Point(0, 0)
        Me.msRunOptions.Name = "msRunOptions"
        Me.msRunOptions.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.msRunOptions.Size = New System.Drawing.Size(784, 24)
        Me.msRunOptions.TabIndex = 1
        Me.msRunOptions.Text = "Select Files"
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSaveFiles})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(61, 20)
        Me.mnuOptions.Text = "Options"
        '
        'mnuSaveFiles
        '
        Me.mnuSaveFiles.CheckOnClick = True
        Me.mnuSaveFiles.Name = "mnuSaveFiles"
        Me.mnuSaveFiles.Size = New System.Drawing.Size(194, 22)
        Me.mnuSaveFiles.Text = "Save files after running"
        '
        'mnuResults
        '
        Me.mnuResults.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CycleTimeMenuItem, Me.PIToolStripMenuItem, Me.PIunweightedToolStripMenuItem, Me.ToolStripSeparator1, Me.TotalNetworkDelayToolStripMenuItem, Me.ToolStripSeparator2, Me.HighestDOSToolStripMenuItem, Me.PercentageOfItemsOversaturatedToolStripMenuItem, Me.WithinCapacityToolStripMenuItem})
        Me.mnuResults.Name = "mnuResults"
        Me.mnuResults.Size = New System.Drawing.Size(83, 20)
        Me.mnuResults.Text = "Result Items"
        '
        'CycleTimeMenuItem
        '
        Me.CycleTimeMenuItem.Checked = True
        Me.CycleTimeMenuItem.CheckOnClick = True
        Me.CycleTimeMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CycleTimeMenuItem.Name = "CycleTimeMenuItem"
        Me.CycleTimeMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.CycleTimeMenuItem.Text = "Cycle Time"
        '
        'PIToolStripMenuItem
        '
        Me.PIToolStripMenuItem.Checked = True
        Me.PIToolStripMenuItem.CheckOnClick = True
        Me.PIToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.PIToolStripMenuItem.Name = "PIToolStripMenuItem"
        Me.PIToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.PIToolStripMenuItem.Text = "PI"
        '
        'PIunweightedToolStripMenuItem
        '
        Me.PIunweightedToolStripMenuItem.CheckOnClick = True
        Me.PIunweightedToolStripMenuItem.Name = "PIunweightedToolStripMenuItem"
        Me.PIunweightedToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.PIunweightedToolStripMenuItem.Text = "PI (unweighted)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(251, 6)
        '
        'TotalNetworkDelayToolStripMenuItem
        '
        Me.TotalNetworkDelayToolStripMenuItem.CheckOnClick = True
        Me.TotalNetworkDelayToolStripMenuItem.Name = "TotalNetworkDelayToolStripMenuItem"
        Me.TotalNetworkDelayToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.TotalNetworkDelayToolStripMenuItem.Text = "Total network delay"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(251, 6)
        '
        'HighestDOSToolStripMenuItem
        '
        Me.HighestDOSToolStripMenuItem.CheckOnClick = True
        Me.HighestDOSToolStripMenuItem.Name = "HighestDOSToolStripMenuItem"
        Me.HighestDOSToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.HighestDOSToolStripMenuItem.Text = "Highest DOS (%)"
        '
        'PercentageOfItemsOversaturatedToolStripMenuItem
        '
        Me.PercentageOfItemsOversaturatedToolStripMenuItem.CheckOnClick = True
        Me.PercentageOfItemsOversaturatedToolStripMenuItem.Name = "PercentageOfItemsOversaturatedToolStripMenuItem"
        Me.PercentageOfItemsOversaturatedToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.PercentageOfItemsOversaturatedToolStripMenuItem.Text = "Percentage of items oversaturated"
        '
        'WithinCapacityToolStripMenuItem
        '
        Me.WithinCapacityToolStripMenuItem.Checked = True
        Me.WithinCapacityToolStripMenuItem.CheckOnClick = True
        Me.WithinCapacityToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WithinCapacityToolStripMenuItem.Name = "WithinCapacityToolStripMenuItem"
        Me.WithinCapacityToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.WithinCapacityToolStripMenuItem.Text = "Within capacity"
        '
        'frmBatchRunner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 262)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.msRunOptions)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainMenuStrip = Me.msRunOptions
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(800, 300)
        Me.Name = "frmBatchRunner"
        Me.ShowIcon = False
        Me.Text = "Run multiple files"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.dgvOutput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.msRunOptions.ResumeLayout(False)
        Me.msRunOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents dgvOutput As System.Windows.Forms.DataGridView
    Friend WithEvents btnDoBatchRun As System.Windows.Forms.Button
    Friend WithEvents btnSelectfiles As System.Windows.Forms.Button
    Friend WithEvents msRunOptions As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveFiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuResults As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CycleTimeMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PIToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PIunweightedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents TotalNetworkDelayToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents HighestDOSToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PercentageOfItemsOversaturatedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents WithinCapacityToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
