' Base class whose ProcessDataFile does nothing unless a subclass overrides it.
Imports Core
Imports Framework.DataFileNS

Namespace App.Base
Friend Class GraphUtilityBase

    Protected Friend Sub New()
    End Sub

    Public Overridable Sub ProcessDataFile(ByVal dataFile As DataFile, ByVal dataItem As IXmlTextSerializable)
    End Sub
End Class
End Namespace
