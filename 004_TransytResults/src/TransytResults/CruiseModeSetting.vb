Imports Core
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Namespace TransytResults
Public Class CruiseModeSetting
    Inherits StringNodeBase
    Public Delegate Sub CruiseModeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' CruiseTimesOrSpeeds enumeration type
    Public Event DataChangedEvent As CruiseModeChangedHandler
    Public Enum CruiseMode
    ''' Property "Cruise Speeds" type CruiseTimesOrSpeeds
        Speeds = 13
    ''' Property "Cruise Times" type CruiseTimesOrSpeeds
        Times = 14
    End Enum
    ''' <summary>
    ''' No member is 0, so until the value is loaded or set, ReadValue and SaveToXml throw.
    ''' </summary>
    Private _value As CruiseMode
    Public Property Value As CruiseMode
        Get
            Return _value
        End Get
        Set(value As CruiseMode)
            If Not [Enum].IsDefined(GetType(CruiseMode), value) Then Throw New Exception("This in the wrong type!")
            ' Equal values raise nothing. The first set always fires, with old value 0. The event
            ' runs before _value changes.
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of CruiseMode)(_value, value))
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
    Public Sub LoadFromXml19(ByVal xmlNode As XmlNode)
        ' Writes the field directly, so there is no event and no range check on load. Unrecognised
        ' text or a missing child element throws.
        _value = CruiseModeFromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' Sets the data node data to the information contained in the class. Should be called by data manager!
    ''' <param name="xmlNode"> The node to set the information to.</param>
    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' The child element must already exist.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = CruiseModeToText(_value)
    End Sub


    ''' Converts enumerated type to a string 
    ''' <param name="mode"> Element of the set CruiseTimesOrSpeeds</param>
    Public Shared Function CruiseModeToText(ByVal mode As CruiseMode) As String
        ' The stored text contains a space and differs from the member name: Speeds is saved as
        ' "Cruise Speeds". Enum.ToString and Enum.Parse therefore cannot replace these two
        ' functions.
        Select Case mode
            Case CruiseMode.Speeds
                Return "Cruise Speeds"
            Case CruiseMode.Times
                Return "Cruise Times"
            Case Else
                Throw New Exception("CruiseTimesOrSpeeds")
        End Select
    End Function
    ''' Converts a string to an element of the enumerated type CruiseTimesOrSpeeds
    ''' <param name="stringIn"> The string to try to convert to an enum</param>
    Public Shared Function CruiseModeFromText(ByVal stringIn As String) As CruiseMode
        Select Case stringIn
            Case "Cruise Speeds"
                Return CruiseMode.Speeds
            Case "Cruise Times"
                Return CruiseMode.Times
            Case Else
                Throw New Exception("CruiseTimesOrSpeeds")
        End Select
    End Function
    ''' The string used as the meta type
    Protected Overrides Function ReadValue() As String
        Return CruiseModeToText(Value)
    End Function
    ''' Set the data instance using a string
    Protected Overrides Sub WriteValue(ByVal stringIn As String)
        ' Goes through Value, so unlike LoadFromXml19 it validates and raises DataChangedEvent.
        Value = CruiseModeFromText(stringIn)
    End Sub

End Class
End Namespace
