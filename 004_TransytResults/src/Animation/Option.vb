Namespace Animation
    Friend Enum [Option]
        ''' <summary>
        ''' A stage starts running.
        ''' </summary>
        stage
        ''' <summary>
        ''' Every signalled item agrees with the running stage (or no longer does).
        ''' </summary>
        Stgchg
    End Enum
End Namespace
