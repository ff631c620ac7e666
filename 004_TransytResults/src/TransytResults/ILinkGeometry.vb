' Contract for a link's drawn shape: a bend collection, a double UFS value, and Bezier start and
' end positions with their projection vectors.
Imports Core
Imports DataTypes
Imports TRANSYTDataModel.TRANSYTData
Imports Framework.DataModel.Types

Namespace TransytResults

    Public Interface ILinkGeometry
        Inherits IModelObject

        ReadOnly Property Bends As IBendCollection
        ReadOnly Property UFS As DoubleField
        ReadOnly Property BezierStrPos As MetaVector
        ReadOnly Property BezierStrProjection As MetaVector
        ReadOnly Property BezierEndPos As MetaVector
        ReadOnly Property BezierEndProjection As MetaVector

    End Interface

    ''' <summary>
    ''' IBendCollection is also used by IMovementSettings.Bends and wraps an enumerable of IBend.
    ''' </summary>
    Public Interface IBendCollection
        Inherits IModelObject

        ReadOnly Property Bend As ISchemaEnumerable(Of IBend)

    End Interface

End Namespace
