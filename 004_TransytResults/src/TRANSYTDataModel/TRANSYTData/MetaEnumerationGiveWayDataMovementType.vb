' Keeps one give-way movement type as an enum value and carries it to and from the text of a child
' XML element whose name comes from the schema node. The shared Format and Parse functions map the
' two members to their names and back, and serve both the XML methods and the string pair
' ReadValue/WriteValue. LoadFromXml4 writes the field directly, with no check and no
' DataChangedEvent. WriteValue instead goes through the Value setter, which validates the value
' and raises the event.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TRANSYTDataModel.TRANSYTData
    Public Class MetaEnumerationGiveWayDataMovementType
        Inherits StringNodeBase

        ''' <summary>
        ''' Starts at 0, which names no member, so ReadValue and SaveToXml throw until a value has
        ''' been loaded or set.
        ''' </summary>
        Private _value As MetaEnumGiveWayDataMovementType

        ''' <summary>
        ''' Occurs if one of the data values belonging to this element change
        ''' </summary>
        Public Event DataChangedEvent As DataChangedHandler

        Public Property Value As MetaEnumGiveWayDataMovementType
            Get
                Return _value
            End Get
            Set(newValue As MetaEnumGiveWayDataMovementType)
                If Not [Enum].IsDefined(GetType(MetaEnumGiveWayDataMovementType), newValue) Then
                    Throw New Exception("This in the wrong type!")
                End If
                If Not _value.Equals(newValue) Then
                    ' Raised before the field is stored, so a handler reading Value still sees the
                    ' old value; assigning the current value raises nothing.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumGiveWayDataMovementType)(_value, newValue))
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

        Public Sub LoadFromXml4(xmlNode As XmlNode)
            ' SelectSingleNode returns Nothing when the child element is absent, which ends in a
            ' NullReferenceException here.
            _value = ParseMovementType(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(xmlNode As XmlNode)
            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatMovementType(_value)
        End Sub

        ''' <summary>
        ''' Only the name reaches the XML, never the number: Movement (96) becomes "Movement".
        ''' </summary>
        Public Shared Function FormatMovementType(enumValueIn As MetaEnumGiveWayDataMovementType) As String
            Select Case enumValueIn
                Case MetaEnumGiveWayDataMovementType.AllTraffic
                    Return "AllTraffic"
                Case MetaEnumGiveWayDataMovementType.Movement
                    Return "Movement"
                Case Else
                    Throw New Exception("OpposedTraffic")
            End Select
        End Function

        Public Shared Function ParseMovementType(stringValueIn As String) As MetaEnumGiveWayDataMovementType
            Select Case stringValueIn
                Case "AllTraffic"
                    Return MetaEnumGiveWayDataMovementType.AllTraffic
                Case "Movement"
                    Return MetaEnumGiveWayDataMovementType.Movement
                Case Else
                    Throw New Exception("OpposedTraffic")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatMovementType(Value)
        End Function

        Protected Overrides Sub WriteValue(valueIn As String)
            Value = ParseMovementType(valueIn)
        End Sub

        Public Delegate Sub DataChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        Public Enum MetaEnumGiveWayDataMovementType As Integer
            AllTraffic = 95
            Movement = 96
        End Enum

    End Class
End Namespace
