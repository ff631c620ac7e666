Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareFiles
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
        Me.DataGridViewFiles = New System.Windows.Forms.DataGridView()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkOnlyShowDifferences = New System.Windows.Forms.CheckBox()
        Me.cmbFile = New System.Windows.Forms.ComboBox()
        Me.cmbAnalysis = New System.Windows.Forms.ComboBox()
        Me.cmbDemand = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnAddAllAnalysisSets = New System.Windows.Forms.LinkLabel()
        Me.btnAddAllDemandSets = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.chkRunFiles = New System.Windows.Forms.CheckBox()
        Me.btnDelete = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.DataGridViewFiles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridViewFiles
        '
        Me.DataGridViewFiles.AllowUserToAddRows = False
        Me.DataGridViewFiles.AllowUserToDeleteRows = False
        Me.DataGridViewFiles.AllowUserToResizeRows = False
        Me.DataGridViewFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridViewFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridViewFiles.Location = New System.Drawing.Point(3, 141)
        Me.DataGridViewFiles.Name = "DataGridViewFiles"
        Me.DataGridViewFiles.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridViewFiles.Size = New System.Drawing.Size(549, 187)
        Me.DataGridViewFiles.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(412, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(482, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkOnlyShowDifferences
        '
        Me.chkOnlyShowDifferences.AutoSize = True
        Me.chkOnlyShowDifferences.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkOnlyShowDifferences.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOnlyShowDifferences.Location = New System.Drawing.Point(253, 3)
        Me.chkOnlyShowDifferences.Name = "chkOnlyShowDifferences"
        Me.chkOnlyShowDifferences.Padding = New System.Windows.Forms.Padding(0, 0, 20, 0)
        Me.chkOnlyShowDifferences.Size = New System.Drawing.Size(153, 24)
        Me.chkOnlyShowDifferences.TabIndex = 3
        Me.chkOnlyShowDifferences.Text = "Only show differences" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.chkOnlyShowDifferences.UseVisualStyleBackColor = True
        '
        'cmbFile
        '
        Me.cmbFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFile.FormattingEnabled = True
        Me.cmbFile.Location = New System.Drawing.Point(123, 3)
        Me.cmbFile.Name = "cmbFile"
        Me.cmbFile.Size = New System.Drawing.Size(282, 21)
        Me.cmbFile.TabIndex = 4
        '
        'cmbAnalysis
        '
        Me.cmbAnalysis.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbAnalysis.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAnalysis.FormattingEnabled = True
        Me.cmbAnalysis.Location = New System.Drawing.Point(123, 30)
        Me.cmbAnalysis.Name = "cmbAnalysis"
        Me.cmbAnalysis.Size = New System.Drawing.Size(282, 21)
        Me.cmbAnalysis.TabIndex = 5
        '
        'cmbDemand
        '
        Me.cmbDemand.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbDemand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDemand.FormattingEnabled = True
        Me.cmbDemand.Location = New System.Drawing.Point(123, 57)
        Me.cmbDemand.Name = "cmbDemand"
        Me.cmbDemand.Size = New System.Drawing.Size(282, 21)
        Me.cmbDemand.TabIndex = 6
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel2, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.DataGridViewFiles, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TableLayoutPanel3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 36.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(555, 367)
        Me.TableLayoutPanel1.TabIndex = 7
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 4
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.Label3, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbFile, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnAdd, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbAnalysis, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cmbDemand, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnAddAllAnalysisSets, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.btnAddAllDemandSets, 2, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 3)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(549, 81)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Image = Global.FrameworkGui.Resources.pic_Demand_Sets
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Location = New System.Drawing.Point(3, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 27)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "     Demand Set:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Image = Global.FrameworkGui.Resources.pic_Analysis_Sets
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(3, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(105, 27)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "     Analysis Set:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnAdd
        '
        Me.btnAdd.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnAdd.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAdd.Location = New System.Drawing.Point(480, 3)
        Me.btnAdd.Name = "btnAdd"
        Me.TableLayoutPanel2.SetRowSpan(Me.btnAdd, 3)
        Me.btnAdd.Size = New System.Drawing.Size(66, 75)
        Me.btnAdd.TabIndex = 7
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 27)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "     File:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAddAllAnalysisSets
        '
        Me.btnAddAllAnalysisSets.AutoSize = True
        Me.btnAddAllAnalysisSets.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnAddAllAnalysisSets.Location = New System.Drawing.Point(411, 27)
        Me.btnAddAllAnalysisSets.Name = "btnAddAllAnalysisSets"
        Me.btnAddAllAnalysisSets.Size = New System.Drawing.Size(63, 27)
        Me.btnAddAllAnalysisSets.TabIndex = 11
        Me.btnAddAllAnalysisSets.TabStop = True
        Me.btnAddAllAnalysisSets.Text = "Add all Sets"
        Me.btnAddAllAnalysisSets.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnAddAllDemandSets
        '
        Me.btnAddAllDemandSets.AutoSize = True
        Me.btnAddAllDemandSets.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnAddAllDemandSets.Location = New System.Drawing.Point(411, 54)
        Me.btnAddAllDemandSets.Name = "btnAddAllDemandSets"
        Me.btnAddAllDemandSets.Size = New System.Drawing.Size(63, 27)
        Me.btnAddAllDemandSets.TabIndex = 12
        Me.btnAddAllDemandSets.TabStop = True
        Me.btnAddAllDemandSets.Text = "Add all Sets"
        Me.btnAddAllDemandSets.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 129.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.chkRunFiles, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnCancel, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnOK, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.btnDelete, 0, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.chkOnlyShowDifferences, 2, 0)
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(3, 334)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 1
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(549, 30)
        Me.TableLayoutPanel3.TabIndex = 1
        '
        'chkRunFiles
        '
        Me.chkRunFiles.AutoSize = True
        Me.chkRunFiles.Dock = System.Windows.Forms.DockStyle.Right
        Me.chkRunFiles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRunFiles.Location = New System.Drawing.Point(157, 3)
        Me.chkRunFiles.Name = "chkRunFiles"
        Me.chkRunFiles.Padding = New System.Windows.Forms.Padding(0, 0, 20, 0)
        Me.chkRunFiles.Size = New System.Drawing.Size(87, 24)
        Me.chkRunFiles.TabIndex = 5
        Me.chkRunFiles.Text = "Run files"
        Me.chkRunFiles.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.AutoSize = True
        Me.btnDelete.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnDelete.Location = New System.Drawing.Point(3, 0)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(112, 30)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.TabStop = True
        Me.btnDelete.Text = "Remove selected item"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 87)
        Me.Label4.Name = "Label4"
        Me.Label4.Padding = New System.Windows.Forms.Padding(0, 20, 0, 5)
        Me.Label4.Size = New System.Drawing.Size(549, 51)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Select files and/or sets above and use the Add button to add them to the list bel" & _
    "ow.  Then press OK to generate a report comparing the files/sets."
        '
        'frmCompareFiles
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(555, 367)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "frmCompareFiles"
        Me.ShowInTaskbar = False
        Me.Text = "Select files / sets to compare"
        CType(Me.DataGridViewFiles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGridViewFiles As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents chkOnlyShowDifferences As System.Windows.Forms.CheckBox
    Friend WithEvents cmbFile As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAnalysis As System.Windows.Forms.ComboBox
    Friend WithEvents cmbDemand As System.Windows.Forms.ComboBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnAddAllAnalysisSets As System.Windows.Forms.LinkLabel
    Friend WithEvents btnAddAllDemandSets As System.Windows.Forms.LinkLabel
    Friend WithEvents btnDelete As System.Windows.Forms.LinkLabel
    Friend WithEvents chkRunFiles As System.Windows.Forms.CheckBox
End Class
End Namespace
