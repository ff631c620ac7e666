' Keeps a total PCU delay in DoubleField's plain number, always counted in seconds, and shows it
' as a unit-aware delay value.
Imports Core
Imports SchemaModel
Imports Cpdm.Units
Imports DelayMetrics

Namespace DataTypes
Friend Class MeasureNode
    Inherits DoubleField

    ''' <summary>
    ''' Shadows the base Value, so each read wraps the stored seconds anew; a DoubleField reference
    ''' still sees only the bare number.
    ''' </summary>
    Public Shadows Property Value() As PcuTotalDelay
        Get
            Return New PcuTotalDelay(MyBase.Value, Kind.Seconds)
        End Get
        Set(value As PcuTotalDelay)
            MyBase.Value = value.second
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
