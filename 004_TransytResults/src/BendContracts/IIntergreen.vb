' Contract for one intergreen matrix element. It names the from and to phases as strings and holds
' a value and a clearance time as integer value nodes.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IIntergreen
        Inherits IModelObject

        ReadOnly Property FromPhase As MetaString
        ReadOnly Property ToPhase As MetaString
        ReadOnly Property Value As IntValueNode
        ReadOnly Property ClearanceTime As IntValueNode

    End Interface

End Namespace
