' Acts as the WCF client proxy for the localisation service. The constructors only choose how
' ClientBase builds its channel: default configuration, a named endpoint configuration, a
' replacement address, or an explicit binding and address. Each operation forwards its arguments
' unchanged through Channel and returns the service's result. This class adds no caching,
' validation or error handling, so communication faults reach the caller directly.
Namespace LocalisationServiceClients
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
Friend Class LocalisationServiceClient
    Inherits Global.System.ServiceModel.ClientBase(Of Global.Localisation.LocalisationService.ILocalisation)
    Implements Global.Localisation.LocalisationService.ILocalisation

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    ''' <summary>
    ''' The address given here replaces the one in the named endpoint configuration; the binding
    ''' still comes from that configuration.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As Global.System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal binding As Global.System.ServiceModel.Channels.Binding, ByVal remoteAddress As Global.System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Function GetTranslations(ByVal productKey As Global.System.Guid, ByVal language As String) As Global.Localisation.LocalisationService.Translation() Implements Global.Localisation.LocalisationService.ILocalisation.GetTranslations
        Return MyBase.Channel.GetTranslations(productKey, language)
    End Function

    Public Sub SetTranslations(ByVal productKey As Global.System.Guid, ByVal language As String, ByVal values() As Global.Localisation.LocalisationService.Translation) Implements Global.Localisation.LocalisationService.ILocalisation.SetTranslations
        MyBase.Channel.SetTranslations(productKey, language, values)
    End Sub

    ''' <summary>
    ''' Returns the Translation records for the given item keys of one product and language, as the
    ''' service supplies them.
    ''' </summary>
    Public Function GetTranslationHistory(ByVal productKey As Global.System.Guid, ByVal language As String, ByVal itemKeys() As String) As Global.Localisation.LocalisationService.Translation() Implements Global.Localisation.LocalisationService.ILocalisation.GetTranslationHistory
        Return MyBase.Channel.GetTranslationHistory(productKey, language, itemKeys)
    End Function
End Class
End Namespace
