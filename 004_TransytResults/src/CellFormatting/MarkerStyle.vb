Namespace CellFormatting
    Public Enum MarkerStyle
        Average
        Sum
        HideTotals
        ShowTotals
        ''' <summary>
        ''' Custom is 4 and comes after the totals members; its total text comes from the formatter
        ''' the total cell is given.
        ''' </summary>
        Custom
    End Enum
End Namespace
