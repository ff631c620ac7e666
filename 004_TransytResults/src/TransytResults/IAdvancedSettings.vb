Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Advanced flow settings of a link (detectors).
    ''' </summary>
    Public Interface IAdvancedSettings
        Inherits IModelObject

    End Interface

End Namespace
