Namespace App.SignalDefaults
    Public Enum Status
        ''' <summary>
        ''' None is 0 and comes before Pending, so new items start as None.
        ''' </summary>
        None
        Pending
        Running
        Complete
        Failed
        Cancelled
        Skipped
    End Enum
End Namespace
