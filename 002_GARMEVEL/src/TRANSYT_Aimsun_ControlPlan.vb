''' <summary>
''' A fixed time control plan of the simulation file with the cycle times its junctions run at.
''' The signals of a plan are asked for once per cycle time.
''' </summary>
Public Class TRANSYT_Aimsun_ControlPlan

    Private _id As Integer
    Private _name As String
    Private _cycletimes As List(Of Integer)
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
    Public ReadOnly Property cycletimes As IList(Of Integer)
        Get
            Return _cycletimes
        End Get
    End Property

    Public Sub New(id_in As Integer, name_in As String, cycletimes_in As List(Of Integer))
        _id = id_in
        _name = name_in
        _cycletimes = cycletimes_in
    End Sub

    ''' <summary>
    ''' The control plan list shows each item by this text, so plan 5 named "Peak" shows as "5 - Peak".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _id & " - " & _name
    End Function
End Class
