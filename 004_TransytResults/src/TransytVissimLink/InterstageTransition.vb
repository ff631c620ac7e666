Namespace TransytVissimLink

    ''' <summary>
    ''' One interstage of a stage program as seen by one signal group: when it begins (ms), the
    ''' group's states during it, and the group's state in the stage before and after. Sorting
    ''' orders by begin.
    ''' </summary>
    Friend Class InterstageTransition
        Implements IComparable(Of InterstageTransition)

        Public Sub New(ByVal beginIn As Integer, ByVal sequenceIn As SignalProgram, ByVal fromStateIn As SignalAspect, ByVal toStateIn As SignalAspect)
            Begin = beginIn
            Sequence = sequenceIn
            FromState = fromStateIn
            ToState = toStateIn
        End Sub

        Public ReadOnly Property Begin As Integer
        Public ReadOnly Property Sequence As SignalProgram
        Public ReadOnly Property FromState As SignalAspect
        Public ReadOnly Property ToState As SignalAspect

        Public Function CompareTo(ByVal other As InterstageTransition) As Integer Implements IComparable(Of InterstageTransition).CompareTo
            Return Begin.CompareTo(other.Begin)
        End Function

    End Class

End Namespace
