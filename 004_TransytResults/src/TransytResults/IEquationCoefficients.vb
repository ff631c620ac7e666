' Contract for five double equation coefficients, A to E, and a mode setting named for the E
' coefficient.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Interface IEquationCoefficients
        Inherits IModelObject

        ReadOnly Property CoefficientA As DoubleField
        ReadOnly Property CoefficientB As DoubleField
        ReadOnly Property CoefficientC As DoubleField
        ReadOnly Property CoefficientD As DoubleField
        ReadOnly Property CoefficientE As DoubleField
        ReadOnly Property ECoefficientMode As ModeSetting

    End Interface

End Namespace
