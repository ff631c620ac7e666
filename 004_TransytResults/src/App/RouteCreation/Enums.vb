Namespace App.RouteCreation

    Public Enum RenamingItemType
        ''' <summary>
        ''' Kinds of network object the automatic namer renames, and the parent kinds it names them
        ''' by. UNSPECIFIED (0) means no naming method is chosen.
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

    Public Enum RenamingScope
        Automatic
        Manual
    End Enum

End Namespace
