' Friend contract for network stop and delay weights. It holds a stationary time double, stop and
' delay weightings as integer nodes, a per-path enumerable, advanced dispersion options and an
' analysis-set data group.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    Friend Interface IStopDelayWeights
        Inherits IModelObject

        ReadOnly Property StationaryTime As DoubleField
        ReadOnly Property StopWeighting As IntNode
        ReadOnly Property DelayWeighting As IntNode
        ''' <summary>
        ''' Per-path entries repeat the three weighting values under a PathID string, so the network
        ''' values and each path's values are kept separately.
        ''' </summary>
        ReadOnly Property PerPath As ISchemaEnumerable(Of IPathWeight)
        ReadOnly Property Advanced As IDispersionAdvanced
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

    ''' <summary>
    ''' Indexed per-path weighting that holds the same stationary time, stop and delay fields as the
    ''' parent, its own PathID and its own data group.
    ''' </summary>
    Public Interface IPathWeight
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property PathID As MetaString
        ReadOnly Property StationaryTime As DoubleField
        ReadOnly Property StopWeighting As IntNode
        ReadOnly Property DelayWeighting As IntNode
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

    ''' <summary>
    ''' Dispersion fields match ILinkType's, but use a DispersionTypeNode instead of
    ''' DispersionSetting and add a UseNetworkDefaultAcceleration flag beside Acceleration.
    ''' </summary>
    Public Interface IDispersionAdvanced
        Inherits IModelObject

        ReadOnly Property DispersalType As DispersionTypeNode
        ReadOnly Property DispersionCoefficient1 As IntNode
        ReadOnly Property DispersionCoefficient2 As IntNode
        ReadOnly Property TravelTimeCoefficient1 As IntNode
        ReadOnly Property TravelTimeCoefficient2 As IntNode
        ReadOnly Property UseNetworkDefaultAcceleration As BoolDataItem
        ReadOnly Property Acceleration As DoubleField

    End Interface

End Namespace
