Namespace PadlockControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PadlockControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PadlockControl))
        Me.picLOCKED = New System.Windows.Forms.PictureBox()
        Me.picUNLOCKED = New System.Windows.Forms.PictureBox()
        Me.picLOCKEDMedium = New System.Windows.Forms.PictureBox()
        Me.picUNLOCKEDMedium = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picLOCKED, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUNLOCKED, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLOCKEDMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picUNLOCKEDMedium, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picLOCKED
        '
        Me.picLOCKED.Image = CType(resources.GetObject("picLOCKED.Image"), System.Drawing.Image)
        Me.picLOCKED.Location = New System.Drawing.Point(22, 51)
        Me.picLOCKED.Name = "picLOCKED"
        Me.picLOCKED.Size = New System.Drawing.Size(34, 34)
        Me.picLOCKED.TabIndex = 2
        Me.picLOCKED.TabStop = False
        Me.picLOCKED.Visible = False
        '
        'picUNLOCKED
        '
        Me.picUNLOCKED.Image = CType(resources.GetObject("picUNLOCKED.Image"), System.Drawing.Image)
        Me.picUNLOCKED.Location = New System.Drawing.Point(62, 51)
        Me.picUNLOCKED.Name = "picUNLOCKED"
        Me.picUNLOCKED.Size = New System.Drawing.Size(34, 34)
        Me.picUNLOCKED.TabIndex = 3
        Me.picUNLOCKED.TabStop = False
        Me.picUNLOCKED.Visible = False
        '
        'picLOCKEDMedium
        '
        Me.picLOCKEDMedium.Image = CType(resources.GetObject("picLOCKED_Medium.Image"), System.Drawing.Image)
        Me.picLOCKEDMedium.Location = New System.Drawing.Point(22, 118)
        Me.picLOCKEDMedium.Name = "picLOCKED_Medium"
        Me.picLOCKEDMedium.Size = New System.Drawing.Size(34, 26)
        Me.picLOCKEDMedium.TabIndex = 4
        Me.picLOCKEDMedium.TabStop = False
        Me.picLOCKEDMedium.Visible = False
        '
        'picUNLOCKEDMedium
        '
        Me.picUNLOCKEDMedium.Image = CType(resources.GetObject("picUNLOCKED_Medium.Image"), System.Drawing.Image)
        Me.picUNLOCKEDMedium.Location = New System.Drawing.Point(62, 118)
        Me.picUNLOCKEDMedium.Name = "picUNLOCKED_Medium"
        Me.picUNLOCKEDMedium.Size = New System.Drawing.Size(34, 26)
        Me.picUNLOCKEDMedium.TabIndex = 5
        Me.picUNLOCKEDMedium.TabStop = False
        Me.picUNLOCKEDMedium.Visible = False
        '
        'PadlockControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.picUNLOCKEDMedium)
        Me.Controls.Add(Me.picLOCKEDMedium)
        Me.Controls.Add(Me.picUNLOCKED)
        Me.Controls.Add(Me.picLOCKED)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Name = "PadlockControl"
        Me.Size = New System.Drawing.Size(34, 34)
        CType(Me.picLOCKED, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUNLOCKED, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLOCKEDMedium, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picUNLOCKEDMedium, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents picLOCKED As System.Windows.Forms.PictureBox
    Friend WithEvents picUNLOCKED As System.Windows.Forms.PictureBox
    Friend WithEvents picLOCKEDMedium As System.Windows.Forms.PictureBox
    Friend WithEvents picUNLOCKEDMedium As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
