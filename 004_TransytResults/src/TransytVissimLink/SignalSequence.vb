Namespace TransytVissimLink

    ''' <summary>
    ''' A signal sequence template of the signal file (e.g. red, red/amber, green, amber) with the
    ''' default duration of each state.
    ''' </summary>
    Public Class SignalSequence

        Public Sub New(ByVal idIn As Integer, ByVal nameIn As String, ByVal statesIn As List(Of SignalTimingPoint))
            Id = idIn
            Name = nameIn
            SignalTimingInfo = statesIn
        End Sub

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property Name As String
        Public ReadOnly Property SignalTimingInfo As IList(Of SignalTimingPoint)

    End Class

End Namespace
