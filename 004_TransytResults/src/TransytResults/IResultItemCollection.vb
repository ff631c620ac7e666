' Friend collection of public result items, each indexed with a name, a double multiplier and its
' results as a MetaCSV.
Imports Core
Imports TRANSYTDataModel.TRANSYTData

Namespace TransytResults

    Friend Interface IResultItemCollection
        Inherits IModelObject

        ReadOnly Property ResultItem As ISchemaEnumerable(Of IResultItemBasic)

    End Interface

    ''' <summary>
    ''' Has the same members as IResultItem in IResultsFile, except for the Present flag.
    ''' </summary>
    Public Interface IResultItemBasic
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Name As Framework.DataModel.Types.MetaString
        ReadOnly Property Multiplier As DataTypes.DoubleField
        ReadOnly Property Result As Framework.DataModel.Types.MetaCSV

    End Interface

End Namespace
