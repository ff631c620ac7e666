' Turns a phase compatibility matrix into signal stages, then turns the stages into stage
' sequences. GenerateStages checks and mirrors the matrix. FindPhases then lists maximal sets of
' mutually compatible phases as stages, using an explicit save stack instead of recursion.
' BuildSequences drops flagged stages and builds per-stage phase flags, stage-to-stage change
' counts and pruned links. SearchSequences walks closed stage cycles whose phases change a bounded
' number of times, and CheckEquivalents keeps one of any sequences whose phase start order matches
' after rotation or reversal. Results are reported through ErrNum, WarnNum and the GiveSeqFeedback
' progress event as well as the arrays passed in.
Imports System.Xml

Namespace App.SignalStages
    Partial Friend Class StageSequenceFinder

        ''' <summary>
        ''' Raised from SearchSequences with a completion percentage as new second stages are taken,
        ''' and with 100 when a sequence store fills.
        ''' </summary>
        Public Event GiveSeqFeedback As ProgressHandler

        Public Delegate Sub ProgressHandler(ByVal percent As Integer)

        ''' <summary>
        ''' Fills Seq with one stage per row, listing phase numbers from column 1 and padded with
        ''' zeros, and leaves mNumberOfStages at the number of rows written. Compatibility is passed
        ''' by reference and is written back to, since its lower triangle is copied over the upper
        ''' one. Bad set-up throws ArgumentException, but stage overflow is reported only through
        ''' WarnNum and stack exhaustion only through ErrNum, so callers should read
        ''' GetStatusMessage afterwards.
        ''' </summary>
        Public Sub GenerateStages(ByRef Compatibility(,) As Boolean, ByRef Seq(,) As Int32)
            Dim StageCount As Int32, CheckCount As Int32
            Dim ConflictCount As Int32

            ErrNum = 0
            WarnNum = 0

            If mNumberOfPhases = 0 Then Throw New ArgumentException(Localisation.Translator.Translate("Number of phases not set; sequence-finding algorithm cannot proceed"))
            ' StageCapacity is the highest stage row Seq can hold; MaxStages, the larger of this
            ' and the phase count, sizes the save stack in FindPhases.
            StageCapacity = UBound(Seq, 1)
            If mNumberOfPhases > StageCapacity Then
                MaxStages = mNumberOfPhases
            Else
                MaxStages = StageCapacity
            End If

            ' Check that there is at least one intergreen...
            ConflictCount = 0
            ' For each pair with CheckCount <= StageCount the entry (StageCount, CheckCount) is
            ' kept and mirrored, so only the lower triangle and diagonal of the caller's matrix
            ' matter; every False there, diagonal included, counts as a conflict.
            For StageCount = 1 To mNumberOfPhases
                For CheckCount = 1 To StageCount
                    ' Just in case; who knows what the matrix is populated with?
                    Compatibility(CheckCount, StageCount) = Compatibility(StageCount, CheckCount)
                    If Compatibility(StageCount, CheckCount) = False Then
                        ConflictCount += 1
                    End If
                Next
            Next
            ' With no conflict at all every phase would fit in one stage, so no stages are
            ' derived.
            If ConflictCount = 0 Then
                Throw New ArgumentException(Localisation.Translator.Translate("There are no conflicting Phases, or the Phase compatibility matrix is invalid; no optimised Stages can be derived. (Check the Intergreens are valid and that there is at least one)"))
            End If

            ' Initialise the number of stages to 0...
            mNumberOfStages = 0

            ' Reset the data...
            For StageCount = 1 To StageCapacity
                ' Only columns 1 to the phase count are cleared, which is as many phases as one
                ' stage can hold.
                For CheckCount = 1 To mNumberOfPhases
                    Seq(StageCount, CheckCount) = 0
                Next
            Next

            FindPhases(Compatibility, Seq)

        End Sub

        ''' <summary>
        ''' Lists the maximal sets of mutually compatible phases, writing each as a new Seq row.
        ''' PhasesReq is split at PhasePosLast: slots 1 to PhasePosLast hold phases already tried at
        ''' this level, which may not start a new stage, and slots PhasePosLast+1 to ReqCount hold
        ''' candidates that can still join CurrentStage. Each level picks a pivot (OnPhase) with the
        ''' fewest conflicts among the candidates and branches on the pivot, if it is a candidate,
        ''' and on candidates that conflict with it. The labels form one loop: TryAgain goes to
        ''' NextStages for a fresh level, or to AddPhase when SearchOn already names the next
        ''' candidate.
        ''' </summary>
        Private Sub FindPhases(ByRef Compatibility(,) As Boolean, ByRef Seq(,) As Int32)
            Dim OnPhase As Int32, FailLevel As Int32, PhaseIndex As Int32
            Dim StageLen As Int32, ReqCount As Int32, ConflictCount As Int32
            Dim SaveLevel As Int32, PackLevel As Int32, PhasePtr As Int32
            Dim StageCount As Int32, MinConflicts As Int32, PhasePosLast As Int32
            Dim SearchPhases As Int32, SearchPhasesTo As Int32, PhaseFound As Int32
            Dim SearchOn As Int32, PhaseCount As Int32
            ' Index SaveLevel of each Save* array holds one level of the explicit stack, so
            ' nesting deeper than MaxStages levels ends the search with ErrNum 6.
            Dim SaveStage(mNumberOfPhases, MaxStages) As Int32
            Dim SavePhases(mNumberOfPhases, MaxStages) As Int32
            Dim SaveReqCount(MaxStages) As Int32
            Dim SaveStageLen(MaxStages) As Int32
            Dim CurrentStage(mNumberOfPhases) As Int32
            Dim SaveOnPhase(MaxStages) As Int32
            Dim SavePos(MaxStages) As Int32
            Dim ConflictsTemp(mNumberOfPhases) As Int32
            Dim SaveFail(MaxStages) As Int32
            Dim PhasesReq(mNumberOfPhases) As Int32

            'Initialise search phase numbers...
            For PhaseCount = 1 To mNumberOfPhases
                PhasesReq(PhaseCount) = PhaseCount
                CurrentStage(PhaseCount) = 0
            Next

            'Initialise to start phase...
            StageLen = 0
            ReqCount = mNumberOfPhases
            ' PackLevel counts active levels, including this unsaved top one, while SaveLevel
            ' counts saved ones; when RestoreLevel drops PackLevel to 0 the top level is exhausted
            ' and the search ends at Done.
            PackLevel = 1
            SaveLevel = 0
            PhasePosLast = 0
            SearchOn = 0
            GoTo TryAgain

