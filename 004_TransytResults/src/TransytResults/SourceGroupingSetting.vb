' Keeps a source-grouping mode, "Normal" or "By Parent Link", as an enum stored in an XML child
' element. GroupingToText and ParseGrouping are the paired mapping used by the XML load/save and
' the ReadValue/WriteValue overrides. Setting Value validates the member and raises
' DataChangedEvent on a change. LoadFromXml52 assigns silently.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace TransytResults
Public Class SourceGroupingSetting
    Inherits StringNodeBase

    ''' <summary>
    ''' Saved text comes from the tables below; ByParentLink is written with spaces as "By Parent
    ''' Link".
    ''' </summary>
    Public Enum SourceGrouping
        Normal = 661
        ByParentLink = 662
    End Enum

    Public Delegate Sub SourceGroupingChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

    ''' <summary>
    ''' Throws on any text other than the two phrases; the field keeps its previous member.
    ''' </summary>
    Public Sub LoadFromXml52(ByVal node As System.Xml.XmlNode)
        _value = ParseGrouping(node.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal node As System.Xml.XmlNode)
        node.SelectSingleNode(_schemaNode.Name).InnerText = GroupingToText(_value)
    End Sub

    ''' <summary>
    ''' These shared functions have the same names as those in LinkGroupingSetting but take and
    ''' return SourceGrouping, so callers outside the class must qualify them with this class.
    ''' </summary>
    Public Shared Function GroupingToText(ByVal grouping As SourceGrouping) As String
        Select Case grouping
            Case SourceGrouping.ByParentLink
                Return "By Parent Link"
            Case SourceGrouping.Normal
                Return "Normal"
            Case Else
                Throw New Exception("SourceGrouping")
        End Select
    End Function

    ''' <summary>
    ''' "Normal" also appears in LinkGroupingSetting, but here it maps only to
    ''' SourceGrouping.Normal.
    ''' </summary>
    Public Shared Function ParseGrouping(ByVal text As String) As SourceGrouping
        Select Case text
            Case "Normal"
                Return SourceGrouping.Normal
            Case "By Parent Link"
                Return SourceGrouping.ByParentLink
            Case Else
                Throw New Exception("SourceGrouping")
        End Select
    End Function

#Region " Value Property "
    Public Event DataChangedEvent As SourceGroupingChangedHandler

    Private _value As SourceGrouping

    Public Property Value() As SourceGrouping
        Get
            Return _value
        End Get
        Set(ByVal newValue As SourceGrouping)
            If [Enum].IsDefined(GetType(SourceGrouping), newValue) = False Then Throw New Exception("This in the wrong type!")
            If _value.Equals(newValue) = False Then
                ' Fires before the assignment, so Value inside a handler still holds the old
                ' member.
                RaiseEvent DataChangedEvent(Me, New ValueChange(Of SourceGrouping)(_value, newValue))
            End If
            _value = newValue
        End Set
    End Property
#End Region

    Protected Overrides Function ReadValue() As String
        Return GroupingToText(Value)
    End Function

    ''' <summary>
    ''' Goes through the setter, so validation and the change event apply, unlike LoadFromXml52.
    ''' </summary>
    Protected Overrides Sub WriteValue(ByVal text As String)
        Value = ParseGrouping(text)
    End Sub
End Class
End Namespace
