' A tool strip split button with a checked flag; while the flag is set, it draws a DodgerBlue
' frame over the button part after the normal painting.
Namespace App.Controls
Friend Class CheckedSplitButton
   Inherits System.Windows.Forms.ToolStripSplitButton
   Private pIsChecked As Boolean
   Public Sub New()
      MyBase.New()
   End Sub
   Public Property IsChecked() As Boolean
      Get
         Return pIsChecked
      End Get
      Set(ByVal value As Boolean)
         pIsChecked = value
         ' Invalidate forces a repaint, so the frame appears or disappears as soon as the flag
         ' changes.
         Me.Invalidate()
      End Set
   End Property
   Public Sub ApplyPadding()
      Me.Padding = New System.Windows.Forms.Padding(50, 0, 0, 0)
   End Sub
   Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
      MyBase.OnPaint(e)
      If IsChecked Then
         e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
         Using framePen As New Pen(Color.DodgerBlue)
            e.Graphics.DrawRectangle(framePen, New Rectangle(0, 0, Me.ButtonBounds.Width, Me.ButtonBounds.Height - 1))
         End Using
      End If
   End Sub
End Class
End Namespace
