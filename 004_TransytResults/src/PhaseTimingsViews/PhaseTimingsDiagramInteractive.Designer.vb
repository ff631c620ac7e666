Namespace PhaseTimingsViews
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PhaseTimingsDiagramInteractive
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
        Me.components = New System.ComponentModel.Container()
        Me.ctxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AsBitmapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AsMetafileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTrimStages = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinksOnGreenDuringThisStage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTogglePhaseInStage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddStage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveStage = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRemoveGreenPeriod = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRemoveDelay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddPhaseLosingDelays = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ctxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.ToolStripSeparator1, Me.mnuTrimStages, Me.mnuLinksOnGreenDuringThisStage, Me.mnuTogglePhaseInStage, Me.mnuAddStage, Me.mnuAddPhaseLosingDelays, Me.mnuRemoveStage, Me.ToolStripSeparator3, Me.mnuRemoveGreenPeriod, Me.ToolStripSeparator2, Me.mnuRemoveDelay})
        Me.ctxMenu.Name = "ContextMenuStrip1"
        Me.ctxMenu.Size = New System.Drawing.Size(244, 242)
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AsBitmapToolStripMenuItem, Me.AsMetafileToolStripMenuItem})
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(243, 22)
        Me.CopyToolStripMenuItem.Text = "Copy Diagram"
        '
        'AsBitmapToolStripMenuItem
        '
        Me.AsBitmapToolStripMenuItem.Name = "AsBitmapToolStripMenuItem"
        Me.AsBitmapToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.AsBitmapToolStripMenuItem.Text = "As Bitmap"
        '
        'AsMetafileToolStripMenuItem
        '
        Me.AsMetafileToolStripMenuItem.Name = "AsMetafileToolStripMenuItem"
        Me.AsMetafileToolStripMenuItem.Size = New System.Drawing.Size(133, 22)
        Me.AsMetafileToolStripMenuItem.Text = "As Metafile"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(240, 6)
        '
        'mnuTrimStages
        '
        Me.mnuTrimStages.Name = "mnuTrimStages"
        Me.mnuTrimStages.Size = New System.Drawing.Size(243, 22)
        Me.mnuTrimStages.Text = "Trim Stage"
        '
        'mnuLinksOnGreenDuringThisStage
        '
        Me.mnuLinksOnGreenDuringThisStage.Name = "mnuLinksOnGreenDuringThisStage"
        Me.mnuLinksOnGreenDuringThisStage.Size = New System.Drawing.Size(243, 22)
        Me.mnuLinksOnGreenDuringThisStage.Text = "Change Phases in Library Stage"
        '
        'mnuTogglePhaseInStage
        '
        Me.mnuTogglePhaseInStage.Name = "mnuTogglePhaseInStage"
        Me.mnuTogglePhaseInStage.Size = New System.Drawing.Size(243, 22)
        Me.mnuTogglePhaseInStage.Text = "Enable Phase ? in Library Stage ?"
        '
        'mnuAddStage
        '
        Me.mnuAddStage.Name = "mnuAddStage"
        Me.mnuAddStage.Size = New System.Drawing.Size(243, 22)
        Me.mnuAddStage.Text = "Add New Stage (Before Current)"
        '
        'mnuRemoveStage
        '
        Me.mnuRemoveStage.Name = "mnuRemoveStage"
        Me.mnuRemoveStage.Size = New System.Drawing.Size(243, 22)
        Me.mnuRemoveStage.Text = "Remove Stage "
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(240, 6)
        '
        'mnuRemoveGreenPeriod
        '
        Me.mnuRemoveGreenPeriod.Name = "mnuRemoveGreenPeriod"
        Me.mnuRemoveGreenPeriod.Size = New System.Drawing.Size(243, 22)
        Me.mnuRemoveGreenPeriod.Text = "Remove Green Period"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(240, 6)
        '
        'mnuRemoveDelay
        '
        Me.mnuRemoveDelay.Name = "mnuRemoveDelay"
        Me.mnuRemoveDelay.Size = New System.Drawing.Size(243, 22)
        Me.mnuRemoveDelay.Text = "Remove Delay"
        '
        'mnuAddPhaseLosingDelays
        '
        Me.mnuAddPhaseLosingDelays.Name = "mnuAddPhaseLosingDelays"
        Me.mnuAddPhaseLosingDelays.Size = New System.Drawing.Size(243, 22)
        Me.mnuAddPhaseLosingDelays.Text = "Add phase losing delays"
        '
        'PhaseTimingsDiagramInteractive
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ContextMenuStrip = Me.ctxMenu
        Me.DoubleBuffered = True
        Me.Name = "PhaseTimingsDiagramInteractive"
        Me.Size = New System.Drawing.Size(575, 440)
        Me.ctxMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AsBitmapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AsMetafileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveGreenPeriod As ToolStripMenuItem
    Friend WithEvents mnuTrimStages As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents mnuAddStage As ToolStripMenuItem
    Friend WithEvents mnuRemoveStage As ToolStripMenuItem
    Friend WithEvents mnuLinksOnGreenDuringThisStage As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents mnuRemoveDelay As ToolStripMenuItem
    Friend WithEvents mnuTogglePhaseInStage As ToolStripMenuItem
    Friend WithEvents mnuAddPhaseLosingDelays As ToolStripMenuItem
End Class
End Namespace
