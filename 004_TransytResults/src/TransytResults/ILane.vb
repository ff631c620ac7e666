' Declares the read-only data of one uniquely identified lane: its naming, geometry, turning
' share, saturation flow and movement settings.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' One lane of a link, with its geometry and saturation flow.
    ''' </summary>
    Public Interface ILane
        Inherits IUniquelyIdentified

        ReadOnly Property Name As MetaString
        ReadOnly Property Description As MetaString
        ReadOnly Property Gradient As IntNode
        ReadOnly Property Width As DistanceNode
        ''' <summary>
        ''' This share is an IntNode, so it is held as a whole number.
        ''' </summary>
        ReadOnly Property ProportionThatTurn As IntNode
        ReadOnly Property TurningRadius As DistanceNode
        ReadOnly Property NearsideLane As BoolDataItem
        ReadOnly Property SaturationFlow As FlowPcuNode
        ''' <summary>
        ''' Netcon holds the lane's movement settings, typed as IMovementSettings.
        ''' </summary>
        ReadOnly Property Netcon As IMovementSettings
        ReadOnly Property AnalysisSetDataGroup As SimpleDataItem

    End Interface

End Namespace
