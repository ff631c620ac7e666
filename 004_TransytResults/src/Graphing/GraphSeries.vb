' Keeps an ordered collection of graph points together with the x and y extents of the points
' counted so far, for subclasses that draw and describe a series. Points enter through Add, which
' marks the collection unsorted and widens the extents. Reading Items sorts the points by X1 on
' demand. Until the first counted point arrives, the extents stay at their defaults of 0 to 10 on
' both axes.
Imports Framework.GenericClasses.Geometry
Imports System.ComponentModel
Imports App.Utilities
Imports Legends

Namespace Graphing
Public MustInherit Class GraphSeries

    Private _points As List(Of GraphPoint) = New List(Of GraphPoint)
    ''' <summary>
    ''' These are the default extents used until a point is counted. Add changes these vectors in
    ''' place, and Min and Max hand out the same objects.
    ''' </summary>
    Private _max As Vector3D = New Vector3D(10.0, 10.0)
    Private _min As Vector3D = New Vector3D(0.0, 0.0)
    Private _hasExtents As Boolean = False
    Private _graphType As Choice
    Private _seriesName As String
    Private _isSorted As Boolean = False
    Private _includeInvalidPoints As Boolean = False

    Public Sub New(ByVal GraphTypeIn As Choice, ByVal SeriesNameIn As String)
        MyBase.New()
        ' A Nothing name also compares equal to an empty string here, so both become a single
        ' space.
        If SeriesNameIn = "" Then
            SeriesNameIn = " "
        End If
        Me._seriesName = SeriesNameIn
        Me._graphType = GraphTypeIn
    End Sub

    Public MustOverride Sub Write(ByVal legend As Legend, Optional ByVal includeSeries As Boolean = True)
    Public MustOverride Sub Draw(ByVal graphics As System.Drawing.Graphics, ByVal origin As Vector3D, ByVal scale As Vector3D, ByVal offset As Vector3D, ByVal maxScale As Vector3D, ByVal width As Double, Optional ByVal position As Vector3D = Nothing)

    ''' <summary>
    ''' Copies into a ScatterSeries with the same type and name. The point objects themselves are
    ''' shared, and the extents are rebuilt by adding each point again. Every point must be a
    ''' DataPoint for the loop conversion to succeed.
    ''' </summary>
    Public ReadOnly Property clone As GraphSeries
        Get

            Dim copy As ScatterSeries = New ScatterSeries(Me._graphType, Me._seriesName)
            For Each item As DataPoint In Me._points
                copy.Add(item)
            Next
            Return copy
        End Get
    End Property

    Public ReadOnly Property Min As Vector3D
        Get
            Return Me._min
        End Get
    End Property

    Public ReadOnly Property Max As Vector3D
        Get
            Return Me._max
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal list itself, so points added through it bypass Add; they neither update
    ''' the extents nor mark the list unsorted.
    ''' </summary>
    Public ReadOnly Property Items As ICollection(Of GraphPoint)
        Get
            Dim flag As Boolean = Not Me._isSorted
            If flag Then
                ' List.Sort is not stable, so points with equal X1 may change their relative
                ' order.
                Me._points.Sort()
                Me._isSorted = True
            End If
            Return Me._points
        End Get
    End Property

    Public ReadOnly Property GraphType As Choice
        Get
            Return Me._graphType
        End Get
    End Property

    Public ReadOnly Property SeriesName As String
        Get
            Return Me._seriesName
        End Get
    End Property

    Public ReadOnly Property ContainsValidPoints As Boolean
        Get
            ' Goes through Items, so this also sorts the points; an empty series gives False.
            For Each item In Me.Items
                If item.ValidPoint Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only affects points added after it is set; extents already gathered are not recomputed.
    ''' </summary>
    Public Property IncludeInvalidPointsInCalculation As Boolean
        Get
            Return Me._includeInvalidPoints
        End Get
        Set(value As Boolean)
            Me._includeInvalidPoints = value
        End Set
    End Property

    Public Overloads Sub Add(ByVal item As GraphPoint)
        Me._points.Add(item)
        Me._isSorted = False
        ' Invalid points are always stored but widen the extents only when the flag allows. The
        ' first counted point replaces the default extents outright, and later ones only extend
        ' them. Example: a first point (2, 5) to (8, 1) sets min (2, 1) and max (8, 5), and a
        ' later single point (10, 3) moves max.x to 10 and leaves the rest.
        If item.ValidPoint OrElse Me.IncludeInvalidPointsInCalculation Then
            ' X2 and Y2 are read only when Point2 exists, since reading them otherwise would
            ' throw.
            If item.Point2 IsNot Nothing Then
                If Me._hasExtents = False Then
                    Me._max.x = Math.Max(item.X1, item.X2)
                Else
                    Me._max.x = Math.Max(Me._max.x, item.X1)
                    Me._max.x = Math.Max(Me._max.x, item.X2)
                End If
            ElseIf Me._hasExtents = False Then
                Me._max.x = item.X1
            ElseIf item.X1 > Me._max.x Then
                Me._max.x = item.X1
            End If
            If item.Point2 IsNot Nothing Then
                If Me._hasExtents = False Then
                    Me._min.x = Math.Min(item.X1, item.X2)
                Else
                    Me._min.x = Math.Min(Me._min.x, item.X1)
                    Me._min.x = Math.Min(Me._min.x, item.X2)
                End If
            ElseIf Me._hasExtents = False Then
                Me._min.x = item.X1
            ElseIf item.X1 < Me._min.x Then
                Me._min.x = item.X1
            End If
            If item.Point2 IsNot Nothing Then
                If Me._hasExtents = False Then
                    Me._max.y = Math.Max(item.Y1, item.Y2)
                Else
                    Me._max.y = Math.Max(Me._max.y, item.Y1)
                    Me._max.y = Math.Max(Me._max.y, item.Y2)
                End If
            ElseIf Me._hasExtents = False Then
                Me._max.y = item.Y1
            ElseIf item.Y1 > Me._max.y Then
                Me._max.y = item.Y1
            End If
            If item.Point2 IsNot Nothing Then
                If Me._hasExtents = False Then
                    Me._min.y = Math.Min(item.Y1, item.Y2)
                Else
                    Me._min.y = Math.Min(Me._min.y, item.Y1)
                    Me._min.y = Math.Min(Me._min.y, item.Y2)
                End If
            ElseIf Me._hasExtents = False Then
                Me._min.y = item.Y1
            ElseIf item.Y1 < Me._min.y Then
                Me._min.y = item.Y1
            End If
            If Me._hasExtents = False Then
                Me._hasExtents = True
            End If
        End If
    End Sub

    Public Overloads Overridable Sub Add(ByVal Vector1 As Vector3D, ByVal Vector2 As Vector3D, ByVal displayXin As String, ByVal displayYin As String, Optional ByVal ValidPoint As Boolean = True, Optional ByVal Colour As Colour = Nothing, Optional ByVal Optional3 As String = "")
        Me.Add(New DataPoint(Vector1, Vector2, displayXin, displayYin, ValidPoint, Colour))
    End Sub

    Public Overloads Overridable Sub Add(ByVal Vector1 As Vector3D, ByVal displayXin As String, ByVal displayYin As String, Optional ByVal ValidPoint As Boolean = True, Optional ByVal Colour As Colour = Nothing)
        Me.Add(New DataPoint(Vector1, displayXin, displayYin, ValidPoint, Colour))
    End Sub

    ''' <summary>
    ''' Built from Items, so the list is in X1 order and holds the series' own point objects. Any
    ''' point that is not a DataPoint makes the conversion throw.
    ''' </summary>
    Public Function ToBindingList() As BindingList(Of DataPoint)
        Dim result As BindingList(Of DataPoint) = New BindingList(Of DataPoint)()
        For Each item In Me.Items
            result.Add(DirectCast(item, DataPoint))
        Next
        Return result
    End Function

End Class
End Namespace
