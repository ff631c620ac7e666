' Keeps a sorting type, one of three members, and stores it as "Numerical", "Alphabetical" or
' "File Order" in an XML child element. SortingTypeToText and ParseSortingType are the one mapping
' shared by the XML methods and the ReadValue/WriteValue overrides. The Value setter validates the
' member, and on a change it updates the field before raising DataChangedEvent. LoadFromXml49
' writes the field without validation or notification.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class SortingTypeSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' FileOrder is saved as "File Order", with a space, so the text comes only from the tables
    ''' below, not from ToString.
    ''' </summary>
    Public Enum SortingType
        Numerical = 652
        Alphabetical = 653
        FileOrder = 654
    End Enum

    Public Delegate Sub SortingTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Unknown text throws and leaves the previous member in place.
    ''' </summary>
    Public Sub LoadFromXml49(ByVal node As System.Xml.XmlNode)
        _value = ParseSortingType(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = SortingTypeToText(_value)
    End Sub

    Public Shared Function SortingTypeToText(ByVal sorting As SortingType) As String
        Select Case sorting
            Case SortingType.Numerical
                Return "Numerical"
            Case SortingType.Alphabetical
                Return "Alphabetical"
            Case SortingType.FileOrder
                Return "File Order"
            Case Else
                Throw New Exception("SortingType")
        End Select
    End Function
    ''' <summary>
    ''' Inverse of SortingTypeToText. "File Order" gives FileOrder, which is saved back as "File
    ''' Order".
    ''' </summary>
    Public Shared Function ParseSortingType(ByVal text As String) As SortingType
        Select Case text
            Case "Numerical"
                Return SortingType.Numerical
            Case "Alphabetical"
                Return SortingType.Alphabetical
            Case "File Order"
                Return SortingType.FileOrder
            Case Else
                Throw New Exception("SortingType")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As SortingTypeChangedHandler

    Private _value As SortingType

    Public Property Value() As SortingType
        Get
            Return _value
        End Get
        Set(ByVal newValue As SortingType)
            ' Rejects integers cast to SortingType that match no member.
            If [Enum].IsDefined(GetType(SortingType), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                ' Unlike the sibling setting classes, the field is updated before the event. A
                ' handler that reads Value sees the new member, and the old one survives only in
                ' oldValue and the args.
                Dim oldValue As SortingType = _value
                _value = newValue
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of SortingType)(oldValue, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Throws until _value holds a member, because the default 0 is not one.
    ''' </summary>
    Protected Overrides Function ReadValue() As String
        Return SortingTypeToText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseSortingType(text)
    End Sub
End Class
End Namespace
