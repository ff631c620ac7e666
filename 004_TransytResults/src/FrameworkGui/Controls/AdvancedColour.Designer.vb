Namespace FrameworkGui.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedColour
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.picColour = New System.Windows.Forms.PictureBox()
        Me.lblCaption = New System.Windows.Forms.Label()
        CType(Me.picColour, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picColour
        '
        Me.picColour.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picColour.BackColor = System.Drawing.Color.White
        Me.picColour.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picColour.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picColour.Location = New System.Drawing.Point(126, 2)
        Me.picColour.Name = "pic_col"
        Me.picColour.Size = New System.Drawing.Size(20, 20)
        Me.picColour.TabIndex = 0
        Me.picColour.TabStop = False
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.Location = New System.Drawing.Point(7, 4)
        Me.lblCaption.Name = "lbl_caption"
        Me.lblCaption.Size = New System.Drawing.Size(39, 13)
        Me.lblCaption.TabIndex = 1
        Me.lblCaption.Text = "Label1"
        '
        'AdvancedColour
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSize = True
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.picColour)
        Me.Name = "AdvancedColour"
        Me.Size = New System.Drawing.Size(160, 25)
        CType(Me.picColour, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picColour As PictureBox
    Friend WithEvents lblCaption As Label
End Class
End Namespace
