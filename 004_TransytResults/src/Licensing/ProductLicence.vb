Namespace Licensing

    ''' <summary>
    ''' One product's row in the licence manager form: its name and registration mode, read from and
    ''' written to the licence manager.
    ''' </summary>
    Friend Class ProductLicence

        Private _licences As LicenceManager
        Private ReadOnly _productName As String

        Public Sub New(ByVal licencesIn As LicenceManager, ByVal productNameIn As String)
            _licences = licencesIn
            _productName = productNameIn
        End Sub

        Public ReadOnly Property ProductName As String
            Get
                Return _productName
            End Get
        End Property

        Public Property CurrentRegistrationMode As Scope
            Get
                Return _licences.GetRegistrationMode(_productName)
            End Get
            Set(ByVal value As Scope)
                _licences.SetRegistrationMode(_productName, value)
            End Set
        End Property

        ''' <summary>
        ''' Drops the reference to the licence manager once the form is closed.
        ''' </summary>
        Public Sub ReleaseResources()
            _licences = Nothing
        End Sub

    End Class

End Namespace
