' Declares a link's walk-on-red pedestrian settings and its conflicts as read-only nodes, under
' the same IModelObject contract as the other link interfaces here.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Walk-on-red data of a link: the pedestrian settings and its conflicts.
    ''' </summary>
    Public Interface IConflictOwner
        Inherits IModelObject

        ReadOnly Property PedestrianTrafficDirection As FirstVehicleDirectionSetting
        ReadOnly Property PedestrianLookDirection As PedestrianLookSetting
        ReadOnly Property PedestrianCrossingStyle As PedestrianCrossingSetting
        ReadOnly Property NumberOfLanes As IntNode
        ReadOnly Property CrossingWidth As DistanceNode
        ReadOnly Property VehicleBunchingScalingFactor As IntNode
        ''' <summary>
        ''' The three pedestrian group values are plain doubles with no unit type.
        ''' </summary>
        ReadOnly Property PedestrianUnder18s As DoubleField
        ReadOnly Property PedestrianOver60 As DoubleField
        ReadOnly Property PedestrianImpaired As DoubleField
        ''' <summary>
        ''' Unlike IConflictHolder.Conflict, the items here are IWalkOnRedConflict.
        ''' </summary>
        ReadOnly Property Conflict As ISchemaEnumerable(Of IWalkOnRedConflict)

    End Interface

End Namespace
