' Stores whether an entry is a traffic stream or a link, as a two-member enum inside a
' schema-bound string node. The text is the member name in both directions, and FromText and
' ToText throw on anything else. ReadValue(node) loads straight into the field, while the
' protected WriteValue(string) routes through the Value setter. Only the second path validates the
' member and raises DataChangedEvent.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class TrafficStreamTypeSetting
    Inherits StringNodeBase

    Public Enum TrafficStreamType
        TrafficStream = 529
        Link = 530
    End Enum

    Public Delegate Sub TrafficStreamChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Event DataChangedEvent As TrafficStreamChangedHandler
    ''' <summary>
    ''' Defaults to 0, which is neither 529 nor 530, so ToText throws until a value is set or read.
    ''' </summary>
    Private private_Value As TrafficStreamType
    Public Property Value As TrafficStreamType
        Get
            Return private_Value
        End Get
        Set(value As TrafficStreamType)
            If Not [Enum].IsDefined(GetType(TrafficStreamType), value) Then Throw New Exception("This in the wrong type!")
            ' Setting Link when Link is already held raises no event. The event carries the old
            ' and new values and fires before assignment.
            If Not private_Value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of TrafficStreamType)(private_Value, value))
            End If
            private_Value = value
        End Set
    End Property

    Public Sub New(parentIn As IModelObject, schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    Public Overloads Sub ReadValue(node As XmlNode)
        private_Value = FromText(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub WriteValue(node As XmlNode)
        ' The child element must already exist, and its text is replaced by ToText of the field.
        node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
    End Sub

    Public Shared Function ToText(metaEnumtype As TrafficStreamType) As String
        Select Case metaEnumtype
            Case TrafficStreamType.TrafficStream : Return "TrafficStream"
            Case TrafficStreamType.Link : Return "Link"
        End Select
        Throw New Exception("Type")
    End Function

    Public Shared Function FromText(inString As String) As TrafficStreamType
        Select Case inString
            Case "TrafficStream" : Return TrafficStreamType.TrafficStream
            Case "Link" : Return TrafficStreamType.Link
        End Select
        Throw New Exception("Type")
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToText(Value)
    End Function

    Protected Overrides Sub WriteValue(value As String)
        Me.Value = FromText(value)
    End Sub

End Class
End Namespace
