' Shows a dialog in which the user picks where a best route starts and ends, each either a
' location or a link/traffic stream, and types the identifying values. Each combo box's choice
' switches which of its side's text boxes are enabled. Clicking OK copies the choices and every
' text box into read-only properties and closes with DialogResult OK. A caller shows the dialog,
' checks for OK, then reads FromType/ToType to know which of the From/To values apply.
Namespace TRANSYT_GUI.Forms
Friend Class frmFindBestRoute

    ''' <summary>
    ''' Pairs a translated label with an endpoint type; ToString returns the label for the combo box
    ''' to display, while handlers cast SelectedItem back to read Value.
    ''' </summary>
    Private Class RouteOption
        Public ReadOnly Text As String
        Public ReadOnly Value As RouteEndpointType

        Public Overrides Function ToString() As String
            Return Text
        End Function

        Public Sub New(ByVal textIn As String, ByVal valueIn As RouteEndpointType)
            Text = textIn
            Value = valueIn
        End Sub
    End Class

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call Localisation.Translator.TranslateFormAndComponents(Me, components)

    End Sub

    ''' <summary>
    ''' Translates the title format and inserts the field name, so basedOnField "Delay" gives "Find
    ''' Best Route (Using (Delay))"; only this constructor fills the combo boxes, so the
    ''' parameterless one leaves them empty.
    ''' </summary>
    Public Sub New(ByVal basedOnField As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call Localisation.Translator.TranslateFormAndComponents(Me, components)

        Text = String.Format(Localisation.Translator.Translate("Find Best Route (Using ({0}))"), basedOnField)

        Call BindLists()
    End Sub

#Region "Bind Lists"
    ''' <summary>
    ''' Both lists hold Location then Link, so index 0 selects Location even though Location's enum
    ''' value is 1; setting SelectedIndex raises the value-changed handler, which sets the enabled
    ''' state of the text boxes.
    ''' </summary>
    Private Sub BindLists()
        cmdFrom.Items.Clear()
        cmdFrom.Items.Add(New RouteOption(Localisation.Translator.Translate("Location"), RouteEndpointType.Location))
        cmdFrom.Items.Add(New RouteOption(Localisation.Translator.Translate("Link or Traffic Stream"), RouteEndpointType.Link))
        ' When this raises the handler, cmdTo has no selection yet, which is why the handler
        ' checks each side for Nothing.
        cmdFrom.SelectedIndex = 0

        cmdTo.Items.Clear()
        cmdTo.Items.Add(New RouteOption(Localisation.Translator.Translate("Location"), RouteEndpointType.Location))
        cmdTo.Items.Add(New RouteOption(Localisation.Translator.Translate("Link or Traffic Stream"), RouteEndpointType.Link))
        cmdTo.SelectedIndex = 0

    End Sub
#End Region

    Public Enum RouteEndpointType
        Link = 0
        Location = 1
    End Enum

    ''' <summary>
    ''' The backing fields keep their defaults (Link, Nothing) until OK is clicked, so the
    ''' properties only hold user input after the dialog returns OK.
    ''' </summary>
    Private _fromType As RouteEndpointType
    Public ReadOnly Property FromType() As RouteEndpointType
        Get
            Return _fromType
        End Get
    End Property

    Private _fromLink As String
    Public ReadOnly Property FromLink() As String
        Get
            Return _fromLink
        End Get
    End Property

    Private _fromOdMatrix As String
    Public ReadOnly Property FromOdMatrix() As String
        Get
            Return _fromOdMatrix
        End Get
    End Property

    Private _fromOdLocation As String
    Public ReadOnly Property FromOdLocation() As String
        Get
            Return _fromOdLocation
        End Get
    End Property

    Private _toType As RouteEndpointType
    Public ReadOnly Property ToType() As RouteEndpointType
        Get
            Return _toType
        End Get
    End Property

    Private _toLink As String
    Public ReadOnly Property ToLink() As String
        Get
            Return _toLink
        End Get
    End Property

    Private _toOdMatrix As String
    Public ReadOnly Property ToOdMatrix() As String
        Get
            Return _toOdMatrix
        End Get
    End Property

    Private _toOdLocation As String
    Public ReadOnly Property ToOdLocation() As String
        Get
            Return _toOdLocation
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        _fromType = CType(cmdFrom.SelectedItem, RouteOption).Value
        _toType = CType(cmdTo.SelectedItem, RouteOption).Value

        ' All six boxes are copied whatever their enabled state, so a caller must go by FromType
        ' and ToType: Link uses the link text, Location uses the OD matrix and location.
        _fromLink = txtLinkFrom.Text
        _fromOdMatrix = txtOdFrom.Text
        _fromOdLocation = txtLocFrom.Text

        _toLink = txtLinkTo.Text
        _toOdMatrix = txtOdTo.Text
        _toOdLocation = txtLocTo.Text

        ' Setting DialogResult before Close is what lets ShowDialog return OK to the caller.
        DialogResult = Windows.Forms.DialogResult.OK

        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel

        Close()
    End Sub

    ''' <summary>
    ''' One handler serves both combo boxes and refreshes both sides on every change; Location
    ''' enables the OD matrix and location boxes and disables the link box, and Link does the
    ''' reverse.
    ''' </summary>
    Private Sub cmdOptions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFrom.SelectedValueChanged, cmdTo.SelectedValueChanged
        If cmdFrom.SelectedItem IsNot Nothing Then
            Select Case (CType(cmdFrom.SelectedItem, RouteOption).Value)
                Case RouteEndpointType.Location
                    txtLinkFrom.Enabled = False
                    txtOdFrom.Enabled = True
                    txtLocFrom.Enabled = True

                Case RouteEndpointType.Link
                    txtLinkFrom.Enabled = True
                    txtOdFrom.Enabled = False
                    txtLocFrom.Enabled = False

                Case Else
                    Throw New NotImplementedException("Unknown Item!")

            End Select
        End If

        If cmdTo.SelectedItem IsNot Nothing Then
            Select Case (CType(cmdTo.SelectedItem, RouteOption).Value)
                Case RouteEndpointType.Location
                    txtLinkTo.Enabled = False
                    txtOdTo.Enabled = True
                    txtLocTo.Enabled = True

                Case RouteEndpointType.Link
                    txtLinkTo.Enabled = True
                    txtOdTo.Enabled = False
                    txtLocTo.Enabled = False

                Case Else
                    Throw New NotImplementedException("Unknown Item!")

            End Select
        End If
    End Sub


End Class
End Namespace
