' Writes the report section that lists a data file's validation problems. It revalidates the
' master file and then builds one table row per issue: errors first, then warnings, then
' informational issues. The rows are written under translated column titles, or a note is written
' when there are no issues. The page-break section is closed at the end in both cases.
Imports Framework.DataFileNS
Imports Framework.FileValidation
Imports Localisation

Namespace ReportSections
Friend Class DataErrorsWriter

  Public Shared Sub WriteErrorsSection(ByVal Info As ReportOutput.ReportContext, ByVal rs As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)
    Dim F As DataFile = rs.MasterFile.DataFile


    ' The column titles are translated on every call and go into a header row that is used only
    ' when there are issues.
    Dim sSeverity As String = Translator.Translate("Severity")
    Dim sArea As String = Translator.Translate("Area")
    Dim sItem As String = Translator.Translate("Item")
    Dim sDescription As String = Translator.Translate("Description")

    Dim sID As String = String.Format("<tr><td width='5%' class='columntitlesResults'>{0}</td><td width='15%' class='columntitlesResults'>{1}</td><td width='15%' class='columntitlesResults'>{2}</td><td class='columntitlesResults'>{3}</td></tr>", sSeverity, sArea, sItem, sDescription)
    ReportSections.SectionWriter.WriteTableHeader(Info, Translator.Translate("Data Errors and Warnings"), 1, True)
    ' Revalidation has to happen before BuildIssueRows reads the validator's lists, because the
    ' rows are built from whatever those lists hold at that moment.
    F.Validator.Revalidate(True, Nothing)
    'so have to call each time - otherwise just use most recent when writing the validation report
    Dim s As String = DataErrorsWriter.BuildIssueRows(rs)
    ' An empty string means all three issue lists were empty, so the table and its header row are
    ' skipped.
    If s <> "" Then
      Info._writer.WriteLine(String.Format("<table class='tableborder' cellspacing='0'>{0}{1}</table>", sID, s))
    Else
      Info._writer.Write("<div class='note'>" & Translator.Translate("No errors or warnings") & "</div>")
    End If
    Info._pageBreaks.EndSection()
  End Sub

  ''' <summary>
  ''' Joins the rows of the three issue lists in order. Area and Item go through
  ''' WriteButWalkCorrect, while Problem is escaped directly, so an empty Problem gives an empty
  ''' cell.
  ''' </summary>
  Protected Shared Function BuildIssueRows(ByVal rs As FrameworkGui.Reports.ReportInputs.ReportRunSetItem) As String
    Dim F As DataFile = rs.MasterFile.DataFile
    Dim sReturn As String = ""

    'Errors
    For Each validationIssue As FileValidatorIssue In F.Validator.Errors
      sReturn &= "<tr>"
      sReturn &= "<td>" & validationIssue.Severity & "</td>"
      sReturn &= "<td style='text-align:left'>" & DataErrorsWriter.WriteButWalkCorrect(validationIssue.Area) & "</td>"
      sReturn &= "<td style='text-align:left'>" & DataErrorsWriter.WriteButWalkCorrect(validationIssue.Item) & "</td>"
      sReturn &= "<td style='text-align:left'>" & App.Base.UtilityRegistry.UtilReport.XmlEscape(validationIssue.Problem) & "</td>"
      sReturn &= "</tr>"
    Next

    'Warnings
    For Each validationIssue As FileValidatorIssue In F.Validator.Warnings
      sReturn &= "<tr>"
      sReturn &= "<td>" & validationIssue.Severity & "</td>"
      sReturn &= "<td style='text-align:left'>" & DataErrorsWriter.WriteButWalkCorrect(validationIssue.Area) & "</td>"
      sReturn &= "<td style='text-align:left'>" & DataErrorsWriter.WriteButWalkCorrect(validationIssue.Item) & "</td>"
      sReturn &= "<td style='text-align:left'>" & App.Base.UtilityRegistry.UtilReport.XmlEscape(validationIssue.Problem) & "</td>"
      sReturn &= "</tr>"
    Next

    'Alerts
    For Each validationIssue As FileValidatorIssue In F.Validator.Informations
      sReturn &= "<tr>"
      sReturn &= "<td>" & validationIssue.Severity & "</td>"
      sReturn &= "<td style='text-align:left'>" & DataErrorsWriter.WriteButWalkCorrect(validationIssue.Area) & "</td>"
      sReturn &= "<td style='text-align:left'>" & DataErrorsWriter.WriteButWalkCorrect(validationIssue.Item) & "</td>"
      sReturn &= "<td style='text-align:left'>" & App.Base.UtilityRegistry.UtilReport.XmlEscape(validationIssue.Problem) & "</td>"
      sReturn &= "</tr>"
    Next

    Return sReturn
  End Function

  ''' <summary>
  ''' Escapes the text for HTML, but turns an empty value into a non-breaking space so the cell is
  ''' never left empty.
  ''' </summary>
  Private Shared Function WriteButWalkCorrect(ByVal text As String) As String
    If text = "" Then
      Return "&nbsp;"
    Else
      Return App.Base.UtilityRegistry.UtilReport.XmlEscape(text)
    End If
  End Function

End Class
End Namespace
