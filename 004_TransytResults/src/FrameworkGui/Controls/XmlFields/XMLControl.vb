' Base user control for one data field, made of a label, an info icon and an input supplied by a
' derived class. Setting Validator stores the editor and its data file, which hooks the file's
' RefreshFileData event, then runs AttachValidator to refresh the display and set up the tooltip;
' setting it to Nothing detaches and disables input. RefreshDisplay sets the label text, icon and
' visibility from the validator state, then calls the derived RefreshState. ArrangeLayout applies
' fonts and colours, then calls the derived UpdateLayout. The base UpdateLayout, RefreshState,
' EnableInput and DisableInput throw outside design mode, and ControlEnabled always throws, so
' derived classes must override them.
Imports ItemEditors
Imports ItemEditors.DataItemEditor
Imports Utilities
Imports Framework.DataFileNS
Imports App.FileLoading
Imports App.Base
Imports DataEditorFields
Imports App.Common
Imports FrameworkGui.Forms
Imports Localisation

Namespace FrameworkGui.Controls.XmlFields
Friend Class XMLControl

    Public Delegate Sub FocusReceivedHandler(ByVal sender As Object)

    Enum FontSizeMode As Integer
        Compact = 0
        Standard = 1
    End Enum

    ''' <summary>
    ''' The control owns both fonts and disposes them in its Disposed handler; ArrangeLayout picks
    ''' one according to _fontSizeMode.
    ''' </summary>
    Private _standardFont As New Font("Tahoma", 8)
    Private _compactFont As New Font("Tahoma", 7)
    Protected _fontSizeMode As FontSizeMode = FontSizeMode.Standard
    Protected _isFontBold As Boolean = True
    Protected _foreColour As Color = Color.Black
    Protected _backColour As Color = Color.Transparent
    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return _isReadOnly
        End Get
    End Property

    ''' <summary>
    ''' A read-only field keeps its label text and visibility when RefreshDisplay runs and when it
    ''' is detached; derived RefreshState methods disable their input.
    ''' </summary>
    Public Sub SetReadOnly()
        _isReadOnly = True
        RefreshDisplay()
    End Sub
    Public Sub ClearReadOnly()
        _isReadOnly = False
        RefreshDisplay()
    End Sub
    Private _isReadOnly As Boolean = False
    Public Event ReceivedFocus As FocusReceivedHandler
    Protected _forceVisibleValue As Boolean = False
    ''' <summary>
    ''' When set, RefreshDisplay shows the control whatever state.IsVisible says; the setter does
    ''' not refresh, so the change applies at the next RefreshDisplay.
    ''' </summary>
    Public Property ForceVisible() As Boolean
        Get
            Return _forceVisibleValue
        End Get
        Set(ByVal value As Boolean)
            _forceVisibleValue = value
        End Set
    End Property

    Private _showUnits As Boolean = True
    ''' <summary>
    ''' Gets or sets whether the name of the units should be shown in the label.
    ''' </summary>
    Public Property ShowUnits() As Boolean
        Get
            Return _showUnits
        End Get
        Set(ByVal value As Boolean)
            _showUnits = value
            RefreshDisplay()
        End Set
    End Property

    ''' <summary>
    ''' After RefreshDisplay this is 0 when there is no icon and 23 otherwise.
    ''' </summary>
    Protected ReadOnly Property IconsWidth() As Integer
        Get
            Return _icon.Width
        End Get
    End Property

    Private _validator As DataItemEditor = Nothing
    Private WithEvents _datafile As Framework.DataFileNS.DataFile = Nothing
    Private _dpiY As Double = -1
    Private _labelWidth As Integer = 50
    ''' <summary>
    ''' Visibility recorded by the last RefreshDisplay; it is Nothing until the first one.
    ''' </summary>
    Private _lastVisible As Boolean?

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Validator() As DataItemEditor
        Get
            Return _validator
        End Get
        Set(ByVal value As DataItemEditor)
            ' Assigning Nothing detaches instead of storing the value.
            If value Is Nothing Then
                DetachValidator()
                Return
            End If
            _validator = value
            ' Because _datafile is WithEvents, assigning it moves the RefreshFileData handler to
            ' the new file before AttachValidator runs the first refresh.
            _datafile = _validator.DataFile
            AttachValidator()
        End Set
    End Property

    ''' <summary>
    ''' DPI is read once from the display and cached, and -1 means not yet read. Reading it from the
    ''' field's own window made that window while its data screen had none yet; Mono moves such a
    ''' window into its parent's only if the field is visible when the parent is shown, so a hidden
    ''' field never showed when made visible later.
    ''' </summary>
    Protected ReadOnly Property DpiY() As Double
        Get
            If _dpiY < 0 Then
                Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                _dpiY = g.DpiY
            End If
            Return _dpiY
        End Get
    End Property

    Private Sub Label_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles _label.DoubleClick
        If _validator IsNot Nothing Then
            ' Double-clicking the label opens the glossary form for the bound data file; nothing
            ' happens while the control is unbound.
            frmTemplateMDIChild.LoadForm(_validator.DataFile, GetType(frmGlossary), False, True, True)
        End If
    End Sub

    Private Sub XMLControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ArrangeLayout()
    End Sub

    Public ReadOnly Property LabelTextWidth As Integer
        Get
            Return CInt(ColorPalette.MeasureText(_label.Text, _label.Font).Width)
        End Get
    End Property

    Public ReadOnly Property LabelText() As String
        Get
            Return _label.Text
        End Get
    End Property

    ''' <summary>
    ''' This is called from the Form properties designer 
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DesignLabelText As String
        Get
            Return _label.Text
        End Get
        Set(ByVal value As String)
            ' Once a validator is bound, RefreshDisplay owns the label text, so text set from the
            ' designer is ignored.
            If _validator Is Nothing Then
                _label.Text = value
            End If
        End Set
    End Property

    Public Property ControlFontBold() As Boolean
        Get
            Return _isFontBold
        End Get
        Set(ByVal value As Boolean)
            _isFontBold = value
            ArrangeLayout()
        End Set
    End Property

    Public Property ControlFontSize() As FontSizeMode
        Get
            Return _fontSizeMode
        End Get
        Set(ByVal value As FontSizeMode)
            _fontSizeMode = value

            ArrangeLayout()
        End Set
    End Property

    Public Property ControlBackColor() As Color
        Get
            Return _backColour
        End Get
        Set(ByVal value As Color)
            _backColour = value

            ApplyColours()
        End Set
    End Property

    Public Property ControlForeColor() As Color
        Get
            Return _foreColour
        End Get
        Set(ByVal value As Color)
            _foreColour = value

            ApplyColours()
        End Set
    End Property

    Public Property LabelWidth() As Integer
        Get
            Return _labelWidth
        End Get
        Set(ByVal value As Integer)
            _labelWidth = value
            ArrangeLayout()
        End Set
    End Property

    Protected Overridable ReadOnly Property ControlEnabled() As Boolean
        Get
            Throw New Exception("This must be overriden")
        End Get
    End Property
    Protected Sub NotifyFocusReceived()
        ' When the parent form is an MDI child it is focused first. The event is then raised
        ' before the item is made active, and Validator must be set because its DataFile is read.
        If Me.ParentForm.MdiParent IsNot Nothing Then
            Me.ParentForm.Focus()
        End If
        RaiseEvent ReceivedFocus(Me)
        Validator.DataFile.SelectedItems.SetActiveDataField(Me, Validator.DataItem)
    End Sub

    Private Sub Label_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _label.Click
        [Select]()
    End Sub

    Public Overloads Sub [Select]()
        Me.Focus()
        NotifyFocusReceived()
    End Sub

    ''' <summary>
    ''' Tab moves into the field's input only once its form has taken the field as its active
    ''' control. While another field refuses its value the form keeps that field, and Mono's
    ''' container would otherwise validate it again and keep it as this field's active control.
    ''' </summary>
    Protected Overloads Overrides Sub [Select](ByVal directed As Boolean, ByVal forward As Boolean)
        ' The directed move passes on with SelectNextControl (tab stops only, nested, no wrap)
        ' from the start of the tab order.
        MyBase.Select(False, forward)
        If directed AndAlso Parent.GetContainerControl().ActiveControl Is Me Then SelectNextControl(Nothing, forward, True, True, False)
    End Sub

    Private Sub XMLControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ArrangeLayout()
    End Sub

    Private Sub ApplyColours()
        _label.ForeColor = _foreColour
        MyBase.BackColor = _backColour
        _label.BackColor = System.Drawing.Color.Transparent

        ' The schema attributes override the chosen fore colour; b:highlight is checked last, so
        ' blue wins when both attributes are present.
        If _validator IsNot Nothing AndAlso _validator.DataItem.Schema.SchemaNode.Attributes("b:todo") IsNot Nothing Then
            _label.ForeColor = System.Drawing.Color.Red
        End If
        If _validator IsNot Nothing AndAlso _validator.DataItem.Schema.SchemaNode.Attributes("b:highlight") IsNot Nothing Then
            _label.ForeColor = System.Drawing.Color.Blue
        End If
    End Sub

    Private Sub ArrangeLayout()
        ' Before the handle exists, layout is skipped, and the Load handler runs it again.
        If Me.Created Then
            _label.Bounds = New Rectangle(0, 4, _labelWidth, Height - 4)
            If _fontSizeMode = FontSizeMode.Compact Then
                _label.Font = _compactFont
            Else
                _label.Font = _standardFont
            End If
            If _isFontBold Then
                ' The bold font is built anew from the chosen size font on each layout.
                _label.Font = New System.Drawing.Font(_label.Font, FontStyle.Bold)
            End If
            _label.TextAlign = ContentAlignment.TopLeft
            ApplyColours()
            ' The derived UpdateLayout runs last, so it sees the final label bounds and fonts.
            UpdateLayout()
        End If
    End Sub

    Protected Overridable Sub UpdateLayout()
        If Not Me.DesignMode Then
            Throw New Exception("This must be overriden")
        End If
    End Sub

    Private Sub DataFile_RefreshFileData(ByVal refreshAll As Boolean, ByVal sender As Object) Handles _datafile.RefreshFileData
        If _validator IsNot Nothing Then
            ' An item now outside the data root detaches the control, which leaves it disabled
            ' and, unless read-only, labelled "<<No Validator>>".
            If DataModelUtilities.UtilDataModel.IsOutsideDataRoot(_validator.DataFile, _validator.DataItem) Then
                'this element has been blanked
                Validator = Nothing
                Return
            End If
            RefreshDisplay()
        End If
    End Sub

    Protected Sub RefreshDisplay()
        If _validator IsNot Nothing Then
            Dim iconName As InfoIconState = _validator.GetCurrentInfoIcon
            _icon.Image = ShellHelper.GetIconForKind(iconName, False)

            ' Zero width hides the icon; otherwise it is 23 pixels wide and right-aligned to the
            ' control.
            If (iconName = InfoIconState.NoIcon) Then
                _icon.Width = 0
            Else
                _icon.Width = 23
                _icon.Left = Me.Width - _icon.Width
            End If

            If Not IsReadOnly Then
                'CONTROL CONTENTS
                Dim state As FieldDisplayState = Validator.State
                ' A translated "{0} ({1})" turns a display name A and a value B into "A (B)"; with
                ' ShowUnits off or an empty value only the name is shown.
                If (_showUnits And state.Value.Length > 0) Then
                    _label.Text = String.Format(Translator.Translate("{0} ({1})"), state.DisplayName, state.Value)
                Else
                    _label.Text = state.DisplayName
                End If


                'CONTROL ENABLED
                If state.IsIntermediate Then
                    _label.Enabled = True
                Else
                    _label.Enabled = True
                End If

                'VIEW ID InVisibility
                If _forceVisibleValue Then
                    ' Visible is assigned only on the first refresh or when state.IsVisible
                    ' differs from the last recorded visibility, so a visibility set elsewhere
                    ' lasts until the state changes.
                    If Not _lastVisible.HasValue OrElse _lastVisible <> state.IsVisible Then Me.Visible = True
                Else
                    If Not _lastVisible.HasValue OrElse _lastVisible <> state.IsVisible Then Me.Visible = state.IsVisible
                End If
                _lastVisible = Me.Visible
            End If

            ' RefreshState runs for read-only fields too.
            RefreshState()
            If AppState.DebugMode AndAlso Validator.DataItem.Schema.SchemaNode.Attributes("b:debug_hide_element") IsNot Nothing Then
                Me._label.Text = "<<HIDDEN>> " & Me._label.Text
            End If

            ' Colours are reapplied last so the schema attribute colours win over the label
            ' colour.
            ApplyColours()
        End If
    End Sub

    Protected Overridable Sub RefreshState()
        If Not Me.DesignMode Then
            Throw New Exception("This must be overridden")
        End If
    End Sub

    Private Sub AttachValidator()

        ' In the designer the control is disabled and nothing is bound.
        If Me.DesignMode Then
            Me.Enabled = False
            Exit Sub
        End If
        If Not Me.Enabled Then Me.Enabled = True


        EnableInput()

        ' The first display update goes through the same path as data-file refreshes.
        DataFile_RefreshFileData(True, Nothing)

        ' The tooltip waits 1 second, shows for 15 seconds as a balloon titled with the schema
        ' display name, and is attached to the icon only when the icon has tooltip text.
        _tooltip.InitialDelay = 1000
        _tooltip.AutoPopDelay = 15000
        _tooltip.ReshowDelay = 1000
        _tooltip.IsBalloon = True
        _tooltip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        _tooltip.ToolTipTitle = _validator.DataItem.Schema.DisplayName
        _tooltip.ShowAlways = False
        _tooltip.Active = True
        Dim tiptext As String = Validator.GetCurrentInfoIconTooltip
        If tiptext.Length > 0 Then
            _tooltip.SetToolTip(_icon, tiptext)
        End If

        ' A hand cursor marks a clickable icon; Icon_Click ignores clicks otherwise.
        If _validator.GetCurrentInfoIconClickable Then
            _icon.Cursor = Cursors.Hand
        Else
            _icon.Cursor = Cursors.Arrow
        End If

        Refresh()

    End Sub

    Private Sub DetachValidator()
        ' The placeholder label and name are written only when the field is not read-only.
        Me.Enabled = False

        If Not IsReadOnly Then
            _label.Text = "<<No Validator>>"
            Me.Name = "Item Blanked"
        End If

        _validator = Nothing
        ' Clearing the WithEvents field unhooks the data-file refresh handler.
        _datafile = Nothing
        _tooltip.RemoveAll()

        DisableInput()
    End Sub

    Protected Overridable Sub EnableInput()
        If Not Me.DesignMode Then
            Throw New Exception("This must be overridden")
        End If
    End Sub
    Protected Overridable Sub DisableInput()
        If Not Me.DesignMode Then
            Throw New Exception("This must be overridden")
        End If
    End Sub

    Private Sub ReleaseReferences()
        ' Goes through the Validator setter, so the full detach runs as well.
        Validator = Nothing
        _datafile = Nothing
    End Sub

    Private Sub XMLControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        _standardFont.Dispose()
        _compactFont.Dispose()
    End Sub

    Private Sub Icon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _icon.Click
        If Not _validator.GetCurrentInfoIconClickable Then
            Exit Sub
        End If

        ' Analysis icons add the item to the analysis set and demand icons to the demand set; any
        ' other icon state does nothing.
        Select Case _validator.GetCurrentInfoIcon
            Case InfoIconState.AnalysisInherited, InfoIconState.AnalysisUniform, InfoIconState.AnalysisIndependent
                _validator.AddToAnalysisSet()
            Case InfoIconState.DemandInherited, InfoIconState.DemandUniform, InfoIconState.DemandIndependent
                _validator.AddToDemandSet()
        End Select
    End Sub

End Class
End Namespace
