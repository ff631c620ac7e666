' Draws a drop-down-list combo box itself: the closed box is painted as a push button with a
' triangular arrow and the selected item's text, and the open list rows are drawn in each item's
' ForeColor. Mouse enter sets pDir, while leaving, losing focus or changing selection clears it.
' OnPaint reads pDir to choose the hot or normal button state, and uses the pressed state while
' the list is dropped down. Both painting methods cast items directly, so every item is expected
' to be a ToolStripMenuItem.
Namespace FrameworkGui.Controls
Public Class ColourComboBox

    ' Drawing Rectangle
    Private Rect As Rectangle
    ''' <summary>
    ''' True from mouse enter until the pointer leaves, focus is lost or the selection changes; only
    ''' OnPaint reads it, to pick the Hot button state.
    ''' </summary>
    Dim pDir As Boolean
    Private m_bUseColourForDropDown As Boolean

#Region "*** Public Properties ***"
    ''' <summary>
    ''' Use the colour of the text (e.g. stored in <see cref="ToolStripMenuItem.ForeColor"/> for the ToolStripDropDown to be drawn in this colour. Default is False.
    ''' </summary>
    Public Property UseColourForDropDown() As Boolean
        Get
            Return m_bUseColourForDropDown
        End Get
        Set(ByVal value As Boolean)
            m_bUseColourForDropDown = value
        End Set
    End Property
#End Region

#Region "*** Constructor ***"
    Sub New()
        InitializeComponent()
        ' Sets updated control style 
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.Opaque, True)

        ' Overrides DrawMode
        DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed
        ' DropDownList gives no editable text box, so the closed box's text comes only from
        ' OnPaint.
        DropDownStyle = ComboBoxStyle.DropDownList
        ResizeRedraw = True
    End Sub
#End Region

#Region "*** Over-rides ***"
    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)
        MyBase.OnMouseEnter(e)
        pDir = True
    End Sub
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        pDir = False
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        pDir = False
    End Sub
    Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        pDir = False
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        ' Row height is pinned at 17 pixels on every paint; the check avoids reassigning it when
        ' it is already 17.
        If ItemHeight <> 17 Then ItemHeight = 17

        g.Clear(BackColor)
        With Rect
            ' The button rectangle reaches one pixel past each edge so its border falls just
            ' outside the client area; a 100x21 client area gives (-1, -1, 102, 23).
            .X = ClientRectangle.X - 1
            .Y = ClientRectangle.Y - 1
            .Width = ClientRectangle.Width + 2
            .Height = ClientRectangle.Height + 1 + 1
        End With

        If (DroppedDown) Then
            ButtonRenderer.DrawButton(g, Rect, Windows.Forms.VisualStyles.PushButtonState.Pressed)

        Else
            If (pDir) Then
                ButtonRenderer.DrawButton(g, Rect, Windows.Forms.VisualStyles.PushButtonState.Hot)
            Else
                ButtonRenderer.DrawButton(g, Rect, Windows.Forms.VisualStyles.PushButtonState.Normal)
            End If
        End If


        ' DRAW DROP-DOWN BOX ARROW
        Dim buttonPoint(2) As Point
        ' The arrow is a downward triangle with an 8-pixel base at y = 10, ending 6 pixels left of
        ' Rect.Right, and its apex 4 pixels below; with Rect.Right = 101 the points are (95,10),
        ' (87,10) and (91,14). Y is fixed and does not follow the control height.
        buttonPoint(0).X = Rect.Right - 6
        buttonPoint(0).Y = 10
        buttonPoint(1).X = buttonPoint(0).X - 8
        buttonPoint(1).Y = buttonPoint(0).Y
        buttonPoint(2).X = buttonPoint(0).X - 4
        buttonPoint(2).Y = buttonPoint(0).Y + 4
        g.FillPolygon(Brushes.Black, buttonPoint)

        With Me
            ' DRAWS TEXT AFTER DRAGGING CLICK
            Dim sSelectedItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(.SelectedItem, ToolStripMenuItem)

            ' With nothing selected, only the button and arrow are drawn.
            If sSelectedItem IsNot Nothing Then
                ' Positions indented text
                Dim buttonRect As Rectangle = ClientRectangle
                ' The text starts 2 pixels in, and the width is cut by 20 so it stays clear of the
                ' arrow; NoWrap keeps it on one vertically centred line.
                buttonRect.X = 2
                buttonRect.Width = buttonRect.Width - 20
                buttonRect.Y += 1
                ' Deals with format of test
                Dim drawFormat As StringFormat = New StringFormat
                drawFormat.LineAlignment = StringAlignment.Center
                drawFormat.FormatFlags = StringFormatFlags.NoWrap

                ' Draws the text
                Dim br As Brush = Brushes.Black
                ' Without UseColourForDropDown the closed text stays black whatever the item
                ' colour.
                If Me.UseColourForDropDown Then
                    br = New SolidBrush(sSelectedItem.ForeColor)
                End If

                e.Graphics.DrawString(sSelectedItem.Text, .Font, br, buttonRect, drawFormat)
            End If
        End With
    End Sub

    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        ' A negative index means there is no item to draw.
        If (e.Index < 0) Then
            Return
        End If

        With Me
            ' Rows are drawn only while the list is open.
            If DroppedDown Then

                e.DrawBackground()
                Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = DirectCast(.Items(e.Index), ToolStripMenuItem)

                Dim trect As RectangleF = New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

                ' Object for the text within the ToolStripDropDown
                Dim br As Brush
                ' State Or Selected equals State only when the Selected bit is already set. A
                ' highlighted row is white, an item whose ForeColor equals Color.Empty is red, and
                ' any other item uses its own ForeColor.
                If (e.State = (e.State Or DrawItemState.Selected)) Then
                    br = Brushes.White
                Else
                    If MenuItem.ForeColor = Color.Empty Then
                        br = Brushes.Red
                    Else
                        br = New SolidBrush(MenuItem.ForeColor)
                    End If
                End If

                ' Draws the text for the ToolStripDropDow
                e.Graphics.DrawString(MenuItem.ToString(), .Font, br, trect)
            End If
        End With

    End Sub
#End Region

End Class
End Namespace
