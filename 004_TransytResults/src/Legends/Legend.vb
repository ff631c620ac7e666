' Collects named, coloured legend entries and draws them as a boxed list, one 13-pixel row per
' entry, with a small colour square to the left of each name. Add keeps names unique by appending
' a number, using the linear name search below. Draw sizes the box with the same measurement
' methods that callers can use beforehand. It then records where and how large it drew, and that
' record is all that X, Y, Width and Height report.
Imports App.Utilities

Namespace Legends
Public Class Legend
    Private _items As New List(Of LegendItem)
    Private _x As Double
    Private _y As Double
    Private _width As Double
    Private _height As Double

    ''' <summary>
    ''' Only the size and style of this font are used; each method builds its own font from the
    ''' family the caller passes and disposes it.
    ''' </summary>
    Private _fontFamily As New FontFamily("Tahoma")
    Private _font As New Font(_fontFamily, 7, FontStyle.Regular)

    Public ReadOnly Property Items As List(Of LegendItem)
        Get
            Return _items
        End Get
    End Property

    Public ReadOnly Property X As Double
        Get
            Return _x
        End Get
    End Property

    Public ReadOnly Property Y As Double
        Get
            Return _y
        End Get
    End Property

    Public ReadOnly Property Width As Double
        Get
            Return _width
        End Get
    End Property

    Public ReadOnly Property Height As Double
        Get
            Return _height
        End Get
    End Property

    ''' <summary>
    ''' With makeUnique, adding "Flow" three times gives "Flow", "Flow 1" and "Flow 2". Numbering
    ''' restarts at 1 on every call, and the first free suffix is taken. Passing False allows
    ''' duplicate names.
    ''' </summary>
    Sub Add(ByVal name As String, ByVal itemColour As Colour, Optional ByVal makeUnique As Boolean = True)
        Dim strNames As String = ""
        strNames = name
        If makeUnique Then
            Dim suffix As Integer = 0
            Do While Me.NameExists(strNames) 'if name already exists, add a number to the end to make it unique
                suffix = suffix + 1
                strNames = name & " " & suffix
            Loop
        End If
        _items.Add(New LegendItem(strNames, itemColour))
    End Sub

    ''' <summary>
    ''' Returns the position of the first item with exactly this name, or -1 when none matches.
    ''' </summary>
    Private Function IndexOfName(ByVal itemName As String) As Integer
        Dim enumerator As List(Of LegendItem).Enumerator = Items.GetEnumerator
        Do While enumerator.MoveNext
            Dim current As LegendItem = enumerator.Current
            If (current.Name = itemName) Then
                Return Items.IndexOf(current)
            End If
        Loop
        Return -1
    End Function

    Private Function NameExists(ByVal itemName As String) As Boolean
        If (Me.IndexOfName(itemName) = -1) Then
            Return False
        End If
        Return True
    End Function

    Public Sub Draw(left As Double, top As Double, gfx As Graphics, family As FontFamily)
        Dim textFormat As New StringFormat
        Dim textRect As New RectangleF
        Dim boxRect As New Rectangle
        Dim legendFont As New Font(family, _font.Size, _font.Style, _font.Unit, _font.GdiCharSet)

        textFormat.Alignment = StringAlignment.Near
        textFormat.LineAlignment = StringAlignment.Center
        boxRect.X = CInt(left)
        boxRect.Y = CInt(top)
        boxRect.Width = CInt(MeasureWidth(gfx, family))
        boxRect.Height = CInt(MeasureHeight(gfx, family))
        ' Text starts 13 pixels right of the box edge, leaving room for the 6-pixel square drawn 5
        ' pixels in; rows start 5 pixels below the top.
        textRect.X = boxRect.X + 13
        textRect.Y = boxRect.Y + 5
        textRect.Width = boxRect.Width
        textRect.Height = 13

        textFormat.FormatFlags = StringFormatFlags.NoClip


        For Each item As LegendItem In Items
            'draw a coloured square in the boxes
            Dim solidBrush As New SolidBrush(item.Colour.GetColor)
            ' Half the 13-pixel row height minus 4 places the square 2.5 pixels below the row's
            ' top edge.
            Dim rect As New RectangleF(boxRect.X + 5, textRect.Y + textRect.Height / 2 - 4, 6, 6)
            gfx.FillRectangle(solidBrush, rect)

            'add the text
            gfx.DrawString(item.Name, legendFont, Brushes.Black, textRect, textFormat)
            textRect.Y = textRect.Y + 13
            solidBrush.Dispose()
        Next

        gfx.DrawRectangle(Pens.Black, boxRect)
        legendFont.Dispose()
        ' Position and size are known only after drawing; until the first Draw, all four read 0.
        _x = left
        _y = top
        _width = boxRect.Width
        _height = boxRect.Height
    End Sub

    Private Function MeasureTextWidth(gfx As Graphics, family As FontFamily) As Double
        Dim val As Double = 0
        Dim legendFont As New Font(family, _font.Size, _font.Style, _font.Unit, _font.GdiCharSet)
        For Each item As LegendItem In Items
            val = Math.Max(gfx.MeasureString(item.Name, legendFont).Width, val)
        Next
        legendFont.Dispose()
        Return val
    End Function

    Private Function MeasureTextHeight(gfx As Graphics, family As FontFamily) As Double
        Dim val As Double = 0
        Dim legendFont As New Font(family, _font.Size, _font.Style, _font.Unit, _font.GdiCharSet)
        For Each item As LegendItem In Items
            ' The 13 is added on every pass, so the result is the running maximum plus 13 per
            ' item. With two items 11 pixels high, this gives 24, then 37, and the final minus 3
            ' gives 34. An empty list returns -3.
            val = Math.Max(gfx.MeasureString(item.Name, legendFont).Height, val) + 13
        Next
        legendFont.Dispose()
        Return val - 3
    End Function

    Public Function MeasureWidth(gfx As Graphics, family As FontFamily) As Double
        Return 13 + MeasureTextWidth(gfx, family)
    End Function

    Public Function MeasureHeight(gfx As Graphics, family As FontFamily) As Double
        Return MeasureTextHeight(gfx, family)
    End Function

End Class
End Namespace
