' Checks that RtfDocument lists an RTF file's paragraphs and tables in document order; ReadRtf
' writes the text to a temporary file for DoStart and deletes it once read.
Imports TransytImport

Public Class LinSigRtfTests

    Private Shared Function ReadRtf(rtfText As String) As RtfDocument
        Dim filePath As String = IO.Path.GetTempFileName()
        Try
            IO.File.WriteAllText(filePath, rtfText)
            Dim document As New RtfDocument()
            document.DoStart(filePath)
            Return document
        Finally
            IO.File.Delete(filePath)
        End Try
    End Function

    <Fact> Public Sub ReportParagraphsAndTablesComeInDocumentOrder()
        Dim document As RtfDocument = ReadRtf(
            "{\rtf1\ansi{\fonttbl{\f0 Arial;}}{\*\generator Writer;}" & vbCrLf &
            "\pard TRANSYT 16 Import\par" & vbCrLf &
            "\pard Lane Input Data\par" & vbCrLf &
            "\trowd\cellx1000\cellx2000\intbl 1/1\cell 2\cell\row" & vbCrLf &
            "\trowd\lastrow\cellx1000\cellx2000\intbl 1/2\cell Caf\'e9\cell\row" & vbCrLf &
            "\pard End\par}")

        ' Paragraphs come out prefixed with Par:, a table as its row count and then one line per
        ' row with each cell followed by a comma, and the \'e9 escape as é.
        Assert.Equal(New List(Of String) From {
            "Par: TRANSYT 16 Import", "Par: Lane Input Data", "Table with 2 rows", "1/1,2,", "1/2,Café,", "Par: End"},
            document.ExtractLines())
    End Sub

End Class
