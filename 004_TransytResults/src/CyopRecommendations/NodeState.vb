' Records one node's cycling state and oversaturation flag within a run. The stored state is one
' more than the value passed to RecordCycling, so an input of 0 reads back as 1, "Single". Before
' anything is recorded, the state is -1 and the node counts as oversaturated.
Namespace CyopRecommendations

Friend Class NodeState
    Private m_state As String
    Private m_CyclingState As Integer
    Private m_oversaturated As Boolean
    Private m_offset As Double
    Public Sub New()
        Me.m_CyclingState = -1
        Me.m_oversaturated = True
        Me.m_offset = -1
    End Sub
    Public ReadOnly Property CyclingState() As Integer
        Get
            Return Me.m_CyclingState
        End Get
    End Property
    Public ReadOnly Property CyclingStateName() As String
        Get
            ' Any state outside 1 to 4 throws, including the default -1 of a node that was never
            ' recorded.
            Select Case (Me.CyclingState)
                Case 1
                    Return "Single"
                Case 2
                    Return "Double"
                Case 3
                    Return "Triple"
                Case 4
                    Return "Quadruple"
                Case Else
                    Throw New Exception(("Unknown cycling state: " + CStr(Me.CyclingState)))
            End Select
        End Get
    End Property
    Public ReadOnly Property oversaturated() As Boolean
        Get
            Return Me.m_oversaturated
        End Get
    End Property
    Public Sub RecordCycling(ByVal state As Integer, ByVal oversaturated As Boolean)
        Me.m_CyclingState = state + 1
        Me.m_oversaturated = oversaturated
    End Sub
End Class
End Namespace
