' Declares, as read-only typed nodes, the advanced modelling options a link exposes. The interface
' has no setters, so values are changed through the node each property returns. Inheriting
' IModelObject gives every implementer the hierarchy members seen on the model classes: Parent,
' Schema, DataChangedEvent, AddChild, Merge, WriteXml and WriteText.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Advanced modelling options of a link: dispersion by vehicle kind, accelerations, initial queue, vehicles in service, random parameter and cycle time.
    ''' </summary>
    Public Interface IAdvancedOptions
        Inherits IModelObject

        ''' <summary>
        ''' Normal traffic has one dispersion coefficient and one travel-time coefficient, while bus
        ''' and tram below each have two of each.
        ''' </summary>
        ReadOnly Property NormalDispersalType As DispersionTypeNode
        ReadOnly Property NormalDispersalCoefficient As IntNode
        ReadOnly Property NormalTravelTimeCoefficient As IntNode
        ReadOnly Property BusDispersalType As DispersionTypeNode
        ReadOnly Property BusDispersionCoefficient1 As IntNode
        ReadOnly Property BusDispersionCoefficient2 As IntNode
        ReadOnly Property BusTravelTimeCoefficient1 As IntNode
        ReadOnly Property BusTravelTimeCoefficient2 As IntNode
        ReadOnly Property TramDispersalType As DispersionTypeNode
        ReadOnly Property TramDispersionCoefficient1 As IntNode
        ReadOnly Property TramDispersionCoefficient2 As IntNode
        ReadOnly Property TramTravelTimeCoefficient1 As IntNode
        ReadOnly Property TramTravelTimeCoefficient2 As IntNode
        ''' <summary>
        ''' Each acceleration is held as a flag beside a value, and the interface does not tie one
        ''' to the other.
        ''' </summary>
        ReadOnly Property UseBusNetworkDefaultAcceleration As BoolDataItem
        ReadOnly Property BusAcceleration As DoubleField
        ReadOnly Property UseTramNetworkDefaultAcceleration As BoolDataItem
        ReadOnly Property TramAcceleration As DoubleField
        ReadOnly Property InitialQueue As ScalarNode
        ReadOnly Property TypeOfVehicleInService As LinkVehicleInServiceSetting
        ReadOnly Property VehicleInService As VehicleInServiceInclusionSetting
        ReadOnly Property TypeOfRandomParameter As RandomParameterSetting
        ReadOnly Property RandomParameter As DoubleField
        ''' <summary>
        ''' Cycle time is given as a flag, a controller stream reference and a number.
        ''' </summary>
        ReadOnly Property AutoCycleTime As BoolDataItem
        ReadOnly Property CycleTimeControllerStream As MetaString
        ReadOnly Property CycleTime As IntNode

    End Interface

End Namespace
