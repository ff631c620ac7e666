Namespace TransytVissimLink

    ''' <summary>
    ''' One state of a signal group's sequence: a display shown either from a command time (ms in
    ''' the cycle, once set) or for a fixed duration (ms).
    ''' </summary>
    Public Class SignalTimingPoint

        Private _time As Integer
        Private _timePresent As Boolean = False
        Private _duration As Integer

        Public Sub New(ByVal signalDisplayIn As SignalDisplay, ByVal durationIn As Integer)
            SignalDisplay = signalDisplayIn
            _duration = durationIn
        End Sub

        Public ReadOnly Property SignalDisplay As SignalDisplay

        Public ReadOnly Property Time As Integer
            Get
                Return _time
            End Get
        End Property

        Public ReadOnly Property TimePresent As Boolean
            Get
                Return _timePresent
            End Get
        End Property

        Public ReadOnly Property Duration As Integer
            Get
                Return _duration
            End Get
        End Property

        Public Sub SetTime(ByVal timeIn As Integer)
            _time = timeIn
            _timePresent = True
        End Sub

        Public Sub SetDuration(ByVal durationIn As Integer)
            _duration = durationIn
        End Sub

        Public Function Copy() As SignalTimingPoint
            Return DirectCast(Me.MemberwiseClone(), SignalTimingPoint)
        End Function

    End Class

End Namespace
