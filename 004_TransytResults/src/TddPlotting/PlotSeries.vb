Imports Framework.GenericClasses.Geometry
Imports Legends

Namespace TddPlotting
''' <summary>
''' The bands of one layer of the time-distance diagram. Each ColouredQuad is drawn in its own
''' colour, or in PointColour when it has none, and repeated one cycle to the left where it runs
''' past the right edge of the cycle.
''' </summary>
Class PlotSeries
    Inherits Graphing.GraphSeries

    Private _pointColour As Color = Color.FromArgb(125, 165, 200)

    Public Property PointColour As Color
        Get
            Return _pointColour
        End Get
        Set(ByVal value As Color)
            _pointColour = value
        End Set
    End Property

    Public Sub New()
        MyBase.New(Graphing.Choice.Line, "")
    End Sub

    ''' <summary>
    ''' Adds every quad of the array.
    ''' </summary>
    Public Sub AddQuads(ByVal quads As IEnumerable(Of ColouredQuad))
        For Each quad As ColouredQuad In quads
            Add(quad)
        Next
    End Sub

    ''' <summary>
    ''' The bands have no key entry.
    ''' </summary>
    Public Overrides Sub Write(ByVal legend As Legend, Optional ByVal includeSeries As Boolean = True)
    End Sub

    ''' <summary>
    ''' cycleStart is where the cycle drawn starts and maxScale where it ends, both in graph units;
    ''' offset is in pixels.
    ''' </summary>
    Public Overrides Sub Draw(ByVal graphics As System.Drawing.Graphics, ByVal origin As Vector3D, ByVal scale As Vector3D, ByVal offset As Vector3D, ByVal cycleStart As Vector3D, ByVal width As Double, Optional ByVal maxScale As Vector3D = Nothing)
        Dim renderer As New TddListRenderer
        renderer.Origin = origin
        renderer.Scale = scale
        renderer.Offset = offset
        renderer.MaxScale = maxScale
        renderer.Draw(graphics, Me, cycleStart, width)
    End Sub

End Class
End Namespace
