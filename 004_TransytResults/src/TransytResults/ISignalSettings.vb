Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Signal settings of a link: its controller stream and phases.
    ''' </summary>
    Public Interface ISignalSettings
        Inherits IModelObject

        ReadOnly Property ControllerStream As MetaString
        ReadOnly Property Phase As MetaString
        ReadOnly Property Phase2Enabled As BoolDataItem
        ReadOnly Property Phase2 As MetaString

    End Interface

End Namespace
