' Contract for movement display on a link. It reuses IBendCollection for bends and holds left,
' ahead and right user-movement flags, an auto-set flag and a pedestrian double-head flag.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Interface IMovementSettings
        Inherits IModelObject

        ReadOnly Property Bends As IBendCollection
        ReadOnly Property LeftUserMovement As BoolDataItem
        ReadOnly Property AheadUserMovement As BoolDataItem
        ReadOnly Property RightUserMovement As BoolDataItem
        ReadOnly Property AutoSetUserMovements As BoolDataItem
        ReadOnly Property ShowPedDoubleHead As BoolDataItem

    End Interface

End Namespace
