Namespace TRANSYT_GUI.Forms
Partial Class frmTRANSYT
    Inherits FrameworkGui.Forms.frmMain

    Protected WithEvents mnuCompareFilesR As System.Windows.Forms.ToolStripMenuItem

End Class
End Namespace
