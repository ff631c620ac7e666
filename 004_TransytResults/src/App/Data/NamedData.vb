' Pairs a name with a value of any type; both are fixed in the constructor and can only be read
' afterwards through the name and data properties.
Namespace App.Data
Public Class NamedData(Of T)

#Region "ObjectInt"
    Dim _data As T
    Dim _name As String
    Protected _label As String
    Public ReadOnly Property name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property data() As T
        Get
            Return _data
        End Get
    End Property

    Sub New(ByVal nameIn As String, ByVal dataIn As T)
        _data = dataIn

        _name = nameIn


    End Sub
#End Region

End Class
End Namespace
