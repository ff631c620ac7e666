' A labelled slider that maps an integer track bar position onto a Double range. ValueIn converts
' between the two using Min, Max and Scaler, and the value label echoes the current value.
' Scrolling raises ValueChanged with the control's Name. Reformat places the track bar after the
' caption and sizes it up to the value label or the control's edge; it runs on load, on resize and
' when LabelWidth or ValueLabelVisible changes.
Namespace FrameworkGui.Controls
Friend Class AdvancedSlider

    Public Delegate Sub ValueChangedHandler(sender As Object, name As String, value As Double)
    Public Event ValueChanged As ValueChangedHandler
    ''' <summary>
    ''' Fires only on user scrolling; setting ValueIn in code updates the label but raises no event.
    ''' </summary>
    Private Sub trackBar_Scroll(sender As Object, e As EventArgs) Handles trackBarValue.Scroll
        labelValue.Text = CStr(ValueIn)

        RaiseEvent ValueChanged(Me, Me.Name, ValueIn)
    End Sub

    Private Sub AdvancedSlider_Load(sender As Object, e As EventArgs) Handles Me.Load
        Reformat()
    End Sub

    Public Property Caption() As String
        Get
            Return labelCaption.Text
        End Get
        Set(value As String)
            labelCaption.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Changing Min, Max or Scaler doesn't move the track bar; the new range applies at the next
    ''' get or set of ValueIn.
    ''' </summary>
    Private minimum As Double = 0D
    Private maximum As Double = 100D
    Private scaleFactor As Integer = 100
    Private labelWidthValue As Integer = 100
    Public Property ValueLabelVisible() As Boolean
        Get
            Return labelValue.Visible
        End Get
        Set(value As Boolean)
            labelValue.Visible = value
            Reformat()
        End Set
    End Property
    Public Property Min() As Double
        Get
            Return Me.minimum
        End Get
        Set(value As Double)
            Me.minimum = value
        End Set
    End Property
    Public Property Max() As Double
        Get
            Return Me.maximum
        End Get
        Set(value As Double)
            Me.maximum = value
        End Set
    End Property
    Public Property Scaler() As Integer
        Get
            Return Me.scaleFactor
        End Get
        Set(value As Integer)
            Me.scaleFactor = value
        End Set
    End Property
    Public Property LabelWidth() As Integer
        Get
            Return Me.labelWidthValue
        End Get
        Set(value As Integer)
            Me.labelWidthValue = value
            Me.Reformat()
        End Set
    End Property
    ''' <summary>
    ''' Get example: with Min 0, Max 50, Scaler 100 and the track bar at 40, the value is
    ''' 40/100*50+0 = 20.
    ''' </summary>
    Public Property ValueIn() As Double
        Get
            Return trackBarValue.Value / scaleFactor * (maximum - minimum) + minimum
        End Get
        Set(value As Double)
            ' Set example: in the same range, 20 gives (20-0)/50*100 = 40. Results outside 0..100
            ' are clamped. If Max equals Min, the division is by zero and CInt throws on the
            ' non-finite result.
            Dim num As Integer = CInt((value - minimum) / (maximum - minimum) * scaleFactor)
            If num > 100 Then
                num = 100
            End If
            If num < 0 Then
                num = 0
            End If
            trackBarValue.Value = num

            ' The label shows the requested value, not the clamped or rounded position.
            labelValue.Text = CStr(value)
        End Set
    End Property

    Private Sub Reformat()
        ' The caption takes the first labelWidthValue pixels and the track bar starts there. It
        ' stops 5 pixels before the value label, or 2 pixels before the right edge when the label
        ' is hidden.
        trackBarValue.Left = labelWidthValue

        labelValue.Text = CStr(ValueIn)
        If ValueLabelVisible Then
            trackBarValue.Width = labelValue.Left - trackBarValue.Left - 5
        Else
            trackBarValue.Width = Me.Width - trackBarValue.Left - 2
        End If
    End Sub

    Private Sub AdvancedSlider_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Reformat()
    End Sub
End Class
End Namespace
