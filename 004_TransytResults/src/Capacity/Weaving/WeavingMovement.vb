' Seven members ordered from None, which is 0 and so the default, to All.
Namespace Capacity.Weaving

    Friend Enum WeavingMovement
        None
        SingleItem
        MultipleItems
        Extended
        Links
        Nodes
        All
    End Enum

End Namespace
