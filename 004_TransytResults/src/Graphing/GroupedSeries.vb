' Series of grouped points for bar and line graphs, with a colour used for its legend entry. Its
' items are GroupedPoint objects, and it can list the distinct groups they belong to.
Imports Framework.GenericClasses.Geometry
Imports Legends
Imports App.Utilities

Namespace Graphing
Friend Class GroupedSeries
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

    Public Sub New(ByVal GraphTypeIn As Choice, ByVal SeriesNameIn As String)
        MyBase.New(GraphTypeIn, SeriesNameIn)
    End Sub

    ''' <summary>
    ''' Adds one legend entry with the series name and point colour, letting the legend enforce
    ''' unique names when asked.
    ''' </summary>
    Public Overrides Sub Write(ByVal legendIn As Legend, Optional ByVal requireUniqueNames As Boolean = True)
        legendIn.Add(SeriesName, New Colour(Me._pointColour), requireUniqueNames)
    End Sub

    ''' <summary>
    ''' Chooses a grouped renderer by graph type and gives it the origin, scale, offset and maximum
    ''' scale. For Line, the bar width is fixed at 1 before drawing.
    ''' </summary>
    Public Overrides Sub Draw(ByVal graphicsIn As Graphics, ByVal originIn As Vector3D, ByVal scaleIn As Vector3D, ByVal offsetIn As Vector3D, ByVal locationIn As Vector3D, ByVal barWidthIn As Double, Optional ByVal maxScaleIn As Vector3D = Nothing)
        Dim renderer As PointRenderer = Nothing
        Select Case GraphType
            Case Choice.Bar
                renderer = New GroupedBarRenderer
                renderer.Origin = originIn
                renderer.Scale = scaleIn
                renderer.Offset = offsetIn
                renderer.MaxScale = maxScaleIn
            Case Choice.Line
                renderer = New GroupLineRenderer
                renderer.Origin = originIn
                renderer.Scale = scaleIn
                renderer.Offset = offsetIn
                renderer.MaxScale = maxScaleIn
                barWidthIn = 1
        End Select
        renderer.Draw(graphicsIn, Me, locationIn, barWidthIn)
    End Sub

    ''' <summary>
    ''' Returns the distinct groups of this series' points, compared and sorted with GraphGroup's
    ''' own equality and ordering. Each item must be a GroupedPoint.
    ''' </summary>
    Public Function GetGroupNames() As List(Of GraphGroup)
        Dim groups As New List(Of GraphGroup)
        For Each point As GroupedPoint In Me.Items
            If Not groups.Contains(point.GraphGroup) Then
                groups.Add(point.GraphGroup)
            End If
        Next
        groups.Sort()
        Return groups
    End Function

End Class
End Namespace
