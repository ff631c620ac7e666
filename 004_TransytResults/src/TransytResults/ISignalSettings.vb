Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Signal settings of a link.
    ''' </summary>
    Public Interface ISignalSettings
        Inherits IModelObject

    End Interface

End Namespace
