Namespace ScatsVolumeImport
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTSCATS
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
        Me._txtPeakStr = New System.Windows.Forms.TextBox()
        Me._txtPeakLen = New System.Windows.Forms.TextBox()
        Me._txtFileDirectory = New System.Windows.Forms.TextBox()
        Me._txtFileFormat = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me._chkExcludeErrorCodes = New System.Windows.Forms.CheckBox()
        Me.lblExplainFilenameFormat = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtDumpFilePath = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_txtPeakStr
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me._txtPeakStr, 5)
        Me._txtPeakStr.Location = New System.Drawing.Point(133, 3)
        Me._txtPeakStr.Name = "_txtPeakStr"
        Me._txtPeakStr.Size = New System.Drawing.Size(248, 20)
        Me._txtPeakStr.TabIndex = 0
        '
        '_txtPeakLen
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me._txtPeakLen, 5)
        Me._txtPeakLen.Location = New System.Drawing.Point(133, 29)
        Me._txtPeakLen.Name = "_txtPeakLen"
        Me._txtPeakLen.Size = New System.Drawing.Size(248, 20)
        Me._txtPeakLen.TabIndex = 1
        '
        '_txtFileDirectory
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me._txtFileDirectory, 4)
        Me._txtFileDirectory.Location = New System.Drawing.Point(133, 75)
        Me._txtFileDirectory.Name = "_txtFileDirectory"
        Me._txtFileDirectory.Size = New System.Drawing.Size(219, 20)
        Me._txtFileDirectory.TabIndex = 2
        '
        '_txtFileFormat
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me._txtFileFormat, 5)
        Me._txtFileFormat.Location = New System.Drawing.Point(133, 102)
        Me._txtFileFormat.Name = "_txtFileFormat"
        Me._txtFileFormat.Size = New System.Drawing.Size(246, 20)
        Me._txtFileFormat.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 26)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Peak Start"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 26)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Peak Length"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 27)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "File Directory"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 26)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Filename Format"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.Image = Global.GuiResources.UiResources.openfolderHS1
        Me.Button1.Location = New System.Drawing.Point(358, 75)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(23, 21)
        Me.Button1.TabIndex = 3
        Me.Button1.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOk.Image = Global.GuiResources.UiResources.OK
        Me.btnOk.Location = New System.Drawing.Point(231, 196)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(72, 43)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "Import"
        Me.btnOk.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.btnCancel, 2)
        Me.btnCancel.Image = Global.GuiResources.UiResources.redcross
        Me.btnCancel.Location = New System.Drawing.Point(309, 196)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 43)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._chkExcludeErrorCodes, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 5, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.Label4, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me._txtFileFormat, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me._txtPeakStr, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._txtFileDirectory, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me._txtPeakLen, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.btnOk, 3, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 4, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.lblExplainFilenameFormat, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.Label5, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.txtDumpFilePath, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.Button2, 5, 7)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 8)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(385, 242)
        Me.TableLayoutPanel1.TabIndex = 11
        '
        '_chkExcludeErrorCodes
        '
        Me._chkExcludeErrorCodes.AutoSize = True
        Me._chkExcludeErrorCodes.Location = New System.Drawing.Point(3, 196)
        Me._chkExcludeErrorCodes.Name = "_chkExcludeErrorCodes"
        Me._chkExcludeErrorCodes.Size = New System.Drawing.Size(124, 30)
        Me._chkExcludeErrorCodes.TabIndex = 5
        Me._chkExcludeErrorCodes.Text = "Exclude error codes" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(otherwise treat as 0)"
        Me._chkExcludeErrorCodes.UseVisualStyleBackColor = True
        '
        'lblExplainFilenameFormat
        '
        Me.lblExplainFilenameFormat.AutoSize = True
        Me.TableLayoutPanel1.SetColumnSpan(Me.lblExplainFilenameFormat, 5)
        Me.lblExplainFilenameFormat.Location = New System.Drawing.Point(133, 125)
        Me.lblExplainFilenameFormat.Name = "lblExplainFilenameFormat"
        Me.lblExplainFilenameFormat.Padding = New System.Windows.Forms.Padding(0, 4, 0, 4)
        Me.lblExplainFilenameFormat.Size = New System.Drawing.Size(249, 21)
        Me.lblExplainFilenameFormat.TabIndex = 12
        Me.lblExplainFilenameFormat.Text = "The '{0}' token will be replaced by the Controller ID." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 20)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Or"
        '
        'txtDumpFilePath
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.txtDumpFilePath, 4)
        Me.txtDumpFilePath.Location = New System.Drawing.Point(133, 169)
        Me.txtDumpFilePath.Name = "txtDumpFilePath"
        Me.txtDumpFilePath.Size = New System.Drawing.Size(219, 20)
        Me.txtDumpFilePath.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(3, 166)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(98, 25)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Dump File Location"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button2
        '
        Me.Button2.Image = Global.GuiResources.UiResources.openfolderHS1
        Me.Button2.Location = New System.Drawing.Point(358, 169)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(23, 21)
        Me.Button2.TabIndex = 16
        Me.Button2.UseVisualStyleBackColor = True
        '
        'frmTSCATS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(399, 257)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmTSCATS"
        Me.Text = "Import SCATS Volume Flow Data"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _txtPeakStr As System.Windows.Forms.TextBox
    Friend WithEvents _txtPeakLen As System.Windows.Forms.TextBox
    Friend WithEvents _txtFileDirectory As System.Windows.Forms.TextBox
    Friend WithEvents _txtFileFormat As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _chkExcludeErrorCodes As System.Windows.Forms.CheckBox
    Friend WithEvents lblExplainFilenameFormat As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtDumpFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
End Namespace