AddPhase:
            ' SearchOn names the candidate to add. It is swapped into slot PhasePosLast+1, so once
            ' its branch is finished, advancing PhasePosLast moves it into the tried part. The
            ' next level's lists keep only phases compatible with it: tried ones first, counted in
            ' SearchPhasesTo, then candidates up to SearchPhases.
            If FailLevel >= 1 Then
                PhaseFound = PhasesReq(SearchOn)
                PhasesReq(SearchOn) = PhasesReq(PhasePosLast + 1)
                PhasesReq(PhasePosLast + 1) = PhaseFound
                SearchPhasesTo = 0
                For PhaseCount = 1 To PhasePosLast
                    If Compatibility(PhaseFound, PhasesReq(PhaseCount)) Then
                        SearchPhasesTo += 1
                        ConflictsTemp(SearchPhasesTo) = PhasesReq(PhaseCount)
                    End If
                Next
                SearchPhases = SearchPhasesTo
                ' Slot PhasePosLast+1 now holds PhaseFound itself and is skipped.
                For PhaseCount = PhasePosLast + 2 To ReqCount
                    If Compatibility(PhaseFound, PhasesReq(PhaseCount)) Then
                        SearchPhases += 1
                        ConflictsTemp(SearchPhases) = PhasesReq(PhaseCount)
                    End If
                Next
                StageLen += 1
                CurrentStage(StageLen) = PhaseFound
                SearchOn = 0
                ' No tried or candidate phase is compatible with all of CurrentStage, so the stage
                ' is maximal and was not found before; it becomes the next Seq row. For example,
                ' with phases 1 and 2 compatible, phase 3 conflicting with both, and True on the
                ' diagonal, two rows result: one holding 1 and 2, the other holding 3.
                If SearchPhases = 0 Then
                    mNumberOfStages += 1
                    ' The row is counted before the capacity check, so TooManyStages can undo the
                    ' count before anything is written past the last row.
                    If mNumberOfStages > StageCapacity Then GoTo TooManyStages
                    For StageCount = 1 To StageLen
                        Seq(mNumberOfStages, StageCount) = CurrentStage(StageCount)
                    Next
                    ' With more branches owed at this level, the added phase leaves CurrentStage
                    ' and joins the tried part, and SearchOn moves to the next candidate that
                    ' conflicts with the pivot; FailLevel counts the branches still owed.
                    If FailLevel > 1 Then
                        StageLen -= 1
                        PhasePosLast += 1
                        SearchOn = PhasePosLast
                        Do
                            SearchOn += 1
                        Loop While Compatibility(OnPhase, PhasesReq(SearchOn))
                        FailLevel -= 1
                        If FailLevel >= 1 Then GoTo TryAgain
                    End If
                ElseIf SearchPhasesTo < SearchPhases Then
                    PackLevel += 1
                    SaveLevel += 1
                    If SaveLevel > MaxStages Then GoTo StackFull

                    ' Backup all arrays...
                    For PhaseCount = 1 To mNumberOfPhases
                        SavePhases(PhaseCount, SaveLevel) = PhasesReq(PhaseCount)
                    Next
                    For PhaseCount = 1 To StageLen
                        SaveStage(PhaseCount, SaveLevel) = CurrentStage(PhaseCount)
                    Next
                    SaveStageLen(SaveLevel) = StageLen
                    SaveReqCount(SaveLevel) = ReqCount
                    SaveOnPhase(SaveLevel) = OnPhase
                    SavePos(SaveLevel) = PhasePosLast
                    SaveFail(SaveLevel) = FailLevel
                    ReqCount = SearchPhases
                    PhasePosLast = SearchPhasesTo

                    For PhaseCount = 1 To ReqCount
                        PhasesReq(PhaseCount) = ConflictsTemp(PhaseCount)
                    Next
                    For PhaseCount = ReqCount + 1 To mNumberOfPhases
                        PhasesReq(PhaseCount) = 0
                    Next
                    GoTo TryAgain
                End If
            End If
            ' Reached after a dead branch, after a stage recorded with FailLevel 1, or with
            ' FailLevel 0 when a tried phase is compatible with every candidate. When FailLevel is
            ' at least 1, the added phase is taken back and marked tried first.
            If FailLevel <= 0 Then GoTo CheckFail
            StageLen -= 1
            PhasePosLast += 1
            GoTo CheckFail

' While FailLevel shows branches remain, moves SearchOn to the next candidate that conflicts with
' the pivot and counts one branch as taken.
StepBack:
            SearchOn = 0
            If FailLevel > 1 Then
                SearchOn = PhasePosLast
                Do
                    SearchOn += 1
                Loop While Compatibility(OnPhase, PhasesReq(SearchOn))
                FailLevel -= 1
            End If
            ' Continues at this level when a next candidate was found, or finishes once the top
            ' level is gone; otherwise CheckFail leads to popping a saved level.
            If Not (FailLevel >= 1 And SearchOn <> 0 Or PackLevel = 0) Then GoTo CheckFail
            GoTo CheckLevel

' Pops one saved level, restoring the lists as they were before its branch. Then, as in AddPhase,
' it takes back the phase that branch added and marks it tried before looking for the next branch.
RestoreLevel:
            PackLevel -= 1
            If PackLevel = 0 Then GoTo StepBack

            ' Restore all arrays...
            StageLen = SaveStageLen(SaveLevel)
            ReqCount = SaveReqCount(SaveLevel)
            OnPhase = SaveOnPhase(SaveLevel)
            PhasePosLast = SavePos(SaveLevel)
            FailLevel = SaveFail(SaveLevel)
            For PhaseCount = 1 To ReqCount
                PhasesReq(PhaseCount) = SavePhases(PhaseCount, SaveLevel)
            Next
            For PhaseCount = 1 To StageLen
                CurrentStage(PhaseCount) = SaveStage(PhaseCount, SaveLevel)
            Next
            SaveLevel -= 1
            StageLen -= 1
            PhasePosLast += 1
            GoTo StepBack

CheckFail:
            If FailLevel > 1 Then GoTo StepBack
            GoTo RestoreLevel

CheckLevel:
            If PackLevel <> 0 Then GoTo TryAgain
            GoTo Done

' Chooses the pivot: for each listed phase it counts conflicts with the candidates, giving up once
' the count passes the best so far. If the best is a tried phase, branching starts at its last
' conflicting candidate (PhaseIndex); if it is a candidate, branching starts at it and FailLevel 1
' adds that extra branch. For example, a tried pivot with two conflicting candidates gives
' FailLevel 2. A count of zero ends the scan and, for a tried pivot, leaves FailLevel 0, so the
' level has no branch.
NextStages:
            MinConflicts = ReqCount
            FailLevel = 0
            PhaseCount = 1
            Do While PhaseCount <= ReqCount And MinConflicts <> 0
                PhaseFound = PhasesReq(PhaseCount)
                ConflictCount = 0
                PhasePtr = PhasePosLast
                PhasePtr += 1
                Do While PhasePtr <= ReqCount And ConflictCount <= MinConflicts
                    If Not Compatibility(PhaseFound, PhasesReq(PhasePtr)) Then
                        ConflictCount += 1
                        PhaseIndex = PhasePtr
                    End If
                    PhasePtr += 1
                Loop
                ' Runs at most once, since MinConflicts is set to ConflictCount inside, so it acts
                ' as an If.
                Do While ConflictCount < MinConflicts
                    OnPhase = PhaseFound
                    MinConflicts = ConflictCount
                    If PhaseCount <= PhasePosLast Then
                        SearchOn = PhaseIndex
                    Else
                        SearchOn = PhaseCount
                        FailLevel = 1
                    End If
                Loop
                PhaseCount += 1
            Loop
            FailLevel = MinConflicts + FailLevel
            GoTo AddPhase

