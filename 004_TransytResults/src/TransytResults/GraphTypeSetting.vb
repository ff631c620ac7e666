' Stores the graph-type enum as text inside an XML child element and parses it back.
' GraphTypeToText and ParseGraphType are mirror tables that both the XML methods and the
' ReadValue/WriteValue overrides call. Setting Value validates the member and notifies
' DataChangedEvent listeners of a change. LoadFromXml53 bypasses that setter and assigns silently.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
''' <summary>
''' Graph type held as CfpGraphType but stored as "CFP" or "Traffic"; the saved "CFP" is upper case
''' while the member is Cfp.
''' </summary>
Public Class GraphTypeSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' The saved text comes from the Select Case tables, not from these numbers or from ToString.
    ''' ToString gives "Cfp", which ParseGraphType would reject.
    ''' </summary>
    Public Enum CfpGraphType
        Cfp = 663
        Traffic = 664
    End Enum

    Public Delegate Sub GraphTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Throws on any text other than "CFP" or "Traffic"; the field keeps its previous member.
    ''' </summary>
    Public Sub LoadFromXml53(ByVal node As System.Xml.XmlNode)
        _value = ParseGraphType(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = GraphTypeToText(_value)
    End Sub

    ''' <summary>
    ''' Round trip: Cfp becomes "CFP", which ParseGraphType turns back into Cfp. Both tables must
    ''' change together.
    ''' </summary>
    Public Shared Function GraphTypeToText(ByVal graphType As CfpGraphType) As String
        Select Case graphType
            Case CfpGraphType.Traffic
                Return "Traffic"
            Case CfpGraphType.Cfp
                Return "CFP"
            Case Else
                Throw New Exception("GraphType")
        End Select
    End Function
    Public Shared Function ParseGraphType(ByVal text As String) As CfpGraphType
        Select Case text
            Case "CFP"
                Return CfpGraphType.Cfp
            Case "Traffic"
                Return CfpGraphType.Traffic
            Case Else
                Throw New Exception("GraphType")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As GraphTypeChangedHandler

    Private _value As CfpGraphType

    Public Property Value() As CfpGraphType
        Get
            Return _value
        End Get
        Set(ByVal newValue As CfpGraphType)
            ' Blocks casts of undefined integers. Without this check, an undefined member would
            ' pass here and throw only later, in GraphTypeToText, during a save.
            If [Enum].IsDefined(GetType(CfpGraphType), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                ' Raised before _value changes, so Value read inside a handler is still the old
                ' member.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of CfpGraphType)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Reads through the Value property. Before any load or set, _value is 0, which is no member,
    ''' so this throws.
    ''' </summary>
    Protected Overrides Function ReadValue() As String
        Return GraphTypeToText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseGraphType(text)
    End Sub
End Class
End Namespace
