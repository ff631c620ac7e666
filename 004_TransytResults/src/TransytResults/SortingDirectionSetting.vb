' Keeps an ascending/descending choice as an enum and writes it to an XML child element as
' "Ascending" or "Descending". DirectionToText and ParseDirection are the paired mapping behind
' both the XML load/save and the ReadValue/WriteValue overrides. The Value setter checks the
' member and raises DataChangedEvent on a change. LoadFromXml48 assigns the field directly and
' raises nothing.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class SortingDirectionSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' The numbers are not used for persistence; the text tables below decide the saved form.
    ''' </summary>
    Public Enum SortingDirection
        Ascending = 650
        Descending = 651
    End Enum

    Public Delegate Sub SortingDirectionChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' The child element named by _schemaNode must exist and hold one of the two words; other text
    ''' throws before _value changes.
    ''' </summary>
    Public Sub LoadFromXml48(ByVal node As System.Xml.XmlNode)
        _value = ParseDirection(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = DirectionToText(_value)
    End Sub

    ''' <summary>
    ''' Here the saved text matches the member names. Any change in one table still needs the
    ''' matching change in ParseDirection.
    ''' </summary>
    Public Shared Function DirectionToText(ByVal direction As SortingDirection) As String
        Select Case direction
            Case SortingDirection.Descending
                Return "Descending"
            Case SortingDirection.Ascending
                Return "Ascending"
            Case Else
                Throw New Exception("SortingDirection")
        End Select
    End Function
    Public Shared Function ParseDirection(ByVal text As String) As SortingDirection
        Select Case text
            Case "Ascending"
                Return SortingDirection.Ascending
            Case "Descending"
                Return SortingDirection.Descending
            Case Else
                Throw New Exception("SortingDirection")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As SortingDirectionChangedHandler

    Private _value As SortingDirection

    Public Property Value() As SortingDirection
        Get
            Return _value
        End Get
        Set(ByVal newValue As SortingDirection)
            ' Guards against undefined integers cast to SortingDirection, which would otherwise
            ' throw only later, in DirectionToText.
            If [Enum].IsDefined(GetType(SortingDirection), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                ' Raised before the field is updated, so Value inside a handler still reads the
                ' old direction.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of SortingDirection)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    Protected Overrides Function ReadValue() As String
        Return DirectionToText(Value)
    End Function

    ''' <summary>
    ''' Text set through the base class goes through the setter and so notifies listeners, unlike
    ''' LoadFromXml48.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseDirection(text)
    End Sub
End Class
End Namespace
