' Keeps a controlling-type choice on a schema-bound string node and converts it between the enum
' and its stored text. ParseValue and FormatValue are the only mapping between the two. The XML
' load and save methods and the ReadValue and WriteValue overrides all use them. Assigning Value
' validates and raises DataChangedEvent, while LoadFromXml40 sets the field directly.
Namespace TransytResults
Public Class ControllingTypeSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As ControllingTypeChangedHandler

#End Region 'Events

#Region "Properties"

    ''' <summary>
    ''' Defaults to 0, which neither member uses, so reading or saving before a load or assignment
    ''' ends in FormatValue's exception.
    ''' </summary>
    Private _value As ControllingType
    Public Property Value As ControllingType
        Get
            Return _value
        End Get
        Set(ByVal value As ControllingType)
            If Not [Enum].IsDefined(GetType(ControllingType), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(value) Then
                ' Raised before the field changes, so a handler reading Value sees the old choice
                ' and finds the new one in the ValueChange. Assigning the same choice raises
                ' nothing.
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of ControllingType)(_value, value))
            End If
            _value = value
        End Set
    End Property

#End Region 'Properties

#Region "Constructor"

    Public Sub New(ByVal parentIn As Core.IModelObject, ByVal schemaNameIn As String)
        MyBase.New(parentIn, schemaNameIn)
    End Sub

    Public Sub New(ByVal parentIn As Core.IModelObject, ByVal schemaIn As SchemaModel.SchemaElement)
        MyBase.New(parentIn, schemaIn)
    End Sub

#End Region 'Constructor

#Region "General Methods"

    Public Sub LoadFromXml40(ByVal xmlNode As Xml.XmlNode)
        ' Skips the setter, so loading raises no event; ParseValue only returns defined members,
        ' so no check is lost.
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    Public Shared Function FormatValue(value As ControllingType) As String
        Select Case value
            Case ControllingType.LinkShare
                Return "LinkShare"
            Case ControllingType.TrafficStream
                Return "TrafficStream"
            Case Else
                Throw New Exception("ControllingType")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As ControllingType
        Select Case enumString
            Case "LinkShare"
                Return ControllingType.LinkShare
            Case "TrafficStream"
                Return ControllingType.TrafficStream
            Case Else
                Throw New Exception("ControllingType")
        End Select
    End Function

#End Region 'General Methods

#Region "Overrides"

    Protected Overrides Function ReadValue() As String
        Return FormatValue(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal value As String)
        ' Goes through the Value setter, so text written here is checked and announced, unlike a
        ' load.
        Me.Value = ParseValue(value)
    End Sub

#End Region 'Overrides

    Public Delegate Sub ControllingTypeChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum ControllingType As Integer
        LinkShare = 178
        TrafficStream = 179
    End Enum

End Class
End Namespace
