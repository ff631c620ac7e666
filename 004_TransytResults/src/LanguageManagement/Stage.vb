Namespace LanguageManagement
    Friend Enum Stage
        ''' <summary>
        ''' None is 0 and Complete is 4, the last stage.
        ''' </summary>
        None
        Loading
        Translating
        Saving
        Complete
    End Enum
End Namespace
