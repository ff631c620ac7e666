' Friend contract for a results file: a filename, a present flag and an enumerable of result
' items.
Imports Core
Imports DataTypes
Imports Framework.DataModel.Types

Namespace TransytResults

    Friend Interface IResultsFile
        Inherits IModelObject

        ReadOnly Property ResultsFilename As MetaString
        ReadOnly Property FilePresent As BoolDataItem
        ReadOnly Property ResultItem As ISchemaEnumerable(Of IResultItem)

    End Interface

    ''' <summary>
    ''' Each item is indexed and holds a name, a double multiplier, its own present flag and its
    ''' results as a MetaCSV.
    ''' </summary>
    Public Interface IResultItem
        Inherits IModelObject
        Inherits Framework.DataModel.IHasIndex

        ReadOnly Property Name As MetaString
        ReadOnly Property Multiplier As DoubleField
        ReadOnly Property Present As BoolDataItem
        ReadOnly Property Result As MetaCSV

    End Interface

End Namespace
