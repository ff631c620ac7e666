Namespace App.MatrixView
    Friend Enum FillStyle
        Normal
        DownstreamFirst
    End Enum
End Namespace
