' Keeps a PCU flow in DoubleField's plain number and shows it as a unit-aware flow, always using
' the hourly figure both to build the value and to store it back.
Imports Core
Imports SchemaModel
Imports Cpdm.Units

Namespace DataTypes
Public Class FlowPcuNode
    Inherits DoubleField


    ''' <summary>
    ''' Shadows the base Value; a DoubleField reference skips this wrapper and sees the raw hourly
    ''' number.
    ''' </summary>
    Public Shadows Property Value() As FrameworkModelUnits.Flow.UnitFlowPCU
        Get
            Return New FrameworkModelUnits.Flow.UnitFlowPCU(MyBase.Value, Kind.Hours)
        End Get
        Set(value As FrameworkModelUnits.Flow.UnitFlowPCU)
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
