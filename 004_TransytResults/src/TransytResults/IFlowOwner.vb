Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Flow profile of a link: its profile type, its flows per time segment and its detector settings.
    ''' </summary>
    Public Interface IFlowOwner
        Inherits IModelObject

        ReadOnly Property ProfileType As ProfileTypeSetting
        ReadOnly Property Flows As ISchemaEnumerable(Of IFlowInput)
        ReadOnly Property Advanced As IAdvancedSettings

    End Interface

End Namespace
