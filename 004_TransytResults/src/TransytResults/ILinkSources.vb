Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Sources feeding a link: the entry settings and the list of sources.
    ''' </summary>
    Public Interface ILinkSources
        Inherits IModelObject

        ReadOnly Property Entry As IEntry
        ReadOnly Property Source As ISchemaEnumerable(Of ILinkSource)

    End Interface

End Namespace
