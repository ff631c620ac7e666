' Keeps a link-grouping mode, one of four members, and stores it as a spaced phrase such as "By
' Shared Stopline" in an XML child element. GroupingToText and ParseGrouping are the single paired
' mapping used by the XML methods and by the ReadValue/WriteValue overrides. The Value setter
' validates the member and raises DataChangedEvent only when the member differs. LoadFromXml51
' writes the field directly, so loading is silent.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class LinkGroupingSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' The saved phrases contain spaces, so they cannot be produced by the member names' ToString.
    ''' A fifth member needs a case in both tables.
    ''' </summary>
    Public Enum LinkGrouping
        Normal = 657
        BySharedStopline = 658
        BySignalsNode = 659
        ByTrafficNode = 660
    End Enum

    Public Delegate Sub LinkGroupingChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Throws if the child's text is not one of the four phrases. For example, "BySharedStopline"
    ''' without spaces is rejected.
    ''' </summary>
    Public Sub LoadFromXml51(ByVal node As System.Xml.XmlNode)
        _value = ParseGrouping(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = GroupingToText(_value)
    End Sub

    Public Shared Function GroupingToText(ByVal grouping As LinkGrouping) As String
        Select Case grouping
            Case LinkGrouping.Normal
                Return "Normal"
            Case LinkGrouping.BySharedStopline
                Return "By Shared Stopline"
            Case LinkGrouping.BySignalsNode
                Return "By Signals Node"
            Case LinkGrouping.ByTrafficNode
                Return "By Traffic Node"
            Case Else
                Throw New Exception("LinkGrouping")
        End Select
    End Function
    ''' <summary>
    ''' Inverse of GroupingToText. "By Signals Node" gives BySignalsNode, which is saved back as "By
    ''' Signals Node".
    ''' </summary>
    Public Shared Function ParseGrouping(ByVal text As String) As LinkGrouping
        Select Case text
            Case "Normal"
                Return LinkGrouping.Normal
            Case "By Shared Stopline"
                Return LinkGrouping.BySharedStopline
            Case "By Signals Node"
                Return LinkGrouping.BySignalsNode
            Case "By Traffic Node"
                Return LinkGrouping.ByTrafficNode
            Case Else
                Throw New Exception("LinkGrouping")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As LinkGroupingChangedHandler

    Private _value As LinkGrouping

    Public Property Value() As LinkGrouping
        Get
            Return _value
        End Get
        Set(ByVal newValue As LinkGrouping)
            ' Rejects integers with no matching member before anything is compared or raised.
            If [Enum].IsDefined(GetType(LinkGrouping), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                ' Fires while _value still holds the old member; handlers get old and new values
                ' from the ValueChange args.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of LinkGrouping)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Throws while _value is still the default 0, because 0 is not a member.
    ''' </summary>
    Protected Overrides Function ReadValue() As String
        Return GroupingToText(Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseGrouping(text)
    End Sub
End Class
End Namespace
