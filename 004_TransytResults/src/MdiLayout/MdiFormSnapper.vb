' Snaps MDI child forms to one another and to the client area's edges while they are dragged. The
' MdiClient's ControlAdded and ControlRemoved events keep lstForms matching the hosted forms and
' hook each form's Move event to form_moved. On each move, GetAdjustment collects candidate
' offsets from siblings and edges, ChooseAdjustment keeps the nearest one within snapRange on each
' axis, and form_moved shifts the form by that amount.
Namespace MdiLayout
Friend Class MdiFormSnapper

#Region "Private Class MdiChildPositioner"

    Private WithEvents _mdiClient As MdiClient = Nothing
    Private lstForms As New List(Of Form)
    'snap to children within 5 pixels
    Private snapRange As Integer = 5
    ''' <summary>
    ''' Re-entry guard, because setting form.Location inside form_moved raises Move again and would
    ''' otherwise call the handler recursively.
    ''' </summary>
    Private inAdjust As Boolean = False

    Public Sub New(ByVal mdiClientIn As MdiClient)
        _mdiClient = mdiClientIn
    End Sub

    Public Sub Dispose()
        _mdiClient = Nothing
    End Sub

    Private Sub form_moved(ByVal sender As Object, ByVal e As EventArgs)
        If inAdjust Then
            Return
        End If
        inAdjust = True
        Dim form As Form = DirectCast(sender, Form)
        Dim adjustBy As Point = GetAdjustment(form)
        If (adjustBy <> Point.Empty) Then
            form.Location = New Point(form.Location.X + adjustBy.X, _
                form.Location.Y + adjustBy.Y)
        End If
        inAdjust = False
    End Sub

    Private Sub form_resized(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Function GetAdjustment(ByVal frm As Form) As Point
        Dim adjustBy As New Point()
        For Each siblingForm As FrameworkGui.Forms.frmTemplateMDIChild In lstForms
            'the y-coordinates are in range
            If ((frm.Top < siblingForm.Bottom + snapRange And _
                frm.Top > siblingForm.Top - snapRange) Or _
                (siblingForm.Top < (frm.Bottom + snapRange) And _
                siblingForm.Top > (frm.Top - snapRange))) Then

                ' Offsets that would align this form's left edge with the sibling's right edge, or
                ' its right edge with the sibling's left edge; for example, sibling.Right 300 and
                ' frm.Left 303 give -3.
                adjustBy.X = ChooseAdjustment(adjustBy.X, siblingForm.Right - frm.Left)
                adjustBy.X = ChooseAdjustment(adjustBy.X, siblingForm.Left - frm.Right)
            End If
            'the x-coordinates are in range
            If ((frm.Left < siblingForm.Right + snapRange And _
                frm.Left > siblingForm.Left - snapRange) Or _
                (siblingForm.Left < frm.Right + snapRange And _
                siblingForm.Left > frm.Left - snapRange)) Then

                adjustBy.Y = ChooseAdjustment(adjustBy.Y, siblingForm.Bottom - frm.Top)
                adjustBy.Y = ChooseAdjustment(adjustBy.Y, siblingForm.Top - frm.Bottom)
            End If
        Next

        'to allow for hidden scrollbars, use the negation of the
        'value, not 0
        adjustBy.X = ChooseAdjustment(adjustBy.X, -frm.Left)
        adjustBy.Y = ChooseAdjustment(adjustBy.Y, -frm.Top)

        If (frm.MdiParent IsNot Nothing) Then
            ' Brings the right and bottom edges to 4 pixels inside the client area's width and
            ' height.
            adjustBy.X = ChooseAdjustment(adjustBy.X, _
                _mdiClient.Width - (frm.Right + 4))
            adjustBy.Y = ChooseAdjustment(adjustBy.Y, _
                _mdiClient.Height - (frm.Bottom + 4))
        End If
        frm.Opacity = 50
        Return adjustBy
    End Function

    ''' <summary>
    ''' Returns candidate only if its size is below snapRange and it is nearer than current, or
    ''' current is 0; for example, current 3 with candidate -2 gives -2, and candidate 5 keeps 3.
    ''' Because 0 means no snap yet, an exact 0 can still be replaced later.
    ''' </summary>
    Private Function ChooseAdjustment(ByVal current As Integer, ByVal candidate As Integer) As Integer
        If (((Math.Abs(candidate) < snapRange) And _
            ((Math.Abs(candidate) < Math.Abs(current)) Or current = 0))) Then
            Return candidate
        End If
        Return current
    End Function

    Private Sub ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) Handles _mdiClient.ControlAdded
        If TypeOf e.Control Is Form Then
            Dim form As Form = DirectCast(e.Control, Form)
            lstForms.Add(form)
            AddHandler form.Move, AddressOf Me.form_moved
            AddHandler form.SizeChanged, AddressOf Me.form_resized
        End If
    End Sub

    ''' <summary>
    ''' Removes the form and its handlers so that a removed child is no longer snapped against.
    ''' </summary>
    Private Sub ControlRemoved(ByVal sender As Object, ByVal e As ControlEventArgs) Handles _mdiClient.ControlRemoved
        If TypeOf e.Control Is Form Then
            Dim form As Form = DirectCast(e.Control, Form)
            lstForms.Remove(form)
            RemoveHandler form.Move, AddressOf Me.form_moved
            RemoveHandler form.SizeChanged, AddressOf Me.form_resized
        End If
    End Sub
#End Region

End Class
End Namespace
