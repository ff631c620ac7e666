' Keeps a link's vehicle-in-service choice, one of five options, and maps it to the member name
' stored as XML text. LoadValue and SaveValue copy the field to and from the child element named
' by the schema node without notifying anyone. WriteValue instead assigns through Value, which
' checks the number and raises DataChangedEvent on a real change. ReadValue and SaveValue both
' depend on ToText, so they fail while the field still holds its initial zero.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class LinkVehicleInServiceSetting
        Inherits StringNodeBase

        Public Enum VehicleInServiceType As Integer
            ''' <summary>
            ''' Codes run from &amp;H53 to &amp;H57 with none at zero, so a freshly built instance
            ''' holds a number outside the enum.
            ''' </summary>
            NetworkDefault = &H53
            Automatic = &H54
            Uniform = &H55
            Random = &H56
            Custom = &H57
        End Enum

        Public Delegate Sub VehicleInServiceChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Private mValue As VehicleInServiceType

        Public Event DataChangedEvent As VehicleInServiceChangedHandler

        Public Property Value As VehicleInServiceType
            Get
                Return mValue
            End Get
            Set(ByVal value As VehicleInServiceType)
                If Not [Enum].IsDefined(GetType(VehicleInServiceType), value) Then
                    Throw New Exception("This in the wrong type!")
                End If
                ' The first accepted set after construction always raises the event, since the old
                ' value 0 differs from every member; setting the same member again stays silent.
                If Not mValue.Equals(value) Then
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of VehicleInServiceType)(mValue, value))
                End If
                mValue = value
            End Set
        End Property

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        Public Sub LoadValue(ByVal xmlNode As XmlNode)
            mValue = FromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        End Sub

        Public Sub SaveValue(ByVal xmlNode As XmlNode)
            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToText(mValue)
        End Sub

        Public Shared Function ToText(ByVal metaEnum As VehicleInServiceType) As String
            Select Case metaEnum
                Case VehicleInServiceType.NetworkDefault
                    Return "NetworkDefault"
                Case VehicleInServiceType.Automatic
                    Return "Automatic"
                Case VehicleInServiceType.Uniform
                    Return "Uniform"
                Case VehicleInServiceType.Random
                    Return "Random"
                Case VehicleInServiceType.Custom
                    Return "Custom"
                ' Reached only by numbers outside &H53 to &H57, such as the initial 0:
                ' ToText(CType(0, VehicleInServiceType)) throws here.
                Case Else
                    Throw New Exception("Type of Vehicle-in-Service")
            End Select
        End Function

        Public Shared Function FromText(ByVal str As String) As VehicleInServiceType
            Select Case str
                Case "NetworkDefault"
                    Return VehicleInServiceType.NetworkDefault
                Case "Automatic"
                    Return VehicleInServiceType.Automatic
                Case "Uniform"
                    Return VehicleInServiceType.Uniform
                Case "Random"
                    Return VehicleInServiceType.Random
                Case "Custom"
                    Return VehicleInServiceType.Custom
                Case Else
                    Throw New Exception("Type of Vehicle-in-Service")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return ToText(Value)
        End Function

        Protected Overrides Sub WriteValue(ByVal text As String)
            ' FromText only ever returns members, so the setter's IsDefined check always passes on
            ' this path; unknown text throws before Value is touched.
            Value = FromText(text)
        End Sub
    End Class
End Namespace
