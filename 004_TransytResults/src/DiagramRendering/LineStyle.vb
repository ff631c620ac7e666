Namespace DiagramRendering
    Public Enum LineStyle
        AtoB
        BtoA
        ''' <summary>
        ''' None is last, with value 2, so a zero LineStyle means AtoB, not None.
        ''' </summary>
        None
    End Enum
End Namespace
