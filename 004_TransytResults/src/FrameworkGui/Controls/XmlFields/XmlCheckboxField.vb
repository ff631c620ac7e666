' Shows a Boolean data item as a check box and writes its checked state back through the
' validator. RefreshState sets the tick from the model's display value and the caption from the
' field state. It then enables the box only when the field is editable and not a result. Every
' CheckedChanged event saves at once, and the Validating handler saves again when the box is
' enabled, cancelling focus loss on failure.
Imports App.Base
Imports App.FileLoading
Imports ItemEditors

Namespace FrameworkGui.Controls.XmlFields
Friend Class XmlCheckboxField

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Control Specific"

    Protected Overrides Sub EnableInput()
        _check.Enabled = True

    End Sub
    Protected Overrides Sub DisableInput()
        _check.Enabled = False

    End Sub
    Protected Overrides ReadOnly Property ControlEnabled() As Boolean
        Get
            Return _check.Enabled

        End Get
    End Property
    Private Sub _textbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _check.GotFocus
        NotifyFocusReceived()

    End Sub
    Private Sub _text_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _check.PreviewKeyDown
        If e.KeyCode = Keys.Escape Then RefreshDisplay()
        If e.KeyCode = Keys.Enter Then DemoMode.FindNextControl(Me).Focus()

    End Sub
    Protected Overrides Sub UpdateLayout()
        ' The box is 16 pixels wide, placed right of the label and as tall as it.
        _check.Bounds() = New Rectangle(_label.Width, 0, 16, _label.Height)

    End Sub
    Protected Overrides Sub RefreshState()
        Dim state As DataEditorFields.FieldDisplayState = Validator.State
        ' CBool needs DisplayValue to convert to a Boolean, such as "True"; other text throws.
        _check.Checked = CBool(Validator.DisplayValue)
        ' The caption is the state's display text for an empty value, not the value itself.
        _check.Text = state.GetDisplayText("")
        ' Read-only only disables the box.
        If IsReadOnly Then
            _check.Enabled = False

        Else
            With state
                If .IsResult Then
                    _check.Enabled = False
                Else
                    _check.Enabled = .IsEditable
                    _check.BackColor = Color.Empty
                End If
                _check.BackColor = Color.Empty
            End With
        End If

        UpdateLayout()

    End Sub

    Private Sub XmlCheckboxField_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyClass.Validating
        If _check.Enabled Then
            If ValidateValue() = False Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends "True" or "False" (CStr of the Boolean) to ParseAndSet and returns whether it was
    ''' accepted.
    ''' </summary>
    Public Function ValidateValue() As Boolean

        Logger.Log("XML_Checkbox - Validating Value")
        'Set the Value in the Model
        Return Validator.ParseAndSet(CStr(_check.Checked), False, False, False, DataItemEditor.ChangeLogMode.Automatic, False)

    End Function

    ''' <summary>
    ''' This also fires when RefreshState sets Checked from the model, so a refresh that changes the
    ''' tick writes the same value straight back.
    ''' </summary>
    Private Sub _check_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _check.CheckedChanged
        ValidateValue()

    End Sub

#End Region

End Class
End Namespace
