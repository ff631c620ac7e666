' Columns numbered implicitly from O_Rush as 0, so reordering members changes every later value.
Namespace SummaryTables
    Public Enum SummaryResultColumn
        O_Rush
        MainRush
        A_Rush
        B_Rush
        C_Rush
        D_Rush
        Inter_B
        Parkout_B
        SetId
        PerformanceIndex
        TotalDelay
        HighestDos
        NumberOversaturated
        CycleTime
        UnweightedPerformanceIndex
        AverageSpeed
        WithinCapacity
    End Enum
End Namespace
