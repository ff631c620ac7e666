' Shows a message form with Yes/No or OK buttons and can remember the user's answer under an
' option name. Answers are kept as Dialog elements under a Dialogs root, in an XML string in the
' framework settings. ShowOrRecallResult returns a stored answer without showing the form.
' Otherwise it shows the form modally and, if the don't-ask-again box is ticked, saves the result.
' IsSuppressed only checks whether an answer is stored.
Imports System.Xml
Imports App.Common
Imports Localisation

Namespace FrameworkGui.Forms
Friend Class frmSuppressableDialogueBox
    Public Sub New(optionName As String, message As String, Optional title As String = "", Optional okOnly As Boolean = False, Optional fixedResultIn As DialogResult = DialogResult.None, Optional showAlways As Boolean = False, Optional showNever As Boolean = False)
        InitializeComponent()
        Translator.TranslateFormAndComponents(Me, components)
        If okOnly Then
            cmdOK.Visible = True
            cmdYes.Visible = False
            cmdNo.Visible = False

            picQuestionmark.Visible = False
            picInfo.Visible = True
        Else
            cmdOK.Visible = False
            cmdYes.Visible = True
            cmdNo.Visible = True

            picQuestionmark.Visible = True
            picInfo.Visible = False
        End If

        If title = "" Then
            Me.Text = My.Application.Info.Title
        Else
            Me.Text = title
        End If

        ' The Always and Never buttons suppress the question themselves, so the separate checkbox
        ' would be redundant beside them.
        If showAlways Or showNever Then
            chkDontAskAgain.Visible = False
        End If
        btnAlways.Visible = showAlways
        btnNever.Visible = showNever

        Label1.Text = message
        Me.mstring_optionName = optionName
        ' A fixed result other than None replaces the answer that gets stored, but not the answer
        ' returned to the caller.
        mdialog_fixedResult = fixedResultIn
    End Sub

    Dim mstring_optionName As String = ""
    Dim mdialog_fixedResult As DialogResult

    Private Sub btnAlways_Click(sender As Object, e As EventArgs) Handles btnAlways.Click
        MsgBox(Translator.Translate("Because you answered 'Always', the previous question will not be shown again.  You can restore the question by going to File>Preferences and clicking 'Reset suppressed messages'"), MsgBoxStyle.Information, Translator.Translate("Always carry out same action"))
        ' Ticking the box before clicking makes ShowOrRecallResult store the Yes result once the
        ' form closes.
        chkDontAskAgain.Checked = True
        cmdYes.PerformClick()
    End Sub
    Private Sub btnNever_Click(sender As Object, e As EventArgs) Handles btnNever.Click
        MsgBox(Translator.Translate("Because you answered 'Never', the previous question will not be shown again.  You can restore the question by going to File>Preferences and clicking 'Reset suppressed messages'"), MsgBoxStyle.Information, Translator.Translate("Always carry out same action"))
        chkDontAskAgain.Checked = True
        cmdNo.PerformClick()
    End Sub

    Public Function IsSuppressed() As Boolean
        Dim ourDOM As New XmlDocument
        ourDOM.LoadXml(AppHost.SettingsFramework.DialogBoxStates)
        ' True when the Dialogs root has a Dialog child whose name attribute equals the option
        ' name.
        Return (ourDOM.SelectSingleNode("Dialogs").SelectSingleNode(String.Format("Dialog[@name='{0}']", mstring_optionName)) IsNot Nothing)
    End Function
    Public Function ShowOrRecallResult() As DialogResult
        Dim ourDOM As New XmlDocument
        ourDOM.LoadXml(AppHost.SettingsFramework.DialogBoxStates)

        Dim ourRoot As XmlNode = ourDOM.SelectSingleNode("Dialogs")

        Dim foundDialogState As XmlNode = ourRoot.SelectSingleNode(String.Format("Dialog[@name='{0}']", mstring_optionName))

        If foundDialogState IsNot Nothing Then
            ' The stored text is the integer value of the DialogResult, so converting it back
            ' recreates the earlier answer.
            Return CInt(foundDialogState.InnerText)
        Else
            Dim foundResult As DialogResult = Me.ShowDialog
            Dim storedResult As DialogResult = foundResult
            ' DialogResult.None is 0, so this only overrides when a fixed result was passed. For
            ' example, with a fixed Yes (6) and a No (7) click, 6 is stored and 7 is returned.
            If mdialog_fixedResult <> 0 Then
                storedResult = mdialog_fixedResult
            End If
            If chkDontAskAgain.Checked = True Then

                ' Store result in the DOM:
                ourRoot.InnerXml &= String.Format("<Dialog name='{0}'>{1}</Dialog>", mstring_optionName, CInt(storedResult))
                ' The whole root is written back, so entries already stored for other option names
                ' are kept.
                AppHost.SettingsFramework.DialogBoxStates = ourRoot.OuterXml
            End If

            Return foundResult
        End If
    End Function
End Class
End Namespace
