Namespace ns32
Partial Class frmPedestrianData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

End Class
End Namespace
