' Contract for timing-wheel display: a show flag, an integer radius scale and its own INetcon
' position.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface ITimingWheel
        Inherits IModelObject

        ReadOnly Property ShowTimingWheel As BoolDataItem
        ReadOnly Property TimingWheelRadiusScale As IntNode
        ReadOnly Property Netcon As INetcon

    End Interface

End Namespace
