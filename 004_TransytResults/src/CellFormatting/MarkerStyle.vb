Namespace CellFormatting
    Public Enum MarkerStyle
        EveryTwoMinutes
        EveryThreeMinutes
        HideTotals
        ShowTotals
        ''' <summary>
        ''' EveryTenMinutes is 4 and comes after the totals members, not beside the other intervals.
        ''' </summary>
        EveryTenMinutes
    End Enum
End Namespace
