' Holds why an item is disabled as a DisabledType enum in a schema-bound string node, converting
' through ToText and FromText. Reads from XML set the field without validation or events. The
' Value setter and WriteValue(string) both validate the member and notify listeners.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class DisabledTypeSetting : Inherits StringNodeBase : Public Enum DisabledType
LowFlow = 567
Manual = 568
''' <summary>
''' NA is stored as the text "NA", so an empty element does not map to it and FromText throws.
''' </summary>
NA = 569
End Enum
Public Delegate Sub DisabledTypeChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)
Public Event DataChangedEvent As DisabledTypeChangedHandler
''' <summary>
''' Starts at 0, outside 567 to 569, so it matches no member until a value is loaded or set.
''' </summary>
Private private_Value As DisabledType
Public Property Value As DisabledType
    Get
        Return private_Value
    End Get
    Set (value As DisabledType)
        If Not [Enum].IsDefined(GetType(DisabledType), value) Then
            Throw New Exception("This in the wrong type!")
        End If

        If Not private_Value.Equals(value) Then
            ' Raised only on a real change and before the field is updated.
            RaiseEvent DataChangedEvent(Me, New ValueChange(Of DisabledType)(private_Value, value))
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
    private_Value=FromText(node.SelectSingleNode(_schemaNode.Name).InnerText)
End Sub

Public Overloads Sub WriteValue(node As XmlNode)
    ' Overwrites the text of an existing child and does not create the element.
    node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
End Sub

Public Shared Function ToText(metaEnumDisabledType As DisabledType) As String
Select Case metaEnumDisabledType
    Case DisabledType.LowFlow  : Return "LowFlow"
    Case DisabledType.Manual  : Return "Manual"
    Case DisabledType.NA  : Return "NA"
End Select
Throw New Exception("DisabledType")
End Function

Public Shared Function FromText(inString As String) As DisabledType
Select Case inString
    Case "LowFlow" : Return DisabledType.LowFlow
    Case "Manual" : Return DisabledType.Manual
    Case "NA" : Return DisabledType.NA
End Select
Throw New Exception("DisabledType")
End Function

Protected Overrides Function ReadValue() As String
Return ToText(Value)
End Function

Protected Overrides Sub WriteValue(value As String)
Me.Value = FromText(value)
End Sub

End Class
End Namespace
