' Declares the read-only contract through which a flow matrix hands out its from/to elements.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flow matrix: its elements.
    ''' </summary>
    Public Interface IFlowMatrix
        Inherits IModelObject

        ''' <summary>
        ''' Each item is an IFlowElement carrying its own per-time-segment results.
        ''' </summary>
        ReadOnly Property Flowelement As ISchemaEnumerable(Of IFlowElement)

    End Interface

End Namespace
