' Keeps a delay-units choice as an enum and converts it to and from the text "perMin" or "perHour"
' held in an XML child element. UnitsToText and ParseUnits are the only mapping, and both the XML
' load/save pair and the ReadValue/WriteValue overrides use it, so every path writes the same
' spelling. The Value setter validates the member and raises DataChangedEvent when the value
' changes. LoadFromXml47 writes the field directly, so loading fires no event.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class DelayUnitsSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' The text mapping never reads these numbers; only the member decides the saved text. A new
    ''' member needs a case in both UnitsToText and ParseUnits, or it throws on save.
    ''' </summary>
    Public Enum DelayUnits
        PerMinute = 648
        PerHour = 649
    End Enum

    Public Delegate Sub DelayUnitsChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Reads the InnerText of the child element named by the inherited _schemaNode. Text other than
    ''' the two listed spellings throws before _value is touched.
    ''' </summary>
    Public Sub LoadFromXml47(ByVal node As System.Xml.XmlNode)
        _value = ParseUnits(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = UnitsToText(_value)
    End Sub

    Public Shared Function UnitsToText(ByVal units As DelayUnits) As String
        Select Case units
            Case DelayUnits.PerHour
                Return "perHour"
            Case DelayUnits.PerMinute
                Return "perMin"
            Case Else
                Throw New Exception("RateOfDelayUnits")
        End Select
    End Function
    Public Shared Function ParseUnits(ByVal text As String) As DelayUnits
        Select Case text
            Case "perMin"
                Return DelayUnits.PerMinute
            Case "perHour"
                Return DelayUnits.PerHour
            Case Else
                Throw New Exception("RateOfDelayUnits")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As DelayUnitsChangedHandler

    ''' <summary>
    ''' Starts at 0, which is not a member, so ReadValue and SaveToXml throw until a load or a Value
    ''' assignment has run.
    ''' </summary>
    Private _value As DelayUnits

    Public Property Value() As DelayUnits
        Get
            Return _value
        End Get
        Set(ByVal newValue As DelayUnits)
            ' Rejects integers cast to the enum that match no member, for example CType(650,
            ' DelayUnits).
            If [Enum].IsDefined(GetType(DelayUnits), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                ' Handlers run before the assignment below, so reading Value inside a handler
                ' still gives the old member; the new one is in the ValueChange args.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of DelayUnits)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    Protected Overrides Function ReadValue() As String
        Return UnitsToText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseUnits(text)
    End Sub
End Class
End Namespace
