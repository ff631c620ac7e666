Namespace ns32
Partial Class frmPedestrianData
    Inherits FormTemplates.frmCommonTemplate

End Class
End Namespace
