Namespace Graphing

    Public Enum Choice

        ''' <summary>
        ''' Values start at 1, so a default zero Choice matches neither member.
        ''' </summary>
        Line = 1
        Bar = 2
        ''' <summary>
        ''' A flow profile: one column per timestep, drawn by the graph control itself.
        ''' </summary>
        InOutProfile = 3

    End Enum

End Namespace
