' Keeps the traffic direction on arm A as a string node backed by the ArmADirection enum. ToText
' and FromText map each member to its own name and throw on anything else. The XML overloads use
' them to copy the child element named by the schema node. The protected string overrides let
' StringNodeBase read and write the same value as text.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class ArmADirectionSetting
    Inherits StringNodeBase

    Public Enum ArmADirection
        None = 537
        OneWayEntry = 538
        OneWayExit = 539
    End Enum

    Public Delegate Sub ArmADirectionChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Event DataChangedEvent As ArmADirectionChangedHandler
    Private private_Value As ArmADirection
    Public Property Value As ArmADirection
        Get
            Return private_Value
        End Get
        Set(value As ArmADirection)
            ' IsDefined rejects casts such as CType(0, ArmADirection), because the members run
            ' from 537 to 539.
            If Not [Enum].IsDefined(GetType(ArmADirection), value) Then Throw New Exception("This in the wrong type!")
            ' Assigning the current value again raises no event. A real change reports the old and
            ' new values before the field is overwritten.
            If Not private_Value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of ArmADirection)(private_Value, value))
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
        ' Writes into an existing child element only, because SelectSingleNode returns Nothing
        ' when the element is absent.
        node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
    End Sub

    Public Shared Function ToText(metaEnumTrafficDirectionOnArmA As ArmADirection) As String
        Select Case metaEnumTrafficDirectionOnArmA
            Case ArmADirection.None : Return "None"
            Case ArmADirection.OneWayEntry : Return "OneWayEntry"
            Case ArmADirection.OneWayExit : Return "OneWayExit"
        End Select
        Throw New Exception("Traffic direction on Arm A")
    End Function

    Public Shared Function FromText(inString As String) As ArmADirection
        Select Case inString
            Case "None" : Return ArmADirection.None
            Case "OneWayEntry" : Return ArmADirection.OneWayEntry
            Case "OneWayExit" : Return ArmADirection.OneWayExit
        End Select
        Throw New Exception("Traffic direction on Arm A")
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToText(Value)
    End Function

    ''' <summary>
    ''' Unlike ReadValue(node), this path goes through the Value setter, so a change made as text is
    ''' validated and announced.
    ''' </summary>
    Protected Overrides Sub WriteValue(value As String)
        Me.Value = FromText(value)
    End Sub

End Class
End Namespace
