Namespace Graphing
Friend Class PointLineRenderer
    Inherits PointRenderer

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Joins the points of a ScatterSeries in list order using X1 and Y1 only, with a 4x4 dot on
    ''' each valid point.
    ''' </summary>
    Public Overrides Sub Draw(gfx As System.Drawing.Graphics, series As GraphSeries, minScale As Global.Framework.GenericClasses.Geometry.Vector3D, lineWidth As Double)
        Dim val1 As Double
        Dim val2 As Double
        Dim val3 As Double
        Dim val4 As Double
        Dim flag1 As Boolean = True
        Dim flag2 As Boolean = True
        If Not TypeOf series Is ScatterSeries Then Throw (New System.Exception("The GraphList cannot be converted to the GraphList"))
        Dim list1 As ScatterSeries = DirectCast(series, ScatterSeries)
        'create the pens
        Dim pen1 As New Pen(list1.PointColour, CType(lineWidth, Single))
        Dim pen2 As New Pen(list1.InvalidPointColour, CType(lineWidth, Single))
        Dim brush1 As New SolidBrush(list1.PointColour)
        For Each entry As DataPoint In list1.Items
            entry.ComputeScreen1(Origin, Scale, Offset)
            val1 = Origin.x + Offset.x + entry.X1 * Scale.x
            val2 = (Origin.y - Offset.y) - entry.Y1 * Scale.y

            ' flag1 holds whether the previous point was valid, so a segment that crosses invalid
            ' points is drawn with InvalidPointColour. It always joins back to the last valid
            ' point stored in val3 and val4.
            If Not flag2 And Not CInt(val1) = CInt(val3) Then
                If flag1 And entry.ValidPoint Then
                    gfx.DrawLine(pen1, CInt(val1), CInt(val2), CInt(val3), CInt(val4))
                ElseIf Not flag1 And entry.ValidPoint Then
                    gfx.DrawLine(pen2, CInt(val1), CInt(val2), CInt(val3), CInt(val4))
                End If
            Else
                If flag2 And entry.ValidPoint Then
                    flag2 = False
                End If
            End If

            If entry.ValidPoint Then
                gfx.FillEllipse(brush1, CInt(val1 - 2), CInt(val2 - 2), 4, 4)
                ' The stored point moves only when the pixel column changes, so points in the same
                ' column join to the first one in it.
                If CInt(val1) <> CInt(val3) Then
                    val3 = val1
                    val4 = val2
                End If
            End If

            flag1 = entry.ValidPoint
        Next
        brush1.Dispose()
        pen1.Dispose()
        pen2.Dispose()
    End Sub
End Class
End Namespace
