' Holds one run's result: a NodeState for each node id, plus the pi value and cycle time. Pi and
' cycle time stay at -1 until SetResult is called.
Namespace CyopRecommendations

Friend Class CycleRun
    Private cytmpData As Dictionary(Of String, NodeState)
    Private m_pi As Double
    Private m_cycleTime As Integer
    Public ReadOnly Property nodes() As IDictionary(Of String, NodeState)
        Get
            Return Me.cytmpData
        End Get
    End Property
    Public ReadOnly Property pi() As Double
        Get
            Return Me.m_pi
        End Get
    End Property
    Public ReadOnly Property cycletime() As Integer
        Get
            Return Me.m_cycleTime
        End Get
    End Property
    Public Sub New(ByVal ids As ICollection(Of String))
        Me.cytmpData = New Dictionary(Of String, NodeState)
        Me.m_pi = -1
        Me.m_cycleTime = -1
        Dim id As String
        For Each id In ids
            ' Dictionary.Add throws if the id collection contains a duplicate.
            Me.cytmpData.Add(id, New NodeState)
        Next
    End Sub
    Public Sub SetResult(ByVal pi As Double, ByVal cycleTime As Integer)
        Me.m_pi = pi
        Me.m_cycleTime = cycleTime
    End Sub
End Class

End Namespace
