Imports System.Xml
Imports Localisation

Namespace Licensing

    ''' <summary>
    ''' Keeps the licence state of the main products and their modules. Each product's registration
    ''' mode is kept in the Registration_Settings setting: Local looks for a licence held on this
    ''' machine, Network asks the network licence server, Disabled turns checking off. No licence is
    ''' held on this machine and the server refuses every request, so every product is found
    ''' unregistered and the program runs in demonstration mode.
    ''' </summary>
    Friend Class LicenceManager

        ''' <summary>
        ''' Raised after each product is checked, with the percentage of products checked so far.
        ''' </summary>
        Public Event LicenceCheckStatusChanges(ByVal progress As Integer)
        Public Event LicenceCheckFinished()
        ''' <summary>
        ''' Raised when a network licence held by this machine runs out.
        ''' </summary>
        Public Event RegistrationTimeout()

        Private ReadOnly _settings As Framework.Utilities.App_Options
        Private ReadOnly _server As NetworkLicenceServer
        Private ReadOnly _licences As New Dictionary(Of String, Licence)
        Private ReadOnly _majorProducts As New Dictionary(Of String, Licence)
        Private _checkInProgress As Boolean = False

        Public Sub New(ByVal settingsIn As Framework.Utilities.App_Options, ByVal serverIn As NetworkLicenceServer, ByVal majorProducts As IEnumerable(Of String), ByVal modules As IEnumerable(Of String))
            _settings = settingsIn
            _server = serverIn

            For Each productName As String In majorProducts
                Dim product As New Licence(productName)
                _majorProducts.Add(productName, product)
                _licences.Add(productName, product)
            Next
            For Each productName As String In modules
                _licences.Add(productName, New Licence(productName))
            Next

            ReadRegistrationSettings()
        End Sub

        ''' <summary>
        ''' Every product, main products included, by product name.
        ''' </summary>
        Public ReadOnly Property Licences As Dictionary(Of String, Licence)
            Get
                Return _licences
            End Get
        End Property

        Public ReadOnly Property MajorProducts As Dictionary(Of String, Licence)
            Get
                Return _majorProducts
            End Get
        End Property

        Public ReadOnly Property IsCheckInProgress As Boolean
            Get
                Return _checkInProgress
            End Get
        End Property

        ''' <summary>
        ''' Registered when any main product is registered.
        ''' </summary>
        Public ReadOnly Property Registered As RegisterState
            Get
                For Each product As Licence In _majorProducts.Values
                    If product.Registered Then Return RegisterState.Registered
                Next
                Return RegisterState.Unregistered
            End Get
        End Property

        ''' <summary>
        ''' Checks every product in turn.
        ''' </summary>
        Public Sub CheckLicences()
            _checkInProgress = True
            Dim checkedCount As Integer = 0
            For Each product As Licence In _licences.Values
                CheckLicence(product)
                checkedCount += 1
                RaiseEvent LicenceCheckStatusChanges(CInt(100 * checkedCount / _licences.Count))
            Next
            _checkInProgress = False
            RaiseEvent LicenceCheckFinished()
        End Sub

        ''' <summary>
        ''' A product this manager does not know is not licensed. With checkNow the product is checked
        ''' again first; with showMessage an unlicensed product is reported to the user.
        ''' </summary>
        Public Function IsLicensed(ByVal productName As String, Optional ByVal showMessage As Boolean = False, Optional ByVal checkNow As Boolean = False) As Boolean
            Dim product As Licence = Nothing
            If Not _licences.TryGetValue(productName, product) Then Return False

            If checkNow Then CheckLicence(product)

            If Not product.Registered AndAlso showMessage Then
                MsgBox(String.Format("{0}: {1}", productName, product.RegistrationStatus), MsgBoxStyle.Exclamation, Translator.Translate("Registration"))
            End If
            Return product.Registered
        End Function

        Public Function GetLicenceText(ByVal productName As String) As String
            Dim product As Licence = Nothing
            If Not _licences.TryGetValue(productName, product) Then Return Translator.Translate("Not registered")
            Return product.RegistrationStatus
        End Function

        Public Function GetRegistrationMode(ByVal productName As String) As Scope
            Return _licences(productName).RegistrationMode
        End Function

        ''' <summary>
        ''' Stores the product's new registration mode and checks the product again under it.
        ''' </summary>
        Public Sub SetRegistrationMode(ByVal productName As String, ByVal mode As Scope)
            Dim product As Licence = _licences(productName)
            product.RegistrationMode = mode
            WriteRegistrationSettings()
            CheckLicence(product)
        End Sub

        ''' <summary>
        ''' Checks the product again under its registration mode and tells the user what was found.
        ''' </summary>
        Public Sub ShowRegistrationUI(ByVal productName As String)
            Dim product As Licence = _licences(productName)
            CheckLicence(product)
            MsgBox(String.Format("{0}: {1}", productName, product.RegistrationStatus), MsgBoxStyle.Information, Translator.Translate("Registration"))
        End Sub

        ''' <summary>
        ''' Hands network licences back to the licence server at shutdown.
        ''' </summary>
        Public Sub ReleaseLicences()
            For Each product As Licence In _licences.Values
                If product.RegistrationMode = Scope.Network Then _server.ReleaseLicence(product.ProductName)
            Next
        End Sub

        ''' <summary>
        ''' No licence is held on this machine and the server refuses every request, so the product
        ''' is always found unregistered.
        ''' </summary>
        Private Sub CheckLicence(ByVal product As Licence)
            product.LicenceType = Tier.Demo
            Select Case product.RegistrationMode
                Case Scope.Local
                    product.RegistrationStatus = Translator.Translate("Not registered")
                Case Scope.Network
                    product.RegistrationStatus = String.Format(Translator.Translate("Not registered ({0})"), _server.RequestLicence(product.ProductName))
                Case Scope.Disabled
                    product.RegistrationStatus = Translator.Translate("Licence checking disabled")
            End Select
        End Sub

        ''' <summary>
        ''' Reads &lt;Registration&gt;&lt;Product Name="..." Mode="Network"/&gt;&lt;/Registration&gt;.
        ''' Products not listed, or listed with an unknown mode, keep Local.
        ''' </summary>
        Private Sub ReadRegistrationSettings()
            Dim document As New XmlDocument
            Try
                document.LoadXml(_settings.Registration_Settings)
            Catch ex As XmlException
                Return
            End Try

            For Each productNode As XmlElement In document.SelectNodes("/Registration/Product")
                Dim product As Licence = Nothing
                Dim mode As Scope
                If _licences.TryGetValue(productNode.GetAttribute("Name"), product) AndAlso [Enum].TryParse(productNode.GetAttribute("Mode"), mode) Then
                    product.RegistrationMode = mode
                End If
            Next
        End Sub

        Private Sub WriteRegistrationSettings()
            Dim document As New XmlDocument
            Dim root As XmlElement = document.CreateElement("Registration")
            document.AppendChild(root)
            For Each product As Licence In _licences.Values
                Dim productNode As XmlElement = document.CreateElement("Product")
                productNode.SetAttribute("Name", product.ProductName)
                productNode.SetAttribute("Mode", product.RegistrationMode.ToString())
                root.AppendChild(productNode)
            Next
            _settings.Registration_Settings = document.OuterXml
            _settings.Save()
        End Sub

    End Class

End Namespace
