' Contract for one indexed green period. It holds a base flag, start, end and duration integer
' nodes, and TRANSYT starting/ending stage and start/end lag nodes.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IGreenPeriod
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property IsBaseGreenPeriod As BoolDataItem
        ReadOnly Property StartTime As IntNode
        ReadOnly Property EndTime As IntNode
        ''' <summary>
        ''' Duration is a node of its own beside StartTime and EndTime, and nothing in this contract
        ''' derives one from the others.
        ''' </summary>
        ReadOnly Property Duration As IntNode
        ReadOnly Property TRANSYTStartingStage As IntNode
        ReadOnly Property TRANSYTEndingStage As IntNode
        ReadOnly Property TRANSYTStartLag As IntNode
        ReadOnly Property TRANSYTEndLag As IntNode

    End Interface

End Namespace
