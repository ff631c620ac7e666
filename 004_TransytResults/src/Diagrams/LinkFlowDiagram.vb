' Painting and clipboard copying both go through DrawDiagram, which rebuilds the layout from the
' size it is given, so nothing about the layout is stored between paints. SetDataFile and
' SetSelectedLink only store their argument and invalidate. The connections and their flows are
' read again on every paint. Flows are looked up for the data file's current time segment, so
' until a data file is set every arrow is unlabelled and the middle box reads "In: 0".
Imports System.Globalization
Imports Core
Imports Framework.DataFileNS
Imports Framework.DataModel
Imports TRANSYTDataModel.TRANSYTData
Imports TransytResults

Namespace Diagrams
''' <summary>
''' Flow consistency diagram of one link or traffic stream: the items feeding it on the left, each
''' with the flow it feeds in for the current time segment, the item in the middle with the total
''' of those flows, and the items it feeds on the right.
''' </summary>
Friend Class LinkFlowDiagram
    Inherits System.Windows.Forms.UserControl

    Private _dataFile As DataFile = Nothing
    Private _item As IModelObject = Nothing

    Public Sub New()
        Me.DoubleBuffered = True
        Me.BackColor = System.Drawing.Color.White
    End Sub

    Public Sub SetDataFile(ByVal dataFileIn As DataFile)
        _dataFile = dataFileIn
        Invalidate()
    End Sub

    ''' <summary>
    ''' Shows the given link or traffic stream; Nothing shows an empty diagram.
    ''' </summary>
    Public Sub SetSelectedLink(ByVal item As IModelObject)
        _item = item
        Invalidate()
    End Sub

    ''' <summary>
    ''' Puts a picture of the diagram on the clipboard.
    ''' </summary>
    Public Sub CopyToClipboard()
        ' Bitmap rejects a zero width or height, so a collapsed control still yields a 1 by 1
        ' picture.
        Using picture As New System.Drawing.Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(picture)
                g.Clear(BackColor)
                DrawDiagram(g, picture.Size)
            End Using
            System.Windows.Forms.Clipboard.SetImage(picture)
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        DrawDiagram(e.Graphics, ClientSize)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The layout depends on the client size, so a resize must repaint the whole diagram.
        Invalidate()
    End Sub

    Private Sub DrawDiagram(ByVal g As System.Drawing.Graphics, ByVal area As System.Drawing.Size)
        Dim connectable As IisConnectableObject = TryCast(_item, IisConnectableObject)
        ' TryCast gives Nothing for a Nothing item too, and OrElse stops before IsDisposed is
        ' read, so an empty selection never dereferences _item.
        If connectable Is Nothing OrElse _item.IsDisposed Then
            Using brush As New System.Drawing.SolidBrush(System.Drawing.Color.Gray)
                g.DrawString(Localisation.Translator.Translate("No current item"), Font, brush, 4, 4)
            End Using
            Return
        End If

        Dim upstreams As List(Of IConnectable) = connectable.Upstreams.ToList()
        Dim downstreams As List(Of IConnectable) = connectable.Downstreams.ToList()

        ' Boxes take a fifth of the width but never less than 60 pixels. The middle box is two
        ' rows tall so its name and its In line both fit, and it is centred in the area.
        Dim boxWidth As Integer = Math.Max(60, area.Width \ 5)
        Dim boxHeight As Integer = Math.Max(16, CInt(Font.GetHeight(g)) + 6)
        Dim middle As New System.Drawing.Rectangle((area.Width - boxWidth) \ 2, (area.Height - boxHeight * 2) \ 2, boxWidth, boxHeight * 2)

        Dim totalIn As Double = 0
        For i As Integer = 0 To upstreams.Count - 1
            ' Upstream boxes sit 4 pixels from the left edge. A source with no flow adds nothing
            ' to totalIn, but its box and arrow are still drawn.
            Dim box As System.Drawing.Rectangle = ColumnBox(4, i, upstreams.Count, boxWidth, boxHeight, area.Height)
            Dim flow As Double? = GetConnectionFlow(upstreams(i))
            If flow.HasValue Then totalIn += flow.Value
            DrawBox(g, box, ItemName(upstreams(i).Upstream), System.Drawing.Color.AliceBlue)
            DrawArrow(g, New System.Drawing.Point(box.Right, box.Top + box.Height \ 2), New System.Drawing.Point(middle.Left, middle.Top + middle.Height \ 2), FormatFlow(flow))
        Next

        For i As Integer = 0 To downstreams.Count - 1
            Dim box As System.Drawing.Rectangle = ColumnBox(area.Width - boxWidth - 4, i, downstreams.Count, boxWidth, boxHeight, area.Height)
            DrawBox(g, box, ItemName(downstreams(i).Downstream), System.Drawing.Color.Honeydew)
            ' Downstream arrows are labelled with the flow of that connection when it is an
            ' ILinkSource. These flows are not added to any total.
            DrawArrow(g, New System.Drawing.Point(middle.Right, middle.Top + middle.Height \ 2), New System.Drawing.Point(box.Left, box.Top + box.Height \ 2), FormatFlow(GetConnectionFlow(downstreams(i))))
        Next

        Dim middleText As String = ItemName(connectable)
        If upstreams.Count > 0 Then
            ' The In line appears only when there are feeders. It then shows the sum even when
            ' none of them had a flow, giving "In: 0".
            middleText &= vbCrLf & String.Format(Localisation.Translator.Translate("In: {0}"), FormatFlow(totalIn))
        End If
        DrawBox(g, middle, middleText, System.Drawing.Color.LightYellow)
    End Sub

    Private Shared Function ColumnBox(ByVal left As Integer, ByVal index As Integer, ByVal count As Integer, ByVal boxWidth As Integer, ByVal boxHeight As Integer, ByVal areaHeight As Integer) As System.Drawing.Rectangle
        ' Each item gets an equal share of the height, at least boxHeight + 4, and its box is
        ' centred in that row. With a height of 300, three items and a boxHeight of 20, rows are
        ' 100 tall and item 1 starts at 100 + 40 = 140.
        Dim rowHeight As Integer = Math.Max(boxHeight + 4, areaHeight \ Math.Max(1, count))
        Return New System.Drawing.Rectangle(left, index * rowHeight + (rowHeight - boxHeight) \ 2, boxWidth, boxHeight)
    End Function

    Private Sub DrawBox(ByVal g As System.Drawing.Graphics, ByVal box As System.Drawing.Rectangle, ByVal text As String, ByVal fill As System.Drawing.Color)
        Using brush As New System.Drawing.SolidBrush(fill)
            g.FillRectangle(brush, box)
        End Using
        g.DrawRectangle(System.Drawing.Pens.Black, box)
        Using format As New System.Drawing.StringFormat()
            format.Alignment = System.Drawing.StringAlignment.Center
            format.LineAlignment = System.Drawing.StringAlignment.Center
            g.DrawString(text, Font, System.Drawing.Brushes.Black, box, format)
        End Using
    End Sub

    Private Sub DrawArrow(ByVal g As System.Drawing.Graphics, ByVal fromPoint As System.Drawing.Point, ByVal toPoint As System.Drawing.Point, ByVal label As String)
        Using pen As New System.Drawing.Pen(System.Drawing.Color.DimGray, 1.5F)
            pen.CustomEndCap = New System.Drawing.Drawing2D.AdjustableArrowCap(4, 4)
            g.DrawLine(pen, fromPoint, toPoint)
        End Using
        If label <> "" Then
            ' The label goes at the arrow's midpoint, moved 10 pixels left and one font height up
            ' so it sits above the line.
            g.DrawString(label, Font, System.Drawing.Brushes.DarkBlue, (fromPoint.X + toPoint.X) \ 2 - 10, (fromPoint.Y + toPoint.Y) \ 2 - Font.Height)
        End If
    End Sub

    Private Shared Function ItemName(ByVal item As IisConnectableObject) As String
        ' A connection with no item at that end shows as "?".
        If item Is Nothing Then Return "?"
        Return item.ID
    End Function

    ''' <summary>
    ''' The total flow a source feeds in for the current time segment, or Nothing when the
    ''' connection holds no flows.
    ''' </summary>
    Private Function GetConnectionFlow(ByVal connection As IConnectable) As Double?
        Dim source As ILinkSource = TryCast(connection, ILinkSource)
        If source Is Nothing OrElse _dataFile Is Nothing Then Return Nothing

        For Each flow As IFlowInput In source.Flows
            ' Only the first flow for the current time segment is used, and any later one for the
            ' same segment is ignored. Nothing also comes back when the connection is not an
            ' ILinkSource or no data file is set.
            If flow.AttTimesegment.Value = _dataFile.TimeSegmentManager.CurrentTimeSegment Then
                Dim totalFlow As DataTypes.DoubleField = flow.TotalFlow
                Return totalFlow.Value
            End If
        Next
        Return Nothing
    End Function

    Private Shared Function FormatFlow(ByVal flow As Double?) As String
        If Not flow.HasValue Then Return ""
        ' At most one decimal, in the user's culture: 12.34 gives "12.3" and 12.0 gives "12". The
        ' empty string for no value makes DrawArrow skip the label.
        Return flow.Value.ToString("0.#", CultureInfo.CurrentCulture)
    End Function

End Class
End Namespace
