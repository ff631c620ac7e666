' Contract for one indexed stage. It holds a base flag, a library stage ID string, its phases as a
' string, start, end, duration, split and minimum values as integer nodes, and a TRANSYT set of
' start, preceding interstage and minimum values.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types


Namespace BendContracts

    Public Interface IStage
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property IsBaseStage As BoolDataItem
        ReadOnly Property LibraryStageID As MetaString
        ReadOnly Property PhasesInThisStage As MetaString
        ReadOnly Property StageStart As IntNode
        ReadOnly Property StageEnd As IntNode
        ReadOnly Property StageDuration As IntNode
        ReadOnly Property SCATSSplitTime As IntNode
        ReadOnly Property UserStageMinimum As IntNode
        ReadOnly Property StageMinimum As IntNode
        ''' <summary>
        ''' TRANSYT-prefixed fields sit beside StageStart and StageMinimum, so each stage carries
        ''' two separate sets of these values.
        ''' </summary>
        ReadOnly Property TRANSYTStageStart As IntNode
        ReadOnly Property TRANSYTPrecedingInterstage As IntNode
        ReadOnly Property TRANSYTStageMinimum As IntNode

    End Interface

End Namespace
