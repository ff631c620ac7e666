' Shows a data item as a link label holding a URL, with a button that prompts for a new address
' and stores it through the validator. RefreshState copies the display text into the label and
' enables it from the field state. The Validating handler re-parses the label text whenever the
' label is enabled. Clicking the link opens it only when the text is an absolute http or https
' URI.
Imports App.FileLoading
Imports ItemEditors
Imports Localisation

Namespace FrameworkGui.Controls.XmlFields
Friend Class XMLHyperlink

    Public Sub New()
        MyBase.new()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Control Specific"

    Protected Overrides Sub EnableInput()
        LinkLabel1.Enabled = True

    End Sub
    Protected Overrides Sub DisableInput()
        LinkLabel1.Enabled = False

    End Sub
    Protected Overrides ReadOnly Property ControlEnabled() As Boolean
        Get
            Return LinkLabel1.Enabled

        End Get
    End Property

    Protected Overrides Sub UpdateLayout()
        ' The link fills the width right of the label, less the icons and a 5 pixel gap, and keeps
        ' its own height.
        LinkLabel1.Bounds() = New Rectangle(_label.Width, 0, Me.Width - (_label.Width + IconsWidth + 5), LinkLabel1.Height)

    End Sub

    Protected Overrides Sub RefreshState()
        With Validator.State
            LinkLabel1.Text = .GetDisplayText(Validator.DisplayValue)
            ' Read-only exits early, so the height isn't refreshed.
            If IsReadOnly Then
                LinkLabel1.Enabled = False
                Exit Sub
            End If
            LinkLabel1.Enabled = .IsEditable
        End With

        ' Field and link heights follow the label so the row matches its caption.
        Me.Height = _label.Height
        LinkLabel1.Height = _label.Height
    End Sub

    Private Sub XMLHyperlink_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyClass.Validating
        ' Disabled links are skipped, so a read-only field never blocks a focus change.
        If LinkLabel1.Enabled Then
            If ValidateValue() = False Then
                e.Cancel = True
                Exit Sub
            End If
        End If

    End Sub

    Public Function ValidateValue() As Boolean

        Logger.Log("XML_Textbox" & vbCrLf & "Validating Value")

        Return Validator.ParseAndSet(LinkLabel1.Text, False, False, False, DataItemEditor.ChangeLogMode.Automatic, False)
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Read-only and non-editable fields ignore the button.
        If Not LinkLabel1.Enabled Then Exit Sub
        Dim input As String = InputBox(Translator.Translate("Enter URL"), "", LinkLabel1.Text)
        ' InputBox returns an empty string on Cancel as well, and an empty reply leaves the link
        ' unchanged, so the URL can't be cleared here.
        If input <> "" Then
            LinkLabel1.Text = input
            Validator.ParseAndSet(LinkLabel1.Text, False, False, False, DataItemEditor.ChangeLogMode.Automatic, False)
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Try
            Dim target As Uri = Nothing
            ' Other schemes, relative text and unparsable strings are ignored, so the label text
            ' can't start arbitrary programs or files.
            If Uri.TryCreate(LinkLabel1.Text, UriKind.Absolute, target) AndAlso
               (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) Then
                Process.Start(target.AbsoluteUri)
            End If
        Catch
            'no escape on text so need to catch bad information
        End Try
    End Sub

#End Region

End Class
End Namespace
