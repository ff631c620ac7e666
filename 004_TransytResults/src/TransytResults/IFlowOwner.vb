Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flow profile of a link, with its detector settings.
    ''' </summary>
    Public Interface IFlowOwner
        Inherits IModelObject

        ReadOnly Property Flows As ISchemaEnumerable(Of IFlowInput)
        ReadOnly Property Advanced As IAdvancedSettings

    End Interface

End Namespace
