Namespace TransytVissimLink

    ''' <summary>
    ''' The states one signal group runs through in a cycle, built on a signal sequence template.
    ''' </summary>
    Public Class SignalProgram
        Implements ISignalTimeline

        Private ReadOnly _signalTimingInfo As List(Of SignalTimingPoint)

        ''' <summary>
        ''' Copies of the template's states, the whole sequence repeated repeatCount times (once
        ''' per green period).
        ''' </summary>
        Public Sub New(ByVal baseSequenceIn As SignalSequence, ByVal repeatCount As Integer)
            Name = baseSequenceIn.Name
            BaseSequence = baseSequenceIn
            _signalTimingInfo = New List(Of SignalTimingPoint)
            For repeat As Integer = 1 To repeatCount
                For Each state As SignalTimingPoint In baseSequenceIn.SignalTimingInfo
                    _signalTimingInfo.Add(state.Copy())
                Next
            Next
        End Sub

        Public Sub New(ByVal nameIn As String, ByVal signalTimingInfoIn As List(Of SignalTimingPoint), ByVal baseSequenceIn As SignalSequence)
            Name = nameIn
            BaseSequence = baseSequenceIn
            _signalTimingInfo = signalTimingInfoIn
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property BaseSequence As SignalSequence

        Public ReadOnly Property SignalTimingInfo As IList(Of SignalTimingPoint) Implements ISignalTimeline.SignalTimingInfo
            Get
                Return _signalTimingInfo
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the program has no states.
        ''' </summary>
        Public ReadOnly Property SignalTimingInfoFirst As SignalTimingPoint Implements ISignalTimeline.SignalTimingInfoFirst
            Get
                Return _signalTimingInfo.FirstOrDefault()
            End Get
        End Property

        Public Function GetNext(ByVal current As SignalTimingPoint) As SignalTimingPoint Implements ISignalTimeline.GetNext
            Return _signalTimingInfo((_signalTimingInfo.IndexOf(current) + 1) Mod _signalTimingInfo.Count)
        End Function

    End Class

End Namespace
