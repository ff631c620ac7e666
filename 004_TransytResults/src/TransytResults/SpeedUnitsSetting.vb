' Holds the speed unit as a SpeedUnit enum in a schema-bound string node and saves it under short
' unit symbols rather than member names. FromText and ToText are the only mapping between the enum
' and its text. Reads from XML store the converted value directly. The setter path validates the
' member and raises DataChangedEvent.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class SpeedUnitsSetting
    Inherits StringNodeBase

    Public Enum SpeedUnit
        Kph = 622
        Mph = 623
        MetrePerSecond = 624
    End Enum

    Public Delegate Sub SpeedUnitsChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Event DataChangedEvent As SpeedUnitsChangedHandler
    Private private_Value As SpeedUnit
    Public Property Value As SpeedUnit
        Get
            Return private_Value
        End Get
        Set(value As SpeedUnit)
            If Not [Enum].IsDefined(GetType(SpeedUnit), value) Then Throw New Exception("This in the wrong type!")
            If Not private_Value.Equals(value) Then
                ' A handler sees the old unit in Value, because the field is assigned after the
                ' event.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of SpeedUnit)(private_Value, value))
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
        ' Skips validation and the event, so a unit loaded from XML is not announced.
        private_Value = FromText(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub WriteValue(node As XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = ToText(private_Value)
    End Sub

    Public Shared Function ToText(metaEnumSpeedUnits As SpeedUnit) As String
        Select Case metaEnumSpeedUnits
            ' The symbols differ from the member names: MetrePerSecond (624) becomes "m/s", and
            ' FromText maps "m/s" back to 624.
            Case SpeedUnit.Kph : Return "kph"
            Case SpeedUnit.Mph : Return "mph"
            Case SpeedUnit.MetrePerSecond : Return "m/s"
        End Select
        Throw New Exception("SpeedUnits")
    End Function

    Public Shared Function FromText(inString As String) As SpeedUnit
        Select Case inString
            ' Member names are not accepted here, so "MetrePerSecond" reaches the throw below.
            Case "kph" : Return SpeedUnit.Kph
            Case "mph" : Return SpeedUnit.Mph
            Case "m/s" : Return SpeedUnit.MetrePerSecond
        End Select
        Throw New Exception("SpeedUnits")
    End Function

    Protected Overrides Function ReadValue() As String
        Return ToText(Value)
    End Function

    Protected Overrides Sub WriteValue(value As String)
        Me.Value = FromText(value)
    End Sub

End Class
End Namespace
