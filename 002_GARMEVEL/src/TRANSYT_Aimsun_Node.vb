''' <summary>
''' Models one signalised junction as its signal groups plus the phases of the cycle, and keeps the
''' two views consistent when it is built. Given only groups, it derives phases from the groups'
''' green periods. Given phases as well, it rebuilds every group's green periods from which phases
''' contain that group, and replaces them through setGreenPeriods. The phase list is treated as
''' circular: getPhase and getPhasePoint wrap an index past the end back to the start.
''' getPhaseDuration relies on that wrap to measure from one phase's start to the next.
''' </summary>
Public Class TRANSYT_Aimsun_Node

    Private _id As Integer
    Private _name As String
    Private _signal_groups As List(Of TRANSYT_Aimsun_SignalGroup)
    Private _phases As List(Of TRANSYT_Aimsun_Phase)
    Public ReadOnly Property id As Integer
        Get
            Return _id
        End Get
    End Property
    Public ReadOnly Property name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property signal_groups As IList(Of TRANSYT_Aimsun_SignalGroup)
        Get
            Return _signal_groups
        End Get
    End Property
    Public ReadOnly Property phases As IList(Of TRANSYT_Aimsun_Phase)
        Get
            Return _phases
        End Get
    End Property
    Public Sub New(id_in As Integer, name_in As String, signal_groups_in As List(Of TRANSYT_Aimsun_SignalGroup))
        _id = id_in
        _name = name_in
        _signal_groups = signal_groups_in
        ' With no phases supplied, they are built from the groups' green_periods, so every group
        ' must already carry a green period list.
        ConvertGreenPeriodsToPhases()
    End Sub

    Public Sub New(id_in As Integer, name_in As String, signal_groups_in As List(Of TRANSYT_Aimsun_SignalGroup), phases_in As List(Of TRANSYT_Aimsun_Phase))
        _id = id_in
        _name = name_in
        _signal_groups = signal_groups_in
        _phases = phases_in
        ' With phases supplied, any green periods the groups already had are overwritten by ones
        ' rebuilt from phase membership.
        ConvertPhasesToGreenPeriods()
    End Sub

    ''' <summary>
    ''' Measures from this phase's start to the next phase's start, taking the first phase as next
    ''' after the last. Phases at 0, 20 and 45 with cycle 60 give 20, 25 and, for the last, 0 + 60 -
    ''' 45 = 15.
    ''' </summary>
    Public Function getPhaseDuration(phase As TRANSYT_Aimsun_Phase, cycletime As Integer) As Integer
        Dim index As Integer = phases.IndexOf(phase)
        Dim nphase As TRANSYT_Aimsun_Phase = getPhase(index + 1)

        Dim startphase = phase.from
        Dim endphase = nphase.from

        ' A lower next start means the span crosses the cycle end, so one cycle is added before
        ' subtracting.
        If endphase < startphase Then
            endphase += cycletime


        End If

        Return endphase - startphase
    End Function

    ''' <summary>
    ''' For each group, a green period starts where the group is absent in one phase and present in
    ''' the next. It ends at the start of the first later phase after the last one that still holds
    ''' the group. For phases A(0,{g}), B(20,{}), C(40,{g}), g gets the wrapping period (40, 20). A
    ''' group present in every phase, or in none, gets an empty list.
    ''' </summary>
    Private Sub ConvertPhasesToGreenPeriods()
        Dim phasecount = _phases.Count
        For Each grp In _signal_groups
            Dim periods As New List(Of TRANSYT_Aimsun_GreenPeriod)

            For i = 0 To phasecount - 1
                Dim phase1 = getPhase(i)
                Dim phase2 = getPhase(i + 1)
                If phase1.signal_groups.Contains(grp) = False And phase2.signal_groups.Contains(grp) = True Then
                    Dim str = phase2.from
                    ' j starts at 0, so phase3 is phase1, which lacks the group; the search
                    ' therefore goes forward from the phase where green began, wrapping if needed.
                    For j = 0 To phasecount - 1
                        Dim phase3 = getPhase(i + j)
                        Dim phase4 = getPhase(i + j + 1)
                        If phase3.signal_groups.Contains(grp) = True And phase4.signal_groups.Contains(grp) = False Then
                            Dim end_ = phase4.from
                            periods.Add(New TRANSYT_Aimsun_GreenPeriod(str, end_))
                            Exit For
                        End If
                    Next
                End If
            Next
            ' The group's list is replaced even when no period was found.
            grp.setGreenPeriods(periods)
        Next
    End Sub

    ''' <summary>
    ''' Subtracting the count at most twice handles indices up to three times the count minus one;
    ''' callers here reach at most twice the count minus one. An empty phase list makes Item(0)
    ''' throw.
    ''' </summary>
    Private Function getPhase(index As Integer) As TRANSYT_Aimsun_Phase
        Dim maxindex = _phases.Count
        If index >= maxindex Then
            index -= maxindex
        End If
        If index >= maxindex Then
            index -= maxindex
        End If

        Return _phases.Item(index)
    End Function


    ''' <summary>
    ''' Collects every distinct green start and end, sorts them, and makes one phase at each point.
    ''' A phase holds each group that is green for the whole span up to the next point; the last
    ''' span wraps to the first point.
    ''' </summary>
    Private Sub ConvertGreenPeriodsToPhases()
        Dim phase_points As New List(Of Integer) ' Holds the start and end of each green period.
        ' Zero is always a boundary, so one phase begins at the start of the cycle even when no
        ' green begins there.
        phase_points.Add(0)
        For Each grp In signal_groups
            For Each gp In grp.green_periods
                If phase_points.Contains(gp.str) = False Then
                    phase_points.Add(gp.str)
                End If
                If phase_points.Contains(gp.end) = False Then
                    phase_points.Add(gp.end)
                End If
            Next
        Next
        phase_points.Sort()
        Dim phases As New List(Of TRANSYT_Aimsun_Phase)


        For i = 0 To phase_points.Count - 1
            Dim from = getPhasePoint(phase_points, i)
            Dim nfrom = getPhasePoint(phase_points, i + 1)

            Dim grps As New List(Of TRANSYT_Aimsun_SignalGroup)

            For Each grp In signal_groups
                For Each gp In grp.green_periods
                    ' Only a non-wrapping span can be fully covered by a non-wrapping period; a
                    ' wrapping period can never pass this test.
                    If from < nfrom Then
                        If gp.str <= from And gp.end >= nfrom Then
                            If grps.Contains(grp) = False Then
                                grps.Add(grp)
                            End If
                        End If
                    End If

                    ' A wrapping period covers spans that end at or before its end. With points 0,
                    ' 10, 50 and a period (50, 10), the spans 0–10 and the last span 50→0 pass
                    ' here.
                    If gp.str > gp.end Then
                        If gp.str >= nfrom And gp.end >= nfrom Then
                            If grps.Contains(grp) = False Then
                                grps.Add(grp)
                            End If
                        End If
                    End If

                    ' A wrapping period also covers spans that start at or after its start.
                    If gp.str > gp.end Then
                        If gp.str <= from And gp.end <= from Then
                            If grps.Contains(grp) = False Then
                                grps.Add(grp)
                            End If
                        End If
                    End If
                Next
            Next
            phases.Add(New TRANSYT_Aimsun_Phase(from, grps))
        Next
        _phases = phases
    End Sub

    ''' <summary>
    ''' Uses the same wrap as getPhase, so index Count returns the first point, which is 0.
    ''' </summary>
    Private Function getPhasePoint(phase_points As List(Of Integer), index As Integer) As Integer
        Dim maxindex = phase_points.Count
        If index >= maxindex Then
            index -= maxindex
        End If
        If index >= maxindex Then
            index -= maxindex
        End If

        Return phase_points.Item(index)
    End Function
End Class
