Namespace App.RouteCreation

    Public Enum Region2
        ''' <summary>
        ''' The kind of item a renaming entry stands for, and the parent kind items are named
        ''' after. UNSPECIFIED is 0, so unset naming options read as no naming method.
        ''' </summary>
        UNSPECIFIED
        Node
        Controller
        Arm
        Link
        TrafficStream
        RoadUserClass
        PedestrianCrossing
    End Enum

    Public Enum Mode2
        Automatic
        Manual
    End Enum

End Namespace
