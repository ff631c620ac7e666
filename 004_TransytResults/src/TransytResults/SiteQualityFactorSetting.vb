' Holds a site quality factor, from not applicable through poor and average to good, on a
' schema-bound string node and converts it between enum and XML text. The shared ParseValue and
' FormatValue do every conversion, for the XML methods and the ReadValue and WriteValue overrides
' alike. The Value setter validates and raises DataChangedEvent; LoadFromXml34 does neither.
Namespace TransytResults
Public Class SiteQualityFactorSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As SiteQualityChangedHandler

#End Region 'Events

#Region "Properties"

    Private _value As SiteQualityFactor
    Public Property Value As SiteQualityFactor
        Get
            Return _value
        End Get
        Set(ByVal value As SiteQualityFactor)
            ' Rejects integers cast into the enum other than 123 to 126.
            If Not [Enum].IsDefined(GetType(SiteQualityFactor), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of SiteQualityFactor)(_value, value))
            End If
            ' Assigned after the event, so handlers still read the previous factor through Value.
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

    Public Sub LoadFromXml34(ByVal xmlNode As Xml.XmlNode)
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        ' Overwrites the existing child's text; a default 0 field throws in FormatValue before
        ' anything is written.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    Public Shared Function FormatValue(value As SiteQualityFactor) As String
        Select Case value
            Case SiteQualityFactor.NotApplicable
                ' Stored text uses "N/A" and spaced words rather than member names, so
                ' Enum.ToString output would not round-trip through ParseValue.
                Return "N/A"
            Case SiteQualityFactor.DefinitelyPoor
                Return "Definitely Poor"
            Case SiteQualityFactor.Average
                Return "Average"
            Case SiteQualityFactor.ClearlyGood
                Return "Clearly Good"
            Case Else
                Throw New Exception("SiteQualityFactor")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As SiteQualityFactor
        Select Case enumString
            ' Example: "Definitely Poor" returns 124, while "DefinitelyPoor" without the space
            ' matches nothing and throws.
            Case "N/A"
                Return SiteQualityFactor.NotApplicable
            Case "Definitely Poor"
                Return SiteQualityFactor.DefinitelyPoor
            Case "Average"
                Return SiteQualityFactor.Average
            Case "Clearly Good"
                Return SiteQualityFactor.ClearlyGood
            Case Else
                Throw New Exception("SiteQualityFactor")
        End Select
    End Function

#End Region 'General Methods

#Region "Overrides"

    Protected Overrides Function ReadValue() As String
        Return FormatValue(Me.Value)
    End Function

    Protected Overrides Sub WriteValue(ByVal value As String)
        ' Parses before assigning, so unknown text throws and leaves the current factor and
        ' listeners untouched.
        Me.Value = ParseValue(value)
    End Sub

#End Region 'Overrides

    Public Delegate Sub SiteQualityChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum SiteQualityFactor As Integer
        NotApplicable = 123
        DefinitelyPoor = 124
        Average = 125
        ClearlyGood = 126
    End Enum

End Class
End Namespace
