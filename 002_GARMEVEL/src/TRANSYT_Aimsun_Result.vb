''' <summary>
''' One figure of a run: its raw name, the name shown to the user and its value.
''' </summary>
Public Class TRANSYT_Aimsun_Result

    Private _name As String
    Private _display_name As String
    Private _value As Double
    Public ReadOnly Property name As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property display_name As String
        Get
            Return _display_name
        End Get
    End Property
    Public ReadOnly Property value As Double
        Get
            Return _value
        End Get
    End Property

    Public Sub New(name_in As String, display_name_in As String, value_in As Double)
        _name = name_in
        _display_name = display_name_in
        _value = value_in
    End Sub
End Class
