Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
''' <summary>Distance Units setting</summary>
Public Class DistanceUnitsSetting
    Inherits StringNodeBase
    ''' <summary>
    ''' Each setting class declares its own nested handler type. The signatures match across
    ''' classes, but the delegate types are distinct.
    ''' </summary>
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As DistanceUnit
        Get
            Return _value
        End Get
        Set(ByVal value As DistanceUnit)
            ' Rejects any number that is not a declared DistanceUnit member, such as CType(0,
            ' DistanceUnit), so the unit held here always has an XML code.
            If Not [Enum].IsDefined(GetType(DistanceUnit), value) Then Throw New Exception("This in the wrong type!")
            ' The event fires before _value is updated. A handler that reads Value still sees the
            ' old unit and gets the new one only from the event arguments.
            If Not _value.Equals(value) Then
                ' Setting the unit it already holds raises nothing. The first set after
                ' construction always raises, with 0 as the old value, because 0 is not a member.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of DistanceUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the DistanceUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the DistanceUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadDistanceFromXml(ByVal xmlNodeElement As XmlNode)
        ' Assigns the field directly and skips the setter, so loading raises no DataChangedEvent.
        ' The child element named by the schema must exist, or SelectSingleNode returns Nothing
        ' and this throws. Its text must be exactly "m" or "ft", with no surrounding whitespace.
        _value = ParseDistanceUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveDistanceToXml(ByVal xmlNodeElement As XmlNode)
        ' Overwrites the text of an existing child element and never creates one. A missing child
        ' makes this throw.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatDistanceUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatDistanceUnit(ByVal enumIn As DistanceUnit) As String
        Select Case enumIn
            Case = DistanceUnit.Meters
                Return "m"
            Case = DistanceUnit.Feet
                Return "ft"
            Case Else
                Throw New Exception("DistanceUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseDistanceUnit(ByVal stringIn As String) As DistanceUnit
        ' Only the exact codes written by FormatDistanceUnit parse. Anything else, including an
        ' empty string, throws, so both functions must change together to keep codes
        ' round-tripping.
        Select Case stringIn
            Case "m"
                Return DistanceUnit.Meters
            Case "ft"
                Return DistanceUnit.Feet
            Case Else
                Throw New Exception("DistanceUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no DistanceUnit member, so ReadValue and SaveDistanceToXml throw until
    ''' a unit is loaded or set.
    ''' </summary>
    Private _value As DistanceUnit
    ''' <summary>Distance Units</summary>
    Enum DistanceUnit
        ''' <summary>
        ''' Feet takes 626 implicitly. Inserting a member before it shifts that number for any code
        ''' that stores or compares the numeric value.
        ''' </summary>
        Meters = 625
        Feet
    End Enum
    Protected Overrides Function ReadValue() As String
        ' Throws while the unit is still the initial 0, which has no code.
        Return FormatDistanceUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the Value setter, unlike LoadDistanceFromXml, so a changed unit raises
        ' DataChangedEvent here.
        Value = ParseDistanceUnit(valueIn)
    End Sub
End Class
''' <summary>Fuel Economy Units setting</summary>
Public Class FuelEconomyUnitsSetting
    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As FuelEconomyUnit
        Get
            Return _value
        End Get
        Set(ByVal value As FuelEconomyUnit)
            ' Same rules as DistanceUnitsSetting.Value: an undeclared number throws, and handlers
            ' run before _value changes.
            If Not [Enum].IsDefined(GetType(FuelEconomyUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of FuelEconomyUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the FuelEconomyUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the FuelEconomyUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadFuelEconomyFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event, and the child element must exist and hold one of the three codes
        ' exactly.
        _value = ParseFuelEconomyUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveFuelEconomyToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatFuelEconomyUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatFuelEconomyUnit(ByVal enumIn As FuelEconomyUnit) As String
        Select Case enumIn
            Case = FuelEconomyUnit.MilesPerGallon
                Return "mpg"
            Case = FuelEconomyUnit.LitersPerKilometer
                Return "lperkm"
            Case = FuelEconomyUnit.LitersPer100Kilometers
                Return "lper100km"
            Case Else
                Throw New Exception("FuelEconomyUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseFuelEconomyUnit(ByVal stringIn As String) As FuelEconomyUnit
        ' Matching is on the whole string, so "lperkm" is never read as "lper100km" or the
        ' reverse.
        Select Case stringIn
            Case "mpg"
                Return FuelEconomyUnit.MilesPerGallon
            Case "lperkm"
                Return FuelEconomyUnit.LitersPerKilometer
            Case "lper100km"
                Return FuelEconomyUnit.LitersPer100Kilometers
            Case Else
                Throw New Exception("FuelEconomyUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As FuelEconomyUnit
    ''' <summary>Fuel Economy Units</summary>
    Enum FuelEconomyUnit
        ''' <summary>
        ''' LitersPerKilometer is 628 and LitersPer100Kilometers 629 implicitly. A fourth member
        ''' would take 630, the same number as FuelRateUnit.LitersPerHour.
        ''' </summary>
        MilesPerGallon = 627
        LitersPerKilometer
        LitersPer100Kilometers
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatFuelEconomyUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter, so a changed unit raises DataChangedEvent, unlike
        ' LoadFuelEconomyFromXml.
        Value = ParseFuelEconomyUnit(valueIn)
    End Sub
