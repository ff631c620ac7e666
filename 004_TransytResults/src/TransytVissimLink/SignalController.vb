Namespace TransytVissimLink

    ''' <summary>
    ''' A fixed-time signal controller as read from (and written to) its signal file: its signal
    ''' groups by id and the cycle time in ms.
    ''' </summary>
    Public Class SignalController

        Private _cycleTime As Integer

        Public Sub New(ByVal idIn As Integer, ByVal signalGroupsIn As Dictionary(Of Integer, SignalGroup), ByVal cycleTimeIn As Integer)
            Id = idIn
            SignalGroups = signalGroupsIn
            _cycleTime = cycleTimeIn
        End Sub

        Public ReadOnly Property Id As Integer
        Public ReadOnly Property SignalGroups As Dictionary(Of Integer, SignalGroup)

        Public ReadOnly Property CycleTime As Integer
            Get
                Return _cycleTime
            End Get
        End Property

        ''' <summary>
        ''' The cycle time in whole seconds, rounded as in VissimConnector.GetCycleTime (90000 ms
        ''' gives 90).
        ''' </summary>
        Public ReadOnly Property ResultantCycleTime As Integer
            Get
                Return CInt(_cycleTime / 1000)
            End Get
        End Property

        Public Sub SetCycleTime(ByVal cycleTimeIn As Integer)
            _cycleTime = cycleTimeIn
        End Sub

    End Class

End Namespace
