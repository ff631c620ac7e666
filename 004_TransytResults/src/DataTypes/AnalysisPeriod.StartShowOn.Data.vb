' Wraps a double field so callers read and write it as an average delay per PCU, with the stored
' number always taken as seconds.
Imports Core
Imports SchemaModel
Imports Cpdm.Units
Imports DelayMetrics

Namespace DataTypes
Public Class SecondMetricItemB
	Inherits DoubleField

#Region "Properties"
#Region "Seconds"
	Public Overloads Property Value() As AverageDelayPerPcu
		Get
			' The base double is read as seconds on every get, so a stored 12.5 comes back as a
			' new delay of 12.5 seconds; nothing is cached.
			Return New AverageDelayPerPcu(MyBase.Value, Kind.Seconds)
		End Get
		Set(ByVal value As AverageDelayPerPcu)
			' Only the second figure of the given delay is kept, which matches the unit the getter
			' assumes.
			MyBase.Value = value.second
		End Set
	End Property
#End Region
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
