' Default and fallback language names, both set to English.
Namespace Licensing
    Friend Module LanguageSettings
        Public Const DefaultLanguage As String = "English"
        Public Const FallbackLanguage As String = "English"
    End Module
End Namespace
