Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' One from/to element of a flow matrix, with its flows and results per time segment.
    ''' </summary>
    Public Interface IFlowElement
        Inherits IModelObject

        ReadOnly Property FromLocation As MetaString
        ReadOnly Property ToLocation As MetaString
        ReadOnly Property FlowsAndResults As ISchemaEnumerable(Of IFlowMatrixFlowAndResult)

    End Interface

End Namespace
