' Standard is 0, so an unset ResultKind reads as Standard.
Namespace SummaryTables
    Public Enum ResultKind
        Standard
        Detail
        Header
    End Enum
End Namespace
