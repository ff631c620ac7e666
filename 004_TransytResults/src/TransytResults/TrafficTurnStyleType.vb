' Keeps a traffic turn style, nearside, straight or offside, as an enum value and converts it to
' and from the text of the child XML element named by the schema node. FormatTurnStyle and
' ParseTurnStyle map the three members to their own names and back, so saved text reloads to the
' same member. LoadFromXml32 bypasses the Value setter, so it neither checks the value nor raises
' DataChangedEvent. WriteValue goes through the setter and does both.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class TrafficTurnStyleType
    Inherits StringNodeBase

    ''' <summary>
    ''' Left at 0, not one of 118 to 120, so ReadValue and SaveToXml throw until a value is loaded
    ''' or set.
    ''' </summary>
    Private _value As TurnStyle

    ''' <summary>
    ''' Occurs if one of the data values belonging to this element change
    ''' </summary>
    Public Event DataChangedEvent As TurnStyleChangedHandler

    Public Property Value As TurnStyle
        Get
            Return _value
        End Get
        Set(newValue As TurnStyle)
            If Not [Enum].IsDefined(GetType(TurnStyle), newValue) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(newValue) Then
                ' Handlers run before the store and see the old Value; no event is raised when the
                ' member is unchanged.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of TurnStyle)(_value, newValue))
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

    Public Sub LoadFromXml32(xmlNode As XmlNode)
        _value = ParseTurnStyle(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(xmlNode As XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatTurnStyle(_value)
    End Sub

    Public Shared Function FormatTurnStyle(enumValueIn As TurnStyle) As String
        Select Case enumValueIn
            Case TurnStyle.Nearside
                Return "Nearside"
            Case TurnStyle.Straight
                Return "Straight"
            Case TurnStyle.Offside
                Return "Offside"
            Case Else
                Throw New Exception("TrafficTurnStyle")
        End Select
    End Function

    Public Shared Function ParseTurnStyle(stringValueIn As String) As TurnStyle
        Select Case stringValueIn
            Case "Nearside"
                Return TurnStyle.Nearside
            Case "Straight"
                Return TurnStyle.Straight
            Case "Offside"
                Return TurnStyle.Offside
            Case Else
                Throw New Exception("TrafficTurnStyle")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatTurnStyle(Value)
    End Function

    Protected Overrides Sub WriteValue(valueIn As String)
        ' Unknown text throws in the parser, leaving the value and listeners untouched.
        Value = ParseTurnStyle(valueIn)
    End Sub

    Public Delegate Sub TurnStyleChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Enum TurnStyle As Integer
        Nearside = 118
        Straight = 119
        Offside = 120
    End Enum

End Class
End Namespace
