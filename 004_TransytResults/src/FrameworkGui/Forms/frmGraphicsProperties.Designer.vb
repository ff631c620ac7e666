Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGraphicsProperties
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGraphicsProperties))
        Me.lstOGLInfo = New System.Windows.Forms.ListView()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCopy = New System.Windows.Forms.Button()
        Me.oglLogo = New InteractionEvents.OpenGLControl()
        Me.SuspendLayout()
        '
        'lstOGLInfo
        '
        Me.lstOGLInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstOGLInfo.GridLines = True
        Me.lstOGLInfo.Location = New System.Drawing.Point(0, 1)
        Me.lstOGLInfo.Name = "lstOGLInfo"
        Me.lstOGLInfo.Size = New System.Drawing.Size(282, 229)
        Me.lstOGLInfo.TabIndex = 1
        Me.lstOGLInfo.UseCompatibleStateImageBehavior = False
        Me.lstOGLInfo.View = System.Windows.Forms.View.Details
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(185, 407)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(85, 40)
        Me.cmdOK.TabIndex = 113
        Me.cmdOK.Text = "OK"
        Me.cmdOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.cmdCopy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCopy.Image = CType(resources.GetObject("cmdCopy.Image"), System.Drawing.Image)
        Me.cmdCopy.Location = New System.Drawing.Point(12, 407)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(85, 40)
        Me.cmdCopy.TabIndex = 114
        Me.cmdCopy.Text = "Copy"
        Me.cmdCopy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'oglLogo
        '
        Me.oglLogo.AccumBits = CType(0, Byte)
        Me.oglLogo.AllowContextCreation = False
        Me.oglLogo.AllowDrop = True
        Me.oglLogo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.oglLogo.BackColor = System.Drawing.Color.Black
        Me.oglLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.oglLogo.ColorBits = CType(32, Byte)
        Me.oglLogo.DepthBits = CType(16, Byte)
        Me.oglLogo.FeedbackMode = False
        Me.oglLogo.ForeColor = System.Drawing.Color.White
        Me.oglLogo.Location = New System.Drawing.Point(0, 236)
        Me.oglLogo.Name = "oglLogo"
        Me.oglLogo.PrintMode = False
        Me.oglLogo.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.oglLogo.Size = New System.Drawing.Size(282, 161)
        Me.oglLogo.StencilBits = CType(0, Byte)
        Me.oglLogo.TabIndex = 0
        '
        'frmGraphicsProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(282, 459)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lstOGLInfo)
        Me.Controls.Add(Me.oglLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "frmGraphicsProperties"
        Me.ShowInTaskbar = False
        Me.Text = "Diagnostics"
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents oglLogo As InteractionEvents.OpenGLControl
    Friend WithEvents lstOGLInfo As System.Windows.Forms.ListView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCopy As System.Windows.Forms.Button
End Class
End Namespace
