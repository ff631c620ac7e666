Namespace App.FileLoading
''' <summary>
''' Describes the platform the program runs on, for logs, error reports and the about box.
''' </summary>
Friend Class SystemInfo

    ''' <summary>
    ''' "64-bit" or "32-bit", after the running process.
    ''' </summary>
    Public Shared Function PlatformDescription() As String
        Return If(Environment.Is64BitProcess, "64-bit", "32-bit")
    End Function

End Class
End Namespace
