Imports Core
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Namespace TRANSYTDataModel.TRANSYTData
''' <summary>
''' Follows the same pattern as the other enumeration settings: a typed value, exact text in the
''' XML, and a change event from the setter only.
''' </summary>
Public Class MetaEnumerationTrafficModel
    Inherits StringNodeBase
    Public Delegate Sub TrafficModelChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' Meta enumeration data defining all traffic models under all simulation sets.
    Public Event DataChangedEvent As TrafficModelChangedHandler
    ''' <summary>
    ''' Eight members numbered 5 to 12, none of them 0. The file stores the text names, so this
    ''' class never saves the numbers.
    ''' </summary>
    Public Enum MetaEnumTrafficModel
    ''' Property "PDM" type MetaEnumerationTrafficModel
        PDM = 5
    ''' Property "CTM" type MetaEnumerationTrafficModel
        CTM = 6
    ''' Property "LinkByLinkPDM" type MetaEnumerationTrafficModel
        LinkByLinkPDM = 7
    ''' Property "ForceToPDM" type MetaEnumerationTrafficModel
        ForceToPDM = 8
    ''' Property "ForceToCTM" type MetaEnumerationTrafficModel
        ForceToCTM = 9
    ''' Property "ForceToPDMFlare" type MetaEnumerationTrafficModel
        ForceToPDMFlare = 10
    ''' Property "VISSIM" type MetaEnumerationTrafficModel
        VISSIM = 11
    ''' Property "AIMSUN" type MetaEnumerationTrafficModel
        AIMSUN = 12
    End Enum
    ''' <summary>
    ''' The default 0 is not a member, so before a load or set, ReadValue and SaveToXml throw
    ''' "TrafficModel".
    ''' </summary>
    Private _value As MetaEnumTrafficModel
    Public Property Value As MetaEnumTrafficModel
        Get
            Return _value
        End Get
        Set(value As MetaEnumTrafficModel)
            ' Checked first, so an undefined number leaves both the field and listeners untouched.
            If Not [Enum].IsDefined(GetType(MetaEnumTrafficModel), value) Then Throw New Exception("This in the wrong type!")
            ' Equal values are ignored. Starting from 0, the first set always fires.
            If Not _value.Equals(value) Then
                ' Raised before assignment, so Value inside a handler returns the old model.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumTrafficModel)(_value, value))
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
    Public Sub LoadFromXml7(ByVal xmlNode As XmlNode)
        ' Assigns the field without the setter, so there is no event on load. Text not among the
        ' eight names throws. A missing child element makes SelectSingleNode return Nothing, and
        ' reading InnerText then throws.
        _value = TrafficModelFromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' Sets the data node data to the information contained in the class. Should be called by data manager!
    ''' <param name="xmlNode"> The node to set the information to.</param>
    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' The child element named by the schema must already exist under xmlNode.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = TrafficModelToText(_value)
    End Sub


    ''' Converts enumerated type to a string 
    ''' <param name="model"> Element of the set MetaEnumerationTrafficModel</param>
    Public Shared Function TrafficModelToText(ByVal model As MetaEnumTrafficModel) As String
        Select Case model
            Case MetaEnumTrafficModel.PDM
                Return "PDM"
            Case MetaEnumTrafficModel.CTM
                Return "CTM"
            Case MetaEnumTrafficModel.LinkByLinkPDM
                Return "LinkByLinkPDM"
            Case MetaEnumTrafficModel.ForceToPDM
                Return "ForceToPDM"
            Case MetaEnumTrafficModel.ForceToCTM
                Return "ForceToCTM"
            Case MetaEnumTrafficModel.ForceToPDMFlare
                Return "ForceToPDMFlare"
            Case MetaEnumTrafficModel.VISSIM
                Return "VISSIM"
            Case MetaEnumTrafficModel.AIMSUN
                Return "AIMSUN"
            Case Else
                Throw New Exception("TrafficModel")
        End Select
    End Function
    ''' Converts a string to an element of the enumerated type MetaEnumerationTrafficModel
    ''' <param name="stringIn"> The string to try to convert to an enum</param>
    Public Shared Function TrafficModelFromText(ByVal stringIn As String) As MetaEnumTrafficModel
        ' Must stay the exact inverse of TrafficModelToText. Any member added to the enum needs a
        ' case in both.
        Select Case stringIn
            Case "PDM"
                Return MetaEnumTrafficModel.PDM
            Case "CTM"
                Return MetaEnumTrafficModel.CTM
            Case "LinkByLinkPDM"
                Return MetaEnumTrafficModel.LinkByLinkPDM
            Case "ForceToPDM"
                Return MetaEnumTrafficModel.ForceToPDM
            Case "ForceToCTM"
                Return MetaEnumTrafficModel.ForceToCTM
            Case "ForceToPDMFlare"
                Return MetaEnumTrafficModel.ForceToPDMFlare
            Case "VISSIM"
                Return MetaEnumTrafficModel.VISSIM
            Case "AIMSUN"
                Return MetaEnumTrafficModel.AIMSUN
            Case Else
                Throw New Exception("TrafficModel")
        End Select
    End Function
    ''' The string used as the meta type
    Protected Overrides Function ReadValue() As String
        Return TrafficModelToText(Value)
    End Function
    ''' Set the data instance using a string
    Protected Overrides Sub WriteValue(ByVal stringIn As String)
        ' Goes through the setter, so validation and DataChangedEvent apply, unlike LoadFromXml7.
        Value = TrafficModelFromText(stringIn)
    End Sub

End Class
End Namespace
