' Keeps a fraction in DoubleField's plain number with no unit conversion: the getter wraps the
' stored number and the setter stores the fraction's own value.
Imports Core
Imports SchemaModel

Namespace DataTypes
Friend Class RatioNode
    Inherits DoubleField

    ''' <summary>
    ''' Shadows the base Value; a DoubleField reference reads the bare number instead of a Fraction.
    ''' </summary>
    Public Shadows Property Value() As MeasureModel.Fraction
        Get
            Return New MeasureModel.Fraction(MyBase.Value)
        End Get
        Set(value As MeasureModel.Fraction)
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
