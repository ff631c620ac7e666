' Draws a thick red cross over the checkbox whenever it is Checked, from its Paint handler.
Namespace App.Managers
Partial Friend Class CrossCheckBox

  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  Private Sub CrossCheckBox_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
    'If the checkbox is ticked then show a cross...
    If Checked Then
      ' The cross fits an 11x12 box, offset one pixel right and two down from the corner of the
      ' area being painted.
      Dim r As New Rectangle(e.ClipRectangle.X + 1, e.ClipRectangle.Y + 2, 11, 12)
      Using p As New Pen(Color.Red, 3)
        e.Graphics.DrawLine(p, r.X, r.Y, r.Width, r.Height)
        e.Graphics.DrawLine(p, r.X, r.Height, r.Width, r.Y)
      End Using
    End If
  End Sub
End Class
End Namespace
