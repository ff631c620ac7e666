' Edits a colour field through a swatch, PictureBox1, whose back colour is the field's value
' parsed from the validator's display string. Clicking the swatch opens a colour dialog preset to
' the current colour. On OK the chosen colour is turned back into a string and passed to
' Validator.ParseAndSet. The XMLControl base calls the overrides here to enable input, lay out the
' swatch and refresh its state.
Imports ItemEditors.DataItemEditor
Imports DataEditorFields
Imports App.Serialization.XmlHelpers
Imports App.Base


Namespace FrameworkGui.Controls.XmlFields
Friend Class XMLCheckbox

    Public Sub New()

        ' This call is required by most Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Sub DisableInput()
        PictureBox1.Enabled = False
    End Sub

    Protected Overrides Sub EnableInput()
        PictureBox1.Enabled = True
    End Sub

    Protected Overrides ReadOnly Property ControlEnabled As Boolean
        Get
            Return PictureBox1.Enabled
        End Get
    End Property

    Private Sub PictureBox1_Click(sender As Object, e As EventArgs)
        NotifyFocusReceived()
    End Sub


    ''' <summary>
    ''' Escape discards any pending edit by redrawing from the validator. Enter moves focus to the
    ''' control that DemoMode.FindNextControl returns.
    ''' </summary>
    Private Sub PictureBox1_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs)
        If (e.KeyCode = Keys.Escape) Then
            RefreshDisplay()
        End If

        If (e.KeyCode = Keys.Enter) Then
            DemoMode.FindNextControl(Me).Focus()
        End If

    End Sub


    Protected Overrides Sub UpdateLayout()
        Dim dpiRatio As Double = DpiY

        ' The swatch sits right of the label and is 16 wide, with its height scaled by DpiY/100:
        ' 96 DPI gives CInt(15.36) = 15, and 144 DPI gives 23.
        PictureBox1.Bounds = New Rectangle(_label.Width, 4, 16, CInt(16 * dpiRatio / 100))

    End Sub
    Protected Overrides Sub RefreshState()
        ' The swatch shows the bound colour; when read-only it is disabled.
        PictureBox1.BackColor = GetColor()
        ' Read-only takes priority over the validator's editable state.
        If Me.IsReadOnly Then
            PictureBox1.Enabled = False
        Else
            Dim state As FieldDisplayState = Validator.State
            PictureBox1.Enabled = state.IsEditable
        End If

        UpdateLayout()
    End Sub

    Private Function GetColor() As Color
        Return UtilXmlIO.ConvertStringToColour(Validator.DisplayValue).GetColor
    End Function

    Private Sub ColorSwatch_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Dim cdlg As New ColorDialog
        cdlg.Color = GetColor()
        ' The colour is read before the dialog is disposed; a cancelled dialog leaves the value
        ' unchanged.
        Dim dr As DialogResult = cdlg.ShowDialog()
        Dim col As Color = cdlg.Color
        cdlg.Dispose()

        If dr = System.Windows.Forms.DialogResult.OK Then
            Validator.ParseAndSet(UtilXmlIO.ConvertColourToString(col), False, False, False, ChangeLogMode.Automatic, False)
        End If
    End Sub

End Class
End Namespace