TryAgain:
            If SearchOn <> 0 Then GoTo AddPhase
            GoTo NextStages

' Stages already written stay in Seq, and mNumberOfStages drops back to the count actually stored.
TooManyStages:
            WarnNum = 1
            mNumberOfStages -= 1
            Exit Sub

' Stages found so far stay in Seq, and mNumberOfStages keeps their count.
StackFull:
            ErrNum = 6
            Exit Sub

Done:
        End Sub

        ''' <summary>
        ''' Builds stage sequences from the stage rows in StageSeq, leaving out stages flagged in
        ''' Non, and writes them to Sequences one per row, zero padded. Flagged rows are removed
        ''' from StageSeq in place and the rest renumbered from 1 for the search; the output is then
        ''' shifted back to the caller's numbering. mNumberOfPhases and mNumberOfStages must be set
        ''' beforehand, for example by GenerateStages. NumberOfDistinctSequences gives the rows
        ''' filled, and overflow is reported as WarnNum 2.
        ''' </summary>
        Public Sub BuildSequences(ByRef StageSeq(,) As Int32, ByRef Sequences(,) As Int32, ByRef Non() As Boolean)
            Dim SeqLen As Int32, MinPos As Int32
            Try
                ErrNum = 0
                WarnNum = 0

                If mNumberOfPhases = 0 Then
                    Throw New ArgumentException(Localisation.Translator.Translate("Number of phases not set; sequence-finding algorithm cannot proceed"))
                End If
                If mNumberOfStages = 0 Then
                    Throw New ArgumentException(Localisation.Translator.Translate("Number of stages not set; sequence-finding algorithm cannot proceed (this value needs to be set by calling StageGenerator prior)"))
                End If

                Dim NumFixed As Int32, I As Int32, J As Int32, K As Int32, PhaseNo As Int32
                Dim SeqCount As Int32, Pos As Int32, PhasePos As Int32, NumFound As Int32
                Dim Pass As Int32, LastPass As Int32, Combination As Int32, NumCombinations As Int32
                Dim TotalFound As Int32, Found As Int32, MinStage As Int32
                Dim FirstStage As Int32, Shift As Int32, MatchCount As Int32
                Dim NonPairs(,) As Int32
                Dim PairCount As Int32
                Dim OrigStages As Int32 = mNumberOfStages
                Dim Msg As String
                Dim AllSeqs(,) As Int32
                Dim SeqBuffer() As Int32

                ' mNumberOfStages drops by one per flagged stage; OrigStages keeps the caller's
                ' count for the later loops over Non.
                For I = 1 To OrigStages
                    If Non(I) Then
                        mNumberOfStages -= 1
                    End If
                Next

                J = 1
                ' Each flagged row is overwritten by moving the later rows up one; J is left
                ' unchanged after a shift, so the next surviving row lands in the same slot. Rows
                ' past the new stage count keep their old contents.
                For I = 1 To OrigStages
                    If Non(I) Then
                        ' shift down everything.
                        For K = J To OrigStages - 1
                            For PhaseNo = 1 To mNumberOfPhases
                                StageSeq(K, PhaseNo) = StageSeq(K + 1, PhaseNo)
                            Next
                        Next
                        J -= 1
                    End If
                    J += 1
                Next

                ' With every stage flagged, Sequences is left untouched and NumDistinctSeqs keeps
                ' its old value.
                If mNumberOfStages = 0 Then
                    Exit Sub
                End If

                ' Half the output rows, since every stored sequence is written out twice, forwards
                ' and backwards.
                SeqStoreSize = CInt(UBound(Sequences, 1) / 2)
                SeqLength = UBound(Sequences, 2)

                'Allocate memory for sequence generation...
                ReDim Compatible(mNumberOfPhases, mNumberOfPhases)
                ReDim StagePhases(mNumberOfStages, mNumberOfPhases)
                ReDim StageDiff(mNumberOfStages, mNumberOfStages)
                ReDim StageDiffOrig(mNumberOfStages, mNumberOfStages)
                ' One row per unordered stage pair, n(n-1)/2 in all; 4 stages give 6 rows.
                ReDim DiffPhases(CInt((mNumberOfStages * mNumberOfStages - mNumberOfStages) / 2), mNumberOfPhases)
                ReDim SeqStore(SeqStoreSize, SeqLength)
                ReDim AllSeqs(2 * SeqStoreSize, SeqLength)
                ReDim SeqBuffer(SeqLength)

                ' StagePhases(stage, phase) becomes 1 for each phase in the stage's zero-ended
                ' list in StageSeq.
                For I = 1 To mNumberOfStages
                    For J = 1 To mNumberOfPhases
                        StagePhases(I, J) = 0
                    Next
                    PhasePos = 1
                    Do While StageSeq(I, PhasePos) <> 0
                        StagePhases(I, StageSeq(I, PhasePos)) = 1
                        PhasePos += 1
                    Loop
                Next

                ' Compatible is rebuilt from the remaining stages, so two phases count as
                ' compatible only when some stage holds both, whatever the matrix given to
                ' GenerateStages said.
                BuildCompatibility()

                IsNonPhase = False
                LastPass = 2
                TotalFound = 0

                ' Pass 1 searches with no multiple greens. Pass 2 runs only when IsNonPhase is
                ' True and the user agrees, and repeats the search for each non-empty set of
                ' multi-green phases.
                For Pass = 1 To 2
                    If Pass = LastPass Then
                        If Not IsNonPhase Then
                            Exit For
                        End If
                        Msg = Localisation.Translator.Translate("Include multiple green periods? (NOT GUARANTEED TO WORK - TEMPORARY MESSAGE, REMOVE BEFORE RELEASE)")
                        If MsgBoxResult.No = MsgBox(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Information) Then
                            Exit For
                        End If

                        'Allocate storage for the pairs which need to be checked...
                        ReDim NonPairs(CInt(NumMultiGreen * (NumMultiGreen + 1) / 2), 2)
                        PairCount = 0
                        For I = 1 To NumMultiGreen - 1
                            For J = I + 1 To NumMultiGreen
                                PairCount += 1
                                NonPairs(PairCount, 1) = I
                                NonPairs(PairCount, 2) = J
                            Next
                        Next
                    End If

                    'Allocate storage for sequence...
                    NumCombinations = 1
                    If Pass = LastPass Then
                        ' One combination per non-empty subset of multi-green phases: 3 such
                        ' phases give 2^3 - 1 = 7.
                        NumCombinations = CInt(2 ^ NumMultiGreen - 1)
                    End If

                    ReDim PosArr(NumMultiGreen, NumCombinations + 1)
                    If Pass = LastPass Then
                        ' Column c of PosArr holds a subset as the bits of c - 1, so column 1 is
                        ' the empty set; reading column Combination + 1 skips it.
                        BuildCombinations(NumMultiGreen, NumCombinations + 1)
                    End If

                    For Combination = 1 To NumCombinations
                        If Pass = LastPass Then
                            For I = 1 To mNumberOfPhases
                                IsNoncode(I) = False
                            Next
                            NumNon = 0
                            For I = 1 To NumMultiGreen
                                If PosArr(I, Combination + 1) = 1 Then
                                    NumNon += 1
                                    AddNonCodePhase(I)
                                End If
                            Next
                        End If

                        NumFixed = 0
                        TotalSeqs = 0
                        NumFound = 0
                        ' NumFixed, TotalSeqs and NumFound restart for each combination;
                        ' SearchSequences fills SeqStore and leaves NumFound as the number of rows
                        ' stored.
                        CalculateStageDifferences(NumFixed)
                        SearchSequences(NumFixed, NumFound)
                        NumDistinctSeqs = 2 * NumFound

                        SeqCount = 0
                        For I = 1 To NumDistinctSeqs
                            For Pos = 1 To SeqLength
                                Sequences(I, Pos) = 0
                            Next
                        Next

                        ' Rows 2k-1 and 2k get stored sequence k and its full reverse, for example
                        ' 1,2,3 and 3,2,1.
                        For Found = 1 To NumFound
                            SeqCount += 1
                            GetStoredSequence(SeqBuffer, SeqLen, Found)
                            For Pos = 1 To SeqLen
                                Sequences(SeqCount, Pos) = SeqBuffer(Pos)
                            Next

                            SeqCount += 1
                            For Pos = SeqLen To 1 Step -1
                                Sequences(SeqCount, SeqLen - Pos + 1) = SeqBuffer(Pos)
                            Next
                        Next

                        For I = 1 To OrigStages
                            If Non(I) Then
                                For Found = 1 To SeqCount
                                    For Pos = 1 To SeqLength
                                        If Sequences(Found, Pos) >= I Then
                                            Sequences(Found, Pos) += 1
                                        End If
                                    Next
                                Next
                            End If
                        Next

                        ' When OrderOutput is set, each sequence is rotated so its lowest stage
                        ' comes first, and exact duplicate rows are then removed.
                        If mOrderOutput Then
                            For SeqCount = 1 To NumDistinctSeqs
                                MinStage = 1000
                                Pos = 1
                                Do While Sequences(SeqCount, Pos) <> 0
                                    If MinStage > Sequences(SeqCount, Pos) Then
                                        MinStage = Sequences(SeqCount, Pos)
                                        MinPos = Pos
                                    End If
                                    If Pos = SeqLength Then
                                        Exit Do
                                    End If
                                    Pos += 1
                                Loop

                                ' Rotates left one place MinPos - 1 times, treating the first zero
                                ' as the end; for 3,1,2, MinPos is 2 and the row becomes 1,2,3.
                                For Shift = 1 To MinPos - 1
                                    FirstStage = Sequences(SeqCount, 1)
                                    Pos = 1
                                    Do While Pos <> SeqLength
                                        If Sequences(SeqCount, Pos + 1) = 0 Then
                                            Exit Do
                                        End If
                                        Sequences(SeqCount, Pos) = Sequences(SeqCount, Pos + 1)
                                        Pos += 1
                                    Loop
                                    Sequences(SeqCount, Pos) = FirstStage
                                Next
                            Next

                            ' Now check for duplicates and remove them.
                            For I = 1 To NumDistinctSeqs
                                ' VB evaluates a For limit only once, so these checks end the
                                ' loops when removals have shrunk NumDistinctSeqs below that
                                ' limit.
                                If I > NumDistinctSeqs Then
                                    Exit For
                                End If
                                For J = I + 1 To NumDistinctSeqs
                                    If J > NumDistinctSeqs Then
                                        Exit For
                                    End If
                                    MatchCount = 0
                                    For K = 1 To SeqLength
                                        If Sequences(I, K) = Sequences(J, K) Then
                                            MatchCount += 1
                                        End If
                                    Next
                                    ' A duplicate row J is overwritten by the last row and J is
                                    ' decremented, so the moved row is compared too; a duplicate
                                    ' in the last row is dropped just by lowering the count.
                                    If MatchCount = SeqLength Then
                                        If J <> NumDistinctSeqs Then
                                            For K = 1 To SeqLength
                                                Sequences(J, K) = Sequences(NumDistinctSeqs, K)
                                            Next
                                            J -= 1
                                        End If
                                        NumDistinctSeqs -= 1
                                    End If
                                Next
                            Next
                        End If

                        ' AllSeqs gathers the results of every combination; if this batch would
                        ' not fit, the batches already copied are kept and this one is discarded.
                        If TotalFound + NumDistinctSeqs > UBound(AllSeqs, 1) Then
                            GoTo TooManySequences
                        End If

                        'Copy new sequences into sequence store
                        For I = 1 To NumDistinctSeqs
                            For Pos = 1 To SeqLength
                                AllSeqs(I + TotalFound, Pos) = Sequences(I, Pos)
                            Next
                        Next

                        TotalFound += NumDistinctSeqs
                    Next
                Next

                'Copy all dissimilar sequences into Sequence table
                For I = 1 To TotalFound
                    For Pos = 1 To SeqLength
                        Sequences(I, Pos) = AllSeqs(I, Pos)
                    Next
                Next
                NumDistinctSeqs = TotalFound
                Exit Sub

