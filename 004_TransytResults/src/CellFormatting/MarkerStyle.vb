Namespace CellFormatting
    Public Enum MarkerStyle
        HideTotals
        ShowTotals
        Average
        Sum
        Custom
    End Enum
End Namespace
