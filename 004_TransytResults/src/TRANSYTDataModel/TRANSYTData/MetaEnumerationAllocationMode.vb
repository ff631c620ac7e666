' Stores the OD matrix allocation mode as an enum inside a schema-bound string node and converts
' it to and from its XML text. Loading from XML goes through ReadValue(node), which writes
' FromText's result straight into the field. Edits go through the Value setter, which validates
' the member and raises DataChangedEvent. Both XML saving and the base class's string ReadValue()
' use ToText, so FromText and ToText must stay exact inverses.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TRANSYTDataModel.TRANSYTData
Public Class MetaEnumerationODMatrixallocationmode : Inherits StringNodeBase : Public Enum MetaEnumODMatrixallocationmode
''' <summary>
''' Only names reach the XML: LaneBalancing (561) is saved as "LaneBalancing", never as 561.
''' </summary>
PathEqualisation = 560
LaneBalancing = 561
UserEquilibrium = 562
End Enum
Public Delegate Sub ODAllocationModeChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)
Public Event DataChangedEvent As ODAllocationModeChangedHandler
''' <summary>
''' Holds 0 until a value is read or set, and 0 matches no member.
''' </summary>
Private private_Value As MetaEnumODMatrixallocationmode
Public Property Value As MetaEnumODMatrixallocationmode
    Get
        Return private_Value
    End Get
    Set (value As MetaEnumODMatrixallocationmode)
        If Not [Enum].IsDefined(GetType(MetaEnumODMatrixallocationmode), value) Then
            Throw New Exception("This in the wrong type!")
        End If

        If Not private_Value.Equals(value) Then
            ' Raised before the field changes, so a handler reading Value still sees the old mode.
            RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumODMatrixallocationmode)(private_Value, value))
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
    ' Skips the setter, so loading from XML neither validates nor raises DataChangedEvent.
    private_Value=FromText(node.SelectSingleNode(_schemaNode.Name).InnerText)
End Sub

Public Overloads Sub WriteValue(node As XmlNode)
    node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
End Sub

Public Shared Function ToText(allocationMode As MetaEnumODMatrixallocationmode) As String
Select Case allocationMode
    Case MetaEnumODMatrixallocationmode.PathEqualisation  : Return "PathEqualisation"
    Case MetaEnumODMatrixallocationmode.LaneBalancing  : Return "LaneBalancing"
    Case MetaEnumODMatrixallocationmode.UserEquilibrium  : Return "UserEquilibrium"
End Select
Throw New Exception("AllocationMode")
End Function

Public Shared Function FromText(inString As String) As MetaEnumODMatrixallocationmode
Select Case inString
    Case "PathEqualisation" : Return MetaEnumODMatrixallocationmode.PathEqualisation
    Case "LaneBalancing" : Return MetaEnumODMatrixallocationmode.LaneBalancing
    Case "UserEquilibrium" : Return MetaEnumODMatrixallocationmode.UserEquilibrium
End Select
Throw New Exception("AllocationMode")
End Function

Protected Overrides Function ReadValue() As String
Return ToText(Value)
End Function

Protected Overrides Sub WriteValue(value As String)
Me.Value = FromText(value)
End Sub

End Class
End Namespace
