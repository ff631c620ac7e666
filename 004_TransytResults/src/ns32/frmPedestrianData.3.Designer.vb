Namespace ns32
Partial Class frmPedestrianData
    Inherits ns28.frmCommonTemplate

End Class
End Namespace
