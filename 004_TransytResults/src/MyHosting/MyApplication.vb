Namespace MyHosting
Partial Friend Class MyApplication
    Inherits Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase
End Class
End Namespace
