' Contract for a named stage sequence. It holds a cycling multiplicity setting, an equal-length
' flag, and stage ID and stage end lists as MetaCSV, with separate pairs for multiple cycling.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IStageSequence
        Inherits IModelObject

        ReadOnly Property Name As MetaString
        ReadOnly Property MultipleCycling As CyclingMultiplicity
        ReadOnly Property EqualLengthMultipleCycling As BoolDataItem
        ReadOnly Property StageIDs As MetaCSV
        ReadOnly Property StageEnds As MetaCSV
        ReadOnly Property MultipleCyclingStageIDs As MetaCSV
        ReadOnly Property MultipleCyclingStageEnds As MetaCSV

    End Interface

End Namespace
