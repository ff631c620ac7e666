Namespace TRANSYTNetcon.Netcon
Partial Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    Friend WithEvents tspTRANSYT1 As System.Windows.Forms.ToolStrip
    Public WithEvents cmdSignalStates As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents cmdLinkSignalStates As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdStoplineSignalStates As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdUpstreams As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdDownstreams As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdEffectiveGreens As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdNoArrows As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdTrafficCones As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdSignalsCones As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdSignalsBoxes As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator38 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents cmdFlowCones As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdFading As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents cmdHighBus As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdHighCars As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdHighTram As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdHighPed As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdHighNone As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdDataOverlays As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents cmdLinkLengthToggle As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator39 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents cmdMMQQueuesToggle As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdUniformQueuesToggle As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator40 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents cmdCTMCellOccupancy As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdCTMCellFlows As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdNoQueuesEtc As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator41 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents cmdCTMCellFlowArrows As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdCTMSources As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdQueuesTransparency As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdAltCTMQueues As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdToggleBends As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdToggleConnectors As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdToggleConnectorBends As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cmdToggleStopLine As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Public WithEvents cmdAddBottleNode As System.Windows.Forms.ToolStripButton
    Public WithEvents cmdAddSignalController As System.Windows.Forms.ToolStripButton
    Public WithEvents cmdAddPedLink As System.Windows.Forms.ToolStripButton
    Public WithEvents cmdConnectItems As System.Windows.Forms.ToolStripButton
    Public WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents cmdSharedLinks As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdFitToScreenR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdPrintZoneR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScreenModeSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSelectModeR As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents SelectModeSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPanModeR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdZoomModeR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdZoomModeRectR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdRotateModeR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverlaySeparator As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents cmdOverlayR As ToolStripMenuItem
End Class
End Namespace
