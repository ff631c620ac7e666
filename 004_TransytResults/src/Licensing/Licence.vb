Namespace Licensing

    ''' <summary>
    ''' The licence state of one product as the licence manager last found it.
    ''' </summary>
    Friend Class Licence

        Private ReadOnly _productName As String
        Public ReadOnly Property ProductName As String
            Get
                Return _productName
            End Get
        End Property

        ''' <summary>
        ''' Where the licence is looked for. Set by the licence manager from the registration
        ''' settings.
        ''' </summary>
        Public Property RegistrationMode As Scope = Scope.Local

        ''' <summary>
        ''' The kind of licence found; Demo when none was found.
        ''' </summary>
        Public Property LicenceType As Tier = Tier.Demo

        ''' <summary>
        ''' The text shown for this licence in the about box, the licence manager and support
        ''' reports.
        ''' </summary>
        Public Property RegistrationStatus As String = ""

        Public ReadOnly Property Registered As Boolean
            Get
                Return LicenceType <> Tier.Demo
            End Get
        End Property

        Public Sub New(ByVal productNameIn As String)
            _productName = productNameIn
        End Sub

    End Class

End Namespace
