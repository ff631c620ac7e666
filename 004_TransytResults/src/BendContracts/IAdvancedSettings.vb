' Read-only contract for an advanced-settings model object that exposes a signals manipulation
' mode and an analysis-set data group item.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IAdvancedSettings
        Inherits IModelObject

        ReadOnly Property SignalsManipulationMode As ManipulationMode
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
