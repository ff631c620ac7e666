Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    ''' <summary>
    ''' Paths of an assignment matrix.
    ''' </summary>
    Public Interface IAssignmentMatrixPaths
        Inherits IModelObject

        ReadOnly Property Path As ISchemaEnumerable(Of IAssignmentPath)

    End Interface

End Namespace
