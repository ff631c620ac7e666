Imports Framework.GenericClasses.Geometry

Namespace TddPlotting
''' <summary>
''' Draws each ColouredQuad of a PlotSeries as a filled band, or as a line when it has only two
''' points. Each one is then repeated leftwards by one cycle width until it reaches the left edge of
''' the plot.
''' </summary>
Class TddListRenderer
    Inherits Graphing.PointRenderer

    Public Overrides Sub Draw(ByVal canvas As Graphics, ByVal series As Graphing.GraphSeries, ByVal graphOffset As Vector3D, ByVal scaleFactor As Double)
        ' Only a PlotSeries can be drawn. Any other series throws before anything is painted.
        If TypeOf series IsNot PlotSeries Then
            Throw New Exception("The Graphlist cannot be converted to the TDDlist")
        End If
        Dim tddList As PlotSeries = CType(series, PlotSeries)
        Dim brush As SolidBrush = Nothing
        ' origStart.x is the right-hand edge of the plotted cycle and offStart.x is where the
        ' offset graph starts. DrawItem uses their difference as the step for each repeat.
        Dim origStart As New Vector3D((Origin + ((MaxScale * New Vector3D(1.0, 1.0)) * Scale)))
        Dim offStart As New Vector3D((Origin + ((graphOffset * New Vector3D(1.0, -1.0)) * Scale)))

        For Each item As ColouredQuad In tddList.Items
            Dim xp1orig As Vector3D 'The start link times for the offset part of the link
            Dim xp2orig As Vector3D 'The end link times for the offset part of the link
            Dim xp1dso As Vector3D = Nothing
            Dim xp2dso As Vector3D = Nothing

            ' Items that are not ValidPoint are skipped and nothing is drawn for them.
            If item.ValidPoint Then
                item.ComputeScreen1(Origin, Scale, Offset)
                item.ComputeScreen2(Origin, Scale, Offset)
                'Calculate the orig start and ends for the offset graph in this point item
                xp1orig = ((Origin + (Offset * New Vector3D(1.0, -1.0))) + (item.Point1 * Scale))
                xp2orig = ((Origin + (Offset * New Vector3D(1.0, -1.0))) + (item.Point2 * Scale))
                ' Point3 and Point4 are optional. If either is missing, xp1dso and xp2dso stay
                ' Nothing and DrawItem draws a line instead of a quad.
                If item.Point3 IsNot Nothing AndAlso item.Point4 IsNot Nothing Then
                    xp1dso = ((Origin + (Offset * New Vector3D(1.0, -1.0))) + (item.Point3 * Scale))
                    xp2dso = ((Origin + (Offset * New Vector3D(1.0, -1.0))) + (item.Point4 * Scale))
                End If
                ' A new brush is made for each item. The item's own colour wins over the series
                ' PointColour.
                If item.Colour IsNot Nothing Then brush = New SolidBrush(item.Colour.GetColor) Else brush = New SolidBrush(tddList.PointColour)
                Me.DrawItem(canvas, brush, xp1orig, xp2orig, xp1dso, xp2dso, offStart, origStart)
            End If
            If brush IsNot Nothing Then brush.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Step = originStart.x - offsetStart.x, and it must be positive or the repeat loops never end.
    ''' Example: edge 500, offset start 100, so the step is 400. A quad at x=1200 is drawn at 1200,
    ''' 800 and 400, then stops once every point is at or below 500.
    ''' </summary>
    Private Sub DrawItem(ByVal canvas As Graphics, ByVal brush As SolidBrush, ByVal point1 As Vector3D, ByVal point2 As Vector3D, ByVal point3 As Vector3D, ByVal point4 As Vector3D, ByVal offsetStart As Vector3D, ByVal originStart As Vector3D)
        'If completely on the same side or left side.
        If point1.x <= originStart.x AndAlso point2.x <= originStart.x AndAlso point3 IsNot Nothing AndAlso point3.x <= originStart.x AndAlso point4 IsNot Nothing AndAlso point4.x <= originStart.x AndAlso point1.x <= point4.x AndAlso point2.x <= point3.x Then
            ' A quad already wholly left of the edge, with its corners in order, is drawn once and
            ' never repeated.
            Me.FillShape(canvas, brush, New Vector3D() {point1, point2, point3, point4})
            Return
        End If
        'If all points are on either the left or the right.
        'Just drawing lines until get to left edge - assuming on right in all cases.

        Dim vector3D1Temp, vector3D2Temp, vector3D3Temp, vector3D4Temp As Vector3D

        If point3 IsNot Nothing AndAlso point4 IsNot Nothing Then

            ' The original is drawn first. The first shifted copy is always drawn once, before the
            ' loop tests the edge.
            Me.FillShape(canvas, brush, New Vector3D() {point1, point2, point3, point4}) 'First bit to draw...

            vector3D1Temp = (point1 - New Vector3D(originStart.x - offsetStart.x, 0))
            vector3D2Temp = (point2 - New Vector3D(originStart.x - offsetStart.x, 0))
            vector3D3Temp = (point3 - New Vector3D(originStart.x - offsetStart.x, 0))
            vector3D4Temp = (point4 - New Vector3D(originStart.x - offsetStart.x, 0))

            Me.FillShape(canvas, brush, New Vector3D() {vector3D1Temp, vector3D2Temp, vector3D3Temp, vector3D4Temp})

            'Next until all points are on the left of the edge.
            Do While vector3D1Temp.x > originStart.x OrElse vector3D2Temp.x > originStart.x OrElse vector3D3Temp.x > originStart.x OrElse vector3D4Temp.x > originStart.x
                ' Every corner moves by the same step, so the quad keeps its shape in each repeat.
                vector3D1Temp = (vector3D1Temp - New Vector3D(originStart.x - offsetStart.x, 0))
                vector3D2Temp = (vector3D2Temp - New Vector3D(originStart.x - offsetStart.x, 0))
                vector3D3Temp = (vector3D3Temp - New Vector3D(originStart.x - offsetStart.x, 0))
                vector3D4Temp = (vector3D4Temp - New Vector3D(originStart.x - offsetStart.x, 0))

                Me.FillShape(canvas, brush, New Vector3D() {vector3D1Temp, vector3D2Temp, vector3D3Temp, vector3D4Temp})
            Loop

        Else

            ' A line with both ends at or left of the edge is drawn once. Otherwise it is drawn
            ' where it is and then repeated leftwards like a quad.
            Using linePen As New Pen(brush.Color)
            If Not (point1.x > originStart.x) AndAlso point2.x <= originStart.x Then
                'if both on left side, is easy
                If point1.x <= originStart.x AndAlso point2.x <= originStart.x Then canvas.DrawLine(linePen, point1.getPoint, point2.getPoint)
            Else

                'if working across the right to left, need to draw it up to where to hit the left side.
                canvas.DrawLine(linePen, point1.getPoint, point2.getPoint)
                ' The same one-cycle shift as the quad case, applied to only the two line ends.
                vector3D1Temp = New Vector3D(point1.x - (originStart.x - offsetStart.x), point1.y)
                vector3D2Temp = New Vector3D(point2.x - (originStart.x - offsetStart.x), point2.y)
                canvas.DrawLine(linePen, vector3D1Temp.getPoint, vector3D2Temp.getPoint)

                'Next until left edge
                Do While vector3D1Temp.x > originStart.x OrElse vector3D2Temp.x > originStart.x
                    vector3D1Temp = (vector3D1Temp - New Vector3D(originStart.x - offsetStart.x, 0))
                    vector3D2Temp = (vector3D2Temp - New Vector3D(originStart.x - offsetStart.x, 0))
                    canvas.DrawLine(linePen, vector3D1Temp.getPoint, vector3D2Temp.getPoint)
                Loop
            End If
            End Using
        End If

    End Sub

    Private Sub FillShape(ByVal canvas As Graphics, ByVal brush As SolidBrush, ByVal ParamArray points() As Vector3D)
        Dim list As New List(Of PointF)
        Dim vertex As Vector3D
        For Each vertex In points
            list.Add(vertex.getPoint)
        Next
        canvas.FillPolygon(brush, list.ToArray())
    End Sub
End Class
End Namespace
