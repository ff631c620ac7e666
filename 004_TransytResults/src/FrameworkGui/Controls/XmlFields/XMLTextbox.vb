Imports DataEditorFields
Imports System.ComponentModel
Imports App.Base
Imports App.FileLoading
Imports ItemEditors

Namespace FrameworkGui.Controls.XmlFields
''' <summary>
''' Provides an XML Control that a user may use to enter text into
''' </summary>
Friend Class XMLTextbox
    Inherits XMLControl

    Private _singleLineFont As New Font("Tahoma", 8, FontStyle.Regular)
    Private _multiLineFont As New Font("Tahoma", 7, FontStyle.Regular)
    Private _isMultiLine As Boolean = False
    Private _hasValidationError As Boolean = False

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property HasCurrentValidationError() As Boolean
        Get
            Return _hasValidationError
        End Get
    End Property

    Protected Overrides Sub EnableInput()
        InputBox.Enabled = True
        ' 9999 is the limit for every editor except StringFieldEditor, which uses its own display
        ' length.
        InputBox.MaxLength = 9999
        If Validator IsNot Nothing Then
            'If this is a text class then set the maximum length that can be displayed
            If TypeOf Validator Is StringFieldEditor Then
                Dim tmpVal = DirectCast(Validator, StringFieldEditor)
                InputBox.MaxLength = tmpVal.DisplayMaxLength
            End If
        End If
    End Sub

    Protected Overrides Sub DisableInput()
        InputBox.Enabled = False
    End Sub

    ''' <summary>
    ''' Deals with issues of the control being enabled
    ''' </summary>
    Protected Overrides ReadOnly Property ControlEnabled() As Boolean
        Get
            Return InputBox.Enabled
        End Get
    End Property

