' Pairs a result column name with its numeric value; both can be changed later.
Namespace Vissim.Results
Friend Class ResultValue

    Public Sub New(nameIn As String, valueIn As Double)

        Name = nameIn
        Value = valueIn

    End Sub

    Public Property Name As String
    Public Property Value As Double

End Class
End Namespace
