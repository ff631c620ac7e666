Namespace ns33
Partial Class frmTrafficStreamData
    Inherits ns28.frmCommonTemplate

End Class
End Namespace
