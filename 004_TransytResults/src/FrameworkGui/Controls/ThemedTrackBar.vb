' Draws a track bar with visual-style renderers: the track, optional tick scales and a thumb whose
' image depends on state. When visual styles are unsupported, it falls back to the stock control.
' Layout lives in four rectangles. UpdateTickValues sizes the track from the client width, then
' UpdateThumb places the thumb from Value, then UpdateScales sets the scales above the track and
' below the thumb. That order matters because the bottom scale uses the thumb's bottom edge.
' Resizing or changing TickStyle, Small or Value reruns part of this chain, and the mouse and
' focus flags only choose which thumb image OnPaint draws.
Option Explicit On
Imports System.Windows.Forms.VisualStyles
Namespace FrameworkGui.Controls
''' <summary>
''' 	Displays trackbars with scales
'''    that maintains VisualStyles under Windows XP or higher.
''' </summary>

Friend Class ThemedTrackBar
    Inherits System.Windows.Forms.TrackBar

#Region "Variables"

    ''' <summary>
    ''' The hover and drag flags only decide between the Hot and Normal thumb images in OnPaint.
    ''' </summary>
    Private IsMouseOver As Boolean = False
    Private IsDragged As Boolean = False
    ''' <summary>
    ''' Tick scale strips above the track and below the thumb, laid out by UpdateScales and read
    ''' only by OnPaint.
    ''' </summary>
    Private ScaleRectTop As Rectangle
    Private ScaleRectBottom As Rectangle
    Private TrackRect As Rectangle
    Private ThumbRect As Rectangle
    Private mSmall As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' 	Determines which scale to show.
    ''' </summary>
    <System.ComponentModel.DefaultValue(System.Windows.Forms.TickStyle.BottomRight), System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True)> Public Shadows Property TickStyle() As System.Windows.Forms.TickStyle
        Get
            Return MyBase.TickStyle
        End Get
        Set(ByVal value As System.Windows.Forms.TickStyle)
            MyBase.TickStyle = value
            ' Top ticks move the track down, so the whole layout is recomputed.
            UpdateTickValues()
        End Set
    End Property

    ''' <summary>
    ''' 	Determines if a small thumb or a high thumb is drawn.
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(False)> Public Property Small() As Boolean
        Get
            Return Me.mSmall
        End Get
        Set(ByVal Value As Boolean)
            mSmall = Value
            ' Only the thumb is recomputed for the new height.
            UpdateThumb()
        End Set
    End Property

