Namespace DataEditorFields
    Friend Enum Sign2
        ''' <summary>
        ''' Zero has value 1, not 0, so a default Sign2 means Negative.
        ''' </summary>
        Negative
        Zero
        Positive
    End Enum
End Namespace
