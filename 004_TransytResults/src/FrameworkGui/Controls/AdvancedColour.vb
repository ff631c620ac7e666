' A colour picker control: a picture box shows the stored Colour, and clicking it opens the
' standard colour dialog set to that colour. An accepted choice replaces the stored value,
' repaints the box and raises both change events.
Imports App.Utilities

Namespace FrameworkGui.Controls
Friend Class AdvancedColour
    Public Delegate Sub ColourChangedOldHandler(sender As Object, value As Colour)
    Public Delegate Sub ColourChangedHandler(sender As Object, name As String, value As Colour)
    Public Event ValueChangedOld As ColourChangedOldHandler
    Public Event ValueChanged As ColourChangedHandler
    Public Property Caption() As String
        Get
            Return lblCaption.Text
        End Get
        Set(value As String)
            lblCaption.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Starts as Colour(1,1,1) and never becomes Nothing, because the setter ignores a Nothing
    ''' assignment.
    ''' </summary>
    Private value_in As New Colour(1#, 1#, 1#)
    Public Property ValueIn() As Colour
        Get
            Return Me.value_in
        End Get
        Set(value As Colour)
            ' A Nothing assignment keeps the previous colour but still repaints.
            If Not IsNothing(value) Then Me.value_in = value
            Me.reformat()
        End Set
    End Property

    Private Sub reformat()
        picColour.BackColor = Me.value_in.GetColor
    End Sub

    Private Sub pic_col_Click(sender As System.Object, e As System.EventArgs) Handles picColour.Click
        Dim dialog As New ColorDialog()
        dialog.Color = Me.value_in.GetColor
        Dim res As DialogResult = dialog.ShowDialog()

        ' If confirmed, store the chosen colour as the input colour
        Dim c As Color = dialog.Color

        ' The chosen colour is copied out before the dialog is disposed. A cancelled dialog leaves
        ' the value unchanged and raises no event.
        dialog.Dispose()

        If res = DialogResult.OK Then
            Me.value_in = New Colour(c)
            Me.reformat()
            ' ValueChangedOld fires first with only the value. ValueChanged follows with the
            ' control's Name, so one handler can tell several pickers apart.
            RaiseEvent ValueChangedOld(Me, Me.value_in)
            RaiseEvent ValueChanged(Me, Me.Name, Me.value_in)
        End If
    End Sub

End Class
End Namespace