' Reached only from the overflow check: earlier batches are returned, WarnNum 2 is set and
' progress reports 100.
TooManySequences:
                NumDistinctSeqs = TotalFound
                WarnNum = 2
                RaiseEvent GiveSeqFeedback(100)
                For I = 1 To TotalFound
                    For Pos = 1 To SeqLength
                        Sequences(I, Pos) = AllSeqs(I, Pos)
                    Next
                Next
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Counts phases present in every stage into NumFixed, which the caller zeroes, and clears
        ''' their multi-green flag since they never change. It then fills StageDiff with the number
        ''' of phases that differ between each pair of stages and DiffPhases with those phases. An
        ''' unpruned copy is kept in StageDiffOrig, and every direct link that a route through
        ''' another stage can replace at no extra cost is removed from StageDiff. In the loops
        ''' below, Phase and OtherStage sometimes hold stage numbers and sometimes phase numbers.
        ''' </summary>
        Private Sub CalculateStageDifferences(ByRef NumFixed As Int32)
            Dim Stage As Int32, Phase As Int32, OtherStage As Int32
            Dim PairIndex As Int32, InCount As Int32, DiffCount As Int32

            For Phase = 1 To mNumberOfPhases
                InCount = 0
                For Stage = 1 To mNumberOfStages
                    If StagePhases(Stage, Phase) <> 0 Then
                        InCount += 1
                    End If
                Next
                If InCount = mNumberOfStages Then
                    NumFixed += 1
                    If IsNonPhase AndAlso IsNoncode(Phase) Then
                        NumNon -= 1
                        IsNoncode(Phase) = False
                    End If
                End If
            Next

            PairIndex = 1
            DiffCount = 1
            StageDiff(1, 1) = 0
            ' For example, stages holding phases {1,2} and {2,3} differ in phases 1 and 3, so
            ' their StageDiff is 2 and their DiffPhases row lists 1 then 3. Pairs are numbered
            ' (2,1), (3,1), (3,2) and so on, an order SearchSequences rebuilds by formula.
            For Stage = 2 To mNumberOfStages
                StageDiff(Stage, Stage) = 0
                For Phase = 1 To Stage - 1
                    DiffCount = 1
                    For OtherStage = 1 To mNumberOfPhases
                        If StagePhases(Stage, OtherStage) <> StagePhases(Phase, OtherStage) Then
                            DiffPhases(PairIndex, DiffCount) = OtherStage
                            DiffCount += 1
                        End If
                    Next
                    StageDiff(Stage, Phase) = DiffCount - 1
                    StageDiff(Phase, Stage) = StageDiff(Stage, Phase)
                    PairIndex += 1
                Next
            Next

            For Stage = 1 To mNumberOfStages
                For Phase = 1 To mNumberOfStages
                    StageDiffOrig(Stage, Phase) = StageDiff(Stage, Phase)
                Next
            Next

            RemovedLinks = 0
            For Stage = 1 To mNumberOfStages
                For Phase = 1 To mNumberOfStages - 1
                    ' Stage is the intermediate stage and Phase < OtherStage are the two ends.
                    ' When going through Stage changes no more phases than the direct step, the
                    ' direct link is set to Infinite both ways, which keeps it out of the search:
                    ' {1} to {1,2} to {2} costs 1+1, against 2 for {1} to {2}. Ends already at
                    ' Infinite are skipped, and a part at Infinite makes the sum too large to
                    ' qualify.
                    If Not (Phase = Stage Or StageDiff(Stage, Phase) >= Infinite) Then
                        For OtherStage = Phase + 1 To mNumberOfStages
                            If Not (StageDiff(OtherStage, Phase) >= Infinite Or OtherStage = Stage) AndAlso StageDiff(OtherStage, Stage) + StageDiff(Stage, Phase) <= StageDiff(OtherStage, Phase) Then
                                RemovedLinks += 1
                                StageDiff(OtherStage, Phase) = Infinite
                                StageDiff(Phase, OtherStage) = Infinite
                            End If
                        Next
                    End If
                Next
            Next
            ' Each removal was counted once per pair, so the total is doubled to cover both
            ' directions.
            RemovedLinks = 2 * RemovedLinks
        End Sub

        ''' <summary>
        ''' Searches depth first for closed cycles of stages over the remaining links, once for each
        ''' starting stage from the highest down to 2, passing each complete cycle to
        ''' CheckEquivalents. Path holds the stage at each level, LevelCounts how often each phase
        ''' has changed up to that level, Slack how far the closed length falls short of MaxLength,
        ''' and ChildPos the link index to resume from, indexed by PosLevel. A set WarnNum or ErrNum
        ''' stops the search, and any exception ends it, keeping the sequences stored so far.
        ''' </summary>
        Private Sub SearchSequences(ByRef NumFixed As Int32, ByRef NumFound As Int32)
            Try
                Dim Links(mNumberOfStages, mNumberOfStages) As Int32
                Dim LevelCounts(SeqLength, mNumberOfPhases) As Int32
                Dim ChildPos(SeqLength) As Int32
                Dim Path(SeqLength) As Int32
                Dim TempCounts(mNumberOfPhases) As Int32
                Dim Slack(SeqLength) As Int32
                Dim Counts(mNumberOfPhases) As Int32
                Dim MaxCounts(mNumberOfPhases) As Int32
                Dim PathLength As Int32 = 0
                Dim StepLength As Int32 = 0
                Dim ChildIndex As Int32 = 0
                Dim StartStage As Int32 = mNumberOfStages
                Dim SecondStage As Int32 = 0
                Dim PosLevel As Int32 = 0
                ' With every phase change counted, a cycle must change each non-fixed phase twice,
                ' once on and once off; 5 phases with 1 fixed give a target of 8.
                Dim MaxLength As Int32 = 2 * (mNumberOfPhases - NumFixed)
                Dim PhaseNo As Int32
                Dim TotalLinks As Int32
                Dim LinksDone As Int32
                Dim LinkPtr As Int32, Phase As Int32, Stage As Int32
                Dim Backtrack As Boolean
                Dim Level As Int32
                Dim NextLevel As Int32, CurrentStage As Int32, NextStage As Int32
                Dim FullCount As Int32, SlackValue As Int32, HighStage As Int32
                Dim PairIndex As Int32, Excess As Int32, PrevStage As Int32

                For PhaseNo = 1 To mNumberOfPhases
                    MaxCounts(PhaseNo) = 2
                Next

                ' A multi-green phase chosen for this combination may change four times, adding
                ' two changes to the target for each such phase.
                If IsNonPhase Then
                    For PhaseNo = 1 To mNumberOfPhases
                        If IsNoncode(PhaseNo) Then
                            MaxCounts(PhaseNo) = 4
                        End If
                    Next
                    MaxLength += 2 * NumNon
                End If

                For PhaseNo = 1 To SeqLength
                    ChildPos(PhaseNo) = 0
                    Slack(PhaseNo) = 0
                Next

                TotalLinks = 0
                LinksDone = 0
                ' Links(s) lists, zero-ended, the stages reachable from stage s by a remaining
                ' link; TotalLinks counts those of stages 2 and up as the progress denominator.
                For Stage = 1 To mNumberOfStages
                    LinkPtr = 1
                    For Phase = 1 To mNumberOfStages
                        If Phase <> Stage AndAlso (StageDiff(Stage, Phase) < Infinite And StageDiff(Stage, Phase) > 0) Then
                            Links(Stage, LinkPtr) = Phase
                            LinkPtr += 1
                            If Stage <> 1 Then
                                TotalLinks += 1
                            End If
                        End If
                    Next
                    Links(Stage, LinkPtr) = 0
                Next

                Do
                    Backtrack = True
                    Level = 1
                    Path(1) = StartStage
                    For PhaseNo = 1 To mNumberOfPhases
                        LevelCounts(1, PhaseNo) = 0
                        Counts(PhaseNo) = 0
                    Next

                    While Backtrack
                        NextLevel = PosLevel + 1
                        Backtrack = False
                        GoTo ResumeLevel

