Option Explicit On
Option Strict On

Namespace ScootImport
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTScoot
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
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._chkUseTRANSYTLinkNames = New System.Windows.Forms.CheckBox()
        Me._txtSCOOTIdChar = New System.Windows.Forms.TextBox()
        Me._txtTRANSYTIdChar = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._txtNumMsgs = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me._txtMessageFile = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me._chkExcludeErrorCodes = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOk.Image = Global.GuiResources.UiResources.OK
        Me.btnOk.Location = New System.Drawing.Point(275, 205)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(72, 43)
        Me.btnOk.TabIndex = 8
        Me.btnOk.Text = "Import"
        Me.btnOk.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Image = Global.GuiResources.UiResources.redcross
        Me.btnCancel.Location = New System.Drawing.Point(353, 205)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 43)
        Me.btnCancel.TabIndex = 9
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(8, 8)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(0, 0)
        Me.TableLayoutPanel1.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(314, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Replace SCOOT Link ID character with character for TRANSYT:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(74, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(109, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "TRANSYT character:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_chkUseTRANSYTLinkNames
        '
        Me._chkUseTRANSYTLinkNames.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._chkUseTRANSYTLinkNames.Location = New System.Drawing.Point(11, 55)
        Me._chkUseTRANSYTLinkNames.Name = "_chkUseTRANSYTLinkNames"
        Me._chkUseTRANSYTLinkNames.Size = New System.Drawing.Size(414, 17)
        Me._chkUseTRANSYTLinkNames.TabIndex = 4
        Me._chkUseTRANSYTLinkNames.Text = "Match SCOOT ID's with TRANSYT Link Names instead of IDs"
        Me._chkUseTRANSYTLinkNames.UseVisualStyleBackColor = True
        '
        '_txtSCOOTIdChar
        '
        Me._txtSCOOTIdChar.Location = New System.Drawing.Point(189, 49)
        Me._txtSCOOTIdChar.Name = "_txtSCOOTIdChar"
        Me._txtSCOOTIdChar.Size = New System.Drawing.Size(120, 20)
        Me._txtSCOOTIdChar.TabIndex = 6
        '
        '_txtTRANSYTIdChar
        '
        Me._txtTRANSYTIdChar.Location = New System.Drawing.Point(189, 71)
        Me._txtTRANSYTIdChar.Name = "_txtTRANSYTIdChar"
        Me._txtTRANSYTIdChar.Size = New System.Drawing.Size(120, 20)
        Me._txtTRANSYTIdChar.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(205, 13)
        Me.Label1.TabIndex = 13
        Me.Label1.Text = "Number of SCOOT Messages to Average:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtNumMsgs
        '
        Me._txtNumMsgs.Location = New System.Drawing.Point(223, 6)
        Me._txtNumMsgs.Name = "_txtNumMsgs"
        Me._txtNumMsgs.Size = New System.Drawing.Size(202, 20)
        Me._txtNumMsgs.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(112, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "SCOOT Message File:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnBrowse
        '
        Me.btnBrowse.Image = Global.GuiResources.UiResources.openfolderHS1
        Me.btnBrowse.Location = New System.Drawing.Point(402, 28)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(23, 21)
        Me.btnBrowse.TabIndex = 3
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        '_txtMessageFile
        '
        Me._txtMessageFile.Location = New System.Drawing.Point(223, 29)
        Me._txtMessageFile.Name = "_txtMessageFile"
        Me._txtMessageFile.Size = New System.Drawing.Size(173, 20)
        Me._txtMessageFile.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(74, 52)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(95, 13)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "SCOOT character:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me._txtTRANSYTIdChar)
        Me.GroupBox1.Controls.Add(Me._txtSCOOTIdChar)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 100)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(413, 99)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Advanced SCOOT ID Matching"
        '
        '_chkExcludeErrorCodes
        '
        Me._chkExcludeErrorCodes.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._chkExcludeErrorCodes.Location = New System.Drawing.Point(11, 78)
        Me._chkExcludeErrorCodes.Name = "_chkExcludeErrorCodes"
        Me._chkExcludeErrorCodes.Size = New System.Drawing.Size(414, 17)
        Me._chkExcludeErrorCodes.TabIndex = 5
        Me._chkExcludeErrorCodes.Text = "Exclude messages with fault status"
        Me._chkExcludeErrorCodes.UseVisualStyleBackColor = True
        '
        'frmTScoot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(433, 260)
        Me.Controls.Add(Me._chkExcludeErrorCodes)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me._chkUseTRANSYTLinkNames)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me._txtMessageFile)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._txtNumMsgs)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmTScoot"
        Me.Text = "Import SCOOT Link Flow Data"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents _txtTRANSYTIdChar As System.Windows.Forms.TextBox
    Friend WithEvents _txtSCOOTIdChar As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _chkUseTRANSYTLinkNames As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _txtNumMsgs As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents _txtMessageFile As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents _chkExcludeErrorCodes As System.Windows.Forms.CheckBox
End Class
End Namespace
