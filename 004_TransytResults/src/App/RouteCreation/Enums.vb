Namespace App.RouteCreation

    Public Enum Region2
        ''' <summary>
        ''' Eight compass regions clockwise from North, with values 0 to 7.
        ''' </summary>
        North
        NorthEast
        East
        SouthEast
        South
        SouthWest
        West
        NorthWest
    End Enum

    Public Enum Mode2
        Automatic
        Manual
    End Enum

End Namespace
