' Keeps a visibility-restricted-by choice, link or traffic stream, as an enum value and carries it
' to and from the text of the child XML element named by the schema node. The Format and Parse
' functions translate between the two members and the strings "Link" and "TrafficStream", for both
' the XML methods and ReadValue/WriteValue. LoadFromXml28 writes the field directly. WriteValue
' instead goes through the Value setter, which validates the value and raises DataChangedEvent.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class VisibilityRestrictedByType
    Inherits StringNodeBase

    ''' <summary>
    ''' Begins at 0, which is neither 97 nor 98, so formatting throws until a value is loaded or
    ''' set.
    ''' </summary>
    Private _value As VisibilityRestriction

    ''' <summary>
    ''' Occurs if one of the data values belonging to this element change
    ''' </summary>
    Public Event DataChangedEvent As VisibilityChangedHandler

    Public Property Value As VisibilityRestriction
        Get
            Return _value
        End Get
        Set(newValue As VisibilityRestriction)
            If Not [Enum].IsDefined(GetType(VisibilityRestriction), newValue) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(newValue) Then
                ' Fires before the store with the old and new values; reassigning the current
                ' member raises nothing.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of VisibilityRestriction)(_value, newValue))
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

    Public Sub LoadFromXml28(xmlNode As XmlNode)
        ' Throws if the child element is absent or its text names neither member; the field is
        ' then unchanged.
        _value = ParseVisibilityRestriction(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatVisibilityRestriction(_value)
    End Sub

    Public Shared Function FormatVisibilityRestriction(enumValueIn As VisibilityRestriction) As String
        Select Case enumValueIn
            Case VisibilityRestriction.TrafficStream
                Return "TrafficStream"
            Case VisibilityRestriction.Link
                Return "Link"
            Case Else
                Throw New Exception("VisibilityRestrictedBy")
        End Select
    End Function

    Public Shared Function ParseVisibilityRestriction(stringValueIn As String) As VisibilityRestriction
        Select Case stringValueIn
            Case "Link"
                Return VisibilityRestriction.Link
            Case "TrafficStream"
                Return VisibilityRestriction.TrafficStream
            Case Else
                Throw New Exception("VisibilityRestrictedBy")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatVisibilityRestriction(Value)
    End Function

    Protected Overrides Sub WriteValue(valueIn As String)
        ' Example: "Link" on a node holding TrafficStream raises a change from 98 to 97.
        Value = ParseVisibilityRestriction(valueIn)
    End Sub

    Public Delegate Sub VisibilityChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Enum VisibilityRestriction As Integer
        Link = 97
        TrafficStream = 98
    End Enum

End Class
End Namespace
