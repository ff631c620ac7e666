Namespace DataEditorFields
    Friend Enum Sign2
        AlwaysVisible
        NeverVisible
        UseSetting
    End Enum
End Namespace
