' Keeps a source type, link or traffic stream, as an enum value and moves it to and from the text
' of the child XML element named by the schema node. FormatSourceKind and ParseSourceKind
' translate between the two members and the strings "Link" and "TrafficStream", for the XML
' methods and for ReadValue/WriteValue alike. LoadFromXml31 assigns the field directly, without
' the check or DataChangedEvent that the Value setter applies.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class SourceTypeNode
    Inherits StringNodeBase

    ''' <summary>
    ''' Holds 0 until set, which is neither 116 nor 117, so ReadValue and SaveToXml throw before a
    ''' value is loaded or assigned.
    ''' </summary>
    Private _value As SourceKind

    ''' <summary>
    ''' Occurs if one of the data values belonging to this element change
    ''' </summary>
    Public Event DataChangedEvent As SourceChangedHandler

    Public Property Value As SourceKind
        Get
            Return _value
        End Get
        Set(newValue As SourceKind)
            If Not [Enum].IsDefined(GetType(SourceKind), newValue) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(newValue) Then
                ' Fires before the store, with the old and new values; a repeated assignment of
                ' the same member raises nothing.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of SourceKind)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property

    Public Sub New(parentIn As IModelObject, schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    Public Sub LoadFromXml31(xmlNode As XmlNode)
        _value = ParseSourceKind(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatSourceKind(_value)
    End Sub

    Public Shared Function FormatSourceKind(enumValueIn As SourceKind) As String
        Select Case enumValueIn
            Case SourceKind.Link
                Return "Link"
            Case SourceKind.TrafficStream
                Return "TrafficStream"
            Case Else
                Throw New Exception("SourceType")
        End Select
    End Function

    Public Shared Function ParseSourceKind(stringValueIn As String) As SourceKind
        Select Case stringValueIn
            Case "Link"
                Return SourceKind.Link
            Case "TrafficStream"
                Return SourceKind.TrafficStream
            Case Else
                Throw New Exception("SourceType")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatSourceKind(Value)
    End Function

    Protected Overrides Sub WriteValue(valueIn As String)
        ' Goes through the setter, so "TrafficStream" on a node holding Link raises a change from
        ' 116 to 117.
        Value = ParseSourceKind(valueIn)
    End Sub

    Public Delegate Sub SourceChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Enum SourceKind As Integer
        Link = 116
        TrafficStream = 117
    End Enum

End Class
End Namespace
