Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' One assignment path between two locations: its items, its flows by vehicle kind and its flows and results per time segment.
    ''' </summary>
    Public Interface IAssignmentPath
        Inherits IModelObject

        ReadOnly Property FromLocation As MetaString
        ReadOnly Property ToLocation As MetaString
        ReadOnly Property PathItems As MetaCSV
        ReadOnly Property NormalFlows As IOdpathFlows
        ReadOnly Property BusFlows As IOdpathFlows
        ReadOnly Property TramFlows As IOdpathFlows
        ReadOnly Property PedestrianFlows As IOdpathFlows
        ReadOnly Property FlowsAndResults As ISchemaEnumerable(Of IFlowAndResult)

    End Interface

End Namespace
