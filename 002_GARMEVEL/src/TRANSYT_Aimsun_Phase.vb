''' <summary>
''' One stage of the cycle: the time it starts and the signal groups that are green throughout it.
''' It lasts until the next phase starts; the node works that out, because no end time is stored
''' here.
''' </summary>
Public Class TRANSYT_Aimsun_Phase


    Private _from As Integer
    Private _signal_groups As List(Of TRANSYT_Aimsun_SignalGroup)
    Public ReadOnly Property from As Integer
        Get
            Return _from
        End Get
    End Property
    Public ReadOnly Property signal_groups As List(Of TRANSYT_Aimsun_SignalGroup)
        Get
            Return _signal_groups
        End Get
    End Property

    Public Sub New(from_in As Integer, signal_groups_in As List(Of TRANSYT_Aimsun_SignalGroup))
        _from = from_in
        _signal_groups = signal_groups_in
    End Sub

End Class
