Namespace TransytVissimLink

    ''' <summary>
    ''' A signal group of a controller: its green periods and the program its states come from
    ''' (Nothing when read from controller attributes).
    ''' </summary>
    Public Class SignalGroup

        Public Sub New(ByVal idIn As Integer, ByVal greenPeriodsIn As List(Of SignalGroupGreenPeriod), ByVal signalSequenceIn As SignalProgram)
            Id = idIn
            GreenPeriods = greenPeriodsIn
            SignalSequence = signalSequenceIn
        End Sub

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property GreenPeriods As List(Of SignalGroupGreenPeriod)
        Public ReadOnly Property SignalSequence As SignalProgram

    End Class

End Namespace
