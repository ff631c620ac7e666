Namespace Graphing

    Public Enum Choice

        ''' <summary>
        ''' Values start at 1, so a default zero Choice matches neither member.
        ''' </summary>
        component_A = 1
        component_B = 2

    End Enum

End Namespace
