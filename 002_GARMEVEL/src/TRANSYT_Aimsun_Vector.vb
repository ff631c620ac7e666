''' <summary>
''' A point of the simulation network in its own coordinates.
''' </summary>
Public Class TRANSYT_Aimsun_Vector

    Private _x As Double
    Private _y As Double
    Public ReadOnly Property x As Double
        Get
            Return _x
        End Get
    End Property
    Public ReadOnly Property y As Double
        Get
            Return _y
        End Get
    End Property

    Public Sub New(x_in As Double, y_in As Double)
        _x = x_in
        _y = y_in
    End Sub
End Class
