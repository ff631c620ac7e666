Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Advanced modelling options of a link.
    ''' </summary>
    Public Interface IAdvancedOptions
        Inherits IModelObject

    End Interface

End Namespace
