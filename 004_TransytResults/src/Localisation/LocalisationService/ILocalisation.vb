' A WCF service contract for getting translations, setting translations and querying translation
' history, each scoped by a product Guid and a language. Option Strict On blocks implicit
' narrowing conversions and late binding.
Option Strict On
Option Explicit On


Namespace Localisation.LocalisationService
    
    ''' <summary>
    ''' The configuration name and the action names are identical to those of the Framework
    ''' namespace contract, so both contracts produce the same messages on the wire.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="LocalisationService.ILocalisation"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface ILocalisation
        
        ''' <summary>
        ''' Each OperationContract maps its method to a fixed SOAP Action and ReplyAction. Renaming
        ''' the method alone does not change the messages.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILocalisation/GetTranslations", ReplyAction:="http://tempuri.org/ILocalisation/GetTranslationsResponse")>  _
        Function GetTranslations(ByVal productKey As System.Guid, ByVal language As String) As Localisation.LocalisationService.Translation()
        
        ''' <summary>
        ''' There is no IsOneWay setting, so this is request-reply: the call blocks until the
        ''' service replies or faults.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILocalisation/SetTranslations", ReplyAction:="http://tempuri.org/ILocalisation/SetTranslationsResponse")>  _
        Sub SetTranslations(ByVal productKey As System.Guid, ByVal language As String, ByVal values() As Localisation.LocalisationService.Translation)
        
        ''' <summary>
        ''' itemKeys narrows the history query to specific keys for the given product and language.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILocalisation/GetTranslationHistory", ReplyAction:="http://tempuri.org/ILocalisation/GetTranslationHistoryResponse")>  _
        Function GetTranslationHistory(ByVal productKey As System.Guid, ByVal language As String, ByVal itemKeys() As String) As Localisation.LocalisationService.Translation()
    End Interface
    
End Namespace
