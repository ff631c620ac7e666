Imports FrameworkGui.Controls

Namespace FrameworkGui.Forms
Partial Class frmMain
    Inherits System.Windows.Forms.Form
    Protected WithEvents FileListControl1 As File_List_Control
    Protected WithEvents mnuQuickFileList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents statusLabelUpdate As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuCompareFiles As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents statusLabelRightA As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents statusLabelRightB As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents statusLabelNews As System.Windows.Forms.ToolStripStatusLabel
    Protected WithEvents cmdGlossary As System.Windows.Forms.ToolStripButton
    Protected WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Protected WithEvents mnuData As ToolStripMenuItem
    Protected WithEvents mnuAdvancedMode As ToolStripMenuItem
    Friend WithEvents mnuLicenceManager As ToolStripMenuItem
    Protected WithEvents cmdWindowManager As ToolStripSplitButton
    Friend WithEvents ScreenCaptureToolStripMenuItem As ToolStripMenuItem
    Protected Friend WithEvents cmdAuditTrail As ToolStripButton
    Protected Friend WithEvents toolstripMain As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents cmdAnalysisSet As System.Windows.Forms.PictureBox
    Protected Friend WithEvents cmdDemandSet As System.Windows.Forms.PictureBox
    Protected Friend WithEvents cmdTimeSegment As System.Windows.Forms.PictureBox
    Protected Friend WithEvents ctlAnalysisSets As ColourComboBox
    Protected Friend WithEvents ctlDemandSets As ColourComboBox
    Protected Friend WithEvents ctlTimeSegments As ColourComboBox
    Friend WithEvents mnuTranslator As ToolStripMenuItem
    Protected Friend WithEvents mnuCopyPasteall As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents TableLayoutPanelAnalysisSets As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ToolTipDull As System.Windows.Forms.ToolTip
    Friend WithEvents mnuCreateDemandAnalysisSetOverview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewFileVersion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCreateAdvancedModeOverview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuViewXMLofFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowChangedItems As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxAnalysisSet As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddAnalysisSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyAnalysisSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteAnalysisSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuPropertiesAnalysisSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDemandSet As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddDemandSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyDemandSet As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
