' Contract for one interstage matrix element that names the from and to stages and holds a banned
' flag and an integer value.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IInterstage
        Inherits IModelObject

        ReadOnly Property FromStage As MetaString
        ReadOnly Property ToStage As MetaString
        ReadOnly Property Banned As BoolDataItem
        ReadOnly Property Value As IntNode

    End Interface

End Namespace
