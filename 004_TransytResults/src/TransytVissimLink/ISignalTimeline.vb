Namespace TransytVissimLink

    ''' <summary>
    ''' A signal group's states in order, read as a ring: the point after the last is the first.
    ''' </summary>
    Public Interface ISignalTimeline
        ReadOnly Property SignalTimingInfo As IList(Of SignalTimingPoint)
        ReadOnly Property SignalTimingInfoFirst As SignalTimingPoint
        Function GetNext(ByVal current As SignalTimingPoint) As SignalTimingPoint
    End Interface

End Namespace
