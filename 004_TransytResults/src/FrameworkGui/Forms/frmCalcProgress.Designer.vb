Namespace FrameworkGui.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCalcProgress(Of T, U, V)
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.progressRun = New System.Windows.Forms.ProgressBar()
        Me.labelRunPercent = New System.Windows.Forms.Label()
        Me.panelCalc = New System.Windows.Forms.Panel()
        Me.lblRun = New System.Windows.Forms.Label()
        Me.labelRunStatus = New System.Windows.Forms.Label()
        Me.panelGraph = New System.Windows.Forms.Panel()
        Me.prgGraph = New System.Windows.Forms.ProgressBar()
        Me.lblGraphPercent = New System.Windows.Forms.Label()
        Me.lblGraph = New System.Windows.Forms.Label()
        Me.refreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.panelCalc.SuspendLayout()
        Me.panelGraph.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdStop
        '
        Me.cmdStop.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.cmdStop.Location = New System.Drawing.Point(94, 156)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(90, 33)
        Me.cmdStop.TabIndex = 0
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'progressRun
        '
        Me.progressRun.Location = New System.Drawing.Point(6, 17)
        Me.progressRun.Maximum = 1000
        Me.progressRun.Name = "prgRun"
        Me.progressRun.Size = New System.Drawing.Size(245, 18)
        Me.progressRun.TabIndex = 7
        '
        'labelRunPercent
        '
        Me.labelRunPercent.AutoSize = True
        Me.labelRunPercent.Location = New System.Drawing.Point(124, 1)
        Me.labelRunPercent.Name = "lblRunPercent"
        Me.labelRunPercent.Size = New System.Drawing.Size(27, 13)
        Me.labelRunPercent.TabIndex = 6
        Me.labelRunPercent.Text = "0 %"
        Me.labelRunPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panelCalc
        '
        Me.panelCalc.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.panelCalc.Controls.Add(Me.labelRunPercent)
        Me.panelCalc.Controls.Add(Me.lblRun)
        Me.panelCalc.Controls.Add(Me.labelRunStatus)
        Me.panelCalc.Controls.Add(Me.progressRun)
        Me.panelCalc.Location = New System.Drawing.Point(7, 68)
        Me.panelCalc.Name = "pnl_calc"
        Me.panelCalc.Size = New System.Drawing.Size(256, 82)
        Me.panelCalc.TabIndex = 8
        '
        'lblRun
        '
        Me.lblRun.AutoSize = True
        Me.lblRun.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRun.Location = New System.Drawing.Point(3, 1)
        Me.lblRun.Name = "lblRun"
        Me.lblRun.Size = New System.Drawing.Size(127, 13)
        Me.lblRun.TabIndex = 9
        Me.lblRun.Text = "Running..."
        Me.lblRun.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'labelRunStatus
        '
        Me.labelRunStatus.Location = New System.Drawing.Point(4, 42)
        Me.labelRunStatus.Name = "lblRunStatus"
        Me.labelRunStatus.Size = New System.Drawing.Size(248, 43)
        Me.labelRunStatus.TabIndex = 8
        Me.labelRunStatus.Text = "Starting..."
        Me.labelRunStatus.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'panelGraph
        '
        Me.panelGraph.Controls.Add(Me.prgGraph)
        Me.panelGraph.Controls.Add(Me.lblGraphPercent)
        Me.panelGraph.Controls.Add(Me.lblGraph)
        Me.panelGraph.Location = New System.Drawing.Point(7, 12)
        Me.panelGraph.Name = "pnl_graph"
        Me.panelGraph.Size = New System.Drawing.Size(256, 50)
        Me.panelGraph.TabIndex = 9
        '
        'prgGraph
        '
        Me.prgGraph.Location = New System.Drawing.Point(6, 16)
        Me.prgGraph.Maximum = 1000
        Me.prgGraph.Name = "prgGraph"
        Me.prgGraph.Size = New System.Drawing.Size(245, 18)
        Me.prgGraph.TabIndex = 6
        '
        'lblGraphPercent
        '
        Me.lblGraphPercent.AutoSize = True
        Me.lblGraphPercent.Location = New System.Drawing.Point(124, 0)
        Me.lblGraphPercent.Name = "lblGraphPercent"
        Me.lblGraphPercent.Size = New System.Drawing.Size(27, 13)
        Me.lblGraphPercent.TabIndex = 5
        Me.lblGraphPercent.Text = "0 %"
        Me.lblGraphPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGraph
        '
        Me.lblGraph.AutoSize = True
        Me.lblGraph.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGraph.Location = New System.Drawing.Point(3, 0)
        Me.lblGraph.Name = "lblGraph"
        Me.lblGraph.Size = New System.Drawing.Size(115, 13)
        Me.lblGraph.TabIndex = 4
        Me.lblGraph.Text = "Graph Calculation..."
        Me.lblGraph.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmCalcProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(271, 195)
        Me.Controls.Add(Me.panelGraph)
        Me.Controls.Add(Me.panelCalc)
        Me.Controls.Add(Me.cmdStop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalcProgress"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Running..."
        ' After Text: Mono sizes a window whose border style is set with no control box and no title as having no title bar.
        Me.ControlBox = False
        Me.panelCalc.ResumeLayout(False)
        Me.panelCalc.PerformLayout()
        Me.panelGraph.ResumeLayout(False)
        Me.panelGraph.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents progressRun As System.Windows.Forms.ProgressBar
    Friend WithEvents labelRunPercent As System.Windows.Forms.Label
    Friend WithEvents panelCalc As System.Windows.Forms.Panel
    Friend WithEvents lblRun As System.Windows.Forms.Label
    Friend WithEvents labelRunStatus As System.Windows.Forms.Label
    Friend WithEvents panelGraph As System.Windows.Forms.Panel
    Friend WithEvents prgGraph As System.Windows.Forms.ProgressBar
    Friend WithEvents lblGraphPercent As System.Windows.Forms.Label
    Friend WithEvents lblGraph As System.Windows.Forms.Label
    Friend WithEvents refreshTimer As System.Windows.Forms.Timer

End Class
End Namespace
