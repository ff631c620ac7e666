' Two double fields give typed views of one stored number: one reads it as a flow per hour, the
' other as a vehicle total delay in seconds. Neither keeps state beyond the base double, so each
' get builds a fresh unit object and each set writes back a plain number.
Imports Core
Imports SchemaModel
Imports Cpdm.Units
Imports DelayMetrics

Namespace DataTypes
Friend Class FlowValueItem
	Inherits DoubleField


#Region "Properties"
#Region "HHMMSS"
	Public Overloads Property Value() As Cpdm.Units.FlowValue
		Get
			' The base double is taken as an hourly rate, so 600 stored reads back as a flow of
			' 600 per hour.
			Return New Cpdm.Units.FlowValue(MyBase.Value, Kind.Hours)
		End Get
		Set(ByVal value As Cpdm.Units.FlowValue)
			MyBase.Value = value.hour
		End Set
	End Property
#End Region

	''' <summary>
	''' Gives the same hourly view as Value under a name that does not overload the base property;
	''' both read and write the one stored number.
	''' </summary>
	Public Property ValueFlow() As Cpdm.Units.FlowValue
		Get
			Return New Cpdm.Units.FlowValue(MyBase.Value, Kind.Hours)
		End Get
		Set(ByVal value As Cpdm.Units.FlowValue)
			MyBase.Value = value.hour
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

Friend Class SecondMetricItem
	Inherits DoubleField

#Region "Properties"
#Region "HHMMSS"
	Public Overloads Property Value() As VehicleTotalDelay
		Get
			' The stored number is read as seconds, so 90 gives a total delay of 90 seconds.
			Return New VehicleTotalDelay(MyBase.Value, Kind.Seconds)
		End Get
		Set(ByVal value As VehicleTotalDelay)
			' Writing keeps only the second figure, so a value set here reads back unchanged
			' through the getter.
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
