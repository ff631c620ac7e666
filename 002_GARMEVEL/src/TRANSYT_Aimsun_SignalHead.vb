''' <summary>
''' Stores where a signal head sits as a start point and an end point, each a TRANSYT_Aimsun_Vector.
''' </summary>
Public Class TRANSYT_Aimsun_SignalHead

    Private strpos As TRANSYT_Aimsun_Vector
    Private endpos As TRANSYT_Aimsun_Vector
    Public ReadOnly Property StrLocation As TRANSYT_Aimsun_Vector
        Get
            Return strpos
        End Get
    End Property
    Public ReadOnly Property EndLocation As TRANSYT_Aimsun_Vector
        Get
            Return endpos
        End Get
    End Property

    Public Sub New(str_pos_x_in As Double, str_pos_y_in As Double, end_pos_x_in As Double, end_pos_y_in As Double)
        strpos = New TRANSYT_Aimsun_Vector(str_pos_x_in, str_pos_y_in)
        endpos = New TRANSYT_Aimsun_Vector(end_pos_x_in, end_pos_y_in)
    End Sub

    Public Sub New(positions As List(Of Double))
        ' Reads the first four values as start x, start y, end x, end y; a list with fewer values
        ' throws, and any values after the fourth are ignored.
        Me.New(positions(0), positions(1), positions(2), positions(3))
    End Sub


End Class
