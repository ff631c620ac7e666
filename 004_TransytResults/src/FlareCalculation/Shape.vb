Namespace FlareCalculation
    Public Enum Shape
        None
        ''' <summary>
        ''' Short and Long are bracketed because they are VB type keywords.
        ''' </summary>
        [Short]
        [Long]
        Both
        Full
    End Enum
End Namespace
