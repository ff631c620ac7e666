' Holds one of three pedestrian crossing styles as a string node bound to a schema element and
' maps it to and from XML text. ParseValue and FormatValue are inverse lookups, used by the
' explicit LoadFromXml39 and SaveToXml methods and by the ReadValue and WriteValue overrides.
' Changes made through Value are checked against the enum and reported by DataChangedEvent before
' the field updates.
Namespace TransytResults
Public Class PedestrianCrossingSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As PedestrianCrossingChangedHandler

#End Region 'Events

#Region "Properties"

    Private _value As PedestrianCrossingStyle
    Public Property Value As PedestrianCrossingStyle
        Get
            Return _value
        End Get
        Set(ByVal value As PedestrianCrossingStyle)
            ' Guards against integers cast into the enum; only 175, 176 and 177 pass.
            If Not [Enum].IsDefined(GetType(PedestrianCrossingStyle), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            ' Compares the enum values with Equals, so the event fires only when the stored number
            ' actually differs.
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of PedestrianCrossingStyle)(_value, value))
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

    Public Sub LoadFromXml39(ByVal xmlNode As Xml.XmlNode)
        ' Loads text from the child named by the schema node. A missing child makes this throw,
        ' and a successful load raises no event.
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        ' Needs the child element to exist already and the field to hold a defined style, or it
        ' throws.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    Public Shared Function FormatValue(value As PedestrianCrossingStyle) As String
        Select Case value
            Case PedestrianCrossingStyle.PavementToPavement
                Return "PavementToPavement"
            Case PedestrianCrossingStyle.PavementToIsland
                Return "PavementToIsland"
            Case PedestrianCrossingStyle.IslandToPavement
                Return "IslandToPavement"
            Case Else
                Throw New Exception("PedestrianCrossingStyle")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As PedestrianCrossingStyle
        ' Trace: "PavementToIsland" returns 176; any other string, including empty text, throws.
        Select Case enumString
            Case "PavementToPavement"
                Return PedestrianCrossingStyle.PavementToPavement
            Case "PavementToIsland"
                Return PedestrianCrossingStyle.PavementToIsland
            Case "IslandToPavement"
                Return PedestrianCrossingStyle.IslandToPavement
            Case Else
                Throw New Exception("PedestrianCrossingStyle")
        End Select
    End Function

#End Region 'General Methods

#Region "Overrides"

    Protected Overrides Function ReadValue() As String
        Return FormatValue(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal value As String)
        Me.Value = ParseValue(value)
    End Sub

#End Region 'Overrides

    Public Delegate Sub PedestrianCrossingChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum PedestrianCrossingStyle As Integer
        PavementToPavement = 175
        PavementToIsland = 176
        IslandToPavement = 177
    End Enum

End Class
End Namespace
