Namespace ns32
Partial Friend Class frmLinkData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

End Class
End Namespace
