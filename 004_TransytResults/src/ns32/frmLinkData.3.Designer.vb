Namespace ns32
Partial Class frmLinkData
    Inherits ns28.frmCommonTemplate

End Class
End Namespace
