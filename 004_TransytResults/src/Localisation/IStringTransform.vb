' Three string-to-string steps: trimming, normalizing and encoding text.
Namespace Localisation
    Public Interface IStringTransform
        Function Trim(ByVal text As String) As String
        Function Normalize(ByVal text As String) As String
        Function Encode(ByVal text As String) As String
    End Interface
End Namespace
