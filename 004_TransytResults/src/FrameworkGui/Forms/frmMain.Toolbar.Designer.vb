Namespace FrameworkGui.Forms
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Protected WithEvents mnuAddLayout As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuModifyLayouts As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuLayoutItems As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuPreferences As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuCheckForLatestVersion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NumericalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlphabeticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LinksToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BySharedLinkToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BySignalsNodeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SourcesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ByParentLinkToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents pnlAnalysisSets As System.Windows.Forms.Panel
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents mnuDebugging As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPutAllSchemaOnClipboard As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuGoTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents statusProgressBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuXYGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuGlossary As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Protected WithEvents mnuOnlineHelp As Windows.Forms.ToolStripMenuItem
    Protected WithEvents ToolStripContainer1 As ToolStripContainer
    Protected WithEvents cmdNew As ToolStripButton
    Protected WithEvents cmdPrintPreview As ToolStripButton
    Protected WithEvents cmdPrint As ToolStripButton
    Protected WithEvents cmdSave As ToolStripButton
    Protected WithEvents cmdDown As ToolStripButton
    Protected WithEvents cmdUp As ToolStripButton
    Protected WithEvents cmdPrev As ToolStripButton
    Protected WithEvents cmdNext As ToolStripButton
    Protected WithEvents cmdCopy As ToolStripButton
    Protected WithEvents cmdPaste As ToolStripButton
    Protected WithEvents cmdReport As ToolStripButton
    Protected WithEvents cmdGenerateReport As ToolStripButton
    Protected WithEvents cmdUndo As ToolStripSplitButton
    Protected WithEvents cmdRedo As ToolStripSplitButton
    Protected WithEvents cmdDataOutline As ToolStripButton
    Protected WithEvents cmdDataEditor As ToolStripButton
    Protected WithEvents cmdDataGrid As ToolStripSplitButton
    Protected WithEvents cmdTaskList As ToolStripButton
    Protected WithEvents cmdXyGraph As ToolStripButton
End Class
End Namespace
