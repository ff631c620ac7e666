' Keeps a speed in DoubleField's plain number, always counted in kilometres per hour, so 50 stored
' reads back as 50 km/h.
Imports Core
Imports SchemaModel
Imports Cpdm.Units

Namespace DataTypes
Public Class SpeedNode
    Inherits DoubleField

    ''' <summary>
    ''' Shadows the base Value; each read builds a new Speed, while a DoubleField reference sees
    ''' only the number.
    ''' </summary>
    Public Shadows Property Value() As Speed
        Get
            Return New Speed(MyBase.Value, SpeedUnit.KilometresPerHour) 'Velocity
        End Get
        Set(value As Speed)
            MyBase.Value = value.kph 'Velocity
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