#Region " Text Control Events that should be exposed by parent Control "

    ''' <summary>
    ''' Selecting all lets typing replace the whole value.
    ''' </summary>
    Private Sub XMLTextbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles InputBox.GotFocus
        InputBox.SelectAll()

        'Ensure that the validation graphic is displayed
        NotifyFocusReceived()
    End Sub

    Private Sub XMLTextbox_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles InputBox.PreviewKeyDown
        '*********************************************************************
        ' SPECIAL FUNCTIONALITY - Fixed as the user using the escape key to 
        ' back data changes put into the entry box.
        '*********************************************************************

        If e.KeyCode = Keys.Escape Then
            ' Escape reloads the value from the validator, discarding the typed text.
            Me.RefreshDisplay()
        End If

        ' In single-line mode, Enter moves focus to the next control here. The KeyDown handler
        ' suppresses the same key press so no character or beep follows.
        If Not _isMultiLine And e.KeyCode = Keys.Enter Then
            'Move to the next control.
            DemoMode.FindNextControl(Me).Focus()
        End If

        If Me.ControlEnabled Then
            If e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.PageDown Then
                'If using a spinner control - Mimic the actions of an UpDown
                'control by increases or decreasing the value
                Dim tmp As Double = 1

                'NUMERIC DOUBLE TEXTBOX?s
                If TypeOf Me.Validator Is DecimalFieldEditor Then
                    'MINOR STEP - OVERRIDE
                    tmp = 0.1
                End If

                If e.KeyCode = Keys.PageDown Then
                    tmp = -tmp
                End If

                Dim textStr As String = InputBox.Text
                If IsNumeric(textStr) Then
                    ' Page Up/Down step only numeric text and leave other text unchanged. The step
                    ' is 1, or 0.1 for a DecimalFieldEditor, so "2.5" becomes "2.4" on Page Down.
                    InputBox.Text = CType(CType(InputBox.Text, Double) + tmp, String)
                End If
            End If
        End If
    End Sub

#End Region

    Protected Overrides Sub UpdateLayout()
        Dim scale As Double = Me.DpiY

        'Ensure multi-line scollbars are disabled by default - to prevent initialisation problems
        InputBox.ScrollBars = System.Windows.Forms.ScrollBars.None

        ' Any size other than Compact gives the single-line layout.
        If Me._fontSizeMode <> XMLControl.FontSizeMode.Compact Then

            'Resize the text area for the different text editing mode - Single Line
            InputBox.Font = _singleLineFont
            InputBox.Multiline = False
            InputBox.Bounds = New Rectangle(_label.Width, 0, Me.Width - (_label.Width + IconsWidth + 5), InputBox.Height)
        Else
            'Resize the text area for the different text editing mode - MultiLine
            InputBox.Font = _multiLineFont
            ' Heights scale with DpiY over 100. With DpiY 150, this box is 16 * 150 / 100 = 24
            ' pixels high.
            InputBox.Bounds = New Rectangle(_label.Width, 3, Me.Width - (_label.Width + IconsWidth + 5), CInt(16 * scale / 100))
            InputBox.Multiline = True
            InputBox.AcceptsReturn = False
            InputBox.AcceptsTab = False

            'Add scroll bars when more lines are added
            If InputBox.Text.Contains(vbLf) Then
                InputBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            End If
        End If


        'XML LISTS -  NOTES in LARGE LIST VIEW
        If TypeOf Me.Validator Is StringFieldEditor Then
            _isMultiLine = (CType(Validator, StringFieldEditor)).MultiLine
        Else
            _isMultiLine = False
        End If

        ' _isMultiLine is recomputed on every layout pass, so the Enter handling follows the
        ' latest validator. Notes fields override the height and scrolling set above.
        If _isMultiLine Then
            'Special settings for XML text-fields which are to be used as notes in the XML list (Viewing the Read-Only values as they are entered)
            Me.Height = CInt(60 * scale / 100)
            InputBox.Multiline = True
            InputBox.Height = CInt(60 * scale / 100)
            InputBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            InputBox.AcceptsReturn = True
            Return
        Else
            ' A field docked to fill its cell, or in a table row of fixed height, keeps the height
            ' its cell gives: setting its own would undo the parent's layout, whose next pass
            ' resizes it again, without end under Mono.
            Dim table As TableLayoutPanel = TryCast(Me.Parent, TableLayoutPanel)
            Dim row As Integer = If(table Is Nothing, -1, table.GetRow(Me))
            Dim fixedRow As Boolean = row >= 0 AndAlso row < table.RowStyles.Count AndAlso table.RowStyles(row).SizeType = SizeType.Absolute
            If Me.Dock <> DockStyle.Fill AndAlso Not fixedRow Then Me.Height = CInt(25 * scale / 100)
            Return
        End If
    End Sub

    Protected Overrides Sub RefreshState()
        Dim x As FieldDisplayState = Validator.State

        'Read out the formatted text to the control
        InputBox.Text = x.GetDisplayText(Validator.DisplayValue)
        If Me.IsReadOnly Then
            InputBox.Enabled = False
        Else
            Me.InputBox.SelectionStart = 0
            Me.InputBox.SelectionLength = 0

            ' Result fields are never typed into. When editable, their colour tells up-to-date
            ' results from stale ones.
            If x.IsResult Then
                InputBox.ReadOnly = True
                If x.IsEditable Then
                    If x.ResultsUpToDate Then
                        InputBox.BackColor = ColorPalette.UpToDateResultColor
                    Else
                        InputBox.BackColor = ColorPalette.OutOfDateResultColor
                    End If
                Else
                    InputBox.BackColor = Color.Empty
                End If
            Else
                InputBox.ReadOnly = False
                InputBox.BackColor = Color.Empty
            End If

            If x.IsHighlighted Then
                InputBox.ForeColor = x.DisplayColor
            Else
                InputBox.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
            End If

            InputBox.Enabled = x.IsEditable
        End If

        ' Layout runs after the text is set so that vertical scroll bars match the new text's line
        ' breaks.
        UpdateLayout()
    End Sub

    Private Sub XMLTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        ' Disabled or read-only boxes are not checked, and _hasValidationError keeps its previous
        ' value.
        If InputBox.Enabled = False Or InputBox.ReadOnly Then Exit Sub

        If ValidateValue() Then
            _hasValidationError = False
        Else
            'Focus must be removed, to prevent the superclass from
            'detecting a change of value, during our manual updating of the control
            e.Cancel = True

            ' The field keeps focus because e.Cancel is set. Focusing the form first lets the tab
            ' pages above be switched before Me.Select() returns focus here.
            Me.ParentForm.Focus()

            '*********************************************************************
            ' RIBBON TAB SELECTION - The property change has been rejected.
            ' therefore it is essential to ensure that browser selects the 
            ' tab that contains the invalid XML control.
            '*********************************************************************
            '  As you can't easily access the Ribbon from this part of the code,
            '  Here we simply iterate to the parent tag page - to manually display
            '  this page.

            ' Get the current tab page
            Dim tmpControl As System.Windows.Forms.Control = Me.Parent
            Dim tmpFound As Boolean = False
            Dim tmpTabPage As TabPage = Nothing

            ' Walks up from the parent and selects every TabPage it passes, so nested tab controls
            ' all show this field. The walk stops after the first ancestor whose type equals the
            ' parent form's type. The chain must reach such a control, and every TabPage on it
            ' must sit directly in a TabControl.
            Do Until tmpFound

                'Look to see if matched control is a tabpage
                If TypeOf tmpControl Is TabPage Then

                    tmpTabPage = DirectCast(tmpControl, TabPage)
                    Dim tmpControl2 As TabControl = DirectCast(tmpTabPage.Parent, TabControl)
                    tmpControl2.SelectedTab = tmpTabPage
                    tmpControl2.Refresh()
                End If

                'Look to see if the parent component is the form holding all the components
                If tmpControl.GetType.Equals(Me.ParentForm.GetType) Then
                    tmpFound = True
                End If
                tmpControl = tmpControl.Parent
            Loop

            Me.Select()

            _hasValidationError = True
        End If
    End Sub

    ''' <summary>
    ''' This returns the parse result only. HasCurrentValidationError changes only in the Validating
    ''' handler.
    ''' </summary>
    Public Function ValidateValue() As Boolean
        '*********************************************************************
        'Display the progress to the user in a status bar:
        Logger.Log("XML_Textbox - Validating Value")
        '*********************************************************************

        'Assume that once the textbox passes validation there is no validation error
        Return Validator.ParseAndSet(InputBox.Text, False, False, False, DataItemEditor.ChangeLogMode.Automatic, False)
    End Function

    Private Sub XMLTextbox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles InputBox.DragDrop
        'Can only drop something at a position where the textbox is enabled, and receiving the object at the front of the drag.
        If Validator.State.IsResult = False Then
            'This value has now been dropped
            InputBox.Text = e.Data.GetData(DataFormats.Text).ToString
            InputBox.Focus()
        End If
    End Sub

    Private Sub XMLTextbox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles InputBox.DragEnter
        ' Drops are refused unless the field is not a result and the data carries text.
        e.Effect = DragDropEffects.None

        'Is the box enabled, and is some text being dragged.
        If Validator.State.IsResult = False Then
            If e.Data.GetDataPresent(DataFormats.Text) Then
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub

    Private Sub XMLTextbox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles InputBox.KeyDown
        If Not _isMultiLine And e.KeyCode = Keys.Enter Then
            'We do NOT want to move to the next control, when an Enter is entered into the control
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub XMLTextbox_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        _singleLineFont.Dispose()
        _multiLineFont.Dispose()
    End Sub

End Class
End Namespace
