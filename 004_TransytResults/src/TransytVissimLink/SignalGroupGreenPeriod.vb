Namespace TransytVissimLink

    ''' <summary>
    ''' One green period of a signal group, start and end in ms within the cycle.
    ''' </summary>
    Public Class SignalGroupGreenPeriod

        Public Sub New(ByVal greenStartMsIn As Integer, ByVal greenEndMsIn As Integer, ByVal visibilityIn As Visibility)
            GreenStartMs = greenStartMsIn
            GreenEndMs = greenEndMsIn
            Visibility = visibilityIn
        End Sub

        Public ReadOnly Property GreenStartMs As Integer
        Public ReadOnly Property GreenEndMs As Integer
        Public ReadOnly Property Visibility As Visibility

    End Class

End Namespace
