' Five colours with Black as 0, the default for an unset value.
Namespace OpposingFlowCapacity
    Public Enum PeriodColour
        Black
        Red
        Amber
        Green
        Blue
    End Enum
End Namespace
