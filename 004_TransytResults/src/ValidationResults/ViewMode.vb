Namespace ValidationResults
    Public Enum ViewMode
        ''' <summary>
        ''' Error2 is 0, so an unset ViewMode reads as Error2, not Hidden.
        ''' </summary>
        Error2
        Warning
        Critical2
        Information
        Note
        Hidden
    End Enum
End Namespace
