Namespace TRANSYT.Updating
Partial Public Class OnValueChangeTransyt
    Inherits DataFileRules.ValueChangeHandlerBase

End Class
End Namespace
