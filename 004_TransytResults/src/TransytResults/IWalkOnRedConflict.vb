' Declares the read-only data of one walk-on-red conflict, indexed through IHasIndex, with its
' controlling side and its vehicle saturation flow and clearance time.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Indexed walk-on-red conflict between a controlling side and crossing pedestrians.
    ''' </summary>
    Public Interface IWalkOnRedConflict
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Description As MetaString
        ReadOnly Property ControllingType As ControllingTypeSetting
        ''' <summary>
        ''' The controlling link and traffic stream are plain MetaString names, not typed
        ''' references.
        ''' </summary>
        ReadOnly Property ControllingLink As MetaString
        ReadOnly Property ControllingTrafficStream As MetaString
        ''' <summary>
        ''' Pedestrian direction reuses the FirstVehicleDirectionSetting type.
        ''' </summary>
        ReadOnly Property PedestrianTrafficDirection As FirstVehicleDirectionSetting
        ReadOnly Property VehicleSaturationFlow As FlowPcuNode
        ReadOnly Property VehicleClearanceTime As DoubleField

    End Interface

End Namespace
