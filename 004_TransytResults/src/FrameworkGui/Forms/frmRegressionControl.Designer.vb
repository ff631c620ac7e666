Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegressionControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRegressionControl))
        Me.treeNew = New System.Windows.Forms.TreeView()
        Me.lblNewFiles = New System.Windows.Forms.Label()
        Me.btnDiscover = New System.Windows.Forms.Button()
        Me.btnAddNew = New System.Windows.Forms.Button()
        Me.btnRemoveDud = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDudFiles = New System.Windows.Forms.Label()
        Me.treeDud = New System.Windows.Forms.TreeView()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.txtUpdateFiles = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnFindForUpdate = New System.Windows.Forms.Button()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.lblSelectedFiles = New System.Windows.Forms.Label()
        Me.treeUpdate = New System.Windows.Forms.TreeView()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.TableLayoutPanel8 = New System.Windows.Forms.TableLayoutPanel()
        Me.treeTestResults = New System.Windows.Forms.TreeView()
        Me.btnRunTests = New System.Windows.Forms.Button()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel9 = New System.Windows.Forms.TableLayoutPanel()
        Me.listResults = New System.Windows.Forms.ListBox()
        Me.btnUpdateFile = New System.Windows.Forms.Button()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblDirectory = New System.Windows.Forms.Label()
        Me.TableLayoutPanel7 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.TableLayoutPanel8.SuspendLayout()
        Me.TableLayoutPanel9.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.TableLayoutPanel7.SuspendLayout()
        Me.SuspendLayout()
        '
        'treeNew
        '
        Me.treeNew.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeNew.Location = New System.Drawing.Point(3, 26)
        Me.treeNew.Name = "treeNew"
        Me.treeNew.Size = New System.Drawing.Size(365, 281)
        Me.treeNew.TabIndex = 0
        '
        'lblNewFiles
        '
        Me.lblNewFiles.AutoSize = True
        Me.lblNewFiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblNewFiles.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewFiles.Location = New System.Drawing.Point(3, 0)
        Me.lblNewFiles.Name = "lblNewFiles"
        Me.lblNewFiles.Size = New System.Drawing.Size(365, 23)
        Me.lblNewFiles.TabIndex = 1
        Me.lblNewFiles.Text = "New Files"
        Me.lblNewFiles.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnDiscover
        '
        Me.btnDiscover.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnDiscover.Location = New System.Drawing.Point(3, 3)
        Me.btnDiscover.Name = "btnDiscover"
        Me.btnDiscover.Size = New System.Drawing.Size(775, 26)
        Me.btnDiscover.TabIndex = 2
        Me.btnDiscover.Text = "Discover Situation"
        Me.btnDiscover.UseVisualStyleBackColor = True
        '
        'btnAddNew
        '
        Me.btnAddNew.AutoSize = True
        Me.btnAddNew.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnAddNew.Location = New System.Drawing.Point(3, 339)
        Me.btnAddNew.Name = "btnAddNew"
        Me.btnAddNew.Size = New System.Drawing.Size(365, 23)
        Me.btnAddNew.TabIndex = 3
        Me.btnAddNew.Text = "Add New Files"
        Me.btnAddNew.UseVisualStyleBackColor = True
        '
        'btnRemoveDud
        '
        Me.btnRemoveDud.AutoSize = True
        Me.btnRemoveDud.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnRemoveDud.Location = New System.Drawing.Point(3, 339)
        Me.btnRemoveDud.Name = "btnRemoveDud"
        Me.btnRemoveDud.Size = New System.Drawing.Size(394, 23)
        Me.btnRemoveDud.TabIndex = 4
        Me.btnRemoveDud.Text = "Remove Dud Files"
        Me.btnRemoveDud.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(795, 435)
        Me.TabControl1.TabIndex = 5
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TableLayoutPanel3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(787, 409)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Add/Remove"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.ColumnCount = 1
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.SplitContainer1, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.btnDiscover, 0, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 2
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(781, 403)
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 35)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainer1.Size = New System.Drawing.Size(775, 365)
        Me.SplitContainer1.SplitterDistance = 371
        Me.SplitContainer1.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.treeNew, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnAddNew, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblNewFiles, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(371, 365)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label5.Location = New System.Drawing.Point(3, 310)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(365, 26)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Clicking Add will create test results for the files listed above. These must then " & _
    "be committed into SVN along with the data file."
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.lblDudFiles, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnRemoveDud, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.treeDud, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(400, 365)
        Me.TableLayoutPanel2.TabIndex = 2
        '
        'lblDudFiles
        '
        Me.lblDudFiles.AutoSize = True
        Me.lblDudFiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDudFiles.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDudFiles.Location = New System.Drawing.Point(3, 0)
        Me.lblDudFiles.Name = "lblDudFiles"
        Me.lblDudFiles.Size = New System.Drawing.Size(394, 23)
        Me.lblDudFiles.TabIndex = 2
        Me.lblDudFiles.Text = "Dud Files"
        Me.lblDudFiles.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'treeDud
        '
        Me.treeDud.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeDud.Location = New System.Drawing.Point(3, 26)
        Me.treeDud.Name = "treeDud"
        Me.treeDud.Size = New System.Drawing.Size(394, 281)
        Me.treeDud.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label6.Location = New System.Drawing.Point(3, 310)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(394, 26)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Clicking Remove will delete the results files listed above. Note ensure they are " & _
    "REALLY results you want to get rid of before clicking remove."
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.SplitContainer2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(787, 409)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Update Files"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.TableLayoutPanel4)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TableLayoutPanel5)
        Me.SplitContainer2.Size = New System.Drawing.Size(781, 403)
        Me.SplitContainer2.SplitterDistance = 364
        Me.SplitContainer2.TabIndex = 0
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 1
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.txtUpdateFiles, 0, 1)
        Me.TableLayoutPanel4.Controls.Add(Me.Label3, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.btnFindForUpdate, 0, 2)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 3
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(364, 403)
        Me.TableLayoutPanel4.TabIndex = 1
        '
        'txtUpdateFiles
        '
        Me.txtUpdateFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtUpdateFiles.Location = New System.Drawing.Point(3, 61)
        Me.txtUpdateFiles.Multiline = True
        Me.txtUpdateFiles.Name = "txtUpdateFiles"
        Me.txtUpdateFiles.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtUpdateFiles.Size = New System.Drawing.Size(358, 310)
        Me.txtUpdateFiles.TabIndex = 0
        Me.txtUpdateFiles.WordWrap = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Location = New System.Drawing.Point(3, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(3)
        Me.Label3.Size = New System.Drawing.Size(358, 58)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'btnFindForUpdate
        '
        Me.btnFindForUpdate.AutoSize = True
        Me.btnFindForUpdate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnFindForUpdate.Location = New System.Drawing.Point(3, 377)
        Me.btnFindForUpdate.Name = "btnFindForUpdate"
        Me.btnFindForUpdate.Size = New System.Drawing.Size(358, 23)
        Me.btnFindForUpdate.TabIndex = 2
        Me.btnFindForUpdate.Text = "Find Files"
        Me.btnFindForUpdate.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.Controls.Add(Me.btnUpdate, 0, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.lblSelectedFiles, 0, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.treeUpdate, 0, 1)
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 3
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(413, 403)
        Me.TableLayoutPanel5.TabIndex = 0
        '
        'btnUpdate
        '
        Me.btnUpdate.AutoSize = True
        Me.btnUpdate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnUpdate.Location = New System.Drawing.Point(3, 377)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(407, 23)
        Me.btnUpdate.TabIndex = 4
        Me.btnUpdate.Text = "Update all Files Results"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'lblSelectedFiles
        '
        Me.lblSelectedFiles.AutoSize = True
        Me.lblSelectedFiles.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblSelectedFiles.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedFiles.Location = New System.Drawing.Point(3, 0)
        Me.lblSelectedFiles.Name = "lblSelectedFiles"
        Me.lblSelectedFiles.Size = New System.Drawing.Size(407, 23)
        Me.lblSelectedFiles.TabIndex = 2
        Me.lblSelectedFiles.Text = "Selected Files"
        Me.lblSelectedFiles.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'treeUpdate
        '
        Me.treeUpdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeUpdate.Location = New System.Drawing.Point(3, 26)
        Me.treeUpdate.Name = "treeUpdate"
        Me.treeUpdate.Size = New System.Drawing.Size(407, 345)
        Me.treeUpdate.TabIndex = 3
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.SplitContainer3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(787, 409)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Test Files"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer3.Name = "SplitContainer3"
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.TableLayoutPanel8)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.TableLayoutPanel9)
        Me.SplitContainer3.Size = New System.Drawing.Size(781, 403)
        Me.SplitContainer3.SplitterDistance = 260
        Me.SplitContainer3.TabIndex = 1
        '
        'TableLayoutPanel8
        '
        Me.TableLayoutPanel8.ColumnCount = 1
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.Controls.Add(Me.treeTestResults, 0, 3)
        Me.TableLayoutPanel8.Controls.Add(Me.Label8, 0, 0)
        Me.TableLayoutPanel8.Controls.Add(Me.Label7, 0, 2)
        Me.TableLayoutPanel8.Controls.Add(Me.TableLayoutPanel7, 0, 1)
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.TableLayoutPanel8.RowCount = 5
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel8.Size = New System.Drawing.Size(260, 403)
        Me.TableLayoutPanel8.TabIndex = 1
        '
        'treeTestResults
        '
        Me.treeTestResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeTestResults.Location = New System.Drawing.Point(3, 87)
        Me.treeTestResults.Name = "treeTestResults"
        Me.treeTestResults.Size = New System.Drawing.Size(254, 313)
        Me.treeTestResults.TabIndex = 1
        '
        'btnRunTests
        '
        Me.btnRunTests.AutoSize = True
        Me.btnRunTests.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnRunTests.Location = New System.Drawing.Point(3, 3)
        Me.btnRunTests.Name = "btnRunTests"
        Me.btnRunTests.Size = New System.Drawing.Size(186, 33)
        Me.btnRunTests.TabIndex = 2
        Me.btnRunTests.Text = "Run Tests"
        Me.btnRunTests.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label8.Location = New System.Drawing.Point(3, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(254, 26)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "Clicking Run Tests will run the tests for each of the files selected on the updat" & _
    "e files panel."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label7.Location = New System.Drawing.Point(3, 71)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(254, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Select a file to view its results on the right."
        '
        'TableLayoutPanel9
        '
        Me.TableLayoutPanel9.ColumnCount = 1
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel9.Controls.Add(Me.listResults, 0, 1)
        Me.TableLayoutPanel9.Controls.Add(Me.btnUpdateFile, 0, 2)
        Me.TableLayoutPanel9.Controls.Add(Me.lblFile, 0, 0)
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.TableLayoutPanel9.RowCount = 3
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.58823!))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel9.Size = New System.Drawing.Size(517, 403)
        Me.TableLayoutPanel9.TabIndex = 2
        '
        'listResults
        '
        Me.listResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listResults.FormattingEnabled = True
        Me.listResults.HorizontalScrollbar = True
        Me.listResults.Location = New System.Drawing.Point(3, 23)
        Me.listResults.Name = "listResults"
        Me.listResults.Size = New System.Drawing.Size(511, 335)
        Me.listResults.TabIndex = 0
        '
        'btnUpdateFile
        '
        Me.btnUpdateFile.AutoSize = True
        Me.btnUpdateFile.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnUpdateFile.Location = New System.Drawing.Point(3, 364)
        Me.btnUpdateFile.Name = "btnUpdateFile"
        Me.btnUpdateFile.Size = New System.Drawing.Size(511, 36)
        Me.btnUpdateFile.TabIndex = 1
        Me.btnUpdateFile.Text = "Update Results for this file"
        Me.btnUpdateFile.UseVisualStyleBackColor = True
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblFile.Font = New System.Drawing.Font("Verdana", 9.0!)
        Me.lblFile.Location = New System.Drawing.Point(3, 0)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(511, 14)
        Me.lblFile.TabIndex = 2
        Me.lblFile.Text = "Label9"
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.ColumnCount = 1
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.TabControl1, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.lblDirectory, 0, 0)
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 2
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(801, 470)
        Me.TableLayoutPanel6.TabIndex = 6
        '
        'lblDirectory
        '
        Me.lblDirectory.AutoSize = True
        Me.lblDirectory.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDirectory.Font = New System.Drawing.Font("Verdana", 14.25!)
        Me.lblDirectory.Location = New System.Drawing.Point(3, 0)
        Me.lblDirectory.Name = "lblDirectory"
        Me.lblDirectory.Padding = New System.Windows.Forms.Padding(3)
        Me.lblDirectory.Size = New System.Drawing.Size(795, 29)
        Me.lblDirectory.TabIndex = 6
        Me.lblDirectory.Text = "Label7"
        '
        'TableLayoutPanel7
        '
        Me.TableLayoutPanel7.AutoSize = True
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 71.65354!))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel7.Controls.Add(Me.btnRunTests, 0, 0)
        Me.TableLayoutPanel7.Controls.Add(Me.btnStop, 1, 0)
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel7.Location = New System.Drawing.Point(3, 29)
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.TableLayoutPanel7.RowCount = 1
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel7.Size = New System.Drawing.Size(254, 39)
        Me.TableLayoutPanel7.TabIndex = 6
        '
        'btnStop
        '
        Me.btnStop.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnStop.Location = New System.Drawing.Point(195, 3)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(56, 33)
        Me.btnStop.TabIndex = 3
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'frmRegressionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(801, 470)
        Me.Controls.Add(Me.TableLayoutPanel6)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegressionControl"
        Me.Text = "Regression Control Panel"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.TableLayoutPanel8.ResumeLayout(False)
        Me.TableLayoutPanel8.PerformLayout()
        Me.TableLayoutPanel9.ResumeLayout(False)
        Me.TableLayoutPanel9.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.TableLayoutPanel7.ResumeLayout(False)
        Me.TableLayoutPanel7.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents treeNew As System.Windows.Forms.TreeView
    Friend WithEvents lblNewFiles As System.Windows.Forms.Label
    Friend WithEvents btnDiscover As System.Windows.Forms.Button
    Friend WithEvents btnAddNew As System.Windows.Forms.Button
    Friend WithEvents btnRemoveDud As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDudFiles As System.Windows.Forms.Label
    Friend WithEvents treeDud As System.Windows.Forms.TreeView
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents txtUpdateFiles As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnFindForUpdate As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents lblSelectedFiles As System.Windows.Forms.Label
    Friend WithEvents treeUpdate As System.Windows.Forms.TreeView
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblDirectory As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents treeTestResults As System.Windows.Forms.TreeView
    Friend WithEvents btnRunTests As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel9 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents listResults As System.Windows.Forms.ListBox
    Friend WithEvents btnUpdateFile As System.Windows.Forms.Button
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnStop As System.Windows.Forms.Button
End Class
End Namespace
