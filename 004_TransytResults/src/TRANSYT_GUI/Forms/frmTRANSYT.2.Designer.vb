Namespace TRANSYT_GUI.Forms
Partial Class frmTRANSYT
    Inherits FrameworkGui.Forms.frmMain

End Class
End Namespace
