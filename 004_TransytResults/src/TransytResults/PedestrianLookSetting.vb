' Keeps the direction pedestrians look (left, right or both) as a schema-bound string node and
' converts it between enum and XML text. The shared ParseValue and FormatValue are exact inverses
' over the three names. They carry every conversion, whether from the XML methods or the ReadValue
' and WriteValue overrides. Only assignment through Value validates and raises DataChangedEvent.
Namespace TransytResults
Public Class PedestrianLookSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As PedestrianLookChangedHandler

#End Region 'Events

#Region "Properties"

    Private _value As PedestrianLookDirection
    Public Property Value As PedestrianLookDirection
        Get
            Return _value
        End Get
        Set(ByVal value As PedestrianLookDirection)
            If Not [Enum].IsDefined(GetType(PedestrianLookDirection), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(value) Then
                ' Fired while _value still holds the old direction; listeners get both values in
                ' the ValueChange.
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of PedestrianLookDirection)(_value, value))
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

    Public Sub LoadFromXml38(ByVal xmlNode As Xml.XmlNode)
        ' Assigns the field rather than Value, so listeners hear nothing about loaded data.
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    ''' <summary>
    ''' Example: LookLeftAndRight (174) formats as "LookLeftAndRight", while an undefined number
    ''' such as the default 0 throws.
    ''' </summary>
    Public Shared Function FormatValue(value As PedestrianLookDirection) As String
        Select Case value
            Case PedestrianLookDirection.LookLeft
                Return "LookLeft"
            Case PedestrianLookDirection.LookRight
                Return "LookRight"
            Case PedestrianLookDirection.LookLeftAndRight
                Return "LookLeftAndRight"
            Case Else
                Throw New Exception("PedestrianLookDirection")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As PedestrianLookDirection
        ' Whitespace is not trimmed, so " LookLeft" with a leading space throws just like unknown
        ' text.
        Select Case enumString
            Case "LookLeft"
                Return PedestrianLookDirection.LookLeft
            Case "LookRight"
                Return PedestrianLookDirection.LookRight
            Case "LookLeftAndRight"
                Return PedestrianLookDirection.LookLeftAndRight
            Case Else
                Throw New Exception("PedestrianLookDirection")
        End Select
    End Function

#End Region 'General Methods

#Region "Overrides"

    Protected Overrides Function ReadValue() As String
        Return FormatValue(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal value As String)
        ' Parsing first means bad text throws before the setter runs, leaving the value and
        ' listeners untouched.
        Me.Value = ParseValue(value)
    End Sub

#End Region 'Overrides

    ''' <summary>
    ''' Signature for DataChangedEvent handlers: the changed node and its change arguments.
    ''' </summary>
    Public Delegate Sub PedestrianLookChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum PedestrianLookDirection As Integer
        LookLeft = 172
        LookRight = 173
        LookLeftAndRight = 174
    End Enum

End Class
End Namespace
