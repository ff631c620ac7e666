' Stores which of three first-vehicle directions applies, as a string node tied to a schema
' element, and translates between enum members and their XML text. The static ParseValue and
' FormatValue pair does every translation, both for the XML methods and for the base-class
' ReadValue and WriteValue overrides. Only the Value setter validates and raises DataChangedEvent.
Namespace TransytResults
Public Class FirstVehicleDirectionSetting
    Inherits DataTypes.StringNodeBase

#Region "Events"

    ''' <summary>
    ''' Fires when the Value has changed.
    ''' </summary>
    Public Event DataChangedEvent As FirstVehicleDirectionChangedHandler

#End Region 'Events

#Region "Properties"

    Private _value As FirstVehicleDirection
    Public Property Value As FirstVehicleDirection
        Get
            Return _value
        End Get
        Set(ByVal value As FirstVehicleDirection)
            ' A cast integer such as 5 still has the enum type, so this rejects anything outside
            ' 169 to 171.
            If Not [Enum].IsDefined(GetType(FirstVehicleDirection), value) Then
                Throw New Exception("This in the wrong type!")
            End If
            If Not _value.Equals(value) Then
                RaiseEvent DataChangedEvent(Me, New Core.ValueChange(Of FirstVehicleDirection)(_value, value))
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

    Public Sub LoadFromXml37(ByVal xmlNode As Xml.XmlNode)
        ' If the schema-named child is absent, SelectSingleNode returns Nothing and reading
        ' InnerText throws a NullReferenceException.
        _value = ParseValue(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)
    End Sub

    Public Overloads Sub SaveToXml(ByVal xmlNode As Xml.XmlNode)
        ' Replaces the text of an existing child only; it creates no element.
        xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = FormatValue(_value)
    End Sub

    Public Shared Function FormatValue(value As FirstVehicleDirection) As String
        Select Case value
            Case FirstVehicleDirection.IntoJunction
                Return "IntoJunction"
            Case FirstVehicleDirection.OutOfJunction
                Return "OutOfJunction"
            Case FirstVehicleDirection.IsolatedCrossing
                Return "IsolatedCrossing"
            Case Else
                Throw New Exception("First Vehicle Direction")
        End Select
    End Function

    Public Shared Function ParseValue(ByVal enumString As String) As FirstVehicleDirection
        ' Text must match exactly: "OutOfJunction" yields 170, which FormatValue turns back into
        ' "OutOfJunction". Nothing, an empty string or padded text falls to Case Else and throws.
        Select Case enumString
            Case "IntoJunction"
                Return FirstVehicleDirection.IntoJunction
            Case "OutOfJunction"
                Return FirstVehicleDirection.OutOfJunction
            Case "IsolatedCrossing"
                Return FirstVehicleDirection.IsolatedCrossing
            Case Else
                Throw New Exception("First Vehicle Direction")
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

    ''' <summary>
    ''' Handlers receive this setting as the node and a ValueChange holding the old and new
    ''' directions.
    ''' </summary>
    Public Delegate Sub FirstVehicleDirectionChangedHandler(item As Core.IHierarchyNode, eventArgs As Core.IDataChangeArgs)

    Public Enum FirstVehicleDirection As Integer
        IntoJunction = 169
        OutOfJunction = 170
        IsolatedCrossing = 171
    End Enum

End Class
End Namespace
