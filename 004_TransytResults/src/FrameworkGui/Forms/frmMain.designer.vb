Namespace FrameworkGui.Forms
Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"
    Protected WithEvents mnuContents As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents MenuSeparatorSixty As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuCloseAll As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTipFancy As System.Windows.Forms.ToolTip
    Friend WithEvents statusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents cmdSep1 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparatorFour As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparatorFive As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuPrintSetup As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparatorTwo As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainMenu As System.Windows.Forms.MenuStrip
    Protected WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparatorTen As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuPaste As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparatorThree As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSep6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSep8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents statusLabelA As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuSeparatorSix As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuCheckGUICulture As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuChangeGUICulture As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuGUICultureNeutral As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuGUICultureFrench As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuViewXML As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuHelpDataFieldFinder As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuViewXPath As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSeparatorOne As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuOpenFolder As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuCloneFile As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents mnuCloseAllFiles As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents cmdOpen As System.Windows.Forms.ToolStripButton
    Protected WithEvents cmdAutorun As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuEmailDataFileToELVITRO As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected WithEvents mnuLayouts As System.Windows.Forms.ToolStripMenuItem
#End Region

End Class
End Namespace
