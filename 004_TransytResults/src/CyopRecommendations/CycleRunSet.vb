' Groups CycleRun results by cycle time and moves between them by lowest pi or by neighbouring
' cycle time. The node id list must be set before any run is created, because each new run builds
' its node states from that list. The constructor fills the set in two passes: first the runs and
' their pi values, then every node's cycling state in every run.
Namespace CyopRecommendations

Friend Class CycleRunSet
    Private cytmpData As Dictionary(Of Integer, CycleRun)
    Private ids As List(Of String)
    Public ReadOnly Property runs() As ICollection(Of CycleRun)
        Get
            Return Me.cytmpData.Values
        End Get
    End Property
    Public Function FindLowestPi() As CycleRun
        Dim cyopCytmpDataRun As CycleRun = Nothing
        For Each run As CycleRun In Me.runs
            ' Keeps the strictly smaller pi, so on a tie the run met first stays; a current best
            ' with pi 0 is always replaced. For pi values 5.2, 3.1 and 4.0 this returns the run
            ' with 3.1. An empty set returns Nothing.
            If (Not (cyopCytmpDataRun) Is Nothing) AndAlso ((run.pi < cyopCytmpDataRun.pi) Or (cyopCytmpDataRun.pi = 0)) Then
                cyopCytmpDataRun = run
            ElseIf cyopCytmpDataRun Is Nothing Then
                cyopCytmpDataRun = run
            End If
        Next
        Return cyopCytmpDataRun
    End Function
    ''' <summary>
    ''' Returns the run with the smallest cycle time strictly above the given one. For cycle times
    ''' 60, 80 and 100, from 80 this gives 100, and from 100 it gives the given run back, because
    ''' nothing is larger. The given run must not be Nothing.
    ''' </summary>
    Public Function FindNextCycleTime(ByVal currentCyopCytmpDataRun As CycleRun) As CycleRun
        Dim returnRun As CycleRun = Nothing
        Dim nextCyopCytmpDataRun As CycleRun = Nothing
        For Each run As CycleRun In Me.runs
            If run.cycletime > currentCyopCytmpDataRun.cycletime Then
                If nextCyopCytmpDataRun Is Nothing Then
                    nextCyopCytmpDataRun = run
                Else
                    If run.cycletime < nextCyopCytmpDataRun.cycletime Then
                        nextCyopCytmpDataRun = run
                    End If
                End If
            End If
        Next
        If nextCyopCytmpDataRun Is Nothing Then
            returnRun = currentCyopCytmpDataRun
        Else
            returnRun = nextCyopCytmpDataRun
        End If
        Return returnRun
    End Function
    ''' <summary>
    ''' Mirror of FindNextCycleTime: it gives the largest cycle time strictly below the given one.
    ''' For cycle times 60, 80 and 100, from 80 this gives 60, and from 60 it gives the given run
    ''' back.
    ''' </summary>
    Public Function FindPreviousCycleTime(ByVal currentCyopCytmpDataRun As CycleRun) As CycleRun
        Dim returnRun As CycleRun = Nothing
        Dim previousCyopCytmpDataRun As CycleRun = Nothing
        For Each run As CycleRun In Me.runs
            If run.cycletime < currentCyopCytmpDataRun.cycletime Then
                If previousCyopCytmpDataRun Is Nothing Then
                    previousCyopCytmpDataRun = run
                Else
                    If run.cycletime > previousCyopCytmpDataRun.cycletime Then
                        previousCyopCytmpDataRun = run
                    End If
                End If
            End If
        Next
        If previousCyopCytmpDataRun Is Nothing Then
            returnRun = currentCyopCytmpDataRun
        Else
            returnRun = previousCyopCytmpDataRun
        End If
        Return returnRun
    End Function
    Public Sub New()
        Me.cytmpData = New Dictionary(Of Integer, CycleRun)
    End Sub
    Public Sub New(ByVal cyopData As Dictionary(Of Integer, CyopCycle))
        Me.cytmpData = New Dictionary(Of Integer, CycleRun)
        For Each cyopCytmpDataRunFromInput As KeyValuePair(Of Integer, CyopCycle) In cyopData
            ' The node ids come from the first input cycle only; a later cycle that lacks one of
            ' those names makes the second pass throw KeyNotFoundException.
            If Me.ids Is Nothing Then
                Me.SetNodeIds(cyopCytmpDataRunFromInput.Value.ValuesByName.Keys)
            End If
            Dim cyopCytmpDataRun As CycleRun = New CycleRun(cyopCytmpDataRunFromInput.Value.ValuesByName.Keys)
            Me.SetRunPi(cyopCytmpDataRunFromInput.Key, cyopCytmpDataRunFromInput.Value.Pi)
        Next
        For Each cyopCytmpDataRunFromInput As KeyValuePair(Of Integer, CyopCycle) In cyopData
            For Each id As String In Me.ids
                ' The DisplayMode value is cast to an integer cycling state, and saturation is
                ' always recorded as False. Cycles whose pi was zero have no run, so SetNodeState
                ' ignores them.
                Me.SetNodeState(cyopCytmpDataRunFromInput.Key, id, CType(cyopCytmpDataRunFromInput.Value.ValuesByName.Item(id), Integer), False)
            Next
        Next
    End Sub
    Public Sub SetNodeIds(ByVal ids As ICollection(Of String))
        Me.ids = New List(Of String)(ids)
    End Sub
    Public Sub SetRunPi(ByVal cycletime As Integer, ByVal pi As Double)
        ' A pi of exactly zero creates no run and updates none, so that cycle time stays out of
        ' the set.
        If pi <> 0.0R Then
            If Not Me.cytmpData.ContainsKey(cycletime) Then
                Dim cyopCytmpDataRun As CycleRun = New CycleRun(Me.ids)
                Me.cytmpData.Add(cycletime, cyopCytmpDataRun)
            End If
            Me.cytmpData.Item(cycletime).SetResult(pi, cycletime)
        End If
    End Sub
    Public Sub SetNodeState(ByVal cycletime As Integer, ByVal id As String, ByVal state As Integer, ByVal saturated As Boolean)
        ' An unknown cycle time is ignored, but an unknown node id throws KeyNotFoundException.
        If Me.cytmpData.ContainsKey(cycletime) Then
            Me.cytmpData.Item(cycletime).nodes.Item(id).RecordCycling(state, saturated)
        End If
    End Sub

End Class
End Namespace
