Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileTemplate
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileTemplate))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.btnBrowseFiles = New System.Windows.Forms.Button()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.tabFileLibrary = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.listLibraryfiles = New System.Windows.Forms.ListBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.tabRecentFiles = New System.Windows.Forms.TabPage()
        Me.listRecentFiles = New System.Windows.Forms.ListBox()
        Me.NewFileButton = New System.Windows.Forms.Button()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.lblFilesearch = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.MainTabs.SuspendLayout()
        Me.tabFileLibrary.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRecentFiles.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.AutoSize = True
        Me.cmdOK.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(438, 5)
        Me.cmdOK.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(135, 25)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "Open selected file"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(583, 5)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(5)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(76, 25)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel   "
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'btnBrowseFiles
        '
        Me.btnBrowseFiles.AutoSize = True
        Me.btnBrowseFiles.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.btnBrowseFiles.BackColor = System.Drawing.SystemColors.Control
        Me.btnBrowseFiles.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnBrowseFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnBrowseFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBrowseFiles.Image = CType(resources.GetObject("btnBrowseFiles.Image"), System.Drawing.Image)
        Me.btnBrowseFiles.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBrowseFiles.Location = New System.Drawing.Point(296, 5)
        Me.btnBrowseFiles.Margin = New System.Windows.Forms.Padding(5)
        Me.btnBrowseFiles.Name = "btnBrowseFiles"
        Me.btnBrowseFiles.Size = New System.Drawing.Size(125, 25)
        Me.btnBrowseFiles.TabIndex = 3
        Me.btnBrowseFiles.Text = "Browse for a file..."
        Me.btnBrowseFiles.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBrowseFiles.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnBrowseFiles.UseVisualStyleBackColor = False
        '
        'MainTabs
        '
        Me.MainTabs.Controls.Add(Me.tabFileLibrary)
        Me.MainTabs.Controls.Add(Me.tabRecentFiles)
        Me.MainTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainTabs.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainTabs.Location = New System.Drawing.Point(0, 4)
        Me.MainTabs.Name = "tabs"
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(664, 265)
        Me.MainTabs.TabIndex = 1
        '
        'tabFileLibrary
        '
        Me.tabFileLibrary.Controls.Add(Me.SplitContainer1)
        Me.tabFileLibrary.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabFileLibrary.Location = New System.Drawing.Point(4, 23)
        Me.tabFileLibrary.Name = "tabFileLibrary"
        Me.tabFileLibrary.Padding = New System.Windows.Forms.Padding(3)
        Me.tabFileLibrary.Size = New System.Drawing.Size(656, 238)
        Me.tabFileLibrary.TabIndex = 0
        Me.tabFileLibrary.Text = "  Library Files  "
        Me.tabFileLibrary.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.listLibraryfiles)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PictureBox1)
        Me.SplitContainer1.Size = New System.Drawing.Size(650, 232)
        Me.SplitContainer1.SplitterDistance = 324
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 4
        '
        'listLibraryfiles
        '
        Me.listLibraryfiles.BackColor = System.Drawing.SystemColors.Info
        Me.listLibraryfiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listLibraryfiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listLibraryfiles.FormattingEnabled = True
        Me.listLibraryfiles.IntegralHeight = False
        Me.listLibraryfiles.Location = New System.Drawing.Point(0, 0)
        Me.listLibraryfiles.Name = "listLibraryfiles"
        Me.listLibraryfiles.Size = New System.Drawing.Size(324, 232)
        Me.listLibraryfiles.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(320, 232)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'tabRecentFiles
        '
        Me.tabRecentFiles.Controls.Add(Me.listRecentFiles)
        Me.tabRecentFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabRecentFiles.Location = New System.Drawing.Point(4, 23)
        Me.tabRecentFiles.Name = "tabRecentFiles"
        Me.tabRecentFiles.Padding = New System.Windows.Forms.Padding(3)
        Me.tabRecentFiles.Size = New System.Drawing.Size(656, 238)
        Me.tabRecentFiles.TabIndex = 1
        Me.tabRecentFiles.Text = "  Recent Files  "
        Me.tabRecentFiles.UseVisualStyleBackColor = True
        '
        'listRecentFiles
        '
        Me.listRecentFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listRecentFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listRecentFiles.FormattingEnabled = True
        Me.listRecentFiles.Location = New System.Drawing.Point(3, 3)
        Me.listRecentFiles.Name = "_listRecentFiles"
        Me.listRecentFiles.Size = New System.Drawing.Size(650, 232)
        Me.listRecentFiles.TabIndex = 0
        '
        'NewFileButton
        '
        Me.NewFileButton.AutoSize = True
        Me.NewFileButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.NewFileButton.BackColor = System.Drawing.SystemColors.Control
        Me.NewFileButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.NewFileButton.Dock = System.Windows.Forms.DockStyle.Left
        Me.NewFileButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.NewFileButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NewFileButton.Image = CType(resources.GetObject("cmdNew.Image"), System.Drawing.Image)
        Me.NewFileButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.NewFileButton.Location = New System.Drawing.Point(5, 5)
        Me.NewFileButton.Margin = New System.Windows.Forms.Padding(5)
        Me.NewFileButton.Name = "cmdNew"
        Me.NewFileButton.Size = New System.Drawing.Size(108, 25)
        Me.NewFileButton.TabIndex = 2
        Me.NewFileButton.Text = "Start a new file"
        Me.NewFileButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.NewFileButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.NewFileButton.UseVisualStyleBackColor = False
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilter.Location = New System.Drawing.Point(546, 2)
        Me.txtFilter.Margin = New System.Windows.Forms.Padding(2)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(116, 20)
        Me.txtFilter.TabIndex = 6
        '
        'lblFilesearch
        '
        Me.lblFilesearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFilesearch.AutoSize = True
        Me.lblFilesearch.Font = New System.Drawing.Font("Tahoma", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFilesearch.Location = New System.Drawing.Point(488, 4)
        Me.lblFilesearch.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFilesearch.Name = "lblFilesearch"
        Me.lblFilesearch.Size = New System.Drawing.Size(54, 13)
        Me.lblFilesearch.TabIndex = 7
        Me.lblFilesearch.Text = "File Filter:"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(670, 316)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtFilter)
        Me.Panel1.Controls.Add(Me.lblFilesearch)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(664, 269)
        Me.Panel1.TabIndex = 9
        '
        'Panel2
        '
        Me.Panel2.AutoSize = True
        Me.Panel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Panel2.Controls.Add(Me.MainTabs)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(10, 10, 3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(0, 4, 0, 0)
        Me.Panel2.Size = New System.Drawing.Size(664, 269)
        Me.Panel2.TabIndex = 8
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.ColumnCount = 5
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.cmdCancel, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmdOK, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnBrowseFiles, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.NewFileButton, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 278)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(664, 35)
        Me.TableLayoutPanel2.TabIndex = 9
        '
        'frmFileTemplate
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(670, 316)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(528, 158)
        Me.Name = "frmFileTemplate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Open File"
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.MainTabs.ResumeLayout(False)
        Me.tabFileLibrary.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRecentFiles.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents btnBrowseFiles As System.Windows.Forms.Button
    Friend WithEvents MainTabs As System.Windows.Forms.TabControl
    Friend WithEvents tabFileLibrary As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents listLibraryfiles As System.Windows.Forms.ListBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tabRecentFiles As System.Windows.Forms.TabPage
    Friend WithEvents listRecentFiles As System.Windows.Forms.ListBox
    Friend WithEvents NewFileButton As System.Windows.Forms.Button
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents lblFilesearch As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
End Class
End Namespace
