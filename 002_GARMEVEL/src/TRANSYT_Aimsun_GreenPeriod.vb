''' <summary>
''' Holds one green interval of a signal cycle as start and end times. The end may be lower than the
''' start when green runs past the end of the cycle, and duration then adds the cycle length: start
''' 50, end 10 and cycle 60 give 60 - 40 = 20.
''' </summary>
Public Class TRANSYT_Aimsun_GreenPeriod

    Private _str As Integer
    Private _end As Integer
    Public ReadOnly Property str As Integer
        Get
            Return _str
        End Get
    End Property
    Public ReadOnly Property [end] As Integer
        Get
            Return _end
        End Get
    End Property

    Public ReadOnly Property duration(cycletime As Integer) As Integer
        Get
            If _end < _str Then
                Return cycletime - Math.Abs(_end - _str)
            Else
                Return _end - _str
            End If
        End Get
    End Property

    Public Sub New(str_in As Integer, end_in As Integer)
        _str = str_in
        _end = end_in
    End Sub
End Class
