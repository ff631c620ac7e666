Namespace ns31
Partial Class frmMainData
    Inherits ns28.frmCommonTemplate

End Class
End Namespace
