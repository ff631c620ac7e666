' A WCF service contract for reading, writing and querying the history of translations. Every
' operation is keyed by a product Guid and a language string. Option Strict On in this file
' forbids implicit narrowing conversions and late binding.
Option Strict On
Option Explicit On


Namespace Framework.LocalisationService
    
    ''' <summary>
    ''' ConfigurationName is the name that a client endpoint's contract setting in the application
    ''' configuration must match. The Localisation namespace contract uses the same name.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="LocalisationService.ILocalisation")>  _
    Public Interface ILocalisation
        
        ''' <summary>
        ''' The Translation element type is qualified with Global., so the lookup starts at the
        ''' global namespace instead of inside Framework.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILocalisation/GetTranslations", ReplyAction:="http://tempuri.org/ILocalisation/GetTranslationsResponse")>  _
        Function GetTranslations(ByVal productKey As System.Guid, ByVal language As String) As Global.Localisation.LocalisationService.Translation()
        
        ''' <summary>
        ''' The Sub leaves IsOneWay at its default of false and sets a ReplyAction. The caller
        ''' therefore still waits for a reply message even though nothing is returned.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILocalisation/SetTranslations", ReplyAction:="http://tempuri.org/ILocalisation/SetTranslationsResponse")>  _
        Sub SetTranslations(ByVal productKey As System.Guid, ByVal language As String, ByVal values() As Global.Localisation.LocalisationService.Translation)
        
        ''' <summary>
        ''' Returns Translation entries for the item keys passed in, within the given product and
        ''' language.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ILocalisation/GetTranslationHistory", ReplyAction:="http://tempuri.org/ILocalisation/GetTranslationHistoryResponse")>  _
        Function GetTranslationHistory(ByVal productKey As System.Guid, ByVal language As String, ByVal itemKeys() As String) As Global.Localisation.LocalisationService.Translation()
    End Interface
    
End Namespace
