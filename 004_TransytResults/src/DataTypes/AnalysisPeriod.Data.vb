Imports Core
Imports SchemaModel
Imports Cpdm.Units
Imports App.Traffic

Namespace DataTypes
''' <summary>
''' Keeps a flow as a plain per-hour number in the base double field. Which unit that number is in
''' depends on the data file's traffic input flow type, not on anything stored here.
''' </summary>
Public Class PcuFlowItem
	Inherits DoubleField

#Region "Properties"

	Public Overloads Property Value() As Cpdm.Units.FlowValue
		Get
			' The stored number is treated as an hourly rate, so a stored 600 reads back as 600
			' per hour.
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

#Region "PCU"
	''' <summary>Function To be called when flow Type is PCU</summary>
	''' <param name="dataFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetPcuFlow(ByVal dataFile As Framework.DataFileNS.DataFile) As FrameworkModelUnits.Flow.UnitFlowPCU
		' The caller must pass the data file whose flow type is PCU. Any other type throws rather
		' than returning the number in the wrong unit.
		If (dataFile.UnitManager.TrafficInput.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits) Then
			Throw New Exception("This value is not in PCU so this function should NOT be called.")
		End If
		Return New FrameworkModelUnits.Flow.UnitFlowPCU(MyBase.Value, Kind.Hours)
	End Function
#End Region

#Region "Veh"
	''' <summary>Function To be called when flow Type is Veh</summary>
	''' <param name="dataFile"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetVehFlow(ByVal dataFile As Framework.DataFileNS.DataFile) As Cpdm.Units.VehicleFlowRate
		If (dataFile.UnitManager.TrafficInput.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles) Then
			Throw New Exception("This value is not in Veh so this function should NOT be called.")
		End If
		Return New Cpdm.Units.VehicleFlowRate(MyBase.Value, Kind.Hours)
	End Function
#End Region

#End Region

#Region "Functions"
#Region "PCU"
	''' <summary>Function To be called when flow Type is PCU</summary>
	''' <param name="dataFile"></param>
	''' <param name="flowPcu"></param>
	''' <remarks></remarks>
	Public Sub SetPcuFlow(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal flowPcu As FrameworkModelUnits.Flow.UnitFlowPCU)
		If (dataFile.UnitManager.TrafficInput.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits) Then
			Throw New Exception("This value is not in PCU so this function should NOT be called.")
		End If
		MyBase.Value = flowPcu.hour
	End Sub
#End Region

#Region "Veh"
	''' <summary>Function To be called when flow Type is Veh</summary>
	''' <param name="dataFile"></param>
	''' <param name="flowVeh"></param>
	''' <remarks></remarks>
	Public Sub SetVehFlow(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal flowVeh As Cpdm.Units.VehicleFlowRate)
		If (dataFile.UnitManager.TrafficInput.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles) Then
			Throw New Exception("This value is not in Veh so this function should NOT be called.")
		End If
		MyBase.Value = flowVeh.hour
	End Sub
#End Region

#Region "Generic"
	''' <summary>Function To be called when flow Type is Generic</summary>
	''' <param name="dataFile"></param>
	''' <param name="flow"></param>
	''' <remarks></remarks>
	Public Sub SetFlow(ByVal dataFile As Framework.DataFileNS.DataFile, ByVal flow As Cpdm.Units.FlowRate)
		' The flow type selects which part of the flow is kept, so the same flow stores different
		' numbers under Veh and PCU. Any other flow type throws and leaves the stored value
		' unchanged.
		Select Case dataFile.UnitManager.TrafficInput.FlowType
			Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
				MyBase.Value = flow.veh.hour
			Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
				MyBase.Value = flow.pcu.hour
			Case Else
				Throw New Exception("Unknown Traffic Type")
		End Select
	End Sub
#End Region
#End Region

End Class
End Namespace
