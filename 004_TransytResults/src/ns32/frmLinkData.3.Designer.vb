Namespace ns32
Partial Class frmLinkData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

End Class
End Namespace
