' Keeps an occupancy in DoubleField's plain number with no unit conversion: the getter wraps the
' stored number and the setter stores the occupancy's own value.
Imports Core
Imports SchemaModel

Namespace DataTypes
Public Class ScalarNode
    Inherits DoubleField

    ''' <summary>
    ''' Shadows the base Value; a DoubleField reference reads the bare number instead.
    ''' </summary>
    Public Shadows Property Value() As MeasureModel.Occupancy
        Get
            Return New MeasureModel.Occupancy(MyBase.Value)
        End Get
        Set(value As MeasureModel.Occupancy)
            MyBase.Value = value.value
        End Set
    End Property

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub


End Class
End Namespace
