' Wraps a double field so it is read and written as an average delay per vehicle, with the stored
' number taken as seconds.
Imports Core
Imports SchemaModel
Imports Cpdm.Units
Imports DelayMetrics

Namespace DataTypes
Public Class VehicleFlowItem
	Inherits DoubleField

#Region "Properties"

    Public Overloads Property Value() As AverageDelayPerVeh
        Get
            ' Each read builds a new delay from the base double in seconds, so 30 stored reads
            ' back as 30 seconds.
            Return New AverageDelayPerVeh(MyBase.Value, Kind.Seconds)
        End Get
        Set(ByVal value As AverageDelayPerVeh)
            ' Only the second figure is written back, matching the unit the getter assumes.
            MyBase.Value = value.second
        End Set
    End Property

#End Region

#Region "Constructors"
    ''' <summary>Main Class constructor</summary>
    ''' <param name="parentIn"></param>
    ''' <param name="schemaNameIn"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    ''' <summary>Main Class constructor</summary>
    ''' <param name="parentIn"></param>
    ''' <param name="schemaIn"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

#End Region

End Class
End Namespace
