' Keeps a surface condition as an enum value and moves it to and from the text of the child XML
' element named by the schema node. The XML text for NotApplicable is "N/A", not the member name,
' so Format and Parse must change together whenever either mapping changes. LoadFromXml33 fills
' the field without validation or DataChangedEvent. WriteValue instead assigns through the Value
' setter.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

Namespace TransytResults
Public Class SurfaceConditionType
    Inherits StringNodeBase

    ''' <summary>
    ''' Starts at 0, matching neither member, so formatting throws until a value is loaded or set.
    ''' </summary>
    Private _value As SurfaceKind

    ''' <summary>
    ''' Occurs if one of the data values belonging to this element change
    ''' </summary>
    Public Event DataChangedEvent As SurfaceChangedHandler

    Public Property Value As SurfaceKind
        Get
            Return _value
        End Get
        Set(newValue As SurfaceKind)
            If Not [Enum].IsDefined(GetType(SurfaceKind), newValue) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(newValue) Then
                ' Raised before the new value is stored, carrying the old and new values;
                ' assigning the current value raises nothing.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of SurfaceKind)(_value, newValue))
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

    Public Sub LoadFromXml33(xmlNode As XmlNode)
        _value = ParseSurfaceKind(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(xmlNode As XmlNode)
        ' Throws if the child element is missing, since SelectSingleNode then returns Nothing.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatSurfaceKind(_value)
    End Sub

    Public Shared Function FormatSurfaceKind(enumValueIn As SurfaceKind) As String
        Select Case enumValueIn
            Case SurfaceKind.Wet
                Return "Wet"
            Case SurfaceKind.NotApplicable
                Return "N/A"
            Case Else
                Throw New Exception("SurfaceCondition")
        End Select
    End Function

    Public Shared Function ParseSurfaceKind(stringValueIn As String) As SurfaceKind
        Select Case stringValueIn
            Case "Wet"
                Return SurfaceKind.Wet
            ' Example: the text "N/A" gives NotApplicable (122), while "NotApplicable" itself is
            ' rejected.
            Case "N/A"
                Return SurfaceKind.NotApplicable
            Case Else
                Throw New Exception("SurfaceCondition")
        End Select
    End Function

    Protected Overrides Function ReadValue() As String
        Return FormatSurfaceKind(Value)
    End Function

    Protected Overrides Sub WriteValue(valueIn As String)
        Value = ParseSurfaceKind(valueIn)
    End Sub

    Public Delegate Sub SurfaceChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

    Public Enum SurfaceKind As Integer
        Wet = 121
        NotApplicable = 122
    End Enum

End Class
End Namespace
