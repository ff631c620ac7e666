' Shows a product's licence details and lets the user change its licence mode or open
' registration. Assigning DataSource, picking a mode in the combo box and clicking the link each
' end in RefreshDisplay, which rebuilds the labels, the combo selection and the link from the
' current licence object. Registration state and status text come from the LicenceManager passed
' to the constructor, so every refresh that has a licence object queries that manager.
Option Explicit On
Imports Licensing
Imports Localisation

Namespace FrameworkGui.Controls
Friend Class ProductRegistrationControl
    Private _data As ProductLicence
    Public Property DataSource() As ProductLicence
        Get
            Return _data
        End Get
        Set(value As ProductLicence)
            _data = value
            ' Every assignment, including Nothing, rebuilds the display at once.
            RefreshDisplay()
        End Set
    End Property

    Protected Sub RefreshDisplay()
        ' With no licence object, the product and status read Unknown and the link is hidden, so
        ' the manager is never queried.
        If _data Is Nothing Then
            Me.labelProduct.Text = Translator.Translate("Unknown")
            labelStatus.Text = Translator.Translate("Unknown")
            linkManageLicence.Visible = False
            Return
        End If
        Me.labelProduct.Text = GetProductName(_data.ProductName)
        ' Selecting the option that matches the licence keeps the combo box in step with the
        ' current mode.
        Me.comboLicenceType.SelectedItem = LicenceTypeDictionary(_data.CurrentRegistrationMode)
        labelStatus.Visible = True
        ' Network always offers setup. Local offers transfer or registration, depending on whether
        ' the manager reports the product licensed. Disabled hides both the link and the status
        ' label.
        Select Case _data.CurrentRegistrationMode
            Case Scope.Network
                linkManageLicence.Text = Translator.Translate("Setup Licence")
                linkManageLicence.Visible = True
            Case Scope.Local
                If Registered(_data.ProductName) Then
                    linkManageLicence.Text = Translator.Translate("Transfer/Update Licence")
                Else
                    linkManageLicence.Text = Translator.Translate("Register Licence")
                End If
                linkManageLicence.Visible = True
            Case Scope.Disabled
                linkManageLicence.Text = Translator.Translate("N/A")
                linkManageLicence.Visible = False
                labelStatus.Visible = False
            Case Else
                Throw New Exception("Unknown Registration Mode")
        End Select
        ' The status is fetched and trimmed for every known mode, even Disabled, where the label
        ' has just been hidden.
        Me.labelStatus.Text = Status(_data.ProductName).Trim

    End Sub

    ''' <summary>
    ''' Strips the module suffixes so only the base product name shows. For example, "X - Roundabout
    ''' Module" becomes "X", and a name with none of the three suffixes comes back unchanged.
    ''' </summary>
    Private Function GetProductName(inName As String) As String
        Dim s As String = inName
        s = Replace(s, " - Roundabout Module", "")
        s = Replace(s, " - Priority Intersection Module", "")
        s = Replace(s, " - Signalised Intersection Module", "")
        Return s
    End Function

    Private Sub linkManageLicence_LinkClicked(sender As [Object], e As System.EventArgs) Handles linkManageLicence.LinkClicked
        If _data IsNot Nothing Then
            ManageLicence(_data.ProductName)
        End If
        ' Refreshing after the registration UI returns lets the link change from Register to
        ' Transfer/Update once the product is licensed.
        RefreshDisplay()
    End Sub
    ''' <summary>
    ''' The selected value is cast to LicenceOption and its Type is written into the licence, so the
    ''' combo directly changes the registration mode. A missing licence or an empty selection only
    ''' refreshes.
    ''' </summary>
    Private Sub comboLicenceType_Selected(sender As [Object], e As EventArgs) Handles comboLicenceType.SelectedValueChanged
        If _data Is Nothing Then
        ElseIf comboLicenceType.SelectedValue Is Nothing Then
        ElseIf Not DirectCast(comboLicenceType.SelectedValue, LicenceOption).Equals(_data.CurrentRegistrationMode) Then
            _data.CurrentRegistrationMode = DirectCast(comboLicenceType.SelectedValue, LicenceOption).Type
        End If
        RefreshDisplay()
    End Sub

    ''' <summary>
    ''' Holds one option per supported mode. RefreshDisplay selects from here, so the selected item
    ''' is the same instance that sits in the combo's list.
    ''' </summary>
    Private ReadOnly LicenceTypeDictionary As Dictionary(Of Scope, LicenceOption)
    Private _licenceManager As LicenceManager

    Public Sub New(licencesIn As LicenceManager)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _licenceManager = licencesIn

        LicenceTypeDictionary = New Dictionary(Of Scope, LicenceOption)()
        LicenceTypeDictionary.Add(Scope.Local, New LicenceOption(Scope.Local, Translator.Translate("Standalone")))
        LicenceTypeDictionary.Add(Scope.Network, New LicenceOption(Scope.Network, Translator.Translate("Network")))
        LicenceTypeDictionary.Add(Scope.Disabled, New LicenceOption(Scope.Disabled, Translator.Translate("Disabled")))

        ' The combo is bound to a copy of the three options and displays each through ToString,
        ' which is its translated name.
        comboLicenceType.DataSource = New List(Of LicenceOption)(LicenceTypeDictionary.Values)

    End Sub
    Private ReadOnly Property Status(productName As String) As String
        Get
            Return _licenceManager.GetLicenceText(productName)
        End Get
    End Property
    Private ReadOnly Property Registered(productName As String) As Boolean
        Get
            Return _licenceManager.IsLicensed(productName)
        End Get
    End Property
    Private Sub ManageLicence(productName As String)
        _licenceManager.ShowRegistrationUI(productName)
    End Sub

    ''' <summary>
    ''' Pairs a licence mode with its translated label. ToString returns the label, so list controls
    ''' display that label.
    ''' </summary>
    Private Class LicenceOption
        Public ReadOnly Property Name As String
            Get
                Return _DisplayName
            End Get
        End Property
        Public ReadOnly Property Type As Scope
            Get
                Return _LicenceType
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function

        Public Sub New(licenceTypeIn As Scope, displayNameIn As String)
            _LicenceType = licenceTypeIn
            _DisplayName = displayNameIn
        End Sub
        Private _LicenceType As Scope
        Private _DisplayName As String
    End Class

End Class
End Namespace
