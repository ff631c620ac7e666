Namespace TRANSYTNetcon.Netcon
Partial Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    Friend WithEvents mnuAddCopyLane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteLane As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ctxPriorityElement As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuAddPriority As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddCopyPriority As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPriorityProperties As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTrafficStreamControlType As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StreamControlSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuStreamLeftMovement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStreamAheadMovement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStreamRightMovement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeletePriority As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTrafficStreamControllingPhases As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdPhaseSignalStates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLinkControllingPhases As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdConnectorSignalStates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdScale As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator48 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdBackgroundsR As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents mnuManageViews As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStoreViewR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewsR As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents mnuRecurveSourceBends As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ctxSourceBend As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuBendDeleteUpstream As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecurveSourceBends2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSourceProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteSourceBend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuReCurveAllSourceBends As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddSourceSection As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteSourceSection As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStraightenSource As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents cmdMoveLanes As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuSeparateLane As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdControllerSignalStates As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdSeparateTrafficStream As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdOverlayTrafficModelBoxes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdTexts As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuStraightenAllSources As ToolStripMenuItem
    Friend WithEvents GoToLinkToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GoToTrafficStreamToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GoToControllerStreamToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GoToCrossingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ctxODConnection As System.Windows.Forms.ContextMenuStrip
End Class
End Namespace
