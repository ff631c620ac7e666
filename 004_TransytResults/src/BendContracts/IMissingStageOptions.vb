' Contract with one stage-transition setting. It has no access modifier, so VB makes it Friend.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Interface IMissingStageOptions
        Inherits IModelObject

        ReadOnly Property MissingStageTransitionOptions As StageTransitionSetting

    End Interface

End Namespace
