' Exposes the localisation service as a WCF client. Each operation is passed unchanged to the
' channel that ClientBase builds for the ILocalisation contract, so translations are read, written
' and queried for history on the remote service, keyed by product key and language. The
' constructors only choose how that channel's endpoint is found: from configuration by name, with
' an overriding address, or from a binding and address given in code.
Namespace App.LocalisationClient

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
 System.Diagnostics.DebuggerStepThroughAttribute()>
Friend Class LocalisationServiceClient
    Inherits System.ServiceModel.ClientBase(Of Framework.LocalisationService.ILocalisation)
    Implements Framework.LocalisationService.ILocalisation

    ''' <summary>
    ''' Uses the endpoint configured for the ILocalisation contract in the application configuration
    ''' file.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Function GetTranslations(ByVal productKey As System.Guid, ByVal language As String) As Localisation.LocalisationService.Translation() Implements Framework.LocalisationService.ILocalisation.GetTranslations
        ' Each call blocks until the service replies, and communication or service faults reach
        ' the caller as exceptions.
        Return MyBase.Channel.GetTranslations(productKey, language)
    End Function

    Public Sub SetTranslations(ByVal productKey As System.Guid, ByVal language As String, ByVal values() As Localisation.LocalisationService.Translation) Implements Framework.LocalisationService.ILocalisation.SetTranslations
        MyBase.Channel.SetTranslations(productKey, language, values)
    End Sub

    Public Function GetTranslationHistory(ByVal productKey As System.Guid, ByVal language As String, ByVal itemKeys() As String) As Localisation.LocalisationService.Translation() Implements Framework.LocalisationService.ILocalisation.GetTranslationHistory
        Return MyBase.Channel.GetTranslationHistory(productKey, language, itemKeys)
    End Function

End Class

End Namespace
