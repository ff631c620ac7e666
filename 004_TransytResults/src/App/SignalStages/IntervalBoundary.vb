' Turns the green periods of every phase into a time-sorted list of start (Rising) and end
' (Falling) boundaries, walked as a circle. BuildBoundaries also finds the gap between two
' consecutive greens of the same phase. MergeOverlapping and FindOverlappingPair combine
' overlapping gaps, and each merged gap is added as a boundary pair with no GreenPeriod. CompareTo
' fixes the order for both sorts, and the neighbour walks rely on the list containing the boundary
' itself.
Imports App.FileLoading

Namespace App.SignalStages
    Class IntervalBoundary
        Implements IComparable(Of IntervalBoundary)

        Public Sub New(greenPeriodIn As SignalModel.PhaseGreenPeriod, ByVal typeIn As Polarity, ByVal timeIn As Integer)
            Me.GreenPeriod = greenPeriodIn
            Me.BoundaryType = typeIn
            Me.Time = timeIn
        End Sub

        ''' <summary>
        ''' Wraps from the last element to the first. Me must be in the list, matched by IndexOf,
        ''' and the list must not be empty.
        ''' </summary>
        Public Function GetNext(list As List(Of IntervalBoundary)) As IntervalBoundary
            Dim index As Integer = (list.IndexOf(Me) + 1) Mod list.Count
            Return list.Item(index)
        End Function

        ''' <summary>
        ''' Adding list.Count before Mod keeps the index non-negative, so the first element's
        ''' predecessor is the last.
        ''' </summary>
        Public Function GetPrevious(ByVal list As List(Of IntervalBoundary)) As IntervalBoundary
            Dim index As Integer = (list.IndexOf(Me) - 1 + list.Count) Mod list.Count
            Return list.Item(index)
        End Function

        ''' <summary>
        ''' Starts at Me, so a boundary already of the wanted type returns itself. The walk ends
        ''' only if the list holds a boundary of that type, which BuildBoundaries ensures because
        ''' every period adds one of each.
        ''' </summary>
        Private Function FindNextOfType(ByVal list As List(Of IntervalBoundary), ByVal wanted As Polarity) As IntervalBoundary
            Dim boundary As IntervalBoundary = Me

            While boundary.BoundaryType <> wanted
                boundary = boundary.GetNext(list)
            End While

            Return boundary
        End Function

        Private Function FindPreviousOfType(ByVal list As List(Of IntervalBoundary), ByVal wanted As Polarity) As IntervalBoundary
            Dim boundary As IntervalBoundary = Me

            While boundary.BoundaryType <> wanted
                boundary = boundary.GetPrevious(list)
            End While

            Return boundary
        End Function

        ''' <summary>
        ''' Orders by Time, and at equal times puts Falling before Rising, so a green ending at t
        ''' sorts ahead of one starting at t.
        ''' </summary>
        Private Function CompareTo(ByVal other As IntervalBoundary) As Integer Implements IComparable(Of IntervalBoundary).CompareTo
            If Me.Time = other.Time Then
                If Me.BoundaryType = Polarity.Rising And other.BoundaryType = Polarity.Falling Then
                    Return 1
                ElseIf Me.BoundaryType = Polarity.Falling And other.BoundaryType = Polarity.Rising Then
                    Return -1
                End If
            End If

            Return Me.Time - other.Time
        End Function

        Public Shared Function BuildBoundaries(model As SignalModel.SignalControllerModel) As List(Of IntervalBoundary)
            Dim allBoundaries As List(Of IntervalBoundary) = New List(Of IntervalBoundary)()

            For Each phase As SignalModel.PlanPhase In model.Phases.Values
                For Each period As SignalModel.PhaseGreenPeriod In phase.GreenPeriods
                    allBoundaries.Add(New IntervalBoundary(period, Polarity.Rising, period.StartTime))
                    allBoundaries.Add(New IntervalBoundary(period, Polarity.Falling, period.EndTime))
                Next
            Next
            allBoundaries.Sort()
            Dim gapPeriods As List(Of SignalModel.PhaseGreenPeriod) = New List(Of SignalModel.PhaseGreenPeriod)()

            For Each boundary As IntervalBoundary In allBoundaries
                ' For a Falling boundary, this looks at the next Rising boundary and every
                ' boundary at that time. A gap is recorded only if the same phase starts there.
                ' Example: A green 10–20 and 30–40 gives gap 20–30, and A's end at 40 wraps to its
                ' start at 10 for gap 40–10. If B started at 25, A's end at 20 would meet B first
                ' and add nothing.
                For Each nextBoundary As IntervalBoundary In IntervalBoundary.GetAtSameTime(allBoundaries, boundary.FindNextOfType(allBoundaries, Polarity.Rising))
                    If (boundary.BoundaryType = Polarity.Falling And nextBoundary.BoundaryType = Polarity.Rising) AndAlso (boundary.GreenPeriod IsNot Nothing And nextBoundary.GreenPeriod IsNot Nothing) AndAlso boundary.GreenPeriod.Phase = nextBoundary.GreenPeriod.Phase Then
                        gapPeriods.Add(New SignalModel.PhaseGreenPeriod(model, "DUMMY!", boundary.GreenPeriod.EndTime, nextBoundary.GreenPeriod.StartTime))
                    End If
                Next

                ' Mirror check from a Rising boundary back to the nearest Falling one, so gap
                ' 20–30 above is found again from A's start at 30.
                For Each previousBoundary As IntervalBoundary In IntervalBoundary.GetAtSameTime(allBoundaries, boundary.FindPreviousOfType(allBoundaries, Polarity.Falling))
                    If (boundary.BoundaryType = Polarity.Rising And previousBoundary.BoundaryType = Polarity.Falling) AndAlso (boundary.GreenPeriod IsNot Nothing And previousBoundary.GreenPeriod IsNot Nothing) AndAlso boundary.GreenPeriod.Phase = previousBoundary.GreenPeriod.Phase Then
                        gapPeriods.Add(New SignalModel.PhaseGreenPeriod(model, "DUMMY!", previousBoundary.GreenPeriod.EndTime, boundary.GreenPeriod.StartTime))
                    End If
                Next
            Next
            gapPeriods = IntervalBoundary.MergeOverlapping(model, gapPeriods)

            ' Gap boundaries carry Nothing as GreenPeriod, which sets them apart from green
            ' boundaries. The second Sort interleaves them by time.
            For Each gap As SignalModel.PhaseGreenPeriod In gapPeriods
                allBoundaries.Add(New IntervalBoundary(Nothing, Polarity.Rising, gap.StartTime))
                allBoundaries.Add(New IntervalBoundary(Nothing, Polarity.Falling, gap.EndTime))
            Next

            allBoundaries.Sort()
            Return allBoundaries
        End Function

        ''' <summary>
        ''' Replaces the first overlapping pair with one spanning period until FindOverlappingPair
        ''' finds none. Each pass removes two periods and adds one, so the list shrinks by one per
        ''' pass. The list passed in is changed and returned.
        ''' </summary>
        Private Shared Function MergeOverlapping(model As SignalModel.SignalControllerModel, ByVal periods As List(Of SignalModel.PhaseGreenPeriod)) As List(Of SignalModel.PhaseGreenPeriod)
            Dim pair As Tuple(Of SignalModel.PhaseGreenPeriod, SignalModel.PhaseGreenPeriod, Integer) = IntervalBoundary.FindOverlappingPair(periods)

            While pair IsNot Nothing
                Dim firstPeriod As SignalModel.PhaseGreenPeriod = pair.Item1
                Dim secondPeriod As SignalModel.PhaseGreenPeriod = pair.Item2
                periods.Remove(firstPeriod)
                periods.Remove(secondPeriod)
                Dim startTime As Integer = firstPeriod.StartTime
                Dim endTime As Integer = firstPeriod.EndTime
                ' The start moves to the second period's start when IsBetweenWrapping puts the
                ' first's start inside the second's range, and the end moves likewise. For 20–30
                ' with 25–35, that keeps start 20 and takes end 35.
                If CircularRangeMath.IsBetweenWrapping(firstPeriod.StartTime, secondPeriod.StartTime, secondPeriod.EndTime) Then
                    startTime = secondPeriod.StartTime
                End If

                If CircularRangeMath.IsBetweenWrapping(firstPeriod.EndTime, secondPeriod.StartTime, secondPeriod.EndTime) Then
                    endTime = secondPeriod.EndTime
                End If

                periods.Add(New SignalModel.PhaseGreenPeriod(model, "DUMMY!", startTime, endTime))
                pair = IntervalBoundary.FindOverlappingPair(periods)
            End While
            Return periods
        End Function

        ''' <summary>
        ''' Checks every ordered pair of periods that are not Equal and returns the first pair that
        ''' CircularRangeMath reports as overlapping. The tuple's third item is always 0.
        ''' </summary>
        Private Shared Function FindOverlappingPair(ByVal periods As List(Of SignalModel.PhaseGreenPeriod)) As Tuple(Of SignalModel.PhaseGreenPeriod, SignalModel.PhaseGreenPeriod, Integer)
            For Each first As SignalModel.PhaseGreenPeriod In periods
                For Each second As SignalModel.PhaseGreenPeriod In periods
                    If Not first.Equals(second) AndAlso CircularRangeMath.RangesOverlap(first.StartTime, first.EndTime, second.StartTime, second.EndTime) Then
                        Return New Tuple(Of SignalModel.PhaseGreenPeriod, SignalModel.PhaseGreenPeriod, Integer)(first, second, 0)
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' All boundaries sharing the reference's time, the reference included. A Nothing reference
        ''' gives an empty list.
        ''' </summary>
        Private Shared Function GetAtSameTime(ByVal boundaries As List(Of IntervalBoundary), ByVal reference As IntervalBoundary) As List(Of IntervalBoundary)
            Dim list As List(Of IntervalBoundary) = New List(Of IntervalBoundary)()
            If reference Is Nothing Then
                Return list
            End If

            For Each boundary As IntervalBoundary In boundaries
                If boundary.Time = reference.Time Then
                    list.Add(boundary)
                End If
            Next
            Return list
        End Function

        ''' <summary>
        ''' Nothing for the boundaries of merged gap periods added by BuildBoundaries.
        ''' </summary>
        Public GreenPeriod As SignalModel.PhaseGreenPeriod

        Public BoundaryType As Polarity

        Public Time As Integer
    End Class
End Namespace
