' Writes the heading that opens one run-set section of the HTML report, and its entry in the
' contents list. It forces a page break and opens a page-break section, then formats and escapes
' the section headers for the run set. It writes a named anchor holding the title, adds a toggle
' button and a link to that anchor to the contents, and records the section name on the context.
Namespace FrameworkGui.Reports.ReportChunks
Public Class AnalysisDemandSetTitleWriter

  Public Shared Sub WriteSetTitle(ByVal Info As ReportOutput.ReportContext, ByVal R As App.RunSets.RunSetBuilder, ByVal rs As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)
    Info._writer.Write("<p style='page-break-before:always'></p>")

    Info._pageBreaks.BeginSection()

    Dim sForm As String


    'start with the analysis set name
    Dim dataSetIDs = App.Base.UtilityRegistry.UtilReport.GetSectionHeaders(R, rs, Info._comparisonMode)
    ' When the header list is Nothing, no title, contents entry or section name is written, but
    ' the page break and section start above are still emitted.
    If dataSetIDs IsNot Nothing Then


      dataSetIDs = dataSetIDs.ConvertAll(Of String)(AddressOf App.FileLoading.Logger.FormatName)

      'default to the first one if not doing the master file
      Dim analysisSetName As String 'for Contents box
      Dim analysisSetNameTitle As String 'for the title
      analysisSetName = App.Base.UtilityRegistry.UtilReport.XmlEscape(dataSetIDs.First)
      analysisSetNameTitle = App.Base.UtilityRegistry.UtilReport.XmlEscape(dataSetIDs.First)
      ' With several headers, both strings are rebuilt: the anchor and contents name joins them
      ' with " : ", and the title stacks them with line breaks. For example, A and B give "A : B :
      ' " and "A<br/>B<br/>".
      If dataSetIDs.Count > 1 Then
        analysisSetName = ""
        analysisSetNameTitle = ""
        For Each analysisSetID In dataSetIDs
          analysisSetName &= App.Base.UtilityRegistry.UtilReport.XmlEscape(analysisSetID) & " : "
          analysisSetNameTitle &= App.Base.UtilityRegistry.UtilReport.XmlEscape(analysisSetID) & "<br/>" 'allow multiple analysis sets to be displayed
        Next
      End If
      Info._writer.WriteLine(String.Format("<p class='DataSetTitle'><a  name='Section:{0}'></a>{1}</p>", analysisSetName, analysisSetNameTitle))

      Dim sNCPlusMinus As String = If(Not Info._contents.ShowContentsExpanded, "»", "«")

      sForm = String.Format("<SPAN CLASS='togglebutton' NAME='ToggleButton' onClick='toggleAnalysisSet(""{0}"",-1);this.innerHTML=(this.innerHTML==""aaa"" ? ""bbb"" : ""aaa"");'  onmouseover='this.className=""togglebutton2""' onmouseleave='this.className=""togglebutton""'>{1}</SPAN>", CStr(Info.CurrentDataSetID), sNCPlusMinus)
      sForm = sForm.Replace("aaa", "»")
      sForm = sForm.Replace("bbb", "«")
      Info._contents.AppendLine(sForm & String.Format("  <A class='Contents0' HREF='#Section:{0}'>{1}<br /></A>", analysisSetName, analysisSetName))
      Info.SetSectionName(analysisSetName)
    End If

  End Sub

End Class
End Namespace
