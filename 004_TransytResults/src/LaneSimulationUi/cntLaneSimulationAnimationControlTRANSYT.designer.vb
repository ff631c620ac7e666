Namespace LaneSimulationUi
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class cntLaneSimulationAnimationControlTRANSYT
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(cntLaneSimulationAnimationControlTRANSYT))
        Me.chkPause = New System.Windows.Forms.CheckBox()
        Me.lblAnimationSpeed = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblTime = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdSpdP2 = New System.Windows.Forms.Button()
        Me.cmdSpdST = New System.Windows.Forms.Button()
        Me.cmdSpdP1 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.sldSpeed = New FrameworkGui.Controls.ThemedTrackBar()
        Me.tbTime = New FrameworkGui.Controls.ThemedTrackBar()
        CType(Me.sldSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkPause
        '
        Me.chkPause.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkPause.AutoSize = True
        Me.chkPause.FlatAppearance.BorderSize = 0
        Me.chkPause.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkPause.Image = CType(resources.GetObject("chkPause.Image"), System.Drawing.Image)
        Me.chkPause.Location = New System.Drawing.Point(26, 47)
        Me.chkPause.Name = "chkPause"
        Me.chkPause.Size = New System.Drawing.Size(22, 22)
        Me.chkPause.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.chkPause, "Pause animation")
        Me.chkPause.UseVisualStyleBackColor = True
        '
        'lblAnimationSpeed
        '
        Me.lblAnimationSpeed.AutoSize = True
        Me.lblAnimationSpeed.Location = New System.Drawing.Point(129, 61)
        Me.lblAnimationSpeed.Name = "lblAnimationSpeed"
        Me.lblAnimationSpeed.Size = New System.Drawing.Size(42, 13)
        Me.lblAnimationSpeed.TabIndex = 26
        Me.lblAnimationSpeed.Text = "[speed]"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(129, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(108, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "Animation Speed:"
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Location = New System.Drawing.Point(91, 4)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(32, 13)
        Me.lblTime.TabIndex = 24
        Me.lblTime.Text = "[time]"
        '
        'cmdSpdP2
        '
        Me.cmdSpdP2.FlatAppearance.BorderSize = 0
        Me.cmdSpdP2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSpdP2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSpdP2.Image = CType(resources.GetObject("cmdSpdP2.Image"), System.Drawing.Image)
        Me.cmdSpdP2.Location = New System.Drawing.Point(70, 47)
        Me.cmdSpdP2.Name = "cmdSpdP2"
        Me.cmdSpdP2.Size = New System.Drawing.Size(22, 22)
        Me.cmdSpdP2.TabIndex = 22
        Me.ToolTip1.SetToolTip(Me.cmdSpdP2, "Animate at speed set by the Animation Speed slider")
        Me.cmdSpdP2.UseVisualStyleBackColor = True
        '
        'cmdSpdST
        '
        Me.cmdSpdST.FlatAppearance.BorderSize = 0
        Me.cmdSpdST.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSpdST.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSpdST.Image = CType(resources.GetObject("cmdSpdST.Image"), System.Drawing.Image)
        Me.cmdSpdST.Location = New System.Drawing.Point(4, 47)
        Me.cmdSpdST.Name = "cmdSpdST"
        Me.cmdSpdST.Size = New System.Drawing.Size(22, 22)
        Me.cmdSpdST.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.cmdSpdST, "Stop animation")
        Me.cmdSpdST.UseVisualStyleBackColor = True
        '
        'cmdSpdP1
        '
        Me.cmdSpdP1.FlatAppearance.BorderSize = 0
        Me.cmdSpdP1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSpdP1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSpdP1.Image = CType(resources.GetObject("cmdSpdP1.Image"), System.Drawing.Image)
        Me.cmdSpdP1.Location = New System.Drawing.Point(48, 47)
        Me.cmdSpdP1.Name = "cmdSpdP1"
        Me.cmdSpdP1.Size = New System.Drawing.Size(22, 22)
        Me.cmdSpdP1.TabIndex = 19
        Me.ToolTip1.SetToolTip(Me.cmdSpdP1, "Animate in real-time")
        Me.cmdSpdP1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(1, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Time:"
        '
        'sldSpeed
        '
        Me.sldSpeed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.sldSpeed.AutoSize = False
        Me.sldSpeed.LargeChange = 2
        Me.sldSpeed.Location = New System.Drawing.Point(243, 45)
        Me.sldSpeed.Maximum = 5000
        Me.sldSpeed.Name = "sldSpeed"
        Me.sldSpeed.Size = New System.Drawing.Size(167, 29)
        Me.sldSpeed.TabIndex = 21
        Me.sldSpeed.TabStop = False
        Me.sldSpeed.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'tbTime
        '
        Me.tbTime.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbTime.AutoSize = False
        Me.tbTime.Location = New System.Drawing.Point(4, 20)
        Me.tbTime.Name = "tbTime"
        Me.tbTime.Size = New System.Drawing.Size(406, 35)
        Me.tbTime.TabIndex = 18
        Me.tbTime.TabStop = False
        Me.tbTime.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'cntLaneSimulationAnimationControlTRANSYT
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.chkPause)
        Me.Controls.Add(Me.lblAnimationSpeed)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblTime)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmdSpdP2)
        Me.Controls.Add(Me.sldSpeed)
        Me.Controls.Add(Me.cmdSpdST)
        Me.Controls.Add(Me.cmdSpdP1)
        Me.Controls.Add(Me.tbTime)
        Me.Name = "cntLaneSimulationAnimationControlTRANSYT"
        Me.Size = New System.Drawing.Size(422, 79)
        CType(Me.sldSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents chkPause As Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As Windows.Forms.ToolTip
    Friend WithEvents lblAnimationSpeed As Windows.Forms.Label
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents lblTime As Windows.Forms.Label
    Friend WithEvents cmdSpdP2 As Windows.Forms.Button
    Friend WithEvents cmdSpdST As Windows.Forms.Button
    Friend WithEvents cmdSpdP1 As Windows.Forms.Button
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents sldSpeed As FrameworkGui.Controls.ThemedTrackBar
    Friend WithEvents tbTime As FrameworkGui.Controls.ThemedTrackBar
End Class
End Namespace
