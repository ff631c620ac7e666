' Shows an exception to the user in a dialog and offers to ignore it, abort, or email an error
' report. The constructor stores the exception, and the Load handler later turns it into the
' details text. Load also fills the application title into the designer label texts and sizes the
' form. The Ignore and Abort buttons close the dialog with a matching DialogResult for the caller
' to act on.
Imports System.IO
Imports Localisation.Translator
Imports App.Common.AppHost

Namespace FrameworkGui.Forms
Friend Class frmErrorLog

    ''' <summary>
    ''' May be Nothing, in which case Load shows only the "Details: " prefix.
    ''' </summary>
    Private currentException As Exception

    Public Sub New(ByVal exceptionIn As Exception)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        currentException = exceptionIn

    End Sub

    Private Sub btnIgnore_Click(sender As Object, e As EventArgs) Handles btnIgnore.Click
        ' The caller reads this result after ShowDialog to decide whether to continue or stop.
        DialogResult = DialogResult.Ignore
        Close()
    End Sub

    Private Sub btnAbort_Click(sender As Object, e As EventArgs) Handles btnAbort.Click
        DialogResult = DialogResult.Abort
        Close()
    End Sub

    Private Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click

        MsgBox(String.Format(Translate("This will create an email containing a log file, screenshot and data file that describe the application state when the error occurred, for use by ELVITRO staff.   " &
                    "Please check the automatically generated email attachments and do not send the email if they contain sensitive information.  {0}{0}" &
                    "PLEASE NOTE: THE EMAIL IS SENT TO AN UNATTENDED MAILBOX AND YOU MAY NOT RECEIVE A REPLY.  If you require a response and if you have a support contract, please contact software@support.example directly."), vbNewLine), MsgBoxStyle.Information, Translate("Error Report Info"))

        ' Any failure while sending the report is caught and dropped, so the dialog stays open.
        Try
            ElvitroApplication.Log.SendErrorReport()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub picIcon_Paint(sender As Object, e As PaintEventArgs) Handles picIcon.Paint
        ' Draws the system exclamation icon at the picture box's top-left corner on every repaint.
        e.Graphics.DrawIcon(SystemIcons.Exclamation, 0, 0)
    End Sub

    Private Sub frmErrorLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The existing text is used as a format string, with {0} replaced by the application
        ' title.
        lblInfo1.Text = String.Format(lblInfo1.Text, My.Application.Info.Title)
        btnAbort.Text = String.Format(btnAbort.Text, My.Application.Info.Title)

        Dim s As String = "Details: "
        If currentException IsNot Nothing Then
            s += currentException.Message
            ' Only one level of inner exception is shown, and any deeper ones are left out.
            If currentException.InnerException IsNot Nothing Then
                s += vbNewLine + currentException.InnerException.Message
            End If
        End If
        lblInfo2.Text = s

        ' With the panel capped at 550 by 900 pixels, a long message grows the form only up to
        ' that size.
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        TableLayoutPanel2.MaximumSize = New Size(550, 900)
        AutoSize = True

        ' In demo mode the report button is disabled.
        If ElvitroApplication.Demo Then
            btnEmail.Enabled = False
        End If


    End Sub

End Class
End Namespace
