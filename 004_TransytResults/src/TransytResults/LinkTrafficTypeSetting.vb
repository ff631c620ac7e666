' Represents a link's traffic type, one of five choices, as a schema-bound string node and
' converts between the enum and its XML text. The XML load and save methods and the ReadValue and
' WriteValue overrides all go through the shared ParseValue and FormatValue, whose strings equal
' the member names. Validation and the DataChangedEvent live in the Value setter alone.
Namespace TransytResults
Public Class LinkTrafficTypeSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As TrafficTypeChangedHandler

#End Region 'Events

#Region "Properties"

    ''' <summary>
    ''' Holds 0 until loaded or assigned, and 0 matches no member, so ReadValue and SaveToXml throw
    ''' in that state.
    ''' </summary>
    Private _value As TrafficType
    Public Property Value As TrafficType
        Get
            Return _value
        End Get
        Set(ByVal value As TrafficType)
            If Not [Enum].IsDefined(GetType(TrafficType), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of TrafficType)(_value, value))
            End If
            ' Stored even when equal to the current value; only the event is skipped then.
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

    Public Sub LoadFromXml35(ByVal xmlNode As Xml.XmlNode)
        ' Writes the field directly, so a load neither checks the value again nor notifies
        ' listeners.
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    ''' <summary>
    ''' Case Else is reached only by undefined integers, such as the default 0, since every defined
    ''' member has a branch.
    ''' </summary>
    Public Shared Function FormatValue(value As TrafficType) As String
        Select Case value
            Case TrafficType.Normal
                Return "Normal"
            Case TrafficType.Bus
                Return "Bus"
            Case TrafficType.Tram
                Return "Tram"
            Case TrafficType.Pedestrian
                Return "Pedestrian"
            Case TrafficType.BySource
                Return "BySource"
            Case Else
                Throw New Exception("TrafficType")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As TrafficType
        ' Example: "Bus" gives 128, and FormatValue(128) gives "Bus" again; unknown text throws.
        Select Case enumString
            Case "Normal"
                Return TrafficType.Normal
            Case "Bus"
                Return TrafficType.Bus
            Case "Tram"
                Return TrafficType.Tram
            Case "Pedestrian"
                Return TrafficType.Pedestrian
            Case "BySource"
                Return TrafficType.BySource
            Case Else
                Throw New Exception("TrafficType")
        End Select
    End Function

#End Region 'General Methods

#Region "Overrides"

    Protected Overrides Function ReadValue() As String
        Return FormatValue(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal value As String)
        ' Routes through Value so that text set via the base class is validated and raises
        ' DataChangedEvent.
        Me.Value = ParseValue(value)
    End Sub

#End Region 'Overrides

    Public Delegate Sub TrafficTypeChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum TrafficType As Integer
        Normal = 127
        Bus = 128
        Tram = 129
        Pedestrian = 130
        BySource = 131
    End Enum

End Class
End Namespace
