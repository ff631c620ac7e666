' Keeps a two-state flag saying whether vehicles in service are included, saved in XML as
' "Included" or "Not-Included". LoadValue and SaveValue copy raw text to and from the schema-named
' child element. WriteValue and the Value setter add the IsDefined check and DataChangedEvent.
Imports System.Xml
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
    Public Class VehicleInServiceInclusionSetting
        Inherits StringNodeBase

        Public Enum InclusionState As Integer
            ''' <summary>
            ''' The codes are &amp;H58 and &amp;H59 and neither is zero, so the field's default is
            ''' neither state and must be set or loaded before it can be saved.
            ''' </summary>
            Included = &H58
            NotIncluded = &H59
        End Enum

        Public Delegate Sub InclusionChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Private mValue As InclusionState

        Public Event DataChangedEvent As InclusionChangedHandler

        Public Property Value As InclusionState
            Get
                Return mValue
            End Get
            Set(ByVal value As InclusionState)
                If Not [Enum].IsDefined(GetType(InclusionState), value) Then
                    Throw New Exception("This in the wrong type!")
                End If
                If Not mValue.Equals(value) Then
                    ' Passing Included when the field already holds Included raises nothing.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of InclusionState)(mValue, value))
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

        Public Shared Function ToText(ByVal metaEnum As InclusionState) As String
            Select Case metaEnum
                Case InclusionState.Included
                    Return "Included"
                Case InclusionState.NotIncluded
                    ' The stored text has a hyphen that the member name lacks.
                    ' NotIncluded.ToString() gives "NotIncluded", which FromText rejects, so
                    ' always convert with ToText and FromText.
                    Return "Not-Included"
                Case Else
                    Throw New Exception("Vehicle-in-Service")
            End Select
        End Function

        Public Shared Function FromText(ByVal str As String) As InclusionState
            Select Case str
                Case "Included"
                    Return InclusionState.Included
                ' Matches the hyphenated form only, so an element holding "NotIncluded" throws.
                Case "Not-Included"
                    Return InclusionState.NotIncluded
                Case Else
                    Throw New Exception("Vehicle-in-Service")
            End Select
        End Function

        Protected Overrides Function ReadValue() As String
            Return ToText(Value)
        End Function

        Protected Overrides Sub WriteValue(ByVal text As String)
            Value = FromText(text)
        End Sub
    End Class
End Namespace
