Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Diagram position of a location.
    ''' </summary>
    Public Interface INetconItem
        Inherits IModelObject

        ReadOnly Property Position As MetaVector

    End Interface

End Namespace
