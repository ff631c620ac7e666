' Supplies a default single-entry list of status names, which subclasses override.
Namespace App.Base
Friend Class StatusListBase

    Protected Friend Sub New()
    End Sub

    Public Overridable Function GetStatusNames() As String()
        Return New String() {""}
    End Function

End Class
End Namespace
