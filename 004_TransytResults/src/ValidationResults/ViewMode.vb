Namespace ValidationResults
    Public Enum ViewMode
        ''' <summary>
        ''' Error2 is 0, so an unset ViewMode reads as Error2, not NoIssue.
        ''' </summary>
        Error2
        Warning
        Critical2
        Information
        NoIssue
        SignalsWarning
    End Enum
End Namespace
