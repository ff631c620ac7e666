' Keeps a vehicle flow rate in DoubleField's plain number, read and written as a per-hour figure,
' so 600 stored means 600 per hour.
Imports Core
Imports SchemaModel
Imports Cpdm.Units

Namespace DataTypes
Public Class FlowNode
    Inherits DoubleField

    ''' <summary>
    ''' Shadows the base Value; a DoubleField reference gets the bare number without this
    ''' conversion.
    ''' </summary>
    Public Shadows Property Value() As Cpdm.Units.VehicleFlowRate
        Get
            Return New Cpdm.Units.VehicleFlowRate(MyBase.Value, Kind.Hours)
        End Get
        Set(value As Cpdm.Units.VehicleFlowRate)
            MyBase.Value = value.hour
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
