' Adds nothing to DoubleField; both constructors pass the parent and a schema child name or
' element straight through.
Imports Core
Imports SchemaModel

Namespace DataTypes
Public Class GenericNode
    Inherits DoubleField

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

End Class
End Namespace
