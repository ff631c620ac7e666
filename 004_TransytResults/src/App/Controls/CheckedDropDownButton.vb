' A toolbar drop-down button with a checked state: setting IsChecked stores the flag and repaints,
' and OnPaint draws a blue outline over the normal rendering while it is set.
Namespace App.Controls
Friend Class CheckedDropDownButton
    Inherits System.Windows.Forms.ToolStripDropDownButton

    Private _isChecked As Boolean

    Sub New()
        MyBase.New()
    End Sub

    Public Property IsChecked As Boolean
        Get
            Return _isChecked
        End Get
        Set(ByVal value As Boolean)
            _isChecked = value
            Invalidate()
        End Set
    End Property

    Public Sub ApplyIndentPadding()
        Padding = New Padding(50, 0, 0, 0)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If IsChecked Then
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Width - 1 and Height - 1 keep the right and bottom edges of the outline inside the
            ' drawable area.
            Dim rectSize As Rectangle = New System.Drawing.Rectangle(0, 0, Width - 1, Height - 1)
            e.Graphics.DrawRectangle(Pens.DodgerBlue, rectSize)
        End If
    End Sub
End Class
End Namespace
