' Windows Forms versions of the console dialogue service. Each member builds a modal form or
' message box, shows it, reads its answer and disposes the form. It then maps that answer to the
' base class's return type.
Namespace Dialogues
Friend Class WinFormsDialogueService
    Inherits TransytImport.ConsoleDialogueService

    Public Overrides Sub ShowMessage(ByVal title As String, ByVal message As String)
        MsgBox(message, MsgBoxStyle.Exclamation, title)
    End Sub

    Public Overrides Sub ShowMessageList(ByVal title As String, ByVal message As String, ByVal items As IList)
        Dim messageList As New FrameworkGui.Forms.frmMessageList(items)
        messageList.SetTitleAndMessage(title, message)
        messageList.ShowDialog()
        messageList.Dispose()
    End Sub

    Public Overrides Function ConfirmSuppressable(ByVal dialogId As String, ByVal title As String, ByVal message As String) As Boolean
        Dim dialogue As New FrameworkGui.Forms.frmSuppressableDialogueBox(dialogId, message, title, False, DialogResult.None, False, False)
        Dim result As DialogResult = dialogue.ShowOrRecallResult()
        dialogue.Dispose()
        ' Only a Yes result confirms; No, None or any other result returns False.
        If result = DialogResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overrides Function BrowseNetconFile(ByVal defaultImportFilePath As String) As String
        ' InitialDirectory keeps the default path up to and including its last "/"; a path without
        ' "/" gives an empty string.
        Dim fileDialog As New OpenFileDialog With {
            .Title = Localisation.Translator.Translate("Import TRANSYT12 Netcon file (Press Cancel if no *.nce)"),
            .InitialDirectory = Left(defaultImportFilePath, InStrRev(defaultImportFilePath, "/")),
            .Filter = "TRANSYT 12 Netcon file (*.nce)|*.nce"}
        Dim result As DialogResult = fileDialog.ShowDialog()
        Dim fileName As String = fileDialog.FileName
        fileDialog.Dispose()
        ' Only Cancel yields the empty string; FileName was read before Dispose.
        If result = DialogResult.Cancel Then
            Return ""
        Else
            Return fileName
        End If
    End Function

    Public Overrides Function SelectFlowGroup(ByVal flowGroups As List(Of String)) As Integer
        Dim flowGroupSelect As New TRANED_FlowgroupSelect(flowGroups)
        flowGroupSelect.ShowDialog()
        ' Read before Dispose; closing the dialog without OK leaves 0, the first flow group.
        Dim selected As Integer = flowGroupSelect.SelectedFlowGroup
        flowGroupSelect.Dispose()
        Return selected
    End Function

End Class
End Namespace
