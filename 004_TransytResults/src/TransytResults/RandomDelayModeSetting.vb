Imports Core
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Namespace TransytResults
Public Class RandomDelayModeSetting
    Inherits StringNodeBase
    Public Delegate Sub RandomDelayModeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' RandomDelayMode enumeration type
    Public Event DataChangedEvent As RandomDelayModeChangedHandler
    Public Enum RandomDelayMode
    ''' Property "Classic_T13.0" type RandomDelayMode
        Classic = 15
    ''' Property "Improved_T13.1" type RandomDelayMode
        Improved = 16
    End Enum
    ''' <summary>
    ''' Neither member is 0, so a new instance holds an undefined value. ReadValue or SaveToXml
    ''' throws until it is loaded or set.
    ''' </summary>
    Private _value As RandomDelayMode
    Public Property Value As RandomDelayMode
        Get
            Return _value
        End Get
        Set(value As RandomDelayMode)
            If Not [Enum].IsDefined(GetType(RandomDelayMode), value) Then Throw New Exception("This in the wrong type!")
            If Not _value.Equals(value) Then
                ' Handlers see the old mode in Value because the field is assigned afterwards. The
                ' first set always fires because the field starts at 0.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of RandomDelayMode)(_value, value))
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
    Public Sub LoadFromXml20(ByVal xmlNode As XmlNode)
        ' Loading assigns the field directly, so subscribers are not told and the value is not
        ' range-checked. Text other than the two stored forms throws.
        _value = RandomDelayModeFromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' Sets the data node data to the information contained in the class. Should be called by data manager!
    ''' <param name="xmlNode"> The node to set the information to.</param>
    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' Requires the child element to exist already.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = RandomDelayModeToText(_value)
    End Sub


    ''' Converts enumerated type to a string 
    ''' <param name="mode"> Element of the set RandomDelayMode</param>
    Public Shared Function RandomDelayModeToText(ByVal mode As RandomDelayMode) As String
        ' The saved text is not the member name: Classic is stored as "Classic_T13.0" and Improved
        ' as "Improved_T13.1". Keep both Selects matched.
        Select Case mode
            Case RandomDelayMode.Classic
                Return "Classic_T13.0"
            Case RandomDelayMode.Improved
                Return "Improved_T13.1"
            Case Else
                Throw New Exception("RandomDelayMode")
        End Select
    End Function
    ''' Converts a string to an element of the enumerated type RandomDelayMode
    ''' <param name="stringIn"> The string to try to convert to an enum</param>
    Public Shared Function RandomDelayModeFromText(ByVal stringIn As String) As RandomDelayMode
        Select Case stringIn
            Case "Classic_T13.0"
                Return RandomDelayMode.Classic
            Case "Improved_T13.1"
                Return RandomDelayMode.Improved
            Case Else
                Throw New Exception("RandomDelayMode")
        End Select
    End Function
    ''' The string used as the meta type
    Protected Overrides Function ReadValue() As String
        Return RandomDelayModeToText(Value)
    End Function
    ''' Set the data instance using a string
    Protected Overrides Sub WriteValue(ByVal stringIn As String)
        ' Passes through the setter, so writes from text validate and raise DataChangedEvent.
        Value = RandomDelayModeFromText(stringIn)
    End Sub

End Class
End Namespace
