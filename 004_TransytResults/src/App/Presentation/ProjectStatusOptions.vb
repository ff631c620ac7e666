' Provides the eleven project status names in a fixed order, each passed through the translator on
' every call.
Imports App.Base

Namespace App.Presentation
Friend Class ProjectStatusOptions
    Inherits StatusListBase

    Public Overrides Function GetStatusNames() As String()
        ' The first entry stands for no status; the rest run from work in progress through
        ' checking and approval to client approval.
        Return New String() {
            Localisation.Translator.Translate("[no status]"),
            Localisation.Translator.Translate("in progress"),
            Localisation.Translator.Translate("revisions needed"),
            Localisation.Translator.Translate("flow revisions needed"),
            Localisation.Translator.Translate("model revisions needed"),
            Localisation.Translator.Translate("needs checking"),
            Localisation.Translator.Translate("checked and correct"),
            Localisation.Translator.Translate("internally approved"),
            Localisation.Translator.Translate("final base model"),
            Localisation.Translator.Translate("client-ready file"),
            Localisation.Translator.Translate("client approved")
        }
    End Function

End Class
End Namespace