CheckStage:
                        ' A next stage is refused if it would return to StartStage while Slack at
                        ' this level is 0, if the second stage is above StartStage, if the third
                        ' is above StartStage, or if any stage from the third on is below the
                        ' second. For the rest, SlackValue is the length of the cycle closed
                        ' straight back to the start from here, minus MaxLength.
                        If Not (Slack(Level) = 0 And NextStage = StartStage) AndAlso Not (Level = 1 And NextStage > StartStage) AndAlso Not (Level = 2 And NextStage > StartStage) AndAlso Not (Level >= 2 And NextStage < SecondStage) Then
                            FullCount = 0
                            SlackValue = 0
                            StepLength = StageDiff(CurrentStage, NextStage)
                            SlackValue = PathLength + StepLength + StageDiffOrig(NextStage, StartStage) - MaxLength
                            ' Goes on only while the cycle can still close within MaxLength, and
                            ' not when it is one change short and the step back to the start
                            ' changes two phases.
                            If SlackValue <= 0 AndAlso Not (SlackValue = -1 And StageDiff(NextStage, StartStage) = 2) Then
                                HighStage = NextStage
                                If NextStage < Path(Level) Then HighStage = Path(Level)
                                ' Finds the DiffPhases row of a stage pair from the higher stage H
                                ' and the sum of both: H(H-5)/2 + sum + 1 equals (H-1)(H-2)/2 +
                                ' lower. For stages 3 and 1 this gives -3 + 4 + 1 = 2, the row of
                                ' pair (3,1).
                                PairIndex = CInt(HighStage * (HighStage - 5) / 2 + NextStage + Path(Level) + 1)
                                For Phase = 1 To mNumberOfPhases
                                    TempCounts(Phase) = LevelCounts(Level, Phase)
                                Next
                                For LinkPtr = 1 To mNumberOfPhases
                                    If DiffPhases(PairIndex, LinkPtr) = 0 Then Exit For
                                    PhaseNo = DiffPhases(PairIndex, LinkPtr)
                                    TempCounts(PhaseNo) += 1
                                Next
                                For Phase = 1 To mNumberOfPhases
                                    Counts(Phase) = TempCounts(Phase)
                                Next
                                ' Counts adds the changes of the step back to the start, so a
                                ' phase that would pass its MaxCounts once the cycle closes
                                ' rejects this child, and FullCount counts phases that would land
                                ' exactly on it.
                                If NextStage <> StartStage Then
                                    HighStage = NextStage
                                    If NextStage < StartStage Then HighStage = StartStage
                                    PairIndex = CInt(HighStage * (HighStage - 5) / 2 + NextStage + StartStage + 1)
                                    For LinkPtr = 1 To mNumberOfPhases
                                        If DiffPhases(PairIndex, LinkPtr) = 0 Then Exit For
                                        PhaseNo = DiffPhases(PairIndex, LinkPtr)
                                        Counts(PhaseNo) += 1
                                    Next
                                End If
                                For Phase = 1 To mNumberOfPhases
                                    Excess = Counts(Phase) - MaxCounts(Phase)
                                    If Excess = 0 Then
                                        FullCount += 1
                                    ElseIf Excess > 0 Then
                                        GoTo 3040
                                    End If
                                Next
                                GoTo AddStage
                            End If
                        End If

