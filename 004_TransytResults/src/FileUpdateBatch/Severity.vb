' Three ordered levels, from Information (0) to Failure (2).
Namespace FileUpdateBatch

    Friend Enum Severity
        Information
        Warning
        Failure
    End Enum

End Namespace
