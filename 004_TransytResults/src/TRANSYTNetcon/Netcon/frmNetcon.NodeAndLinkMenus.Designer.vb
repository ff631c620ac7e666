Namespace TRANSYTNetcon.Netcon
Partial Class frmNetcon
	Inherits App.Interaction.FrmNetcon

    Friend WithEvents ToggleGridSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdToggleGridR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdToggleMinimalR As System.Windows.Forms.ToolStripButton
    Friend WithEvents OptionsSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdOptionsR As System.Windows.Forms.ToolStripButton


    Public WithEvents ctxNode As System.Windows.Forms.ContextMenuStrip
    Public WithEvents ctxSignalController As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuAddCopySignalController As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteSignalController As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddCopyNode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteNode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents NodeMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuAddNewNode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddNewSignalController As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DisplayMenuSeparator As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuShowIntergreen As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuShowLinkTimings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStageSequenceDiagram As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuNodeProperties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ctxODMatrix As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuOdMatrixAddCopyOf As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuOdMatrixDelete As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator32 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuOdMatrixAddNew As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator33 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuOdMatrixShowFlowAllocationTool As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator34 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents ctxSource As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuSegmentDeleteUpstream As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ctxLinkNode As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuDeleteBend As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ctxLinkSegment As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuAddCopyLink As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSplitLink As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteLink As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuAddNewLink As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddLinkBend As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteSegment As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStraightenLink As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuLeftMovement As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStraightMovement As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuRightMovement As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuLinkControlType As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
