Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TRANSYTDataModel.TRANSYTData
Public Class MetaEnumerationAllocationType: Inherits StringNodeBase: Public Enum MetaEnumAllocationType
    Normal     =563
    Disabled     =564
    Fixed     =565
    Percentage     =566
End Enum
Public Delegate Sub AllocationTypeChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)
Public Event DataChangedEvent As AllocationTypeChangedHandler
Private private_Value As MetaEnumAllocationType
Public Property Value As MetaEnumAllocationType
    Get
        Return private_Value
    End Get
    Set (value As MetaEnumAllocationType)
        If Not [Enum].IsDefined(GetType(MetaEnumAllocationType), value) Then
            Throw New Exception("This in the wrong type!")
        End If

        If Not private_Value.Equals(value) Then
            RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumAllocationType)(private_Value, value))
        End If
        private_Value = value
    End Set
End Property
Public Sub New(parentIn As IModelObject, schemaNameIn As String)
    MyBase.New(parentIn,schemaNameIn)
End Sub

Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
    MyBase.New(parentIn, schemaIn)
End Sub
Public Overloads Sub ReadValue(node As XmlNode)
    private_Value=FromText(node.SelectSingleNode(_schemaNode.Name).InnerText)
End Sub
Public Overloads Sub WriteValue(node As XmlNode)
    node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
End Sub
Public Shared Function ToText(allocationType As MetaEnumAllocationType) As String
Select Case allocationType
    Case MetaEnumAllocationType.Normal  : Return "Normal"
    Case MetaEnumAllocationType.Disabled  : Return "Disabled"
    Case MetaEnumAllocationType.Fixed  : Return "Fixed"
    Case MetaEnumAllocationType.Percentage  : Return "Percentage"
End Select
Throw New Exception("AllocationType")
End Function
Public Shared Function FromText(inString As String) As MetaEnumAllocationType
Select Case inString
    Case "Normal" : Return MetaEnumAllocationType.Normal
    Case "Disabled" : Return MetaEnumAllocationType.Disabled
    Case "Fixed" : Return MetaEnumAllocationType.Fixed
    Case "Percentage" : Return MetaEnumAllocationType.Percentage
End Select
Throw New Exception("AllocationType")
End Function

Protected Overrides Function ReadValue() As String
Return ToText(Value)
End Function
Protected Overrides Sub WriteValue(value As String)
Me.Value = FromText(value)
End Sub
End Class
End Namespace
