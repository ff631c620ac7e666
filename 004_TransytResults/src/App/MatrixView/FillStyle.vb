Namespace App.MatrixView
    Friend Enum FillStyle
        ''' <summary>
        ''' Solid is 0, so it is the default for an unset FillStyle.
        ''' </summary>
        Solid
        Hatched
    End Enum
End Namespace
