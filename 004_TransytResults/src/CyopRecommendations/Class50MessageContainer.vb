' Collects summary messages and joins them into one string with a chosen separator, optionally
' framed by a start and an end message. Plain strings passed to Add are trimmed and wrapped in
' asterisks before they are stored as SummaryMessage items. ToString reads the list and the start
' and end text at the time it is called.
Namespace CyopRecommendations
Friend Class SummaryMessageList
    Inherits List(Of SummaryMessage)

    'Stores summary messages

    Enum SummaryFormat
        CrLf = 1
        HtmlBreak = 2
        EscapedCr = 3
    End Enum

    Property StartSummaryMessage() As String
    Property EndSummaryMessage() As String


    Public Overloads Function ToString() As String
        ' The default separator is the two literal characters backslash and r, not a real carriage
        ' return.
        Return ToString(SummaryFormat.EscapedCr)
    End Function

    Public Overloads Function ToString(ByVal outputType As SummaryFormat) As String
        Dim outputString As String = ""
        Dim noteString As String = ""
        Dim fileString As String = ""

        ' An empty list gives an empty string even when a start or end message is set.
        If Me.Count = 0 Then Return ""

        ' An undefined format value leaves the separator empty, so the messages run together.
        Select Case outputType
            Case SummaryFormat.CrLf
                noteString = vbCrLf
            Case SummaryFormat.HtmlBreak
                noteString = "<br/>"
            Case SummaryFormat.EscapedCr
                noteString = "\r"
        End Select

        'append all messages
        For Each cyopMessage As SummaryMessage In Me
            outputString = outputString + cyopMessage.Message + noteString
        Next
        ' In Visual Basic, Nothing compares equal to "", so an unset start or end message is
        ' skipped as well.
        If Not StartSummaryMessage = "" Then fileString = StartSummaryMessage + noteString
        fileString += outputString
        ' The last message already ends with a separator, so the end text follows a blank line:
        ' with HtmlBreak, start S, messages A and B and end E, the result is
        ' "S<br/>A<br/>B<br/><br/>E".
        If Not EndSummaryMessage = "" Then fileString = fileString + noteString + EndSummaryMessage

        Return fileString
    End Function

    Public Overloads Sub Add(ByVal messageIn As String)
        MyBase.Add(New SummaryMessage("** " & Trim(messageIn) & " **"))
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal StartSummaryMessageIn As String, ByVal EndSummaryMessageIn As String)
        MyBase.New
        StartSummaryMessage = StartSummaryMessageIn
        EndSummaryMessage = EndSummaryMessageIn
    End Sub

End Class

Friend Class SummaryMessage
    Public Property Message() As String

    Public Sub New(ByVal MessageIn As String)
        MyBase.New()
        Message = MessageIn
    End Sub

End Class
End Namespace
