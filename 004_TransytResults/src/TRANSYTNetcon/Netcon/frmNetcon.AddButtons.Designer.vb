Namespace TRANSYTNetcon.Netcon
Partial Class frmNetcon
    Inherits App.Interaction.FrmNetcon

    Friend WithEvents ctxODConnectionRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddWideAreaLocation As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddJunction As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddArm As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents cmdAddArmSignal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddArmBottleneck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddArmBottleneckGiveway As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddArmGiveway As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddArmUnrestricted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddArmSignalGiveway As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdAddLink As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents cmdAddLinkSignal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddLinkBottleneck As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddLinkSignalGiveway As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddLinkBottleneckGiveway As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddLinkGiveway As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdAddLinkUnrestricted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GoToScaleRulerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteSelection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStoreNewCollection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmd3DCamera As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuSwitchTo3D As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuShowCellFlowBlades As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowCellQueueBlades As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowCellOccupancyBlades As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuShow3DModelsAppliesIn2DModeAsWell As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDisableCellBlades As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShow3DMMQ As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator47 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdAddOD As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdViewModes As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuAutoArrange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator50 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator45 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuUnderCursor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator51 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator52 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdArrows As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents EwqewewqToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EqweToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EqweToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EqwewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EqwewToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator53 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuNorthIndicatorR As ToolStripMenuItem
End Class
End Namespace
