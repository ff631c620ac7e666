Namespace ns33
Partial Class frmTrafficStreamData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

End Class
End Namespace
