Option Explicit On
Option Strict On

Imports Core
Imports App.Traffic
Imports MeasureModel
Imports SchemaModel

Namespace DataTypes
    ''' <summary>Describes a flow quantity stored as a double used in TRANSYT</summary>
    Friend Class FlowQuantityField : Inherits DoubleField
#Region "Constructor"
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub
        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub
#End Region

#Region "Common Type Specific Methods"
        ''' <summary>A get function which specifically returns this object as a struct, this is only possible when the 
        ''' FlowType is PCU. </summary>
        ''' <param name="dataFile">The Data File to refer to</param>
        ''' <returns>A structure instead of a double</returns>
        ''' <remarks>If it is not set to pcu then an exception is thrown</remarks>
        Public Function ToPcuFlow(ByVal dataFile As Framework.DataFileNS.DataFile) As Occupancy
            ' FlowType is read from the data file passed in, not from anything this field holds.
            ' Throws unless the flow type is Pcu, and the stored number is wrapped unchanged.
            If dataFile.UnitManager.TrafficInput.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits Then Throw New Exception("This value is not in PCU so this function should NOT be called.")
            Return New Occupancy(Value)
        End Function

        ''' <summary>A get function which specifically returns this object as a struct, this is only possible when the 
        ''' FlowType is Veh</summary>
        ''' <param name="dataFile">The Data File to refer to</param>
        ''' <returns>A structure instead of a double</returns>
        Public Function ToVehicleFlow(ByVal dataFile As Framework.DataFileNS.DataFile) As Fraction
            ' Throws unless the data file's flow type is Vehicles. The number is wrapped without
            ' conversion.
            If dataFile.UnitManager.TrafficInput.FlowType <> TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles Then Throw New Exception("This value is not in Veh so this function should NOT be called.")
            Return New Fraction(Value)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Value is shadowed, not overridden. Code holding this as a DoubleField sees the Double
    ''' property, and code holding it as ScalarDoubleField sees Occupancy; both read the same
    ''' stored number.
    ''' </summary>
    Friend Class ScalarDoubleField : Inherits DoubleField
#Region "Constructor"
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub
        ''' <summary>Here is a Standard Constructor Call</summary>
        ''' <param name="parentIn">The Parent Object of the above should be within the same dataset</param>
        ''' <param name="schemaIn">This must be the schema for the collection</param>
        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub
#End Region

#Region "Common Type Specific Methods"
        ''' <summary>The stored value as a scalar structure instead of a double</summary>
        Public Shadows Property Value() As Occupancy
            Get
                Return New Occupancy(MyBase.Value)
            End Get
            Set(ByVal value As Occupancy)
                ' Goes through the base setter, so the formatted comparison and change event still
                ' apply.
                MyBase.Value = value.value
            End Set
        End Property


#End Region

    End Class

End Namespace
