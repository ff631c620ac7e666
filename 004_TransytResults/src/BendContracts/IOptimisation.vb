' Contract for per-intersection optimisation settings. It holds flags for offset and green-split
' optimisation, auto-redistribution and stage constraint, an optimisation level, and a lock type
' with its related stage and stream strings and offsets.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IOptimisation
        Inherits IModelObject

        ReadOnly Property AllowOffsetOptimisation As BoolDataItem
        ReadOnly Property AllowGreenSplitOptimisation As BoolDataItem
        ReadOnly Property OptimisationLevel As Framework.FrameworkData.MetaEnumerationControllerOptimisationLevel
        ReadOnly Property AutoRedistribute As BoolDataItem
        ReadOnly Property EnableStageConstraint As BoolDataItem
        ReadOnly Property LockType As LockType
        ''' <summary>
        ''' LibraryStage1, ControllerStream2 and LibraryStage2 are plain strings, and the contract
        ''' holds no reference to the objects they name.
        ''' </summary>
        ReadOnly Property LibraryStage1 As MetaString
        ReadOnly Property ControllerStream2 As MetaString
        ReadOnly Property LibraryStage2 As MetaString
        ''' <summary>
        ''' Locked and current start/end offsets are kept as four separate integer nodes.
        ''' </summary>
        ReadOnly Property LockedStartOffset As IntNode
        ReadOnly Property CurrentStartOffset As IntNode
        ReadOnly Property LockedEndOffset As IntNode
        ReadOnly Property CurrentEndOffset As IntNode
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
