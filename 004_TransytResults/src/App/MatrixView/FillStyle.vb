Namespace App.MatrixView
    Friend Enum FillStyle
        ''' <summary>
        ''' Normal is 0, so it is the default for an unset FillStyle.
        ''' </summary>
        Normal
        DownstreamFirst
    End Enum
End Namespace
