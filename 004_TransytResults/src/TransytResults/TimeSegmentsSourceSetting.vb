Imports Core
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Namespace TransytResults
Public Class TimeSegmentsSourceSetting
    Inherits StringNodeBase
    Public Delegate Sub TimeSegmentsSourceChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' ExcelTimeSegmentsSource enumeration type
    Public Event DataChangedEvent As TimeSegmentsSourceChangedHandler
    Public Enum TimeSegmentsSource
    ''' Property "None" type ExcelTimeSegmentsSource
        None = 2
    ''' Property "UseSheets" type ExcelTimeSegmentsSource
        UseSheets = 3
    ''' Property "Offset" type ExcelTimeSegmentsSource
        Offset = 4
    End Enum
    ''' <summary>
    ''' No member is 0, so the field starts undefined. ReadValue or SaveToXml before a load or set
    ''' throws in TimeSegmentsSourceToText.
    ''' </summary>
    Private _value As TimeSegmentsSource
    Public Property Value As TimeSegmentsSource
        Get
            Return _value
        End Get
        Set(value As TimeSegmentsSource)
            ' An undefined number throws before any event or change to the field.
            If Not [Enum].IsDefined(GetType(TimeSegmentsSource), value) Then Throw New Exception("This in the wrong type!")
            ' The first set after construction always differs from the starting 0, so it always
            ' raises an event whose old value is not a member.
            If Not _value.Equals(value) Then
                ' Raised before assignment, so a handler reading Value sees the previous source.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of TimeSegmentsSource)(_value, value))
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
    Public Sub LoadFromXml18(ByVal xmlNode As XmlNode)
        ' Bypasses the setter, so loading raises no event. Unknown text throws, and a missing
        ' child element makes SelectSingleNode return Nothing.
        _value = TimeSegmentsSourceFromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' Sets the data node data to the information contained in the class. Should be called by data manager!
    ''' <param name="xmlNode"> The node to set the information to.</param>
    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' Only replaces the text of an existing child element.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = TimeSegmentsSourceToText(_value)
    End Sub


    ''' Converts enumerated type to a string 
    ''' <param name="source"> Element of the set ExcelTimeSegmentsSource</param>
    Public Shared Function TimeSegmentsSourceToText(ByVal source As TimeSegmentsSource) As String
        Select Case source
            Case TimeSegmentsSource.None
                Return "None"
            Case TimeSegmentsSource.UseSheets
                Return "UseSheets"
            Case TimeSegmentsSource.Offset
                Return "Offset"
            Case Else
                Throw New Exception("ExcelTimeSegmentsSource")
        End Select
    End Function
    ''' Converts a string to an element of the enumerated type ExcelTimeSegmentsSource
    ''' <param name="stringIn"> The string to try to convert to an enum</param>
    Public Shared Function TimeSegmentsSourceFromText(ByVal stringIn As String) As TimeSegmentsSource
        ' These strings are the file format and must match TimeSegmentsSourceToText. A member
        ' added to one Select must also be added to the other.
        Select Case stringIn
            Case "None"
                Return TimeSegmentsSource.None
            Case "UseSheets"
                Return TimeSegmentsSource.UseSheets
            Case "Offset"
                Return TimeSegmentsSource.Offset
            Case Else
                Throw New Exception("ExcelTimeSegmentsSource")
        End Select
    End Function
    ''' The string used as the meta type
    Protected Overrides Function ReadValue() As String
        Return TimeSegmentsSourceToText(Value)
    End Function
    ''' Set the data instance using a string
    Protected Overrides Sub WriteValue(ByVal stringIn As String)
        Value = TimeSegmentsSourceFromText(stringIn)
    End Sub

End Class
End Namespace
