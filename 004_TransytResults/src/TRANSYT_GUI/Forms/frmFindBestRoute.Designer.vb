Namespace TRANSYT_GUI.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFindBestRoute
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
        Me.grpFrom = New System.Windows.Forms.GroupBox()
        Me.cmdFrom = New System.Windows.Forms.ComboBox()
        Me.txtLocFrom = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtOdFrom = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLinkFrom = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpTo = New System.Windows.Forms.GroupBox()
        Me.cmdTo = New System.Windows.Forms.ComboBox()
        Me.txtLocTo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtOdTo = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtLinkTo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.grpFrom.SuspendLayout()
        Me.grpTo.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpFrom
        '
        Me.grpFrom.Controls.Add(Me.cmdFrom)
        Me.grpFrom.Controls.Add(Me.txtLocFrom)
        Me.grpFrom.Controls.Add(Me.Label3)
        Me.grpFrom.Controls.Add(Me.txtOdFrom)
        Me.grpFrom.Controls.Add(Me.Label2)
        Me.grpFrom.Controls.Add(Me.txtLinkFrom)
        Me.grpFrom.Controls.Add(Me.Label1)
        Me.grpFrom.Location = New System.Drawing.Point(10, 16)
        Me.grpFrom.Name = "grpFrom"
        Me.grpFrom.Size = New System.Drawing.Size(162, 184)
        Me.grpFrom.TabIndex = 0
        Me.grpFrom.TabStop = False
        Me.grpFrom.Text = "From"
        '
        'cmdFrom
        '
        Me.cmdFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmdFrom.FormattingEnabled = True
        Me.cmdFrom.Items.AddRange(New Object() {"Link", "Location"})
        Me.cmdFrom.Location = New System.Drawing.Point(9, 19)
        Me.cmdFrom.Name = "cmdFrom"
        Me.cmdFrom.Size = New System.Drawing.Size(147, 21)
        Me.cmdFrom.TabIndex = 0
        '
        'txtLocFrom
        '
        Me.txtLocFrom.Location = New System.Drawing.Point(9, 151)
        Me.txtLocFrom.Name = "txtLocFrom"
        Me.txtLocFrom.Size = New System.Drawing.Size(147, 20)
        Me.txtLocFrom.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Location:"
        '
        'txtOdFrom
        '
        Me.txtOdFrom.Location = New System.Drawing.Point(9, 114)
        Me.txtOdFrom.Name = "txtOdFrom"
        Me.txtOdFrom.Size = New System.Drawing.Size(147, 20)
        Me.txtOdFrom.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Local Matrix:"
        '
        'txtLinkFrom
        '
        Me.txtLinkFrom.Location = New System.Drawing.Point(9, 76)
        Me.txtLinkFrom.Name = "txtLinkFrom"
        Me.txtLinkFrom.Size = New System.Drawing.Size(147, 20)
        Me.txtLinkFrom.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Link/Traffic Stream:"
        '
        'grpTo
        '
        Me.grpTo.Controls.Add(Me.cmdTo)
        Me.grpTo.Controls.Add(Me.txtLocTo)
        Me.grpTo.Controls.Add(Me.Label4)
        Me.grpTo.Controls.Add(Me.txtOdTo)
        Me.grpTo.Controls.Add(Me.Label5)
        Me.grpTo.Controls.Add(Me.txtLinkTo)
        Me.grpTo.Controls.Add(Me.Label6)
        Me.grpTo.Location = New System.Drawing.Point(178, 16)
        Me.grpTo.Name = "grpTo"
        Me.grpTo.Size = New System.Drawing.Size(162, 184)
        Me.grpTo.TabIndex = 6
        Me.grpTo.TabStop = False
        Me.grpTo.Text = "To"
        '
        'cmdTo
        '
        Me.cmdTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmdTo.FormattingEnabled = True
        Me.cmdTo.Items.AddRange(New Object() {"Link", "Location"})
        Me.cmdTo.Location = New System.Drawing.Point(9, 19)
        Me.cmdTo.Name = "cmdTo"
        Me.cmdTo.Size = New System.Drawing.Size(147, 21)
        Me.cmdTo.TabIndex = 0
        '
        'txtLocTo
        '
        Me.txtLocTo.Location = New System.Drawing.Point(9, 151)
        Me.txtLocTo.Name = "txtLocTo"
        Me.txtLocTo.Size = New System.Drawing.Size(147, 20)
        Me.txtLocTo.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 135)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Location:"
        '
        'txtOdTo
        '
        Me.txtOdTo.Location = New System.Drawing.Point(9, 114)
        Me.txtOdTo.Name = "txtOdTo"
        Me.txtOdTo.Size = New System.Drawing.Size(147, 20)
        Me.txtOdTo.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 98)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(67, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Local Matrix:"
        '
        'txtLinkTo
        '
        Me.txtLinkTo.Location = New System.Drawing.Point(9, 76)
        Me.txtLinkTo.Name = "txtLinkTo"
        Me.txtLinkTo.Size = New System.Drawing.Size(147, 20)
        Me.txtLinkTo.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 60)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(101, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Link/Traffic Stream:"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Image = Global.GuiResources.UiResources.pic_redcross
        Me.cmdCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdCancel.Location = New System.Drawing.Point(238, 206)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(101, 34)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.Image = Global.GuiResources.UiResources.pic_OK
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdOK.Location = New System.Drawing.Point(131, 206)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(101, 34)
        Me.cmdOK.TabIndex = 8
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmFindBestRoute
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(352, 253)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.grpTo)
        Me.Controls.Add(Me.grpFrom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmFindBestRoute"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find Best Route"
        Me.grpFrom.ResumeLayout(False)
        Me.grpFrom.PerformLayout()
        Me.grpTo.ResumeLayout(False)
        Me.grpTo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpFrom As System.Windows.Forms.GroupBox
    Friend WithEvents txtLocFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtOdFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLinkFrom As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdFrom As System.Windows.Forms.ComboBox
    Friend WithEvents grpTo As System.Windows.Forms.GroupBox
    Friend WithEvents cmdTo As System.Windows.Forms.ComboBox
    Friend WithEvents txtLocTo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtOdTo As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLinkTo As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
End Namespace
