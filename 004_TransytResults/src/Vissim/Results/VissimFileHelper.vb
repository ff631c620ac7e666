' Shared helpers for the VISSIM result readers. One appends a formatted status message to a
' caller's list. The other reads the VERSION attribute from a COM object and turns it into a
' number.
Imports App.Serialization

Namespace Vissim.Results
Friend Class VissimFileHelper

    Public Shared Sub AddResultMessage(label As String, fileReadCount As Integer, File As String, DiscoveredMessages As List(Of String))

        ' logic for adding discovered messages
        If (fileReadCount = 0) Then

            DiscoveredMessages.Add(String.Format("{0}{1}No Result items found, if required ensure result items are selected in VISSIM {2}File Read Attempt: {3}", label, vbCrLf, vbCrLf, File))

        Else

            DiscoveredMessages.Add(String.Format("{0}{1}Result items found {2}{3}File Read Attempt: {4}", label, vbCrLf, fileReadCount, vbCrLf, File))

        End If

    End Sub

    Public Shared Function ParseVersionNumber(vissimCOM As Object) As Double

        ' prepare regex cleanup of Version string
        Dim result As String = Text.RegularExpressions.Regex.Match(CStr(vissimCOM.AttValue("VERSION")), "[0-9]*\.[0-9]*-[0-9]*").Value

        ' The hyphen is dropped before parsing, so a match such as 5.40-08 becomes 5.4008.
        Return XmlHelpers.UtilXmlIO.ParseDouble(result.Replace("-", ""))

    End Function

End Class
End Namespace
