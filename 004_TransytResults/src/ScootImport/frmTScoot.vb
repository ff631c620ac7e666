' Holds the SCOOT import settings in shared fields, so each new instance of this dialog starts
' from the values last accepted in the process. The constructor copies those shared values into
' the controls. OK copies the controls back and closes with an OK result, while Cancel closes
' without copying. The Validating handlers run as each text box loses focus: they keep the id
' characters to one character and the message count to an integer.
Option Explicit On
Option Strict On

Imports Cpdm.Units

Namespace ScootImport
''' <summary>
''' Class for import SCOOT messages
''' </summary>
''' <remarks></remarks>
Friend Class frmTScoot
#Region "Private members"

    ''' <summary>
    ''' Shared defaults that survive between dialogs; only btnOk_Click and _txtNumMsgs_Validating
    ''' change them.
    ''' </summary>
    Private Shared intNumMsgs As Integer = 1
    Private Shared strMsgFile As String = "Message_File.txt"
    Private Shared strTrnsytIdChar As String = "!"
    Private Shared strScootIdChar As String = "/"
    Private Shared blnUseTRANSYTLinkNames As Boolean = False
    Private Shared blnExcludeErrorCodes As Boolean = False

#End Region 'Private members
#Region "Public Interface"

    Public ReadOnly Property NumberOfMessages() As Integer
        Get
            Return intNumMsgs
        End Get
    End Property


    Public ReadOnly Property MessageFile() As String
        Get
            Return strMsgFile
        End Get
    End Property

    Public ReadOnly Property ScootIdChar() As String
        Get
            Return strScootIdChar
        End Get
    End Property

    Public ReadOnly Property TransytIdChar() As String
        Get
            Return strTrnsytIdChar
        End Get
    End Property

    Public ReadOnly Property UseTransytLinkName() As Boolean
        Get
            Return blnUseTRANSYTLinkNames
        End Get
    End Property

    Public ReadOnly Property ExcludeErrorCodes() As Boolean
        Get
            Return blnExcludeErrorCodes
        End Get
    End Property

#End Region 'Public Interface
#Region "Constructor"

    Public Sub New()
        InitializeComponent()

        'translate messages
        Localisation.Translator.TranslateFormAndComponents(Me, components)

        ' Loads the stored settings so the dialog reopens showing the last accepted values.
        _txtNumMsgs.Text = CStr(intNumMsgs)
        _txtMessageFile.Text = strMsgFile
        _txtSCOOTIdChar.Text = strScootIdChar
        _txtTRANSYTIdChar.Text = strTrnsytIdChar
        _chkUseTRANSYTLinkNames.Checked = blnUseTRANSYTLinkNames
        _chkExcludeErrorCodes.Checked = blnExcludeErrorCodes

    End Sub

#End Region 'Constructor
#Region "Event Handlers"

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click

        Dim ofd As New OpenFileDialog
        ' Any result other than Cancel takes the chosen path. The dialog is disposed below because
        ' it is created fresh on each click.
        If ofd.ShowDialog() <> DialogResult.Cancel Then
            _txtMessageFile.Text = ofd.FileName
        End If
        ofd.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click
        ' CInt throws if the text is not numeric. The count's Validating handler normally rejects
        ' such text before OK runs.
        intNumMsgs = CInt(_txtNumMsgs.Text)
        strMsgFile = _txtMessageFile.Text
        ' Apostrophes are stripped from both id characters, so entering "'" alone stores an empty
        ' string.
        strTrnsytIdChar = _txtTRANSYTIdChar.Text.Replace("'", "")
        strScootIdChar = _txtSCOOTIdChar.Text.Replace("'", "")
        blnUseTRANSYTLinkNames = _chkUseTRANSYTLinkNames.Checked
        blnExcludeErrorCodes = _chkExcludeErrorCodes.Checked
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

#End Region 'Event Handlers
#Region "Functions"

    Private Shared Function GetDuration(ByVal dateTime As DateTime) As Duration
        ' Uses only the time of day and drops the date, so 01:30:15 becomes 5415 seconds.
        Return New Duration((dateTime.Hour * 3600 + dateTime.Minute * 60 + dateTime.Second), Kind.Seconds)

    End Function

    Private Shared Function DisplayTime(ByVal time As Duration) As String

        ' Whole hours are floored, and the minutes are whatever remains after those hours are
        ' taken from time.minute.
        Dim hrs As Integer = CInt(Math.Floor(time.hour))
        Dim mins As Integer = CInt(time.minute - hrs * 60)
        Return hrs.ToString("00") & ":" & mins.ToString("00")

    End Function

#End Region 'Functions
#Region "Validation"

    Private Sub _txtTRANSYTIdChar_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _txtTRANSYTIdChar.Validating
        If DirectCast(sender, TextBox).Text.Length > 1 Then
            ' The message names the current SCOOT id character as the one that this TRANSYT
            ' character replaces.
            MessageBox.Show(String.Format(Localisation.Translator.Translate("You have entered input that is not a single character. SCOOT import requires a single character to replace the TRANSYT banned character '{0}' used by SCOOT files."), strScootIdChar))
            e.Cancel = True
        End If
        Exit Sub
    End Sub

    Private Sub _txtSCOOTIdChar_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _txtSCOOTIdChar.Validating
        If DirectCast(sender, TextBox).Text.Length > 1 Then
            MessageBox.Show(Localisation.Translator.Translate("You have entered input that is not a single character. Only single characters can be replaced during import."))
            e.Cancel = True
        End If
        Exit Sub
    End Sub

    Private Sub _txtNumMsgs_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _txtNumMsgs.Validating
        Dim previous As Integer = intNumMsgs
        ' On success, TryParse writes straight into the shared count, so a valid entry is kept
        ' even if the dialog is then cancelled. On failure, TryParse sets the count to 0, which is
        ' why the previous value is restored below.
        If Not Integer.TryParse(_txtNumMsgs.Text, intNumMsgs) Then
            MessageBox.Show(Localisation.Translator.Translate("You have entered a value for the number of messages to acquire that is not a number."), Localisation.Translator.Translate("SCOOT Flow Import"))

            intNumMsgs = previous
            e.Cancel = True
        End If
        Exit Sub
    End Sub

#End Region 'Validation
End Class
End Namespace
