' Represents the number of circulating items as one of four enum members, stored as text in a
' schema-bound node. Reading from XML fills the field directly through FromText and bypasses
' change notification. The Value setter and the protected WriteValue(string) both validate the
' member and raise DataChangedEvent on a change. ToText serves both the XML writer and the base
' class's ReadValue().
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class CirculatingItemsSetting
    Inherits StringNodeBase

    Public Enum CirculatingItemsCount
        ''' <summary>
        ''' The text form is the member name, not the count: Item3 (533) is written as "Item3", and
        ''' FromText("3") throws.
        ''' </summary>
        Item1 = 531
        Item2 = 532
        Item3 = 533
        Item4 = 534
    End Enum

    Public Delegate Sub CirculatingItemsChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Event DataChangedEvent As CirculatingItemsChangedHandler
    ''' <summary>
    ''' The default of 0 is not a member, so ToText throws until ReadValue(node) or the setter has
    ''' run.
    ''' </summary>
    Private private_Value As CirculatingItemsCount
    Public Property Value As CirculatingItemsCount
        Get
            Return private_Value
        End Get
        Set(value As CirculatingItemsCount)
            If Not [Enum].IsDefined(GetType(CirculatingItemsCount), value) Then Throw New Exception("This in the wrong type!")
            If Not private_Value.Equals(value) Then
                ' Fires before assignment, so handlers reading Value get the previous count.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of CirculatingItemsCount)(private_Value, value))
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
        ' No event is raised here, so listeners are not told about values loaded from XML.
        private_Value = FromText(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub WriteValue(node As XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
    End Sub

    Public Shared Function ToText(metaEnumConnectionType As CirculatingItemsCount) As String
        Select Case metaEnumConnectionType
            Case CirculatingItemsCount.Item1 : Return "Item1"
            Case CirculatingItemsCount.Item2 : Return "Item2"
            Case CirculatingItemsCount.Item3 : Return "Item3"
            Case CirculatingItemsCount.Item4 : Return "Item4"
        End Select
        Throw New Exception("NumberOfCirculatingItems")
    End Function

    Public Shared Function FromText(inString As String) As CirculatingItemsCount
        Select Case inString
            Case "Item1" : Return CirculatingItemsCount.Item1
            Case "Item2" : Return CirculatingItemsCount.Item2
            Case "Item3" : Return CirculatingItemsCount.Item3
            Case "Item4" : Return CirculatingItemsCount.Item4
        End Select
        Throw New Exception("NumberOfCirculatingItems")
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToText(Value)
    End Function

    ''' <summary>
    ''' Any text that FromText accepts passes IsDefined, so only unknown strings fail on this path.
    ''' </summary>
    Protected Overrides Sub WriteValue(value As String)
        Me.Value = FromText(value)
    End Sub

End Class
End Namespace