End Class
''' <summary>Fuel Rate Units setting</summary>
Public Class FuelRateUnitsSetting

    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As FuelRateUnit
        Get
            Return _value
        End Get
        Set(ByVal value As FuelRateUnit)
            ' An undeclared number throws, and handlers run before _value changes.
            If Not [Enum].IsDefined(GetType(FuelRateUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of FuelRateUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the FuelRateUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the FuelRateUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadFuelRateFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event. The child element must exist and hold "lperh" or "galperh" exactly.
        _value = ParseFuelRateUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveFuelRateToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatFuelRateUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatFuelRateUnit(ByVal enumIn As FuelRateUnit) As String
        Select Case enumIn
            Case = FuelRateUnit.LitersPerHour
                Return "lperh"
            Case = FuelRateUnit.GallonsPerHour
                Return "galperh"
            Case Else
                Throw New Exception("FuelRateUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseFuelRateUnit(ByVal stringIn As String) As FuelRateUnit
        Select Case stringIn
            Case "lperh"
                Return FuelRateUnit.LitersPerHour
            Case "galperh"
                Return FuelRateUnit.GallonsPerHour
            Case Else
                Throw New Exception("FuelRateUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As FuelRateUnit
    ''' <summary>Fuel Rate Units</summary>
    Enum FuelRateUnit
        ''' <summary>
        ''' GallonsPerHour is 631 implicitly, and MassUnit begins at 632.
        ''' </summary>
        LitersPerHour = 630
        GallonsPerHour
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatFuelRateUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter and can raise DataChangedEvent.
        Value = ParseFuelRateUnit(valueIn)
    End Sub
End Class
''' <summary>Mass Units setting</summary>
Public Class MassUnitsSetting
    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As MassUnit
        Get
            Return _value
        End Get
        Set(ByVal value As MassUnit)
            ' An undeclared number throws, and handlers run before _value changes.
            If Not [Enum].IsDefined(GetType(MassUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of MassUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the MassUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the MassUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadMassFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event. The child element must exist and hold one of the five codes exactly.
        _value = ParseMassUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveMassToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatMassUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatMassUnit(ByVal enumIn As MassUnit) As String
        Select Case enumIn
            Case = MassUnit.Kilograms
                Return "kg"
            Case = MassUnit.Pounds
                Return "lb"
            Case = MassUnit.LongTons
                Return "ton_long"
            Case = MassUnit.ShortTons
                Return "ton_short"
            Case = MassUnit.MetricTons
                Return "ton_metric"
            Case Else
                Throw New Exception("MassUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseMassUnit(ByVal stringIn As String) As MassUnit
        ' Each code matches one case in FormatMassUnit. The three ton codes differ only after the
        ' underscore and must keep that exact suffix.
        Select Case stringIn
            Case "kg"
                Return MassUnit.Kilograms
            Case "lb"
                Return MassUnit.Pounds
            Case "ton_long"
                Return MassUnit.LongTons
            Case "ton_short"
                Return MassUnit.ShortTons
            Case "ton_metric"
                Return MassUnit.MetricTons
            Case Else
                Throw New Exception("MassUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As MassUnit
    ''' <summary>Mass Units</summary>
    Enum MassUnit
        ''' <summary>
        ''' Members run from 632 to 636 in declaration order, so reordering them changes their
        ''' numbers. TrafficUnit begins at 637.
        ''' </summary>
        Kilograms = 632
        Pounds
        LongTons
        ShortTons
        MetricTons
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatMassUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter and can raise DataChangedEvent.
        Value = ParseMassUnit(valueIn)
    End Sub
End Class
''' <summary>Traffic Units setting</summary>
Public Class TrafficUnitsSetting
    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As TrafficUnit
        Get
            Return _value
        End Get
        Set(ByVal value As TrafficUnit)
            ' An undeclared number throws, and handlers run before _value changes.
            If Not [Enum].IsDefined(GetType(TrafficUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of TrafficUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the TrafficUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the TrafficUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadTrafficFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event. The child element must exist and hold "PCU" or "Veh" exactly.
        _value = ParseTrafficUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveTrafficToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatTrafficUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatTrafficUnit(ByVal enumIn As TrafficUnit) As String
        Select Case enumIn
            Case = TrafficUnit.PassengerCarUnits
                ' ParseTrafficUnit expects these exact strings, so a change here needs the same
                ' change there.
                Return "PCU"
            Case = TrafficUnit.Vehicles
                Return "Veh"
            Case Else
                Throw New Exception("TrafficUnitsInput")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseTrafficUnit(ByVal stringIn As String) As TrafficUnit
        Select Case stringIn
            Case "PCU"
                Return TrafficUnit.PassengerCarUnits
            Case "Veh"
                Return TrafficUnit.Vehicles
            Case Else
                Throw New Exception("TrafficUnitsInput")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As TrafficUnit
    ''' <summary>Traffic Units</summary>
    Enum TrafficUnit
        ''' <summary>
        ''' Vehicles is 638 implicitly.
        ''' </summary>
        PassengerCarUnits = 637
        Vehicles
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatTrafficUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter and can raise DataChangedEvent.
        Value = ParseTrafficUnit(valueIn)
    End Sub
End Class
''' <summary>Flow Units setting</summary>
Public Class FlowUnitsSetting
    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As FlowUnit
        Get
            Return _value
        End Get
        Set(ByVal value As FlowUnit)
            ' An undeclared number throws, and handlers run before _value changes.
            If Not [Enum].IsDefined(GetType(FlowUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of FlowUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the FlowUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the FlowUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadFlowFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event. The child element must exist and hold one of the three codes exactly.
        _value = ParseFlowUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveFlowToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatFlowUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatFlowUnit(ByVal enumIn As FlowUnit) As String
        Select Case enumIn
            Case = FlowUnit.PerMinute
                Return "perMin"
            Case = FlowUnit.PerHour
                Return "perHour"
            Case = FlowUnit.PerTimePeriod
                Return "perTimePeriod"
            Case Else
                Throw New Exception("FlowUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseFlowUnit(ByVal stringIn As String) As FlowUnit
        Select Case stringIn
            Case "perMin"
                Return FlowUnit.PerMinute
            Case "perHour"
                Return FlowUnit.PerHour
            Case "perTimePeriod"
                Return FlowUnit.PerTimePeriod
            Case Else
                Throw New Exception("FlowUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As FlowUnit
    ''' <summary>Flow Units</summary>
    Enum FlowUnit
        ''' <summary>
        ''' PerHour is 642 and PerTimePeriod 643 implicitly. AverageDelayUnit begins at 644.
        ''' </summary>
        PerMinute = 641
        PerHour
        PerTimePeriod
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatFlowUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter and can raise DataChangedEvent.
        Value = ParseFlowUnit(valueIn)
    End Sub
End Class
''' <summary>Average Delay Units setting</summary>
Public Class AverageDelayUnitsSetting

    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As AverageDelayUnit
        Get
            Return _value
        End Get
        Set(ByVal value As AverageDelayUnit)
            ' An undeclared number throws, and handlers run before _value changes.
            If Not [Enum].IsDefined(GetType(AverageDelayUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of AverageDelayUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the AverageDelayUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the AverageDelayUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadAverageDelayFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event. The child element must exist and hold "s" or "min" exactly.
        _value = ParseAverageDelayUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveAverageDelayToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatAverageDelayUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatAverageDelayUnit(ByVal enumIn As AverageDelayUnit) As String
        Select Case enumIn
            Case = AverageDelayUnit.Seconds
                Return "s"
            Case = AverageDelayUnit.Minutes
                Return "min"
            Case Else
                Throw New Exception("AverageDelayUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseAverageDelayUnit(ByVal stringIn As String) As AverageDelayUnit
        ' Cases match by code, not by position, so their order here differs harmlessly from
        ' FormatAverageDelayUnit.
        Select Case stringIn
            Case "min"
                Return AverageDelayUnit.Minutes
            Case "s"
                Return AverageDelayUnit.Seconds
            Case Else
                Throw New Exception("AverageDelayUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As AverageDelayUnit
    ''' <summary>Average Delay Units</summary>
    Enum AverageDelayUnit
        ''' <summary>
        ''' Seconds is 645 implicitly. Swapping the two members would swap their numbers, while the
        ''' codes stay tied to the names.
        ''' </summary>
        Minutes = 644
        Seconds
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatAverageDelayUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter and can raise DataChangedEvent.
        Value = ParseAverageDelayUnit(valueIn)
    End Sub
End Class
''' <summary>Total Delay Units setting</summary>
Public Class TotalDelayUnitsSetting
    Inherits StringNodeBase
    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' <summary>The event that is raised when the data is changed</summary>
    Public Event DataChangedEvent As DataChangedHandler
    ''' <summary>The value</summary>
    Public Property Value() As TotalDelayUnit
        Get
            Return _value
        End Get
        Set(ByVal value As TotalDelayUnit)
            ' An undeclared number throws, and handlers run before _value changes.
            If Not [Enum].IsDefined(GetType(TotalDelayUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of TotalDelayUnit)(_value, value))
            End If
            _value = value
        End Set
    End Property
    ''' <summary>Creates a new instance of the TotalDelayUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaNameIn">The XML element name of this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    ''' <summary>Initializes a new instance of the TotalDelayUnitsSetting class.</summary>
    ''' <param name="parentIn">The parent of this object</param>
    ''' <param name="schemaIn">The Schema object that represents the XML schema for this object</param>
    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub
    ''' <summary>Call this method to populate the data in this class from the XML node</summary>
    ''' <param name="xmlNodeElement">The XML Node to read the data from</param>
    Public Sub LoadTotalDelayFromXml(ByVal xmlNodeElement As XmlNode)
        ' Raises no event. The child element must exist and hold "-Min" or "-Hour" exactly.
        _value = ParseTotalDelayUnit(xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' <summary>Call this method to write the data in this object to an XML node.</summary>
    ''' <param name="xmlNodeElement">The XML Node to write to.</param>
    Public Sub SaveTotalDelayToXml(ByVal xmlNodeElement As XmlNode)
        ' Needs an existing child element; it is not created here.
        xmlNodeElement.SelectSingleNode(_schemaNode.Name).InnerText = FormatTotalDelayUnit(_value)
    End Sub
    ''' <summary>Takes the enumeration and returns the Xml String representation</summary>
    ''' <param name="enumIn">The enumeration value to convert to Xml</param>
    ''' <returns>The string in xml</returns>
    Public Shared Function FormatTotalDelayUnit(ByVal enumIn As TotalDelayUnit) As String
        Select Case enumIn
            Case = TotalDelayUnit.Minutes
                ' The leading hyphen is part of the stored code. ParseTotalDelayUnit matches it
                ' exactly, so "Min" alone throws.
                Return "-Min"
            Case = TotalDelayUnit.Hours
                Return "-Hour"
            Case Else
                Throw New Exception("TotalDelayUnits")
        End Select
    End Function
    ''' <summary>Takes the xml string for this object and returns en enumeration.</summary>
    ''' <param name="stringIn">The string in xml format to convert to enumeration</param>
    ''' <returns>The enumeration value</returns>
    Public Shared Function ParseTotalDelayUnit(ByVal stringIn As String) As TotalDelayUnit
        Select Case stringIn
            Case "-Min"
                Return TotalDelayUnit.Minutes
            Case "-Hour"
                Return TotalDelayUnit.Hours
            Case Else
                Throw New Exception("TotalDelayUnits")
        End Select
    End Function
    ''' <summary>
    ''' Starts at 0, which is no member, so formatting throws until a unit is loaded or set.
    ''' </summary>
    Private _value As TotalDelayUnit
    ''' <summary>Total Delay Units</summary>
    Enum TotalDelayUnit
        ''' <summary>
        ''' Hours is 647 implicitly.
        ''' </summary>
        Minutes = 646
        Hours
    End Enum
    Protected Overrides Function ReadValue() As String
        Return FormatTotalDelayUnit(Value)
    End Function
    Protected Overrides Sub WriteValue(ByVal valueIn As String)
        ' Goes through the setter and can raise DataChangedEvent.
        Value = ParseTotalDelayUnit(valueIn)
    End Sub
End Class
End Namespace
