Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Indexed walk-on-red conflict.
    ''' </summary>
    Public Interface IConflict2
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

    End Interface

End Namespace
