Namespace FrameworkGui.Forms
''' <summary>
''' Shows a title, a message and a list of items (the rows of a table, or any list) in a grid.
''' </summary>
Friend Class frmMessageList
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblMessage As New Label()
    Private ReadOnly dgvItems As New DataGridView()
    Private WithEvents btnOK As New Button()

    Public Sub New(ByVal items As Object)
        lblMessage.Dock = DockStyle.Top
        lblMessage.AutoSize = False
        lblMessage.Height = 48
        lblMessage.Padding = New Padding(6)

        dgvItems.Dock = DockStyle.Fill
        dgvItems.ReadOnly = True
        dgvItems.AllowUserToAddRows = False
        dgvItems.AllowUserToDeleteRows = False
        dgvItems.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        dgvItems.DataSource = items

        btnOK.Text = Localisation.Translator.Translate("OK")
        btnOK.Dock = DockStyle.Bottom
        btnOK.DialogResult = DialogResult.OK

        Controls.Add(dgvItems)
        Controls.Add(lblMessage)
        Controls.Add(btnOK)
        AcceptButton = btnOK
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(560, 360)
    End Sub

    Public Sub SetTitleAndMessage(ByVal title As String, ByVal message As String)
        Text = title
        lblMessage.Text = message
    End Sub

    ''' <summary>
    ''' Shows the list and waits until it is closed.
    ''' </summary>
    Public Sub ShowReport()
        ShowDialog()
        Dispose()
    End Sub

    Private Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Close()
    End Sub

End Class
End Namespace
