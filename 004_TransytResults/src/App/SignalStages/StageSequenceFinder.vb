' Holds the finder's shared state: the phase and stage counts, the status codes read by
' GetStatusMessage, and the working arrays that BuildSequences allocates and the search routines
' fill. Arrays are used from index 1 throughout.
Namespace App.SignalStages
    Partial Class StageSequenceFinder

        ''' <summary>
        ''' Row count of the FindPhases save stack, the larger of the phase count and StageCapacity.
        ''' </summary>
        Private MaxStages As Int32
        Private StageCapacity As Int32
        ''' <summary>
        ''' Marks a pruned stage link in StageDiff; any value at or above it means no link, so real
        ''' change counts must stay below it.
        ''' </summary>
        Private Const Infinite As Int32 = 999

        Private mNumberOfPhases As Int32
        Private mNumberOfStages As Int32

        Private SeqStoreSize As Int32
        Private SeqLength As Int32
        ''' <summary>
        ''' ErrNum 6 and WarnNum 1 or 2 are set by the searches; both are reset at the start of
        ''' GenerateStages and BuildSequences.
        ''' </summary>
        Private ErrNum As Int32

        Private WarnNum As Int32
        Private NumDistinctSeqs As Int32
        Private TotalSeqs As Int64

        Private mOrderOutput As Boolean

        Private IsNoncode() As Boolean
        Private HasMultiGreen() As Boolean

        Private IsNonPhase As Boolean
        Private NumMultiGreen As Int32
        Private NumNon As Int32

        Private Compatible(,) As Boolean
        ''' <summary>
        ''' StagePhases(stage, phase) is 1 when the stage holds the phase; StageDiff is the pruned
        ''' change count between two stages, and StageDiffOrig the unpruned one.
        ''' </summary>
        Private StagePhases(,) As Int32
        Private StageDiff(,) As Int32

        Private StageDiffOrig(,) As Int32
        Private MultiGreenPhases() As Int32
        Private PosArr(,) As Int32

        ''' <summary>
        ''' SeqStore keeps the stored sequences one per row, zero-ended; DiffPhases lists, for each
        ''' stage pair, the phases that change.
        ''' </summary>
        Private SeqStore(,) As Int32
        Private DiffPhases(,) As Int32
        Private RemovedLinks As Int32

    End Class
End Namespace
