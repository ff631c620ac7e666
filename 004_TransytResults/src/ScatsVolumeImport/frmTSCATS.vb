' A dialog that gathers settings for importing SCATS volumes: the peak start and length, the
' folder and filename pattern of the controller volume files, an error-code exclusion flag and a
' dump file path. The values live in shared fields, so they outlast each dialog instance and fill
' the controls of every new one in the constructor. OK parses the text boxes and writes them back
' to the shared fields. Cancel leaves those fields as they were, but the exclusion flag is stored
' as soon as the checkbox changes, whichever button closes the dialog.
Imports Localisation

Namespace ScatsVolumeImport
Class frmTSCATS
    Public ReadOnly Property PeakStart As Cpdm.Units.Duration
        Get
            Return _PeakStart
        End Get
    End Property
    Public ReadOnly Property PeakLength As Cpdm.Units.Duration
        Get
            Return _PeakLength
        End Get
    End Property
    Public ReadOnly Property ControllerFileDirectory As String
        Get
            Return _ControllerFileDirectory
        End Get
    End Property
    Public ReadOnly Property ControllerFileFormat As String
        Get
            Return _ControllerFileFormat
        End Get
    End Property
    Public ReadOnly Property ExcludeErrorCodes As Boolean
        Get
            Return _ExcludeErrorCodes
        End Get
    End Property
    Public ReadOnly Property DumpFilePath As String
        Get
            Return _DumpFilePath
        End Get
    End Property

    ''' <summary>
    ''' The shared defaults are a peak from 10:00 lasting one hour. Later dialogs start from
    ''' whatever the last OK stored.
    ''' </summary>
    Private Shared _PeakStart As Cpdm.Units.Duration = New Cpdm.Units.Duration(10, Cpdm.Units.Kind.Hours)
    Private Shared _PeakLength As Cpdm.Units.Duration = New Cpdm.Units.Duration(1, Cpdm.Units.Kind.Hours)
    Private Shared _ControllerFileDirectory As String = "c:\volumes"
    ''' <summary>
    ''' The {0} token is replaced by the Controller Stream ID, as the filename validator's message
    ''' explains. For example, stream 5 gives vol_305.txt.
    ''' </summary>
    Private Shared _ControllerFileFormat As String = "vol_30{0}.txt"
    Private Shared _ExcludeErrorCodes As Boolean = False
    Private Shared _DumpFilePath As String = ""

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Translator.TranslateFormAndComponents(Me, components)

        _txtPeakStr.Text = ConvertStructToString(_PeakStart)
        _txtPeakLen.Text = ConvertStructToString(_PeakLength)
        _txtFileDirectory.Text = _ControllerFileDirectory
        _txtFileFormat.Text = _ControllerFileFormat
        _chkExcludeErrorCodes.Checked = _ExcludeErrorCodes
        txtDumpFilePath.Text = _DumpFilePath


    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ' Date.Parse reads the hh:mm text as a time of day, and only its hour, minute and second
        ' are kept. For example, "07:30" becomes 27000 seconds.
        _PeakStart = ConvertStringToStruct(Date.Parse(_txtPeakStr.Text))
        _PeakLength = ConvertStringToStruct(Date.Parse(_txtPeakLen.Text))
        _ControllerFileDirectory = _txtFileDirectory.Text
        _ControllerFileFormat = _txtFileFormat.Text
        _DumpFilePath = Me.txtDumpFilePath.Text

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Shared Function ConvertStringToStruct(ByVal dateTime As DateTime) As Cpdm.Units.Duration

        Dim totalSeconds As Double
        ' Seconds are rebuilt from the clock fields alone, so any date part is dropped and no
        ' duration of 24 hours or more can be entered.
        totalSeconds = dateTime.Hour * 3600 + dateTime.Minute * 60 + dateTime.Second
        Return New Cpdm.Units.Duration(totalSeconds, Cpdm.Units.Kind.Seconds)

    End Function

    Private Shared Function ConvertStructToString(ByVal duration As Cpdm.Units.Duration) As String

        ' The whole hours are taken from hour and subtracted from minute to leave the minute
        ' remainder. For example, with hour 1.5 and minute 90, hours is 1 and minutes is 30,
        ' giving "01:30".
        Dim hours As Int32 = CInt(Math.Floor(duration.hour))
        Dim minutes As Int32 = CInt(duration.minute - (hours * 60))
        Return hours.ToString("00") + ":" + minutes.ToString("00")

    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Dim fbd = New FolderBrowserDialog
        Dim f = fbd.ShowDialog
        ' Any result other than Cancel takes the selected path.
        If f <> System.Windows.Forms.DialogResult.Cancel Then
            _txtFileDirectory.Text = fbd.SelectedPath
        End If

        fbd.Dispose()

    End Sub

    Private Sub ChkExcludeErrorCodes_CheckedChanged(sender As Object, e As EventArgs) Handles _chkExcludeErrorCodes.CheckedChanged
        _ExcludeErrorCodes = _chkExcludeErrorCodes.Checked
    End Sub

    Private Sub txtTime_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles _txtPeakLen.Validating, _txtPeakStr.Validating

        Dim val = CType(sender, TextBox).Text
        Dim timeparsed As DateTime = New Date()
        ' Any text that DateTime accepts passes here, including text with a date, because only the
        ' time part is used later.
        If DateTime.TryParse(val, timeparsed) = False Then
            e.Cancel = True
            MessageBox.Show(String.Format(Translator.Translate("The value you entered is not a valid time. " &
                            "Please enter a value in the form '{0}' (using the 24-hour clock)"), "hh:mm"), Translator.Translate("SCATS Volume Import"))
            Exit Sub
        End If

    End Sub

    Private Sub txtFileFormat_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles _txtFileFormat.Validating

        Try
            ' Formatting with a sample ID tests the pattern. If the text comes back unchanged, it
            ' has no {0}. Bad braces or an index such as {1} throw FormatException. For example,
            ' "vol_30{0}.txt" becomes "vol_301234.txt", which differs, so it is accepted.
            e.Cancel = (_txtFileFormat.Text = String.Format(_txtFileFormat.Text, "1234"))
        Catch ex As FormatException
            e.Cancel = True
        End Try
        If e.Cancel Then
            MessageBox.Show(Translator.Translate("The filename format you entered was not recognised. In order for " &
                            "the files in the selected folder to me mapped to Controller Streams, the " &
                            "filename must be given with the inclusion of a token '{0}' which will " &
                            "be substituted by the Controller Stream ID"), Translator.Translate("SCATS Volume Import"))
        End If

    End Sub

    Private Sub btnSelectDumpFile_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Using fbd = New OpenFileDialog
            Dim f = fbd.ShowDialog
            ' Cancelling keeps the existing dump path.
            If f = System.Windows.Forms.DialogResult.Cancel Then Exit Sub

            txtDumpFilePath.Text = fbd.FileName
        End Using

    End Sub
End Class
End Namespace
