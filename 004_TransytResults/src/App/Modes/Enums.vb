Namespace App.Modes

    Public Enum Level
        Point2
        Segment
        Link
        Network
    End Enum

    Public Enum Category2
        ''' <summary>
        ''' None is 0, so an unset Category2 reads as None.
        ''' </summary>
        None
        Vehicle
        Pedestrian
        Cyclist
        Bus
        Tram
        Rail
        Parking
        Other
    End Enum

End Namespace
