Namespace App.FileLoading
''' <summary>
''' Trace lines for the program's debug log. They reach the log file in debug mode only.
''' </summary>
Friend Class Logger

    Public Shared Sub Log(ByVal message As String)
        App.Common.AppHost.ElvitroApplication.Log.WriteEntry(message, True)
    End Sub

    ''' <summary>
    ''' A heading line that separates one stage of work from the next in the log.
    ''' </summary>
    Public Shared Sub LoggingSubSubHeader(ByVal title As String)
        Log("---- " & title & " ----")
    End Sub

    ''' <summary>
    ''' A user-entered name as shown in headings: trimmed, and empty when there is none.
    ''' </summary>
    Public Shared Function FormatName(ByVal name As String) As String
        If name Is Nothing Then Return ""
        Return name.Trim()
    End Function

End Class
End Namespace