3040:
                        ' Moves to the next link of the stage at this level; a zero entry ends the
                        ' list.
                        ChildIndex += 1
                        CurrentStage = Path(Level)
                        NextStage = Links(CurrentStage, ChildIndex)
                        If NextStage = 0 Then GoTo NoMoreChildren
                        GoTo CheckStage

' Pushes NextStage as a new level, keeping its link index in ChildPos so its siblings resume after
' it; a new second stage also advances the progress count.
AddStage:
                        Level += 1
                        PosLevel = NextLevel
                        ChildPos(PosLevel) = ChildIndex
                        Path(Level) = NextStage
                        PathLength += StepLength
                        Slack(Level) = SlackValue
                        If Level = 2 Then
                            SecondStage = NextStage
                            LinksDone += 1
                            RaiseEvent GiveSeqFeedback(CInt(LinksDone / TotalLinks * 100))
                        End If
                        For Phase = 1 To mNumberOfPhases
                            LevelCounts(Level, Phase) = TempCounts(Phase)
                        Next
                        ' Backtrack set here means go deeper: the While loop restarts at the
                        ' children of this new level. That happens while there is room left
                        ' (negative Slack), or when every non-fixed phase is at its limit but the
                        ' direct link back was pruned. Otherwise the cycle closes back to the
                        ' start, so it is checked and stored and the level is popped.
                        If Slack(Level) < 0 Then Backtrack = True
                        If StageDiff(NextStage, StartStage) = Infinite And FullCount = mNumberOfPhases - NumFixed Then
                            Backtrack = True
                        End If
                        If Backtrack Then GoTo StepBack
                        CheckEquivalents(Path, Level, NumFound)
                        If ErrNum <> 0 Or WarnNum <> 0 Then Exit Sub
                        TotalSeqs += 1
                        GoTo StepBack

NoMoreChildren:
                        ' Every link of this level has been tried, so its resume slot is cleared
                        ' before the level is popped.
                        If PosLevel = NextLevel Then
                            ChildPos(PosLevel) = 0
                            PosLevel -= 1
                        End If

StepBack:
                        ' Pops the top level, undoing its PathLength and counts, unless the search
                        ' is going deeper, or even then once Path is full at SeqLength.
                        If Not Backtrack Or Level = SeqLength Then
                            For Phase = 1 To mNumberOfPhases
                                LevelCounts(Level, Phase) = 0
                            Next
                            If Level <> 1 Then
                                CurrentStage = Path(Level)
                                PrevStage = Path(Level - 1)
                                PathLength -= StageDiff(CurrentStage, PrevStage)
                            End If
                            Slack(Level) = 0
                            Path(Level) = 0
                            Level -= 1
                            NextLevel = PosLevel
                        End If
                        If Level = 0 Or Backtrack Then Continue While

