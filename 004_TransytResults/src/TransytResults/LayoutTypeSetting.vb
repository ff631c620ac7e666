' Keeps a report layout choice as an enum and persists it to an XML child element as "OneCol" or
' "2x2". LayoutToText and ParseLayout are the shared mapping for XML load/save and for the string
' overrides required by StringNodeBase. Assigning Value validates the member and raises
' DataChangedEvent on change. LoadFromXml54 sets the field without either step.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class LayoutTypeSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' The stored tokens differ from the member names (TwoByTwo is saved as "2x2"). Only the
    ''' conversion functions may produce or read them.
    ''' </summary>
    Public Enum LayoutType
        OneColumn = 665
        TwoByTwo = 666
    End Enum

    Public Delegate Sub LayoutTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Requires the schema-named child to exist and to hold "OneCol" or "2x2"; anything else
    ''' throws.
    ''' </summary>
    Public Sub LoadFromXml54(ByVal node As System.Xml.XmlNode)
        _value = ParseLayout(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = LayoutToText(_value)
    End Sub

    Public Shared Function LayoutToText(ByVal layout As LayoutType) As String
        Select Case layout
            Case LayoutType.TwoByTwo
                Return "2x2"
            Case LayoutType.OneColumn
                Return "OneCol"
            Case Else
                Throw New Exception("LayoutType")
        End Select
    End Function
    ''' <summary>
    ''' Mirror of LayoutToText. A token added to one table but not the other breaks the round trip.
    ''' </summary>
    Public Shared Function ParseLayout(ByVal text As String) As LayoutType
        Select Case text
            Case "OneCol"
                Return LayoutType.OneColumn
            Case "2x2"
                Return LayoutType.TwoByTwo
            Case Else
                Throw New Exception("LayoutType")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As LayoutTypeChangedHandler

    Private _value As LayoutType

    Public Property Value() As LayoutType
        Get
            Return _value
        End Get
        Set(ByVal newValue As LayoutType)
            ' Stops undefined integers cast to LayoutType; otherwise they would surface only
            ' later, as an exception in LayoutToText.
            If [Enum].IsDefined(GetType(LayoutType), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of LayoutType)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    Protected Overrides Function ReadValue() As String
        Return LayoutToText(Value)
    End Function

    ''' <summary>
    ''' Routes through the setter, so validation and the change event apply here, unlike
    ''' LoadFromXml54.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseLayout(text)
    End Sub
End Class
End Namespace
