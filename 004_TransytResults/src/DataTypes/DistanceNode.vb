' Keeps a distance in DoubleField's plain number and shows it as a unit-aware distance, always
' treating that number as metres both when building the value and when writing it back.
Imports Core
Imports SchemaModel
Imports Cpdm.Units

Namespace DataTypes
Public Class DistanceNode
    Inherits DoubleField


    ''' <summary>
    ''' Shadows rather than overrides, so code holding a DoubleField reference still sees the raw
    ''' metre count.
    ''' </summary>
    Public Shadows Property Value() As FrameworkModelUnits.UnitDistance
        Get
            Return New FrameworkModelUnits.UnitDistance(MyBase.Value, Phase.Metre)
        End Get
        Set(ByVal value As FrameworkModelUnits.UnitDistance)
            MyBase.Value = value.metre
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
