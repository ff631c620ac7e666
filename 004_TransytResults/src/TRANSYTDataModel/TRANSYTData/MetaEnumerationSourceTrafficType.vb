' Holds one source traffic type as a node in the schema-driven model and converts it between the
' enum and its XML text. FormatSourceTrafficType and ParseSourceTrafficType are inverse lookups
' over the same four names, and every way in or out of the node uses them. LoadFromXml6 and
' SaveToXml move the text through the child element named by the schema node, while ReadValue and
' WriteValue give the base class a string view. Only the Value setter validates and raises
' DataChangedEvent; loading writes the field directly, so loaded data sends no change
' notification.
Imports System
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TRANSYTDataModel.TRANSYTData

Public Class MetaEnumerationSourceTrafficType
    Inherits StringNodeBase

    Public Delegate Sub DataChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Enum MetaEnumSourceTrafficType
        ''' <summary>
        ''' Every member has an explicit number and none is zero, so a new instance's field starts
        ''' at 0. That is not a member, so formatting throws until a load or a set stores a real
        ''' member.
        ''' </summary>
        Normal = 183
        Buses = 184
        Trams = 185
        Pedestrian = 186
    End Enum

    Private _value As MetaEnumSourceTrafficType


    ''' <summary>
    ''' This event fires when the property has changed
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="eventArgs"></param>
    Public Event DataChangedEvent As DataChangedHandler

    Public Property Value() As MetaEnumSourceTrafficType
        Get
            Return _value
        End Get
        Set(ByVal value As MetaEnumSourceTrafficType)

            ' Catches integers cast into the enum that match no member, such as CType(0,
            ' MetaEnumSourceTrafficType).
            If Not [Enum].IsDefined(GetType(MetaEnumSourceTrafficType), value) Then
                Throw New Exception("This in the wrong type!")
            End If

            ' The event runs before the field is stored, so a handler that reads Value still sees
            ' the old value; the ValueChange argument carries both. On a new instance the first
            ' set of Buses (184) compares 0 with 184 and always raises.
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumSourceTrafficType)(_value, value))
            End If

            _value = value

        End Set
    End Property

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    Public Sub LoadFromXml6(ByVal node As XmlNode)
        ' If the child element is absent, SelectSingleNode returns Nothing and reading InnerText
        ' throws. The parsed value skips the setter, so no event fires.
        _value = ParseSourceTrafficType(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As XmlNode)
        ' Writes into a child element that must already exist; it is not created here.
        node.SelectSingleNode(_schemaNode.Name).InnerText = FormatSourceTrafficType(_value)
    End Sub

    Public Shared Function FormatSourceTrafficType(ByVal trafficType As MetaEnumSourceTrafficType) As String
        Dim result As String
        Select Case trafficType
            Case MetaEnumSourceTrafficType.Normal
                result = "Normal"
            Case MetaEnumSourceTrafficType.Buses
                result = "Buses"
            Case MetaEnumSourceTrafficType.Trams
                result = "Trams"
            Case MetaEnumSourceTrafficType.Pedestrian
                result = "Pedestrian"
            Case Else
                Throw New Exception("SourceTrafficType")
        End Select
        Return result
    End Function

    Public Shared Function ParseSourceTrafficType(ByVal text As String) As MetaEnumSourceTrafficType
        Dim result As MetaEnumSourceTrafficType
        ' Text is not trimmed, so " Buses" with a leading space falls to Case Else and throws.
        Select Case text
            Case "Normal"
                result = MetaEnumSourceTrafficType.Normal
            Case "Buses"
                result = MetaEnumSourceTrafficType.Buses
            Case "Trams"
                result = MetaEnumSourceTrafficType.Trams
            Case "Pedestrian"
                result = MetaEnumSourceTrafficType.Pedestrian
            Case Else
                Throw New Exception("SourceTrafficType")
        End Select
        Return result
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatSourceTrafficType(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        ' Routes through Value, so string writes are validated and raise the event, unlike
        ' LoadFromXml6.
        Me.Value = ParseSourceTrafficType(text)
    End Sub
End Class
End Namespace
