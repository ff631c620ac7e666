Namespace PadlockControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PadlockMultiStateControl
    Inherits PadlockControlBase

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PadlockMultiStateControl))
        Me.picUNLOCKED = New System.Windows.Forms.PictureBox()
        Me.picONTYPE = New System.Windows.Forms.PictureBox()
        Me.picONINSTANCE = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picFROZEN = New System.Windows.Forms.PictureBox()
        Me.picONTYPEMedium = New System.Windows.Forms.PictureBox()
        Me.picUNLOCKEDMedium = New System.Windows.Forms.PictureBox()
        Me.picONINSTANCEMedium = New System.Windows.Forms.PictureBox()
        Me.picFROZENMedium = New System.Windows.Forms.PictureBox()
        CType(Me.picUNLOCKED, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picONTYPE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picONINSTANCE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFROZEN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picONTYPEMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUNLOCKEDMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picONINSTANCEMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFROZENMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picUNLOCKED
        '
        Me.picUNLOCKED.Image = CType(resources.GetObject("picUNLOCKED.Image"), System.Drawing.Image)
        Me.picUNLOCKED.Location = New System.Drawing.Point(22, 51)
        Me.picUNLOCKED.Name = "picUNLOCKED"
        Me.picUNLOCKED.Size = New System.Drawing.Size(34, 34)
        Me.picUNLOCKED.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picUNLOCKED.TabIndex = 3
        Me.picUNLOCKED.TabStop = False
        Me.picUNLOCKED.Visible = False
        '
        'picONTYPE
        '
        Me.picONTYPE.Image = CType(resources.GetObject("picON_TYPE.Image"), System.Drawing.Image)
        Me.picONTYPE.Location = New System.Drawing.Point(62, 51)
        Me.picONTYPE.Name = "picON_TYPE"
        Me.picONTYPE.Size = New System.Drawing.Size(34, 34)
        Me.picONTYPE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picONTYPE.TabIndex = 2
        Me.picONTYPE.TabStop = False
        Me.picONTYPE.Visible = False
        '
        'picONINSTANCE
        '
        Me.picONINSTANCE.Image = CType(resources.GetObject("pic_ON_INSTANCE.Image"), System.Drawing.Image)
        Me.picONINSTANCE.Location = New System.Drawing.Point(102, 51)
        Me.picONINSTANCE.Name = "pic_ON_INSTANCE"
        Me.picONINSTANCE.Size = New System.Drawing.Size(34, 34)
        Me.picONINSTANCE.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picONINSTANCE.TabIndex = 4
        Me.picONINSTANCE.TabStop = False
        Me.picONINSTANCE.Visible = False
        '
        'picFROZEN
        '
        Me.picFROZEN.Image = CType(resources.GetObject("pic_FROZEN.Image"), System.Drawing.Image)
        Me.picFROZEN.Location = New System.Drawing.Point(140, 51)
        Me.picFROZEN.Name = "pic_FROZEN"
        Me.picFROZEN.Size = New System.Drawing.Size(34, 34)
        Me.picFROZEN.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picFROZEN.TabIndex = 5
        Me.picFROZEN.TabStop = False
        Me.picFROZEN.Visible = False
        '
        'picONTYPEMedium
        '
        Me.picONTYPEMedium.Image = CType(resources.GetObject("picON_TYPE_Medium.Image"), System.Drawing.Image)
        Me.picONTYPEMedium.Location = New System.Drawing.Point(65, 118)
        Me.picONTYPEMedium.Name = "picON_TYPE_Medium"
        Me.picONTYPEMedium.Size = New System.Drawing.Size(34, 26)
        Me.picONTYPEMedium.TabIndex = 7
        Me.picONTYPEMedium.TabStop = False
        Me.picONTYPEMedium.Visible = False
        '
        'picUNLOCKEDMedium
        '
        Me.picUNLOCKEDMedium.Image = CType(resources.GetObject("picUNLOCKED_Medium.Image"), System.Drawing.Image)
        Me.picUNLOCKEDMedium.Location = New System.Drawing.Point(27, 118)
        Me.picUNLOCKEDMedium.Name = "picUNLOCKED_Medium"
        Me.picUNLOCKEDMedium.Size = New System.Drawing.Size(29, 26)
        Me.picUNLOCKEDMedium.TabIndex = 6
        Me.picUNLOCKEDMedium.TabStop = False
        Me.picUNLOCKEDMedium.Visible = False
        '
        'picONINSTANCEMedium
        '
        Me.picONINSTANCEMedium.Image = CType(resources.GetObject("pic_ON_INSTANCE_Medium.Image"), System.Drawing.Image)
        Me.picONINSTANCEMedium.Location = New System.Drawing.Point(105, 118)
        Me.picONINSTANCEMedium.Name = "pic_ON_INSTANCE_Medium"
        Me.picONINSTANCEMedium.Size = New System.Drawing.Size(34, 26)
        Me.picONINSTANCEMedium.TabIndex = 8
        Me.picONINSTANCEMedium.TabStop = False
        Me.picONINSTANCEMedium.Visible = False
        '
        'picFROZENMedium
        '
        Me.picFROZENMedium.Image = CType(resources.GetObject("pic_FROZEN_Medium.Image"), System.Drawing.Image)
        Me.picFROZENMedium.Location = New System.Drawing.Point(145, 118)
        Me.picFROZENMedium.Name = "pic_FROZEN_Medium"
        Me.picFROZENMedium.Size = New System.Drawing.Size(34, 26)
        Me.picFROZENMedium.TabIndex = 9
        Me.picFROZENMedium.TabStop = False
        Me.picFROZENMedium.Visible = False
        '
        'PadlockMultiStateControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.picFROZENMedium)
        Me.Controls.Add(Me.picONINSTANCEMedium)
        Me.Controls.Add(Me.picONTYPEMedium)
        Me.Controls.Add(Me.picUNLOCKEDMedium)
        Me.Controls.Add(Me.picFROZEN)
        Me.Controls.Add(Me.picONINSTANCE)
        Me.Controls.Add(Me.picONTYPE)
        Me.Controls.Add(Me.picUNLOCKED)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Name = "PadlockMultiStateControl"
        Me.Size = New System.Drawing.Size(202, 263)
        CType(Me.picUNLOCKED, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picONTYPE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picONINSTANCE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFROZEN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picONTYPEMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUNLOCKEDMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picONINSTANCEMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFROZENMedium, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picUNLOCKED As System.Windows.Forms.PictureBox
    Friend WithEvents picONTYPE As System.Windows.Forms.PictureBox
    Friend WithEvents picONINSTANCE As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents picFROZEN As System.Windows.Forms.PictureBox
    Friend WithEvents picONTYPEMedium As System.Windows.Forms.PictureBox
    Friend WithEvents picUNLOCKEDMedium As System.Windows.Forms.PictureBox
    Friend WithEvents picONINSTANCEMedium As System.Windows.Forms.PictureBox
    Friend WithEvents picFROZENMedium As System.Windows.Forms.PictureBox

End Class
End Namespace
