Namespace NewsUpdates
Partial Class frmUpdate
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal productName As String, productVersion As Version, demo As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Load the stored preference before fetching news, so the checkbox reflects it when the
        ' window opens.
        chkDontShowAgain.Checked = updateInfo.NewsfeederDontShowAgain
        Call updateInfo.CheckForUpdates(productName, productVersion, demo, True)

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub chkDontShowAgain_Click(sender As Object, e As EventArgs) Handles chkDontShowAgain.Click

        ' Checked has already toggled when Click fires, so the new state is stored.
        updateInfo.NewsfeederDontShowAgain = chkDontShowAgain.Checked

    End Sub

End Class
End Namespace
