' Keeps a PCU delay rate in DoubleField's plain number: the getter wraps the number first as a
' total delay in seconds, then as a rate in seconds.
Imports Core
Imports SchemaModel
Imports Cpdm.Units
Imports DelayMetrics

Namespace DataTypes
Public Class NestedMeasureNode
    Inherits DoubleField

    Public Shadows Property Value As PcuDelayRate
        Get
            Return New PcuDelayRate(New PcuTotalDelay(MyBase.Value, Kind.Seconds), Kind.Seconds)
        End Get
        Set(value As PcuDelayRate)
            ' Both levels are read back in seconds, matching the getter, so a stored 12.5 read out
            ' and written back stays 12.5.
            MyBase.Value = value.second.second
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