ResumeLevel:
                        ChildIndex = ChildPos(NextLevel)
                        GoTo 3040
                    End While

                    ' All cycles through StartStage are done; the next pass starts one stage
                    ' lower, and progress restarts from the links of the stages already finished.
                    StartStage -= 1
                    LinksDone = 0
                    For Stage = mNumberOfStages To StartStage + 1 Step -1
                        For Phase = 1 To mNumberOfStages
                            If Links(Stage, Phase) = 0 Then Exit For
                            LinksDone += 1
                        Next
                    Next
                    RaiseEvent GiveSeqFeedback(CInt(LinksDone / TotalLinks * 100))
                Loop Until StartStage < 2
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Stores the path as a sequence, unless an equivalent one is already stored, in which case
        ''' the new path replaces it. Two sequences count as equivalent when a rotation of the new
        ''' path, lined up on an occurrence of its first stage in the stored one, gives the same
        ''' start order of conflicting phases, forwards or reversed. Stored rows are checked newest
        ''' first; on a match NumFound is lowered, so StoreSequence removes row StoreIndex and
        ''' appends the path, leaving the count as it was.
        ''' </summary>
        Private Sub CheckEquivalents(ByRef Path() As Int32, ByRef Level As Int32, ByRef NumFound As Int32)
            Dim StoredLen As Int32
            Dim FirstPass As Boolean
            Dim SeqLevel As Int32, StoreIndex As Int32, Rotation As Int32
            Dim FirstStage As Int32, Offset As Int32, Shift As Int32
            Dim CurrSeq(SeqLength) As Int32
            Dim StoredSeq(SeqLength) As Int32
            Dim ReversedSeq(SeqLength) As Int32
            Dim CurrOrder(SeqLength, SeqLength) As Int32
            Dim StoredOrder(SeqLength, SeqLength) As Int32
            Dim ReversedOrder(SeqLength, SeqLength) As Int32

            For SeqLevel = 1 To Level
                CurrSeq(SeqLevel) = Path(SeqLevel)
            Next

            StoreIndex = NumFound
            Do While StoreIndex <> 0
                GetStoredSequence(StoredSeq, StoredLen, StoreIndex)
                For Rotation = 1 To Level
                    FirstPass = True
                    FirstStage = CurrSeq(1)
                    Offset = 0
                    ' Shift brings the first occurrence of FirstStage to the front of the stored
                    ' copy; FindPosition returns StoredLen + 1 when it is absent, which skips the
                    ' loop.
                    Shift = FindPosition(FirstStage, StoredSeq, 1, StoredLen) - 1
                    Offset += Shift
                    Do While Offset < StoredLen
                        If FirstPass Then
                            ReverseSequence(ReversedSeq, CurrSeq, Level)
                            BuildOrderMatrix(CurrOrder, CurrSeq, Level)
                            BuildOrderMatrix(ReversedOrder, ReversedSeq, Level)
                            FirstPass = False
                        End If
                        RotateSequence(StoredSeq, StoredLen, Shift)
                        BuildOrderMatrix(StoredOrder, StoredSeq, StoredLen)
                        If MatricesEqual(StoredOrder, CurrOrder) Then GoTo SameFound
                        If MatricesEqual(StoredOrder, ReversedOrder) Then GoTo ReverseFound
                        ' Searching from position 3 finds the next occurrence of FirstStage in the
                        ' rotated copy; Offset totals the rotation, so the loop ends after one
                        ' full turn.
                        Shift = FindPosition(FirstStage, StoredSeq, 3, StoredLen) - 1
                        Offset += Shift
                    Loop
                    ' Tries the next rotation of the new path; FirstPass is reset so its matrices
                    ' are rebuilt.
                    RotateSequence(CurrSeq, Level, 1)
                Next
                StoreIndex -= 1
            Loop
            GoTo StoreIt

SameFound:
            NumFound -= 1
            GoTo StoreIt

ReverseFound:
            NumFound -= 1

