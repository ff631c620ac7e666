' Stores a five-way choice for a random parameter, using the same load, save and
' change-notification flow as the other setting nodes. LoadValue and SaveValue move member-name
' text between the field and the schema-named child element. ReadValue and WriteValue convert
' through ToText and FromText around the validating Value property. The field is private, so the
' only change signal is DataChangedEvent from the setter.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class RandomParameterSetting
        Inherits StringNodeBase

        ''' <summary>
        ''' Texts match LinkVehicleInServiceSetting exactly, but the codes do not: Custom is &amp;H5E
        ''' here and &amp;H57 there. Map between them by name.
        ''' </summary>
        Public Enum RandomParameterType As Integer
            ''' <summary>
            ''' Codes run from &amp;H5A to &amp;H5E. For example, Random (&amp;H5D) becomes
            ''' "Random", and LinkVehicleInServiceSetting.FromText turns that text into its own
            ''' Random, &amp;H56. CType(&amp;H5D, VehicleInServiceType) would instead fail that
            ''' type's IsDefined check.
            ''' </summary>
            NetworkDefault = &H5A
            Automatic = &H5B
            Uniform = &H5C
            Random = &H5D
            Custom = &H5E
        End Enum

        Public Delegate Sub RandomParameterChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Private mValue As RandomParameterType

        Public Event DataChangedEvent As RandomParameterChangedHandler

        Public Property Value As RandomParameterType
            Get
                Return mValue
            End Get
            Set(ByVal value As RandomParameterType)
                If Not [Enum].IsDefined(GetType(RandomParameterType), value) Then
                    Throw New Exception("This in the wrong type!")
                End If
                ' Equals compares the numeric codes, so assigning the member already held does
                ' nothing beyond the plain store below.
                If Not mValue.Equals(value) Then
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of RandomParameterType)(mValue, value))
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
            ' Text outside the five names, including an empty element, throws from FromText and
            ' leaves mValue as it was, since the assignment happens only after the conversion
            ' succeeds.
            mValue = FromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
        End Sub

        Public Sub SaveValue(ByVal xmlNode As XmlNode)
            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ToText(mValue)
        End Sub

        Public Shared Function ToText(ByVal metaEnum As RandomParameterType) As String
            Select Case metaEnum
                Case RandomParameterType.NetworkDefault
                    Return "NetworkDefault"
                Case RandomParameterType.Automatic
                    Return "Automatic"
                Case RandomParameterType.Uniform
                    Return "Uniform"
                Case RandomParameterType.Random
                    Return "Random"
                Case RandomParameterType.Custom
                    Return "Custom"
                Case Else
                    Throw New Exception("TypeOfRandomParameter")
            End Select
        End Function

        Public Shared Function FromText(ByVal str As String) As RandomParameterType
            Select Case str
                Case "NetworkDefault"
                    Return RandomParameterType.NetworkDefault
                Case "Automatic"
                    Return RandomParameterType.Automatic
                Case "Uniform"
                    Return RandomParameterType.Uniform
                Case "Random"
                    Return RandomParameterType.Random
                Case "Custom"
                    Return RandomParameterType.Custom
                Case Else
                    Throw New Exception("TypeOfRandomParameter")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return ToText(Value)
        End Function

        Protected Overrides Sub WriteValue(ByVal text As String)
            ' Any exception from FromText or from the setter reaches the caller of WriteValue, and
            ' no value is stored in that case.
            Value = FromText(text)
        End Sub
    End Class
End Namespace
