' Contract for an intersection's offsets: a reference string, a validity flag, positive and
' negative integer offsets, and an analysis-set data group.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IOffsets
        Inherits IModelObject

        ReadOnly Property OffsetRelativeTo As MetaString
        ReadOnly Property OffsetValid As BoolDataItem
        ReadOnly Property OffsetPositive As IntNode
        ReadOnly Property OffsetNegative As IntNode
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
