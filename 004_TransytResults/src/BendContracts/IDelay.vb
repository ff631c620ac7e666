' Contract for one indexed delay entry, which inherits IHasIndex. It carries a gain/loss type, the
' phase and the from/to stage as strings, and relative and absolute delays as integer nodes.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types


Namespace BendContracts

    Public Interface IDelay
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Type As LaneGainLoss
        ReadOnly Property Phase As MetaString
        ReadOnly Property FromStage As MetaString
        ReadOnly Property ToStage As MetaString
        ReadOnly Property RelativeDelay As IntNode
        ReadOnly Property AbsoluteDelay As IntNode

    End Interface

End Namespace
