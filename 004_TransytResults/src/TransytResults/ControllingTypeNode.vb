' Keeps a controlling type as one of four enum values and round-trips it through the text of the
' child XML element named by the schema node. FormatControllingKind and ParseControllingKind cover
' the same four names, so text saved by SaveToXml loads back to the same member. LoadFromXml29
' sets the field without validation or a change event. WriteValue instead parses the text and then
' assigns through Value, so a differing value raises DataChangedEvent.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class ControllingTypeNode
    Inherits StringNodeBase

    ''' <summary>
    ''' Defaults to 0, outside the 99 to 102 range of members, so formatting throws until a value is
    ''' loaded or set.
    ''' </summary>
    Private _value As ControllingKind

    ''' <summary>
    ''' Occurs if one of the data values belonging to this element change
    ''' </summary>
    Public Event DataChangedEvent As ControllingChangedHandler

    Public Property Value As ControllingKind
        Get
            Return _value
        End Get
        Set(newValue As ControllingKind)
            ' Rejects any integer outside the four members, for example 98 or 103, before the
            ' event fires or the value is stored.
            If Not [Enum].IsDefined(GetType(ControllingKind), newValue) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(newValue) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of ControllingKind)(_value, newValue))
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

    Public Sub LoadFromXml29(xmlNode As XmlNode)
        ' Text other than the four names throws from the parser and leaves the field unchanged.
        _value = ParseControllingKind(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatControllingKind(_value)
    End Sub

    Public Shared Function FormatControllingKind(enumValueIn As ControllingKind) As String
        Select Case enumValueIn
            Case ControllingKind.Link
                Return "Link"
            Case ControllingKind.LinkShare
                Return "LinkShare"
            Case ControllingKind.TrafficStream
                Return "TrafficStream"
            Case ControllingKind.TrafficStreamMovement
                Return "TrafficStreamMovement"
            Case Else
                Throw New Exception("ControllingType")
        End Select
    End Function

    Public Shared Function ParseControllingKind(stringValueIn As String) As ControllingKind
        Select Case stringValueIn
            Case "Link"
                Return ControllingKind.Link
            Case "LinkShare"
                Return ControllingKind.LinkShare
            Case "TrafficStream"
                Return ControllingKind.TrafficStream
            Case "TrafficStreamMovement"
                Return ControllingKind.TrafficStreamMovement
            Case Else
                Throw New Exception("ControllingType")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatControllingKind(Value)
    End Function

    Protected Overrides Sub WriteValue(valueIn As String)
        ' Example: "LinkShare" parses to 100; if the node held Link (99), handlers receive a
        ' change from 99 to 100 before the field is updated.
        Value = ParseControllingKind(valueIn)
    End Sub

    Public Delegate Sub ControllingChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Enum ControllingKind As Integer
        Link = 99
        LinkShare = 100
        TrafficStream = 101
        TrafficStreamMovement = 102
    End Enum

End Class
End Namespace
