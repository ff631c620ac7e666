Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopyPasteAll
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
        Me.chkDemandsets = New System.Windows.Forms.RadioButton()
        Me.chkTimeSegments = New System.Windows.Forms.RadioButton()
        Me.chkEverything = New System.Windows.Forms.RadioButton()
        Me.chkCopy = New System.Windows.Forms.RadioButton()
        Me.chkPaste = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout
        Me.GroupBox2.SuspendLayout
        Me.SuspendLayout
        '
        'chkDemandsets
        '
        Me.chkDemandsets.AutoSize = true
        Me.chkDemandsets.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkDemandsets.Location = New System.Drawing.Point(17, 48)
        Me.chkDemandsets.Name = "chkDemandsets"
        Me.chkDemandsets.Size = New System.Drawing.Size(210, 17)
        Me.chkDemandsets.TabIndex = 1
        Me.chkDemandsets.Text = "current time segment, all Demand Sets"
        Me.chkDemandsets.UseVisualStyleBackColor = true
        '
        'chkTimeSegments
        '
        Me.chkTimeSegments.AutoSize = true
        Me.chkTimeSegments.Checked = true
        Me.chkTimeSegments.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkTimeSegments.Location = New System.Drawing.Point(17, 19)
        Me.chkTimeSegments.Name = "chkTimeSegments"
        Me.chkTimeSegments.Size = New System.Drawing.Size(210, 17)
        Me.chkTimeSegments.TabIndex = 2
        Me.chkTimeSegments.TabStop = true
        Me.chkTimeSegments.Text = "current Demand Set, all time segments"
        Me.chkTimeSegments.UseVisualStyleBackColor = true
        '
        'chkEverything
        '
        Me.chkEverything.AutoSize = true
        Me.chkEverything.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkEverything.Location = New System.Drawing.Point(17, 100)
        Me.chkEverything.Name = "chkEverything"
        Me.chkEverything.Size = New System.Drawing.Size(190, 17)
        Me.chkEverything.TabIndex = 3
        Me.chkEverything.Text = "all Demand Sets, all time segments"
        Me.chkEverything.UseVisualStyleBackColor = true
        '
        'chkCopy
        '
        Me.chkCopy.AutoSize = true
        Me.chkCopy.Checked = true
        Me.chkCopy.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkCopy.Location = New System.Drawing.Point(17, 19)
        Me.chkCopy.Name = "chkCopy"
        Me.chkCopy.Size = New System.Drawing.Size(58, 20)
        Me.chkCopy.TabIndex = 1
        Me.chkCopy.TabStop = true
        Me.chkCopy.Text = "Copy"
        Me.chkCopy.UseVisualStyleBackColor = true
        '
        'chkPaste
        '
        Me.chkPaste.AutoSize = true
        Me.chkPaste.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.chkPaste.Location = New System.Drawing.Point(17, 45)
        Me.chkPaste.Name = "chkPaste"
        Me.chkPaste.Size = New System.Drawing.Size(63, 20)
        Me.chkPaste.TabIndex = 3
        Me.chkPaste.Text = "Paste"
        Me.chkPaste.UseVisualStyleBackColor = true
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkCopy)
        Me.GroupBox1.Controls.Add(Me.chkPaste)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(89, 83)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = false
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.chkDemandsets)
        Me.GroupBox2.Controls.Add(Me.chkTimeSegments)
        Me.GroupBox2.Controls.Add(Me.chkEverything)
        Me.GroupBox2.Location = New System.Drawing.Point(100, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(372, 130)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = false
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label3.Location = New System.Drawing.Point(31, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(338, 16)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "(Use this if there is only one time segment, e.g. if using a ONE HOUR profile)"
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnCancel.Image = Global.FrameworkGui.Resources.pic_RedCross
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(402, 150)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 28)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancel.UseVisualStyleBackColor = true
        '
        'btnOK
        '
        Me.btnOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.btnOK.Image = Global.FrameworkGui.Resources.pic_Goto
        Me.btnOK.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnOK.Location = New System.Drawing.Point(326, 150)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(70, 28)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "Go"
        Me.btnOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnOK.UseVisualStyleBackColor = true
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.Location = New System.Drawing.Point(2, 156)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(270, 28)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "This will copy / paste data from the currently active screen.  See the User Guide " &
    "for details."
        '
        'frmCopyPasteAll
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(480, 187)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmCopyPasteAll"
        Me.Text = "Copy / Paste All"
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.GroupBox2.ResumeLayout(false)
        Me.GroupBox2.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents chkDemandsets As System.Windows.Forms.RadioButton
    Friend WithEvents chkTimeSegments As System.Windows.Forms.RadioButton
    Friend WithEvents chkEverything As System.Windows.Forms.RadioButton
    Friend WithEvents chkCopy As System.Windows.Forms.RadioButton
    Friend WithEvents chkPaste As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
End Namespace
