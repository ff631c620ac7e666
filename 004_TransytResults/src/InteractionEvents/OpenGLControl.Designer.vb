Namespace InteractionEvents
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OpenGLControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.scrollHorizontal = New System.Windows.Forms.HScrollBar()
        Me.scrollVertical = New System.Windows.Forms.VScrollBar()
        Me._hiddenItem = New System.Windows.Forms.PictureBox()
        Me._renderPanel = New OpenGLControl.GLPanel()
        CType(Me._hiddenItem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'scrollHorizontal
        '
        Me.scrollHorizontal.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.scrollHorizontal.Location = New System.Drawing.Point(0, 143)
        Me.scrollHorizontal.Name = "_scroll_hori"
        Me.scrollHorizontal.Size = New System.Drawing.Size(147, 18)
        Me.scrollHorizontal.TabIndex = 0
        '
        'scrollVertical
        '
        Me.scrollVertical.Dock = System.Windows.Forms.DockStyle.Right
        Me.scrollVertical.Location = New System.Drawing.Point(147, 0)
        Me.scrollVertical.Name = "_scroll_vert"
        Me.scrollVertical.Size = New System.Drawing.Size(18, 161)
        Me.scrollVertical.TabIndex = 1
        '
        '_hiddenItem
        '
        Me._hiddenItem.Location = New System.Drawing.Point(0, 0)
        Me._hiddenItem.Name = "_hidden_item"
        Me._hiddenItem.Size = New System.Drawing.Size(0, 0)
        Me._hiddenItem.TabIndex = 2
        Me._hiddenItem.TabStop = False
        '
        '_renderPanel
        '
        Me._renderPanel.AllowDrop = True
        Me._renderPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me._renderPanel.Location = New System.Drawing.Point(0, 0)
        Me._renderPanel.Name = "_render_panel"
        Me._renderPanel.Size = New System.Drawing.Size(147, 143)
        Me._renderPanel.TabIndex = 3
        '
        'OpenGLControl
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me._renderPanel)
        Me.Controls.Add(Me._hiddenItem)
        Me.Controls.Add(Me.scrollHorizontal)
        Me.Controls.Add(Me.scrollVertical)
        Me.ForeColor = System.Drawing.Color.White
        Me.Name = "OpenGLControl"
        Me.Size = New System.Drawing.Size(165, 161)
        CType(Me._hiddenItem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents scrollHorizontal As System.Windows.Forms.HScrollBar
    Friend WithEvents scrollVertical As System.Windows.Forms.VScrollBar
    Friend WithEvents _hiddenItem As System.Windows.Forms.PictureBox
    Private WithEvents _renderPanel As OpenGLControl.GLPanel
End Class
End Namespace
