' Wraps report content in divs styled to avoid page breaks inside them. It counts how many divs
' are open so that a single EndSection closes them all.
Namespace ReportOutput
Public Class PageDivWriter
    Dim helper As ReportContext

    Public Sub New(ByVal helperIn As ReportContext)
        helper = helperIn
    End Sub

    Public Sub BeginSection()
        StartStopNewTemp(helper._writer, True, False)
    End Sub
    Public Sub EndSection()
        StartStopNewTemp(helper._writer, False, True)
    End Sub
    Private Sub StartStopNewTemp(ByVal writer As MultiFormatWriter, ByVal isStart As Boolean, ByVal isEnd As Boolean)
        ' Counts the divs opened since the last EndSection. For example, two BeginSection calls
        ' followed by EndSection write two closing tags and reset this to 0.
        Static LocalCounter As Integer = 0
        If isStart Then
            writer.Write("<div style='page-break-inside:avoid;padding:0;margin:0;'>")
            LocalCounter += 1
        ElseIf isEnd Then
            For i As Integer = 1 To LocalCounter
                writer.Write("</div>")
            Next
            LocalCounter = 0
        End If
    End Sub
End Class
End Namespace
