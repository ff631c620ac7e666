Imports Core
Imports DataTypes
Imports SchemaModel
Imports System.Xml
Namespace TransytResults
''' <summary>
''' Holds one DrivingSide. The XML stores it as the text "Left" or "Right". DataChangedEvent is
''' raised only through Value, never on load.
''' </summary>
Public Class DrivingSideSetting
    Inherits StringNodeBase
    Public Delegate Sub DrivingSideChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)
    ''' DrivingSide enumeration type
    Public Event DataChangedEvent As DrivingSideChangedHandler
    Public Enum DrivingSide
    ''' Property "Left" type DrivingSide
        Left = 0
    ''' Property "Right" type DrivingSide
        Right = 1
    End Enum
    ''' <summary>
    ''' Left is 0, so an instance that has never been loaded or set reads and saves as Left.
    ''' </summary>
    Private _value As DrivingSide
    Public Property Value As DrivingSide
        Get
            Return _value
        End Get
        Set(value As DrivingSide)
            ' An undefined number throws here, before any event or change to the field.
            If Not [Enum].IsDefined(GetType(DrivingSide), value) Then Throw New Exception("This in the wrong type!")
            ' Setting the same side raises nothing. Handlers run before the field is assigned, so
            ' reading Value inside a handler gives the old side.
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of DrivingSide)(_value, value))
            End If
            _value = value
        End Set
    End Property
    Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub
    Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' Sets the private variables to the information contained in the data node. Should be called by data manager!
    ''' <param name="xmlNode"> The node to read the information from.</param>
    Public Sub LoadFromXml17(ByVal xmlNode As XmlNode)
        ' Writes the field directly, so there is no range check and no DataChangedEvent on load.
        ' Text other than the two names throws. A missing child element makes SelectSingleNode
        ' return Nothing, and reading InnerText then throws.
        _value = DrivingSideFromText(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub
    ''' Sets the data node data to the information contained in the class. Should be called by data manager!
    ''' <param name="xmlNode"> The node to set the information to.</param>
    Public Overloads Sub SaveToXml(ByVal xmlNode As XmlNode)
        ' The child element must already exist. This only replaces its text.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = DrivingSideToText(_value)
    End Sub


    ''' Converts enumerated type to a string 
    ''' <param name="side"> Element of the set DrivingSide</param>
    Public Shared Function DrivingSideToText(ByVal side As DrivingSide) As String
        Select Case side
            Case DrivingSide.Left
                Return "Left"
            Case DrivingSide.Right
                Return "Right"
            Case Else
                Throw New Exception("DrivingSide")
        End Select
    End Function
    ''' Converts a string to an element of the enumerated type DrivingSide
    ''' <param name="stringIn"> The string to try to convert to an enum</param>
    Public Shared Function DrivingSideFromText(ByVal stringIn As String) As DrivingSide
        Select Case stringIn
            Case "Left"
                Return DrivingSide.Left
            Case "Right"
                Return DrivingSide.Right
            Case Else
                Throw New Exception("DrivingSide")
        End Select
    End Function
    ''' The string used as the meta type
    Protected Overrides Function ReadValue() As String
        Return DrivingSideToText(Value)
    End Function
    ''' Set the data instance using a string
    Protected Overrides Sub WriteValue(ByVal stringIn As String)
        ' Unlike LoadFromXml17, this goes through Value, so it validates and raises the change
        ' event.
        Value = DrivingSideFromText(stringIn)
    End Sub

End Class
End Namespace
