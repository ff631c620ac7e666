Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' One assignment path: its flows by vehicle kind and its flows and results per time segment.
    ''' </summary>
    Public Interface IAssignmentPath
        Inherits IUniquelyIdentified

        ReadOnly Property NormalFlows As IOdpathFlows
        ReadOnly Property BusFlows As IOdpathFlows
        ReadOnly Property TramFlows As IOdpathFlows
        ReadOnly Property PedestrianFlows As IOdpathFlows
        ReadOnly Property FlowsAndResults As ISchemaEnumerable(Of IFlowAndResult)

    End Interface

End Namespace
