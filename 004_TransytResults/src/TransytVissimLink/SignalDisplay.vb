Namespace TransytVissimLink

    ''' <summary>
    ''' A display of the signal file (id and state name) and the TRANSYT state it stands for:
    ''' red and red/amber are Red, green and flashing green are Green, every other state (amber,
    ''' off, flashing amber) is Amber.
    ''' </summary>
    Public Class SignalDisplay

        Private ReadOnly _state As String

        Public Sub New(ByVal idIn As Integer, ByVal stateIn As String)
            Id = idIn
            _state = stateIn
        End Sub

        Public ReadOnly Property Id As Integer

        Public ReadOnly Property StateTransyt As SignalAspect
            Get
                Select Case _state.ToUpperInvariant().Replace("_", "").Replace("/", "").Replace(" ", "")
                    Case "RED", "REDAMBER"
                        Return SignalAspect.Red
                    Case "GREEN", "FLASHINGGREEN"
                        Return SignalAspect.Green
                    Case Else
                        Return SignalAspect.Amber
                End Select
            End Get
        End Property

    End Class

End Namespace
