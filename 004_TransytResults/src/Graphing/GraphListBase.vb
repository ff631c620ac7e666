' Abstract holder for a graph's series, which subclasses add to through the protected list. It
' works out the overall data range across the series and rebuilds a legend from them on request,
' passing on whether legend names must be unique.
Imports Framework.GenericClasses.Geometry
Imports Legends

Namespace Graphing
Public MustInherit Class GraphListBase
    Protected _seriesList As New List(Of GraphSeries)
    Private _legend As New Legend
    Private _requireUniqueNames As Boolean = True

    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Returns the smallest X and Y over series that have valid points or are set to count invalid
    ''' ones; the large starting values are replaced by the first such series. An empty list, or a
    ''' Nothing first entry, gives (0, 0). If no series qualifies, the result is Nothing.
    ''' </summary>
    Public ReadOnly Property Min As Vector3D
        Get
            Dim found As Boolean = False
            Dim minimum As Vector3D
            If Me._seriesList.Count = 0 OrElse Me._seriesList(0) Is Nothing Then
                Return New Vector3D(0, 0)
            Else
                minimum = New Vector3D(99999999.0, 9999999999.0)
                For Each series As GraphSeries In Me.Items
                    If series.ContainsValidPoints OrElse series.IncludeInvalidPointsInCalculation Then
                        found = True
                        If series.Min.x < minimum.x Then minimum.x = series.Min.x
                        If series.Min.y < minimum.y Then minimum.y = series.Min.y
                    End If
                Next
                If found Then
                    Return minimum
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirrors Min: the largest X and Y over qualifying series, (10, 10) for an empty list, and
    ''' Nothing when no series qualifies.
    ''' </summary>
    Public ReadOnly Property Max As Vector3D
        Get
            Dim found As Boolean = False
            Dim maximum As Vector3D
            If Me._seriesList.Count = 0 OrElse Me._seriesList(0) Is Nothing Then
                Return New Vector3D(10, 10)
            Else
                maximum = New Vector3D(-99999999.0, -9999999999.0)
                For Each series As GraphSeries In Me.Items
                    If series.ContainsValidPoints OrElse series.IncludeInvalidPointsInCalculation Then
                        found = True
                        If series.Max.x > maximum.x Then maximum.x = series.Max.x
                        If series.Max.y > maximum.y Then maximum.y = series.Max.y
                    End If
                Next
                If found Then
                    Return maximum
                Else
                    Return Nothing
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property Items As ICollection(Of GraphSeries)
        Get
            Return Me._seriesList
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As GraphSeries
        Get
            Return Me._seriesList(index)
        End Get
    End Property

    ''' <summary>
    ''' Clears and refills the same Legend object on each read, so a reference kept from an earlier
    ''' read changes the next time Key is read.
    ''' </summary>
    Public ReadOnly Property Key As Legend
        Get
            Me._legend.Items.Clear()
            For Each series As GraphSeries In Me.Items
                series.Write(Me._legend, Me._requireUniqueNames)
            Next
            Return Me._legend
        End Get
    End Property

    Public Property RequireUniqueNames As Boolean
        Get
            Return Me._requireUniqueNames
        End Get
        Set(ByVal value As Boolean)
            Me._requireUniqueNames = value
        End Set
    End Property

End Class
End Namespace
