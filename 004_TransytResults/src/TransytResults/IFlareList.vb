' Contracts for flares: IFlareList wraps a schema enumerable of IFlare.
Imports Core
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Public Interface IFlareList
        Inherits IModelObject

        ReadOnly Property Flare As ISchemaEnumerable(Of IFlare)

    End Interface

    ''' <summary>
    ''' Each flare is indexed and holds a description, a PCU saturation flow, a queue-probability
    ''' flag, maximum vehicles and effective storage as scalar nodes, an integer percentage of
    ''' traffic and an analysis-set data group.
    ''' </summary>
    Public Interface IFlare
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Description As Framework.DataModel.Types.MetaString
        ReadOnly Property SaturationFlow As DataTypes.FlowPcuNode
        ReadOnly Property UseQueProb As DataTypes.BoolDataItem
        ReadOnly Property MaximumVehicles As DataTypes.ScalarNode
        ReadOnly Property PercentageOfTraffic As DataTypes.IntNode
        ReadOnly Property EffectiveStorage As DataTypes.ScalarNode
        ReadOnly Property AnalysisSetDataGroup As DataTypes.SimpleDataItem

    End Interface

End Namespace
