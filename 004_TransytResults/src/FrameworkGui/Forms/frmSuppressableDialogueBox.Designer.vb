Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSuppressableDialogueBox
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSuppressableDialogueBox))
		Me.picInfo = New System.Windows.Forms.PictureBox()
		Me.picQuestionmark = New System.Windows.Forms.PictureBox()
		Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.chkDontAskAgain = New System.Windows.Forms.CheckBox()
		Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.cmdYes = New System.Windows.Forms.Button()
		Me.cmdOK = New System.Windows.Forms.Button()
		Me.cmdNo = New System.Windows.Forms.Button()
		Me.btnAlways = New System.Windows.Forms.Button()
		Me.btnNever = New System.Windows.Forms.Button()
		CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picQuestionmark, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.FlowLayoutPanel1.SuspendLayout()
		Me.TableLayoutPanel1.SuspendLayout()
		Me.FlowLayoutPanel2.SuspendLayout()
		Me.TableLayoutPanel2.SuspendLayout()
		Me.SuspendLayout()
		'
		'picInfo
		'
		Me.picInfo.BackColor = System.Drawing.Color.Transparent
		Me.picInfo.Image = CType(Global.FrameworkGui.Resources.pic_BigInfo, System.Drawing.Image)
		Me.picInfo.Location = New System.Drawing.Point(68, 12)
		Me.picInfo.Margin = New System.Windows.Forms.Padding(12)
		Me.picInfo.Name = "picInfo"
		Me.picInfo.Size = New System.Drawing.Size(32, 32)
		Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picInfo.TabIndex = 5
		Me.picInfo.TabStop = False
		Me.picInfo.Visible = False
		'
		'picQuestionmark
		'
		Me.picQuestionmark.BackColor = System.Drawing.Color.Transparent
		Me.picQuestionmark.Image = CType(Global.FrameworkGui.Resources.pic_BigQuestion, System.Drawing.Image)
		Me.picQuestionmark.Location = New System.Drawing.Point(12, 12)
		Me.picQuestionmark.Margin = New System.Windows.Forms.Padding(12)
		Me.picQuestionmark.Name = "picQuestionmark"
		Me.picQuestionmark.Size = New System.Drawing.Size(32, 32)
		Me.picQuestionmark.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picQuestionmark.TabIndex = 2
		Me.picQuestionmark.TabStop = False
		'
		'FlowLayoutPanel1
		'
		Me.FlowLayoutPanel1.AutoSize = True
		Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.FlowLayoutPanel1.Controls.Add(Me.picQuestionmark)
		Me.FlowLayoutPanel1.Controls.Add(Me.picInfo)
		Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
		Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
		Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
		Me.FlowLayoutPanel1.Size = New System.Drawing.Size(112, 56)
		Me.FlowLayoutPanel1.TabIndex = 9
		'
		'Label1
		'
		Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(124, 12)
		Me.Label1.Margin = New System.Windows.Forms.Padding(12, 12, 12, 6)
		Me.Label1.MinimumSize = New System.Drawing.Size(320, 16)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(483, 65)
		Me.Label1.TabIndex = 10
		Me.Label1.Text = resources.GetString("Label1.Text")
		'
		'TableLayoutPanel1
		'
		Me.TableLayoutPanel1.AutoSize = True
		Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel1.ColumnCount = 3
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 507.0!))
		Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
		Me.TableLayoutPanel1.Controls.Add(Me.Label1, 1, 0)
		Me.TableLayoutPanel1.Controls.Add(Me.chkDontAskAgain, 1, 1)
		Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 0)
		Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
		Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
		Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
		Me.TableLayoutPanel1.RowCount = 2
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel1.Size = New System.Drawing.Size(646, 112)
		Me.TableLayoutPanel1.TabIndex = 11
		'
		'chkDontAskAgain
		'
		Me.chkDontAskAgain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkDontAskAgain.AutoSize = True
		Me.chkDontAskAgain.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkDontAskAgain.Location = New System.Drawing.Point(124, 89)
		Me.chkDontAskAgain.Margin = New System.Windows.Forms.Padding(12, 6, 12, 6)
		Me.chkDontAskAgain.MinimumSize = New System.Drawing.Size(333, 17)
		Me.chkDontAskAgain.Name = "chkDontAskAgain"
		Me.chkDontAskAgain.Size = New System.Drawing.Size(483, 17)
		Me.chkDontAskAgain.TabIndex = 11
		Me.chkDontAskAgain.Text = "Don't show this message again (you can reset via the Preferences screen)"
		Me.chkDontAskAgain.UseVisualStyleBackColor = True
		'
		'FlowLayoutPanel2
		'
		Me.FlowLayoutPanel2.AutoSize = True
		Me.FlowLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.FlowLayoutPanel2.Controls.Add(Me.TableLayoutPanel1)
		Me.FlowLayoutPanel2.Controls.Add(Me.TableLayoutPanel2)
		Me.FlowLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.FlowLayoutPanel2.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
		Me.FlowLayoutPanel2.Location = New System.Drawing.Point(0, 0)
		Me.FlowLayoutPanel2.Margin = New System.Windows.Forms.Padding(4)
		Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
		Me.FlowLayoutPanel2.Size = New System.Drawing.Size(647, 157)
		Me.FlowLayoutPanel2.TabIndex = 12
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.AutoSize = True
		Me.TableLayoutPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.TableLayoutPanel2.ColumnCount = 7
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Controls.Add(Me.cmdYes, 1, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.cmdOK, 2, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.btnAlways, 3, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.btnNever, 5, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.cmdNo, 4, 0)
		Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 112)
		Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(0)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 1
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(646, 43)
		Me.TableLayoutPanel2.TabIndex = 13
		'
		'cmdYes
		'
		Me.cmdYes.DialogResult = System.Windows.Forms.DialogResult.Yes
		Me.cmdYes.Location = New System.Drawing.Point(67, 6)
		Me.cmdYes.Margin = New System.Windows.Forms.Padding(12, 6, 12, 12)
		Me.cmdYes.Name = "cmdYes"
		Me.cmdYes.Size = New System.Drawing.Size(83, 25)
		Me.cmdYes.TabIndex = 0
		Me.cmdYes.Text = "Yes"
		Me.cmdYes.UseVisualStyleBackColor = True
		'
		'cmdOK
		'
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdOK.Location = New System.Drawing.Point(174, 6)
		Me.cmdOK.Margin = New System.Windows.Forms.Padding(12, 6, 12, 12)
		Me.cmdOK.Name = "cmdOK"
		Me.cmdOK.Size = New System.Drawing.Size(83, 25)
		Me.cmdOK.TabIndex = 1
		Me.cmdOK.Text = "OK"
		Me.cmdOK.UseVisualStyleBackColor = True
		'
		'cmdNo
		'
		Me.cmdNo.DialogResult = System.Windows.Forms.DialogResult.No
		Me.cmdNo.Location = New System.Drawing.Point(388, 6)
		Me.cmdNo.Margin = New System.Windows.Forms.Padding(12, 6, 12, 12)
		Me.cmdNo.Name = "cmdNo"
		Me.cmdNo.Size = New System.Drawing.Size(83, 25)
		Me.cmdNo.TabIndex = 2
		Me.cmdNo.Text = "No"
		Me.cmdNo.UseVisualStyleBackColor = True
		'
		'btnAlways
		'
		Me.btnAlways.DialogResult = System.Windows.Forms.DialogResult.Yes
		Me.btnAlways.Location = New System.Drawing.Point(281, 6)
		Me.btnAlways.Margin = New System.Windows.Forms.Padding(12, 6, 12, 12)
		Me.btnAlways.Name = "btnAlways"
		Me.btnAlways.Size = New System.Drawing.Size(83, 25)
		Me.btnAlways.TabIndex = 3
		Me.btnAlways.Text = "Always"
		Me.btnAlways.UseVisualStyleBackColor = True
		'
		'btnNever
		'
		Me.btnNever.DialogResult = System.Windows.Forms.DialogResult.Yes
		Me.btnNever.Location = New System.Drawing.Point(495, 6)
		Me.btnNever.Margin = New System.Windows.Forms.Padding(12, 6, 12, 12)
		Me.btnNever.Name = "btnNever"
		Me.btnNever.Size = New System.Drawing.Size(83, 25)
		Me.btnNever.TabIndex = 4
		Me.btnNever.Text = "Never"
		Me.btnNever.UseVisualStyleBackColor = True
		'
		'frmSuppressableDialogueBox
		'
		Me.AcceptButton = Me.cmdYes
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoSize = True
		Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.CancelButton = Me.cmdNo
		Me.ClientSize = New System.Drawing.Size(647, 157)
		Me.Controls.Add(Me.FlowLayoutPanel2)
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Margin = New System.Windows.Forms.Padding(4)
		Me.Name = "frmSuppressableDialogueBox"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "[title]"
		' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
		Me.ControlBox = False
		CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picQuestionmark, System.ComponentModel.ISupportInitialize).EndInit()
		Me.FlowLayoutPanel1.ResumeLayout(False)
		Me.FlowLayoutPanel1.PerformLayout()
		Me.TableLayoutPanel1.ResumeLayout(False)
		Me.TableLayoutPanel1.PerformLayout()
		Me.FlowLayoutPanel2.ResumeLayout(False)
		Me.FlowLayoutPanel2.PerformLayout()
		Me.TableLayoutPanel2.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents picQuestionmark As PictureBox
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents Label1 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents chkDontAskAgain As CheckBox
    Friend WithEvents FlowLayoutPanel2 As FlowLayoutPanel
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents cmdYes As Button
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdNo As Button
    Friend WithEvents btnAlways As Button
    Friend WithEvents btnNever As Button
End Class
End Namespace
