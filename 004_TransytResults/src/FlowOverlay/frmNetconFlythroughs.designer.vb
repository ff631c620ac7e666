Namespace FlowOverlay
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNetconFlythroughs
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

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
        Me.cmdPlay = New System.Windows.Forms.Button()
        Me.cmdRecord = New System.Windows.Forms.Button()
        Me.trackSpeed = New System.Windows.Forms.TrackBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdPause = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlRecording = New System.Windows.Forms.Panel()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnlPaused = New System.Windows.Forms.Label()
        Me.lblFrame = New System.Windows.Forms.Label()
        Me.chkRepeat = New System.Windows.Forms.CheckBox()
        CType(Me.trackSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRecording.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdPlay
        '
        Me.cmdPlay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPlay.Image = Global.ProjectResources.ResourceAssets.pic_play
        Me.cmdPlay.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdPlay.Location = New System.Drawing.Point(71, 12)
        Me.cmdPlay.Name = "cmdPlay"
        Me.cmdPlay.Size = New System.Drawing.Size(56, 38)
        Me.cmdPlay.TabIndex = 0
        Me.cmdPlay.Text = "Play"
        Me.cmdPlay.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdPlay.UseVisualStyleBackColor = True
        '
        'cmdRecord
        '
        Me.cmdRecord.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRecord.Image = Global.ProjectResources.ResourceAssets.pic_record
        Me.cmdRecord.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdRecord.Location = New System.Drawing.Point(9, 12)
        Me.cmdRecord.Name = "cmdRecord"
        Me.cmdRecord.Size = New System.Drawing.Size(56, 38)
        Me.cmdRecord.TabIndex = 1
        Me.cmdRecord.Text = "Record"
        Me.cmdRecord.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdRecord.UseVisualStyleBackColor = True
        '
        'trackSpeed
        '
        Me.trackSpeed.AutoSize = False
        Me.trackSpeed.Location = New System.Drawing.Point(173, 91)
        Me.trackSpeed.Maximum = 5
        Me.trackSpeed.Minimum = 1
        Me.trackSpeed.Name = "trackSpeed"
        Me.trackSpeed.Size = New System.Drawing.Size(89, 23)
        Me.trackSpeed.TabIndex = 2
        Me.trackSpeed.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trackSpeed.Value = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(134, 91)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Speed:"
        '
        'cmdPause
        '
        Me.cmdPause.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPause.Image = Global.ProjectResources.ResourceAssets.pic_Pause
        Me.cmdPause.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdPause.Location = New System.Drawing.Point(195, 12)
        Me.cmdPause.Name = "cmdPause"
        Me.cmdPause.Size = New System.Drawing.Size(56, 38)
        Me.cmdPause.TabIndex = 4
        Me.cmdPause.Text = "Pause"
        Me.cmdPause.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdPause.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(3, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Recording"
        '
        'pnlRecording
        '
        Me.pnlRecording.BackColor = System.Drawing.SystemColors.Control
        Me.pnlRecording.Controls.Add(Me.Label2)
        Me.pnlRecording.Location = New System.Drawing.Point(9, 56)
        Me.pnlRecording.Name = "pnlRecording"
        Me.pnlRecording.Size = New System.Drawing.Size(80, 19)
        Me.pnlRecording.TabIndex = 7
        '
        'cmdStop
        '
        Me.cmdStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStop.Image = Global.ProjectResources.ResourceAssets.pic_stop
        Me.cmdStop.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdStop.Location = New System.Drawing.Point(133, 12)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(56, 38)
        Me.cmdStop.TabIndex = 8
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.Panel1.Controls.Add(Me.pnlPaused)
        Me.Panel1.Location = New System.Drawing.Point(197, 56)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(65, 19)
        Me.Panel1.TabIndex = 9
        '
        'pnlPaused
        '
        Me.pnlPaused.AutoSize = True
        Me.pnlPaused.BackColor = System.Drawing.Color.Transparent
        Me.pnlPaused.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlPaused.ForeColor = System.Drawing.Color.Black
        Me.pnlPaused.Location = New System.Drawing.Point(0, 0)
        Me.pnlPaused.Name = "pnlPaused"
        Me.pnlPaused.Size = New System.Drawing.Size(48, 13)
        Me.pnlPaused.TabIndex = 5
        Me.pnlPaused.Text = "Paused"
        '
        'lblFrame
        '
        Me.lblFrame.AutoSize = True
        Me.lblFrame.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrame.Location = New System.Drawing.Point(6, 91)
        Me.lblFrame.Name = "lblFrame"
        Me.lblFrame.Size = New System.Drawing.Size(43, 13)
        Me.lblFrame.TabIndex = 10
        Me.lblFrame.Text = "[frame]"
        '
        'chkRepeat
        '
        Me.chkRepeat.AutoSize = True
        Me.chkRepeat.Location = New System.Drawing.Point(9, 107)
        Me.chkRepeat.Name = "chkRepeat"
        Me.chkRepeat.Size = New System.Drawing.Size(61, 17)
        Me.chkRepeat.TabIndex = 11
        Me.chkRepeat.Text = "Repeat"
        Me.chkRepeat.UseVisualStyleBackColor = True
        '
        'frmNetconFlythroughs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(266, 127)
        Me.Controls.Add(Me.chkRepeat)
        Me.Controls.Add(Me.lblFrame)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.pnlRecording)
        Me.Controls.Add(Me.cmdPause)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.trackSpeed)
        Me.Controls.Add(Me.cmdRecord)
        Me.Controls.Add(Me.cmdPlay)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmNetconFlythroughs"
        Me.ShowInTaskbar = True
        Me.Text = "Diagram Fly Through"
        CType(Me.trackSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRecording.ResumeLayout(False)
        Me.pnlRecording.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cmdPlay As Button
    Friend WithEvents cmdRecord As Button
    Friend WithEvents trackSpeed As TrackBar
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdPause As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents pnlRecording As Panel
    Friend WithEvents cmdStop As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents pnlPaused As Label
    Friend WithEvents lblFrame As Label
    Friend WithEvents chkRepeat As CheckBox
End Class
End Namespace
