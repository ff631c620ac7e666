Namespace ns31
Partial Class frmMainData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

End Class
End Namespace
