' Shows a data item as a combo box and writes the chosen display text back through the validator.
' When the editor is a lookup editor, the entries come from the item's enumeration list.
' RefreshState rebuilds the list, sets enabled state and colour from the field's display state,
' and selects the current value. It also records that value text, so while the box is disabled or
' holds a result, any selection change or validation snaps back to it. Otherwise a changed
' selection, or leaving the control, parses the text and stores it in the model.
Imports App.Base
Imports App.FileLoading
Imports DataEditorFields
Imports ItemEditors
Imports SchemaModel

Namespace FrameworkGui.Controls.XmlFields
Friend Class XMLDropdown

    Public Sub New()
        MyBase.new()

        'The InitializeComponent() call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Control Specific"

    ''' <summary>
    ''' Both fonts live as long as the control and are released in the Disposed handler;
    ''' UpdateLayout swaps between them by font size mode.
    ''' </summary>
    Private _regularFont As Font = New Font("Tahoma", 8, FontStyle.Regular)
    Private _smallFont As Font = New Font("Tahoma", 7, FontStyle.Regular)

    Private Sub XMLDropdown_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyClass.Disposed
        _regularFont.Dispose()
        _smallFont.Dispose()

    End Sub

    Protected Overrides Sub EnableInput()
        _combo.Enabled = True

    End Sub
    Protected Overrides Sub DisableInput()
        _combo.Enabled = False

    End Sub
    Protected Overrides ReadOnly Property ControlEnabled() As Boolean
        Get
            Return _combo.Enabled

        End Get
    End Property
    Private Sub _combo_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles _combo.GotFocus
        NotifyFocusReceived()

    End Sub
    Private Sub _combo_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles _combo.PreviewKeyDown
        ' Escape redraws from the model, dropping an unsaved choice; Enter moves focus to the next
        ' field.
        If e.KeyCode = Keys.Escape Then RefreshDisplay()
        If e.KeyCode = Keys.Enter Then DemoMode.FindNextControl(Me).Focus()

    End Sub
    Protected Overrides Sub UpdateLayout()
        ' The combo fills the width right of the label, less the icon strip and a 5 pixel gap,
        ' e.g. width 300, label 100 and icons 40 give 300 - 145 = 155.
        _combo.Bounds() = New Rectangle(_label.Width, 0, Me.Width - (_label.Width + IconsWidth + 5), _label.Height)
        If _fontSizeMode = FontSizeMode.Compact Then
            _combo.Font = _smallFont
        Else
            _combo.Font = _regularFont
        End If

    End Sub

    ''' <summary>
    ''' True while the field shows a result value; selection changes are then reverted instead of
    ''' saved.
    ''' </summary>
    Private _isNullValue As Boolean = False
    ''' <summary>
    ''' Text selected at the last refresh, used as the value to revert to.
    ''' </summary>
    Private _nullDisplayText As String = ""

    Protected Overrides Sub RefreshState()
        Dim state As FieldDisplayState = Validator.State
        If IsReadOnly Then
            _combo.Enabled = False

        Else


            'add in items for list
            If TypeOf Validator Is LookupFieldEditor Then
                Dim v As LookupFieldEditor = CType(Validator, LookupFieldEditor)
                _combo.Items.Clear()

                For Each listItem As EnumerationItem In PresentationRulesProvider.FieldPresentationStyleRules.GetEnumerationList(v.DataFile, v.DataItem).Items.Values
                    _combo.Items.Add(listItem.DisplayName)
                    ' A blank entry follows any item flagged SpaceAfter; choosing it passes a
                    ' single space to ParseAndSet.
                    If listItem.SpaceAfter Then _combo.Items.Add(" ")
                Next
            End If

            With state

                ' Result values are shown greyed and locked, and the null flag makes the change
                ' handlers revert any selection.
                If .IsResult Then
                    _isNullValue = True
                    _combo.Enabled = False
                    _combo.BackColor = ColorPalette.GetReadOnlyBackColour()

                Else
                    _isNullValue = False
                    _combo.Enabled = .IsEditable
                    _combo.BackColor = Color.Empty
                End If

            End With
        End If

        Dim displayText As String = state.GetDisplayText(Validator.DisplayValue)
        ' The current value is added if missing so it can still be selected when it isn't in the
        ' enumeration, or when read-only mode skipped the list rebuild.
        If Not _combo.Items.Contains(displayText) Then _combo.Items.Add(displayText)
        _nullDisplayText = displayText
        _combo.SelectedItem = displayText

        UpdateLayout()

    End Sub

    Private Sub XMLDropdown_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyClass.Validating

        ' Disabled or result fields aren't validated; the selection is put back and leaving the
        ' control is allowed.
        If _combo.Enabled = False Or _isNullValue = True Then
            _combo.SelectedItem = _nullDisplayText
            Exit Sub
        End If

        ' Cancelling keeps focus in the control until ParseAndSet accepts the value.
        If ValidateValue() = False Then
            e.Cancel = True
        End If

    End Sub

    Public Function ValidateValue() As Boolean

        Logger.Log("XML_Dropdown" & vbCrLf & "Validating Value")
        'Set the Value in the Model
        Return Validator.ParseAndSet(CStr(_combo.SelectedItem), False, False, False, DataItemEditor.ChangeLogMode.Automatic, False)

    End Function

    Private Sub _combo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _combo.SelectedValueChanged
        If _combo.Enabled = False Or _isNullValue = True Then
            _combo.SelectedItem = _nullDisplayText 'move back to Null value
            Exit Sub
        End If

        ' Avoids writing back text that already equals the model's display value.
        If (CStr(_combo.SelectedItem) = Validator.DisplayValue) Then Exit Sub
        ValidateValue()

    End Sub

#End Region

End Class
End Namespace
