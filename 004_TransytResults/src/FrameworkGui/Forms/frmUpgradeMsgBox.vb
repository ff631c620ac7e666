' Shows a modal message box after a file upgrade or downgrade, and returns the button the user
' pressed. Callers go through the shared FileNewUseRes. It builds the form with the private
' constructor, shows it centred on its parent, copies out DialogResult, then disposes the icon
' bitmap and the form. The change log passed in decides whether the detail button appears. That
' button opens a message list of the log's change table, titled with the stored report string.
Imports App.Serialization

Namespace FrameworkGui.Forms
Friend Class frmUpgradeMsgBox

    Private cfrmUpgradeMsgBoxDataList As XmlDocumentNormalizer.ChangeLog
    Private gUpgradeReportString As String = ""


    ''' <summary>
    ''' Shows the system information icon and sets no message; FileNewUseRes uses the private
    ''' constructor instead.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, components)
        picIcon.Image = SystemIcons.Information.ToBitmap
    End Sub

    Public Shared Function FileNewUseRes(msg As String, header As String, MsgBoxStyle As MsgBoxStyle, icon As Icon, clipErrorsDataList As XmlDocumentNormalizer.ChangeLog, upgradeReportString As String) As DialogResult
        Dim MyFileNewUseRes As New frmUpgradeMsgBox(msg, header, MsgBoxStyle, icon, clipErrorsDataList, upgradeReportString)
        MyFileNewUseRes.StartPosition = FormStartPosition.CenterParent
        MyFileNewUseRes.ShowDialog()

        ' The result is copied before the form and its picture are disposed.
        FileNewUseRes = MyFileNewUseRes.DialogResult
        MyFileNewUseRes.picIcon.Image.Dispose()
        MyFileNewUseRes.Dispose()
    End Function

    Private Sub New(message As String, title As String, buttons As MsgBoxStyle, icon As Icon, clipErrorsDataListIn As XmlDocumentNormalizer.ChangeLog, upgradeReportStringIn As String)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Localisation.Translator.TranslateFormAndComponents(Me, components)
        picIcon.Image = icon.ToBitmap()
        labelMessage.Text = message
        Me.Text = title

        cfrmUpgradeMsgBoxDataList = clipErrorsDataListIn
        gUpgradeReportString = upgradeReportStringIn
        ' Only YesNo and OkOnly are handled; any other style throws before the form is shown. In
        ' OK-only mode both Enter and Esc press OK.
        Select Case buttons
            Case MsgBoxStyle.YesNo
                btnOk.Visible = False
                btnYes.Visible = True
                btnNo.Visible = True
                Me.AcceptButton = btnYes
                Me.CancelButton = btnNo
            Case MsgBoxStyle.OkOnly
                btnOk.Visible = True
                btnYes.Visible = False
                btnNo.Visible = False
                Me.AcceptButton = btnOk
                Me.CancelButton = btnOk
            Case Else
                Throw New Exception("Unknown Dialog Type")
        End Select

        ' The detail button appears only when the log holds at least one change.
        If (cfrmUpgradeMsgBoxDataList.GetChangeCount() = 0) Then
            btnViewDetail.Visible = False
        Else
            btnViewDetail.Visible = True
        End If

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' DialogResult set here is what FileNewUseRes returns.
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnViewDetail_Click(sender As Object, e As EventArgs) Handles btnViewDetail.Click
        Dim viewContents As New frmMessageList(cfrmUpgradeMsgBoxDataList.GetChangeTable())
        viewContents.SetTitleAndMessage(Localisation.Translator.Translate("File upgrade/downgrade report"), gUpgradeReportString)
        viewContents.ShowReport()
    End Sub

    Private Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        DialogResult = DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        DialogResult = DialogResult.No
        Me.Close()
    End Sub
End Class
End Namespace
