Namespace ns32
Partial Friend Class frmLinkData
    Inherits ns28.frmCommonTemplate

End Class
End Namespace
