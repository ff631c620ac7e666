' Stores a profile type (flat, Gaussian or direct) as a schema-bound string node and converts it
' to and from XML text. ParseValue and FormatValue do the conversion for the XML methods and for
' the ReadValue and WriteValue overrides. The Value setter alone validates and raises
' DataChangedEvent.
Namespace TransytResults
Public Class ProfileTypeSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As ProfileTypeChangedHandler

#End Region 'Events

#Region "Properties"

    ''' <summary>
    ''' Starts at 0, outside 160 to 162, so it must be loaded or set before formatting.
    ''' </summary>
    Private _value As ProfileType
    Public Property Value As ProfileType
        Get
            Return _value
        End Get
        Set(ByVal value As ProfileType)
            If Not [Enum].IsDefined(GetType(ProfileType), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of ProfileType)(_value, value))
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

    Public Sub LoadFromXml36(ByVal xmlNode As Xml.XmlNode)
        ' No event is raised on load because the setter is bypassed; an unrecognised stored string
        ' stops the load with an exception.
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    Public Shared Function FormatValue(value As ProfileType) As String
        Select Case value
            Case ProfileType.Flat
                ' Stored text is upper case and differs from the member names, so Enum.Parse or
                ' ToString cannot stand in for this mapping.
                Return "FLAT"
            Case ProfileType.Gaussian
                Return "GAUSSIAN"
            Case ProfileType.Direct
                Return "DIRECT"
            Case Else
                Throw New Exception("ProfileType")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As ProfileType
        Select Case enumString
            ' "GAUSSIAN" returns 161, which FormatValue turns back into "GAUSSIAN"; text matching
            ' no case throws.
            Case "FLAT"
                Return ProfileType.Flat
            Case "GAUSSIAN"
                Return ProfileType.Gaussian
            Case "DIRECT"
                Return ProfileType.Direct
            Case Else
                Throw New Exception("ProfileType")
        End Select
    End Function

#End Region 'General Methods

#Region "Overrides"

    Protected Overrides Function ReadValue() As String
        Return FormatValue(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal value As String)
        ' Assigns through Value, so text arriving via the base class is validated and announced.
        Me.Value = ParseValue(value)
    End Sub

#End Region 'Overrides

    Public Delegate Sub ProfileTypeChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum ProfileType As Integer
        Flat = 160
        Gaussian = 161
        Direct = 162
    End Enum

End Class
End Namespace
