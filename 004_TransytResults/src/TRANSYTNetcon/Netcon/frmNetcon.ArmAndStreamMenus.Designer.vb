Namespace TRANSYTNetcon.Netcon
Partial Class frmNetcon
    Inherits App.Interaction.FrmNetcon

    Public WithEvents mnuLinkProperties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLink As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuModelling As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLinkFlows As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEntrySource As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuGiveWayData As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ctxODLocation As ContextMenuStrip
    Public WithEvents mnuOdLocationAddCopyOf As ToolStripMenuItem
    Public WithEvents mnuOdLocationDelete As ToolStripMenuItem
    Public WithEvents ToolStripSeparator35 As ToolStripSeparator
    Public WithEvents mnuOdLocationAddNew As ToolStripMenuItem
    Public WithEvents ToolStripSeparator36 As ToolStripSeparator
    Friend WithEvents cmdAddODMatrix As ToolStripMenuItem
    Friend WithEvents cmdAddODLocation As ToolStripMenuItem
    Friend WithEvents cmdAddWideAreaMatrix As ToolStripMenuItem

    Public WithEvents ctxDefaultTransyt As ContextMenuStrip
    Public WithEvents mnuViewR As ToolStripMenuItem
    Public WithEvents mnuToolsTransyt As ToolStripMenuItem
    Public WithEvents SeparatorAfterToolsTransyt As ToolStripSeparator
    Public WithEvents SeparatorBeforeAdjustLinkSpacing As ToolStripSeparator
    Public WithEvents mnuAdjustLinkSpacing As ToolStripMenuItem
    Public WithEvents mnuAdjustNetworkSpacing As ToolStripMenuItem
    Public WithEvents SeparatorAfterNetworkSpacing As ToolStripSeparator
    Public WithEvents mnuCopyR As ToolStripMenuItem
    Public WithEvents mnuExportR As ToolStripMenuItem
    Friend WithEvents cmdAddLabelR As ToolStripButton
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents mnuPedDoubleHeaded As ToolStripMenuItem
    Friend WithEvents cmdAddSignalNode As ToolStripButton
    Friend WithEvents mnuTestLinkGeneration As ToolStripButton
    Friend WithEvents ToolStripSeparator12 As ToolStripSeparator

    Public WithEvents ctxArmSegment As ContextMenuStrip
    Public WithEvents mnuAddCopyArm As ToolStripMenuItem
    Public WithEvents mnuSplitArm As ToolStripMenuItem
    Public WithEvents mnuDeleteArm As ToolStripMenuItem
    Public WithEvents mnuAddNewArm As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As ToolStripSeparator
    Public WithEvents mnuAddArmSection As ToolStripMenuItem
    Public WithEvents mnuDeleteArmSection As ToolStripMenuItem
    Public WithEvents mnuStraightenArm As ToolStripMenuItem
    Public WithEvents ToolStripSeparator23 As ToolStripSeparator
    Public WithEvents ToolStripMenuItem10 As ToolStripMenuItem
    Public WithEvents ToolStripMenuItem11 As ToolStripMenuItem
    Public WithEvents ToolStripMenuItem12 As ToolStripMenuItem
    Public WithEvents ToolStripSeparator46 As ToolStripSeparator
    Public WithEvents mnuArmProperties As ToolStripMenuItem


    Public WithEvents ctxTrafficStream As ContextMenuStrip
    Public WithEvents mnuAddCopyTrafficStream As ToolStripMenuItem
    Friend WithEvents mnuAddNewTrafficStream As ToolStripMenuItem
    Friend WithEvents mnuDeleteTrafficStream As ToolStripMenuItem


    Public WithEvents ctxLane As ContextMenuStrip
    Public WithEvents mnuAddNewLane As ToolStripMenuItem

End Class
End Namespace
