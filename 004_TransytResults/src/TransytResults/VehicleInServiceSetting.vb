Imports Core
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Namespace TransytResults
Public Class VehicleInServiceSetting
    Inherits StringNodeBase
    Public Delegate Sub VehicleInServiceChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' TypeOfVehicleInService enumeration type
    Public Event DataChangedEvent As VehicleInServiceChangedHandler
    ''' <summary>
    ''' Six members numbered 17 to 22. The XML holds the member names, not these numbers.
    ''' </summary>
    Public Enum VehicleInServiceType
    ''' Property "Automatic" type TypeOfVehicleInService
        Automatic = 17
    ''' Property "Uniform" type TypeOfVehicleInService
        Uniform = 18
    ''' Property "Random" type TypeOfVehicleInService
        Random = 19
    ''' Property "ForceToAutomatic" type TypeOfVehicleInService
        ForceToAutomatic = 20
    ''' Property "ForceToUniform" type TypeOfVehicleInService
        ForceToUniform = 21
    ''' Property "ForceToRandom" type TypeOfVehicleInService
        ForceToRandom = 22
    End Enum
    ''' <summary>
    ''' No member is 0, so until the value is loaded or set the field is undefined, and ReadValue or
    ''' SaveToXml throws in VehicleInServiceToText.
    ''' </summary>
    Private _value As VehicleInServiceType
    Public Property Value As VehicleInServiceType
        Get
            Return _value
        End Get
        Set(value As VehicleInServiceType)
            ' An undefined number throws before any event or change to the field.
            If Not [Enum].IsDefined(GetType(VehicleInServiceType), value) Then Throw New Exception("This in the wrong type!")
            ' Setting the same type raises nothing. The first set after construction always
            ' raises, with old value 0.
            If Not _value.Equals(value) Then
                ' Fires before the field is assigned, so handlers reading Value still see the
                ' previous type.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of VehicleInServiceType)(_value, value))
            End If
            _value = value
        End Set
    End Property
    Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' Sets the private variables to the information contained in the data node. Should be called by data manager!
    ''' <param name="xmlNode"> The node to read the information from.</param>
    Public Sub LoadFromXml21(ByVal xmlNode As XmlNode)
        ' Bypasses Value, so loading raises no event. Text outside the six names throws. A missing
        ' child element makes SelectSingleNode return Nothing, and reading InnerText then throws.
        _value = VehicleInServiceFromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' Sets the data node data to the information contained in the class. Should be called by data manager!
    ''' <param name="xmlNode"> The node to set the information to.</param>
    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' Only overwrites the text of an existing child element.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = VehicleInServiceToText(_value)
    End Sub


    ''' Converts enumerated type to a string 
    ''' <param name="serviceType"> Element of the set TypeOfVehicleInService</param>
    Public Shared Function VehicleInServiceToText(ByVal serviceType As VehicleInServiceType) As String
        Select Case serviceType
            Case VehicleInServiceType.Automatic
                Return "Automatic"
            Case VehicleInServiceType.Uniform
                Return "Uniform"
            Case VehicleInServiceType.Random
                Return "Random"
            Case VehicleInServiceType.ForceToAutomatic
                Return "ForceToAutomatic"
            Case VehicleInServiceType.ForceToUniform
                Return "ForceToUniform"
            Case VehicleInServiceType.ForceToRandom
                Return "ForceToRandom"
            Case Else
                Throw New Exception("Type of Vehicle-in-Service")
        End Select
    End Function
    ''' Converts a string to an element of the enumerated type TypeOfVehicleInService
    ''' <param name="stringIn"> The string to try to convert to an enum</param>
    Public Shared Function VehicleInServiceFromText(ByVal stringIn As String) As VehicleInServiceType
        ' Each string here must match the one VehicleInServiceToText writes. A member added to
        ' only one of the two Selects breaks loading or saving of that member.
        Select Case stringIn
            Case "Automatic"
                Return VehicleInServiceType.Automatic
            Case "Uniform"
                Return VehicleInServiceType.Uniform
            Case "Random"
                Return VehicleInServiceType.Random
            Case "ForceToAutomatic"
                Return VehicleInServiceType.ForceToAutomatic
            Case "ForceToUniform"
                Return VehicleInServiceType.ForceToUniform
            Case "ForceToRandom"
                Return VehicleInServiceType.ForceToRandom
            Case Else
                Throw New Exception("Type of Vehicle-in-Service")
        End Select
    End Function
    ''' The string used as the meta type
    Protected Overrides Function ReadValue() As String
        Return VehicleInServiceToText(Value)
    End Function
    ''' Set the data instance using a string
    Protected Overrides Sub WriteValue(ByVal stringIn As String)
        ' Goes through Value, so it validates and raises the event.
        Value = VehicleInServiceFromText(stringIn)
    End Sub

End Class
End Namespace
