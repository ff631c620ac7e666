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
        ''' <summary>
        ''' How ResultsAggregator combines one result over many links.
        ''' </summary>
        Average
        Sum
        Value
        Max
        Min
    End Enum
End Namespace