#End Region

    Private Sub InitializeTrackbar()
        ' Fixed geometry: the track starts 8 px in and is 4 px tall, and the thumb is 10 px wide.
        ' Nothing is set when visual styles are unsupported.
        If Not VisualStyleRenderer.IsSupported Then Return
        Me.TrackRect.X = 8
        Me.TrackRect.Height = 4
        Me.ThumbRect.Width = 10
        Me.UpdateTickValues()
    End Sub

    Private Sub UpdateTickValues()
        ' Example: a 200 px wide client with the 10 px thumb gives a 184 px track running from x 8
        ' to 192.
        Me.TrackRect.Width = ClientRectangle.Width + ThumbRect.Width - 26

        ' Top ticks need room above the track, so the track sits at y 19 instead of 10.
        If TickStyle = System.Windows.Forms.TickStyle.Both Or TickStyle = System.Windows.Forms.TickStyle.TopLeft Then
            TrackRect.Y = 19
        Else
            TrackRect.Y = 10
        End If

        UpdateThumb()
        UpdateScales()

        Invalidate()
    End Sub

    Private Sub UpdateThumb()
        If Not VisualStyleRenderer.IsSupported Then Return

        ' Value units per pixel of track; for a range of 0 to 100 on 184 px, this is about 0.543.
        Dim stepWidth As Double = (Me.Maximum - Me.Minimum) / TrackRect.Width
        ' Continuing the example, Value 50 gives 8 - 5 + 92 = 95. When Minimum equals Maximum, the
        ' division is skipped, giving 3 before clamping.
        ThumbRect.X = TrackRect.X - ThumbRect.Width / 2 + If(Me.Maximum = Me.Minimum, 0, (Me.Value - Me.Minimum) / stepWidth)

        ' A small thumb is 12 px tall and starts 4 px above the track. A tall thumb is 22 px and
        ' starts 8 px above.
        If Me.Small Then
            ThumbRect.Height = 12
            ThumbRect.Y = TrackRect.Y - 4
        Else
            ThumbRect.Height = 22
            ThumbRect.Y = TrackRect.Y - 8
        End If

        ' The clamp keeps the whole thumb inside the track. In the example, Value 0 gives 3 and
        ' becomes 8, and Value 100 gives 187 and becomes 182.
        If ThumbRect.X < TrackRect.X Then
            ThumbRect.X = TrackRect.X
        ElseIf ThumbRect.X + ThumbRect.Width > TrackRect.X + TrackRect.Width Then
            ThumbRect.X = TrackRect.X + TrackRect.Width - ThumbRect.Width
        End If

        Invalidate()
    End Sub

    Private Sub UpdateScales()
        ' With no ticks, the scale rectangles keep their old values, and OnPaint never draws them.
        If TickStyle = System.Windows.Forms.TickStyle.None Then Return
        ScaleRectTop.Height = 4
        ScaleRectTop.X = Me.TrackRect.X
        ScaleRectTop.Width = Me.TrackRect.Width
        ScaleRectTop.Y = 6

        ScaleRectBottom.Height = 4
        ScaleRectBottom.X = Me.TrackRect.X
        ScaleRectBottom.Width = Me.TrackRect.Width
        ' With the tall thumb on a track at y 10, the thumb spans y 2 to 24 and the bottom scale
        ' starts at 25.
        ScaleRectBottom.Y = ThumbRect.Bottom + 1
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        If VisualStyleRenderer.IsSupported Then
            ' The track width follows the client width, so every resize redoes the whole layout.
            UpdateTickValues()
        End If
    End Sub

    Protected Overrides Sub OnValueChanged(ByVal e As System.EventArgs)
        MyBase.OnValueChanged(e)
        UpdateThumb()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)
        If VisualStyleRenderer.IsSupported Then
            ' Hover counts only over the thumb rectangle, not the whole control.
            Me.IsMouseOver = ThumbRect.Contains(e.X, e.Y)
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        If VisualStyleRenderer.IsSupported Then
            ' A drag starts only when the press lands on the thumb, and OnMouseUp clears it.
            Me.IsDragged = ThumbRect.Contains(e.X, e.Y)
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)
        If VisualStyleRenderer.IsSupported Then
            Me.IsDragged = False
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Try
            If System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported Then
                Dim trackRenderer As New System.Windows.Forms.VisualStyles.VisualStyleRenderer(System.Windows.Forms.VisualStyles.VisualStyleElement.TrackBar.Track.Normal)
                trackRenderer.DrawBackground(e.Graphics, Me.TrackRect)

                'DRAW SCALE
                If Me.TickStyle <> System.Windows.Forms.TickStyle.None Then
                    Dim scalePoint(1) As Point
                    ' factor is value units per pixel over the client width minus 26, and starting
                    ' puts the Minimum tick at x 13. Example: width 200 and range 0 to 100 put
                    ' ticks at 13 and 187, the centres of the clamped thumb at Value 0 and Value
                    ' 100.
                    Dim factor As Double = (Me.Maximum - Me.Minimum) / (Me.ClientRectangle.Width - 26)
                    Dim starting As Integer = 13 - Me.Minimum / factor

                    Dim scalePen As New Pen(SystemColors.WindowText)

                    If Me.TickStyle = System.Windows.Forms.TickStyle.TopLeft Or Me.TickStyle = System.Windows.Forms.TickStyle.Both Then
                        scalePoint(1).Y = Me.ScaleRectTop.Bottom

                        ' End ticks span the full 4 px scale height. Interior ticks are 2 px long,
                        ' on the half nearest the track.
                        For i As Integer = Me.Minimum To Me.Maximum Step Me.TickFrequency
                            If i > Me.Minimum And i < Me.Maximum Then
                                scalePoint(0).Y = Me.ScaleRectTop.Bottom - 2
                            Else
                                scalePoint(0).Y = Me.ScaleRectTop.Y
                            End If

                            scalePoint(0).X = starting + CInt(i / factor)
                            scalePoint(1).X = starting + CInt(i / factor)

                            e.Graphics.DrawLine(scalePen, scalePoint(0), scalePoint(1))
                        Next
                    End If

                    If Me.TickStyle = System.Windows.Forms.TickStyle.BottomRight Or Me.TickStyle = System.Windows.Forms.TickStyle.Both Then
                        scalePoint(0).Y = Me.ScaleRectBottom.Y

                        ' Same tick positions below the thumb, with interior ticks hanging 2 px
                        ' down from the top of the bottom scale.
                        For i As Integer = Me.Minimum To Me.Maximum Step Me.TickFrequency
                            If i > Me.Minimum And i < Me.Maximum Then
                                scalePoint(1).Y = Me.ScaleRectBottom.Y + 2
                            Else
                                scalePoint(1).Y = Me.ScaleRectBottom.Bottom
                            End If

                            scalePoint(0).X = starting + CInt(i / factor)
                            scalePoint(1).X = starting + CInt(i / factor)

                            e.Graphics.DrawLine(scalePen, scalePoint(0), scalePoint(1))
                        Next
                    End If

                    scalePen.Dispose()
                End If

                'DRAW THUMB
                Dim buttonRenderer As VisualStyleRenderer

                ' Only TopLeft uses the ThumbTop element. BottomRight, Both and None all use
                ' ThumbBottom.
                If Me.TickStyle <> System.Windows.Forms.TickStyle.TopLeft Then
                    If Me.Enabled Then
                        ' Focus or hover shows the Hot image, but never while the thumb is being
                        ' dragged.
                        If (Me.Focused Or Me.IsMouseOver) And Not Me.IsDragged Then
                            buttonRenderer = New VisualStyleRenderer(VisualStyleElement.TrackBar.ThumbBottom.Hot)
                        Else
                            buttonRenderer = New VisualStyleRenderer(VisualStyleElement.TrackBar.ThumbBottom.Normal)
                        End If
                    Else
                        buttonRenderer = New VisualStyleRenderer(VisualStyleElement.TrackBar.ThumbBottom.Disabled)
                    End If
                Else
                    If Me.Enabled Then
                        If (Me.Focused Or Me.IsMouseOver) And Not Me.IsDragged Then
                            buttonRenderer = New VisualStyleRenderer(VisualStyleElement.TrackBar.ThumbTop.Hot)
                        Else
                            buttonRenderer = New VisualStyleRenderer(VisualStyleElement.TrackBar.ThumbTop.Normal)
                        End If
                    Else
                        buttonRenderer = New VisualStyleRenderer(VisualStyleElement.TrackBar.ThumbTop.Disabled)
                    End If
                End If

                buttonRenderer.DrawBackground(e.Graphics, Me.ThumbRect)
            Else
                ' Without visual styles, the base control paints itself.
                MyBase.OnPaint(e)
            End If

        Catch ex As Exception
            ' Any painting error is rethrown wrapped, with the original kept as the inner
            ' exception.
            Throw New Exception("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the background color for visualStyles, else the system standard.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            ' The setter ignores assignments, so BackColor always reports one of these two
            ' colours.
            If System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported Then
                Return Color.Transparent
            Else
                Return Color.FromKnownColor(KnownColor.Control)
            End If
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    Public Sub New()
        ' Unsupported visual styles leave the stock track bar as it is, apart from allowing a
        ' transparent back colour.
        If Not VisualStyleRenderer.IsSupported Then
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            Return
        End If

        ' Setting TickStyle here already runs UpdateTickValues before InitializeTrackbar has set
        ' the thumb width. InitializeTrackbar then reruns the layout with the real sizes.
        Me.TickStyle = System.Windows.Forms.TickStyle.BottomRight

        ' UserPaint hands all drawing to OnPaint, and ResizeRedraw below repaints the control on
        ' every size change.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.EnableNotifyMessage, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.UpdateStyles()
        InitializeTrackbar()
    End Sub

End Class
End Namespace
