' Seven vehicle and fuel classes, numbered from CarPetrol as 0.
Namespace VehicleEmissions
    Public Enum Axis
        CarPetrol
        CarDiesel
        LgvPetrol
        LgvDiesel
        Ogv1
        Ogv2
        Psv
    End Enum
End Namespace