StoreIt:
            StoreSequence(Path, Level, NumFound, StoreIndex)
        End Sub

        ''' <summary>
        ''' Records, for each pair of conflicting phases p &lt; q, whether p starts green no later
        ''' than q in the cyclic sequence: Order(p, q) is 1 if so, and 0 if q starts first or the
        ''' pair is compatible. A phase's start is the first position of its run, and a run through
        ''' the last stage wraps, so it starts just after the last earlier stage without it. For
        ''' stages A, B, C with phase p only in C and A, p starts at position 3. A phase in no stage
        ''' of the sequence keeps start 0.
        ''' </summary>
        Private Sub BuildOrderMatrix(ByRef Order(,) As Int32, ByRef Sequence() As Int32, ByRef SeqLen As Int32)
            Dim FirstPos(mNumberOfPhases) As Int32
            Dim LastStage As Int32 = Sequence(SeqLen)
            Dim Phase As Int32, Pos As Int32, Stage As Int32, OtherPhase As Int32

            For Phase = 1 To mNumberOfPhases
                If StagePhases(LastStage, Phase) = 1 Then
                    For Pos = SeqLen - 1 To 1 Step -1
                        Stage = Sequence(Pos)
                        If StagePhases(Stage, Phase) = 0 Then
                            FirstPos(Phase) = Pos + 1
                            Exit For
                        End If
                    Next
                End If
                If FirstPos(Phase) = 0 Then
                    For Pos = 1 To SeqLen - 1
                        Stage = Sequence(Pos)
                        If StagePhases(Stage, Phase) = 1 Then
                            FirstPos(Phase) = Pos
                            Exit For
                        End If
                    Next
                End If
            Next

            For Phase = 1 To mNumberOfPhases
                For OtherPhase = Phase + 1 To mNumberOfPhases
                    If Compatible(Phase, OtherPhase) Or FirstPos(Phase) > FirstPos(OtherPhase) Then
                        Order(Phase, OtherPhase) = 0
                    Else
                        Order(Phase, OtherPhase) = 1
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Compares only the upper triangles, which is the part BuildOrderMatrix writes.
        ''' </summary>
        Private Function MatricesEqual(ByRef First(,) As Int32, ByRef Second(,) As Int32) As Boolean
            Dim Row As Int32, Col As Int32

            For Row = 1 To mNumberOfPhases
                For Col = Row + 1 To mNumberOfPhases
                    If First(Row, Col) <> Second(Row, Col) Then
                        Return False
                    End If
                Next
            Next
            Return True
        End Function

        ''' <summary>
        ''' Rotates the first SeqLen entries left by Shift, which must lie from 0 to SeqLen: 4,5,6,7
        ''' with Shift 1 becomes 5,6,7,4.
        ''' </summary>
        Private Sub RotateSequence(ByRef Sequence() As Int32, ByRef SeqLen As Int32, ByRef Shift As Int32)
            Dim Temp(Shift + 1) As Int32
            Dim SeqLevel As Int32, Remaining As Int32, Src As Int32

            For SeqLevel = 1 To Shift
                Temp(SeqLevel) = Sequence(SeqLevel)
            Next
            Remaining = SeqLen - Shift
            Src = Shift
            For SeqLevel = 1 To Remaining
                Src += 1
                Sequence(SeqLevel) = Sequence(Src)
            Next
            Src = 0
            For SeqLevel = Remaining + 1 To SeqLen
                Src += 1
                Sequence(SeqLevel) = Temp(Src)
            Next
        End Sub

        ''' <summary>
        ''' Keeps the first stage and reverses the rest, so the cycle runs the other way from the
        ''' same start: 1,2,3,4 gives 1,4,3,2.
        ''' </summary>
        Private Sub ReverseSequence(ByRef SeqNew() As Int32, ByRef CurrentSeq() As Int32, ByRef SeqLen As Int32)
            Dim Total As Int32 = SeqLen + 2
            Dim SeqLevel As Int32

            SeqNew(1) = CurrentSeq(1)
            For SeqLevel = 2 To SeqLen
                ' reverse the order of the remaining stages..
                SeqNew(SeqLevel) = CurrentSeq(Total - SeqLevel)
            Next
        End Sub

        ''' <summary>
        ''' Returns the first position from StartPos to SeqLen holding SearchStage, or SeqLen + 1 if
        ''' there is none.
        ''' </summary>
        Private Function FindPosition(ByRef SearchStage As Int32, ByRef Sequence() As Int32, ByRef StartPos As Int32, ByRef SeqLen As Int32) As Int32
            Dim SeqCount As Int32

            For SeqCount = StartPos To SeqLen
                If Sequence(SeqCount) = SearchStage Then
                    Return SeqCount
                End If
            Next
            Return SeqLen + 1
        End Function

        ''' <summary>
        ''' Copies row StoreIndex of SeqStore up to its first zero; SeqLen is the number of entries
        ''' copied, or SeqLength if the row is full.
        ''' </summary>
        Private Sub GetStoredSequence(ByRef Sequence() As Int32, ByRef SeqLen As Int32, ByRef StoreIndex As Int32)
            Dim Pos As Int32

            For Pos = 1 To SeqLength
                If SeqStore(StoreIndex, Pos) = 0 Then Exit For
                Sequence(Pos) = SeqStore(StoreIndex, Pos)
            Next
            SeqLen = Pos - 1
        End Sub

        ''' <summary>
        ''' Appends Sequence as row NumFound + 1 of SeqStore, zero padding the rest of the row. A
        ''' non-zero Position first moves the rows after it up one, overwriting that row. If the
        ''' store is full, nothing is written, NumFound stays the same and WarnNum 2 stops the
        ''' search.
        ''' </summary>
        Private Sub StoreSequence(ByRef Sequence() As Int32, ByRef SeqLen As Int32, ByRef NumFound As Int32, ByRef Position As Int32)
            Dim Pos As Int32, StoreIndex As Int32

            NumFound += 1
            If NumFound > SeqStoreSize Then
                NumFound -= 1
                WarnNum = 2
                RaiseEvent GiveSeqFeedback(100)
            Else
                If Position <> 0 Then
                    For StoreIndex = Position To NumFound - 1
                        For Pos = 1 To UBound(SeqStore, 2)
                            SeqStore(StoreIndex, Pos) = SeqStore(StoreIndex + 1, Pos)
                        Next
                    Next
                End If
                For Pos = 1 To SeqLen
                    SeqStore(NumFound, Pos) = Sequence(Pos)
                Next
                For Pos = SeqLen + 1 To UBound(SeqStore, 2)
                    SeqStore(NumFound, Pos) = 0
                Next
            End If
        End Sub

        ''' <summary>
        ''' Compatible starts as the identity matrix and is then set for every pair of phases
        ''' sharing a stage; a stage holding phases 1 and 3 makes 1 and 3 compatible.
        ''' </summary>
        Private Sub BuildCompatibility()
            Dim Phase As Int32, OtherPhase As Int32, Stage As Int32

            For Phase = 1 To mNumberOfPhases
                Compatible(Phase, Phase) = True
                For OtherPhase = Phase + 1 To mNumberOfPhases
                    Compatible(Phase, OtherPhase) = False
                    Compatible(OtherPhase, Phase) = False
                Next
            Next

            Phase = 0
            OtherPhase = 0
            Stage = 0
            For Stage = 1 To mNumberOfStages
                For Phase = 1 To mNumberOfPhases
                    If StagePhases(Stage, Phase) = 1 Then
                        For OtherPhase = 1 To mNumberOfPhases
                            If StagePhases(Stage, OtherPhase) = 1 Then
                                Compatible(Phase, OtherPhase) = True
                                Compatible(OtherPhase, Phase) = True
                            End If
                        Next
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Reads the Phases/Phase nodes under DataNode and numbers them from 1 in document order by
        ''' their ID text. Each phase with more than one GreenPeriods/GreenPeriod node is marked in
        ''' HasMultiGreen, appended to MultiGreenPhases and added to NumMultiGreen. A repeated ID
        ''' makes Dictionary.Add throw. The phase count must be set first, because it sizes the flag
        ''' arrays.
        ''' </summary>
        Private Sub ReadMultipleGreens(ByVal DataNode As XmlNode)
            ReDim IsNoncode(mNumberOfPhases)
            ReDim HasMultiGreen(mNumberOfPhases)
            Dim PhaseNo As Int32
            Dim PhaseIndex As Dictionary(Of String, Int32)
            Dim Index As Int32
            Dim PhaseNode As XmlNode

            For PhaseNo = 1 To mNumberOfPhases
                IsNoncode(PhaseNo) = False
            Next

            PhaseIndex = New Dictionary(Of String, Int32)
            Index = 1
            For Each PhaseNode In DataNode.SelectNodes("Phases/Phase")
                PhaseIndex.Add(PhaseNode.SelectSingleNode("ID").InnerText, Index)
                Index += 1
            Next

            For Each GreenNode As XmlNode In DataNode.SelectNodes("Phases/Phase")
                If GreenNode.SelectNodes("GreenPeriods/GreenPeriod").Count > 1 Then
                    HasMultiGreen(PhaseIndex(GreenNode.SelectSingleNode("ID").InnerText)) = True
                    If HasMultiGreen(PhaseIndex(GreenNode.SelectSingleNode("ID").InnerText)) Then
                        NumMultiGreen += 1
                    End If
                    ReDim Preserve MultiGreenPhases(NumMultiGreen)
                    MultiGreenPhases(NumMultiGreen) = PhaseIndex(GreenNode.SelectSingleNode("ID").InnerText)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Index is a position in MultiGreenPhases, not a phase number.
        ''' </summary>
        Private Sub AddNonCodePhase(ByVal Index As Int32)
            IsNoncode(MultiGreenPhases(Index)) = True
        End Sub

        ''' <summary>
        ''' Clears every flag, then marks the two multi-green phases at positions First and Second.
        ''' </summary>
        Private Sub SetNonCodePair(ByVal First As Int32, ByVal Second As Int32)
            Dim PhaseNo As Int32

            For PhaseNo = 1 To mNumberOfPhases
                IsNoncode(PhaseNo) = False
            Next
            IsNoncode(MultiGreenPhases(First)) = True
            IsNoncode(MultiGreenPhases(Second)) = True
        End Sub

        ''' <summary>
        ''' Fills PosArr so that column c holds the bits of c - 1, with row r as bit r - 1; Width
        ''' must be 2^Size. Each row doubles the filled columns: the new half copies the earlier
        ''' rows and sets the new row to 1. For Size 2 the columns are (0,0), (1,0), (0,1) and
        ''' (1,1).
        ''' </summary>
        Private Sub BuildCombinations(ByVal Size As Int32, ByVal Width As Int32)
            Dim Filled As Int32, Row As Int32, Col As Int32, PrevRow As Int32

            For Row = 1 To Size
                For Col = 1 To Width
                    PosArr(Row, Col) = 0
                Next
            Next

            For Row = 1 To Size
                If Row > 1 Then
                    For Col = 1 To Filled
                        For PrevRow = 1 To Row - 1
                            PosArr(PrevRow, Filled + Col) = PosArr(PrevRow, Col)
                        Next
                        PosArr(Row, Filled + Col) = 1
                    Next
                    Filled = 2 * Filled
                Else
                    PosArr(1, 2) = 1
                    Filled = 2
                End If
            Next
        End Sub

    End Class
End Namespace
