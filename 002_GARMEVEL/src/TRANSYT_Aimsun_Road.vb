''' <summary>
''' A road of the network overlay, drawn as a strip of the given width along its points.
''' </summary>
Public Class TRANSYT_Aimsun_Road

    Private _width As Double
    Private _points As List(Of TRANSYT_Aimsun_Vector)
    Public ReadOnly Property width As Double
        Get
            Return _width
        End Get
    End Property
    Public ReadOnly Property points As IList(Of TRANSYT_Aimsun_Vector)
        Get
            Return _points
        End Get
    End Property

    Public Sub New(width_in As Double, points_in As List(Of TRANSYT_Aimsun_Vector))
        _width = width_in
        _points = points_in
    End Sub
End Class
