' Read-only contract for a controller's descriptive details. It holds a manufacturer setting next
' to a separate custom-name string, plus type, model, line and site numbers, a grid reference, a
' gaining-delay setting and an analysis-set data group.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace BendContracts

    Public Interface IControllerDetails
        Inherits IModelObject

        ReadOnly Property ManufacturerName As ManufacturerNameSetting
        ReadOnly Property ManufacturerNameCustom As MetaString
        ReadOnly Property Type As MetaString
        ReadOnly Property ModelNumber As MetaString
        ReadOnly Property LineNumber As MetaString
        ReadOnly Property SiteNumber As MetaString
        ReadOnly Property GridReference As MetaString
        ReadOnly Property GainingDelayType As GainingDelaySetting

        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
