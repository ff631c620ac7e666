' Three ways of deciding whether an item shows: always, never, or by a setting.
Namespace DataEditorFields
    Friend Enum ReportVisibility
        AlwaysVisible
        NeverVisible
        UseSetting
    End Enum
End Namespace
