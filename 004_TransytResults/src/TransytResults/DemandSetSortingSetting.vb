' Keeps a demand-set sorting choice as an enum and stores it in an XML child element as "ID" or
' "Name". SortingToText and ParseSorting form the one mapping that XML load/save and the
' ReadValue/WriteValue overrides share. The Value setter checks the member and raises
' DataChangedEvent on a real change. LoadFromXml50 assigns the field directly, so it neither
' validates through the setter nor notifies listeners.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class DemandSetSortingSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' The numbers play no part in the saved text. "ID" and "Name" come only from the Select Case
    ''' tables below.
    ''' </summary>
    Public Enum DemandSetSorting
        ById = 655
        ByName = 656
    End Enum

    Public Delegate Sub DemandSetSortingChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Unknown text, including an empty element, throws and leaves _value as it was.
    ''' </summary>
    Public Sub LoadFromXml50(ByVal node As System.Xml.XmlNode)
        _value = ParseSorting(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    ''' <summary>
    ''' Overwrites the text of an existing child element and does not create one. If
    ''' SelectSingleNode finds nothing, the assignment has no target.
    ''' </summary>
    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = SortingToText(_value)
    End Sub

    Public Shared Function SortingToText(ByVal sorting As DemandSetSorting) As String
        Select Case sorting
            Case DemandSetSorting.ByName
                Return "Name"
            Case DemandSetSorting.ById
                Return "ID"
            Case Else
                Throw New Exception("Analysis/demand set sorting")
        End Select
    End Function
    ''' <summary>
    ''' Must mirror SortingToText exactly. ById becomes "ID" on save and "ID" becomes ById on load,
    ''' so the value survives a round trip.
    ''' </summary>
    Public Shared Function ParseSorting(ByVal text As String) As DemandSetSorting
        Select Case text
            Case "ID"
                Return DemandSetSorting.ById
            Case "Name"
                Return DemandSetSorting.ByName
            Case Else
                Throw New Exception("Analysis/demand set sorting")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As DemandSetSortingChangedHandler

    Private _value As DemandSetSorting

    Public Property Value() As DemandSetSorting
        Get
            Return _value
        End Get
        Set(ByVal newValue As DemandSetSorting)
            If [Enum].IsDefined(GetType(DemandSetSorting), newValue) = False Then Throw New Exception("This in the wrong type!")
            ' Equals compares members, so assigning the current member raises nothing. The event
            ' fires while _value still holds the old member.
            If _value.Equals(newValue) = False Then
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of DemandSetSorting)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    Protected Overrides Function ReadValue() As String
        Return SortingToText(Value)
    End Function

    ''' <summary>
    ''' Goes through the Value setter, so text set this way raises DataChangedEvent, unlike
    ''' LoadFromXml50.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseSorting(text)
    End Sub
End Class
End Namespace
