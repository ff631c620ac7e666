' Series of free X-Y points for scatter graphs, with a colour for its legend entry. GraphFactory
' creates one per Y target and fills it with DataPoint items during the X sweep.
Imports Framework.GenericClasses.Geometry
Imports Legends
Imports App.Utilities

Namespace Graphing
Friend Class ScatterSeries
    Inherits GraphSeries

    Private _pointColour As Color = Color.Red
    Private _invalidPointColour As Color = Color.Pink

    Public Property PointColour As Color
        Get
            Return Me._pointColour
        End Get
        Set(ByVal value As Color)
            Me._pointColour = value
        End Set
    End Property

    Public Property InvalidPointColour As Color
        Get
            Return Me._invalidPointColour
        End Get
        Set(ByVal value As Color)
            Me._invalidPointColour = value
        End Set
    End Property

    Public Sub New(ByVal graphTypeIn As Choice, ByVal seriesNameIn As String)
        MyBase.New(graphTypeIn, seriesNameIn)
    End Sub

    ''' <summary>
    ''' Adds one legend entry with the series name and point colour, letting the legend enforce
    ''' unique names when asked.
    ''' </summary>
    Public Overrides Sub Write(ByVal legendIn As Legend, Optional ByVal requireUniqueNames As Boolean = True)
        legendIn.Add(SeriesName, New Colour(Me._pointColour), requireUniqueNames)
    End Sub

    ''' <summary>
    ''' Uses BarRenderer for Bar and PointLineRenderer for Line. Unlike the grouped series, Line
    ''' passes no maximum scale and keeps the bar width it was given.
    ''' </summary>
    Public Overrides Sub Draw(ByVal graphicsIn As Graphics, ByVal originIn As Vector3D, ByVal scaleIn As Vector3D, ByVal offsetIn As Vector3D, ByVal locationIn As Vector3D, ByVal barWidthIn As Double, Optional ByVal maxScaleIn As Vector3D = Nothing)
        Dim renderer As PointRenderer = Nothing
        Select Case GraphType
            Case Choice.Bar
                renderer = New BarRenderer
                renderer.Origin = originIn
                renderer.Scale = scaleIn
                renderer.Offset = offsetIn
                renderer.MaxScale = maxScaleIn
            Case Choice.Line
                renderer = New PointLineRenderer
                renderer.Origin = originIn
                renderer.Scale = scaleIn
                renderer.Offset = offsetIn
        End Select
        renderer.Draw(graphicsIn, Me, locationIn, barWidthIn)
    End Sub

End Class
End Namespace
