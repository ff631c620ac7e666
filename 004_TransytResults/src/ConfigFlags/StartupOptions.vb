' Holds process-wide flags and a shared Random; ReadDebugFlag turns DebugMode on when that exact
' argument appears on the command line.
Namespace ConfigFlags
    Class StartupOptions

        Public Shared EnableTracing As Boolean = False
        Public Shared DebugMode As Boolean = False

        Public Shared SharedRandom As New Random

        Public Shared Sub ReadDebugFlag()
            For Each arg As String In System.Environment.GetCommandLineArgs
                If arg = "/debug_sfngjkd" Then
                    DebugMode = True
                End If
            Next
        End Sub
    End Class
End Namespace
