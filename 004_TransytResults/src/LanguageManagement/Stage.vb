Namespace LanguageManagement
    ''' <summary>
    ''' The languages the program can be shown in. Random marks text for testing translations.
    ''' </summary>
    Friend Enum Stage
        English
        Russian
        Portuguese
        French
        Random
    End Enum
End Namespace
