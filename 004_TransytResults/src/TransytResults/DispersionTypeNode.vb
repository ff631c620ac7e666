' Keeps a dispersion type as one of three enum values and converts it to and from the text of the
' child XML element named by the schema node. The paired Format and Parse functions map the names
' NetworkDefault, Custom and None, and are used by both the XML methods and ReadValue/WriteValue.
' LoadFromXml30 stores the parsed value directly, skipping validation and DataChangedEvent.
' WriteValue routes through the Value setter, which does both.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class DispersionTypeNode
    Inherits StringNodeBase

    Private _value As DispersionKind = DispersionKind.NetworkDefault

    ''' <summary>
    ''' Occurs if one of the data values belonging to this element change
    ''' </summary>
    Public Event DataChangedEvent As DispersionChangedHandler

    Public Property Value As DispersionKind
        Get
            Return _value
        End Get
        Set(newValue As DispersionKind)
            If Not [Enum].IsDefined(GetType(DispersionKind), newValue) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(newValue) Then
                ' Since the field starts at NetworkDefault, assigning NetworkDefault to a new node
                ' raises nothing, while assigning Custom raises a change from 107 to 108. Handlers
                ' run before the store and still read the old Value.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of DispersionKind)(_value, newValue))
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

    Public Sub LoadFromXml30(xmlNode As XmlNode)
        _value = ParseDispersionKind(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(xmlNode As XmlNode)
        ' Throws if the child element is absent, because SelectSingleNode then returns Nothing.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatDispersionKind(_value)
    End Sub

    Public Shared Function FormatDispersionKind(enumValueIn As DispersionKind) As String
        Select Case enumValueIn
            Case DispersionKind.NetworkDefault
                Return "NetworkDefault"
            Case DispersionKind.Custom
                Return "Custom"
            Case DispersionKind.None
                Return "None"
            Case Else
                Throw New Exception("Dispersion type for Normal Traffic")
        End Select
    End Function

    Public Shared Function ParseDispersionKind(stringValueIn As String) As DispersionKind
        Select Case stringValueIn
            Case "NetworkDefault"
                Return DispersionKind.NetworkDefault
            Case "Custom"
                Return DispersionKind.Custom
            Case "None"
                Return DispersionKind.None
            Case Else
                Throw New Exception("Dispersion type for Normal Traffic")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatDispersionKind(Value)
    End Function

    Protected Overrides Sub WriteValue(valueIn As String)
        ' A failed parse throws before the setter runs, so the field and listeners are untouched.
        Value = ParseDispersionKind(valueIn)
    End Sub

    Public Delegate Sub DispersionChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    ''' <summary>
    ''' The member None is 109, not 0. The field starts as NetworkDefault, since 0 names no member
    ''' and makes Format throw.
    ''' </summary>
    Public Enum DispersionKind As Integer
        NetworkDefault = 107
        Custom = 108
        None = 109
    End Enum

End Class
End Namespace
