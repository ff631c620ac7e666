''' <summary>
''' An experiment of the simulation file, named in the handshake and chosen by its id to run.
''' </summary>
Public Class TRANSYT_Aimsun_Experiment

    Private _id As Integer
    Private _name As String
    Public ReadOnly Property id As Integer
        Get
            Return _id
        End Get
    End Property
    Public ReadOnly Property name As String
        Get
            Return _name
        End Get
    End Property

    Public Sub New(id_in As Integer, name_in As String)
        _id = id_in
        _name = name_in
    End Sub

    ''' <summary>
    ''' The experiment list shows each item by this text, so experiment 3 named "AM" shows as "3 - AM".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _id & " - " & _name
    End Function
End Class
