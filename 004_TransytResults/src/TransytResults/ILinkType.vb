' Friend contract for a link type. It holds a name, a PCU factor, a dispersal setting with two
' integer coefficients, acceleration, and two integer travel-time coefficients, the same
' coefficient set that IDispersionAdvanced carries.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Friend Interface ILinkType
        Inherits IModelObject

        ReadOnly Property Name As Framework.DataModel.Types.MetaString
        ReadOnly Property PCUFactor As DoubleField
        ReadOnly Property DispersalType As DispersionSetting
        ReadOnly Property DispersionCoefficient1 As IntNode
        ReadOnly Property DispersionCoefficient2 As IntNode
        ReadOnly Property Acceleration As DoubleField
        ReadOnly Property TravelTimeCoefficient1 As IntNode
        ReadOnly Property TravelTimeCoefficient2 As IntNode

    End Interface

End Namespace
