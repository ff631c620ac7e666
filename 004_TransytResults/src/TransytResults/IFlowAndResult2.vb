Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flows and results of a flow matrix element in one time segment.
    ''' </summary>
    Public Interface IFlowAndResult2
        Inherits ITimeSegmentItem

        ReadOnly Property NormalFlows As ISchemaEnumerable(Of INormalFlowType)

    End Interface

End Namespace
