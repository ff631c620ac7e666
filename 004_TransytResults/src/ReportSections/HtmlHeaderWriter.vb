' Writes the opening of the HTML report page: the head with its styles and toggle script, then the
' banner table and notices at the top of the body, plus a separate file-information block.
' ReportPageWriter.WriteHeader sets the order: style sheet, VML and theme tags, the script from
' ToggleScriptWriter, the body tag, and then the banner, whose middle rows come from a delegate
' the caller supplies. All output goes through a MultiFormatWriter, so each selected format
' receives the same markup. WriteFileInfo is a separate call that lists the files being reported.
Imports Framework.DataFileNS
Imports Localisation

Namespace ReportSections
''' <summary>
''' Emits three JavaScript functions. toggle shows or hides every anchor whose name contains a given
''' string. toggleAnalysisSet flips the elements named 'Contents1:' plus the set ID and collapses
''' anchors named with 'Contents2:'. toggleDisplay applies the chosen mode.
''' </summary>
Friend Class ToggleScriptWriter

  Public Shared Sub WriteScript(ByVal info As ReportOutput.MultiFormatWriter, ByVal R As App.RunSets.RunSetBuilder)

    info.WriteLine("<script language='javascript'>")
    info.WriteLine("//<![CDATA[")
    info.WriteLine("    function toggle(strName,iMode){")
    info.WriteLine("     //iMode=-1/0/1 = toggle/collapsed/expanded")
    info.WriteLine("         for (var i = 0; i < document.anchors.length; i++){")
    info.WriteLine("             if(document.anchors[i].name.indexOf(strName)>-1)")
    info.WriteLine("                 {toggleDisplay(document.anchors[i],iMode);}")
    info.WriteLine("         }")
    info.WriteLine("    }")
    info.WriteLine("    function toggleAnalysisSet(strName,iMode){")
    info.WriteLine("     //iMode=-1/0/1 = toggle/collapsed/expanded")
    info.WriteLine("   var items = document.getElementsByName('Contents1:'+strName);")
    info.WriteLine("   for (var i = 0; i < items.length ; i++)")
    info.WriteLine("         { toggleDisplay(items[i],iMode);")
    info.WriteLine("   if(items[i].innerHTML=='>>'){items[i].innerHTML='<<'}} ")
    info.WriteLine("   for (var i = 0; i < document.anchors.length; i++){")
    info.WriteLine("        if(document.anchors[i].name.indexOf('Contents2:'+strName)>-1)")
    info.WriteLine("            { toggleDisplay(document.anchors[i],0);}")
    info.WriteLine("    }}")
    info.WriteLine("     function toggleDisplay(x,iMode){")
    ' Mode -1 switches between inline and none; 1 forces inline, and 0 or any other value forces
    ' none.
    info.WriteLine("         if (iMode==-1)")
    info.WriteLine("         {x.style.display=(x.style.display=='none' ? 'inline' : 'none');}")
    info.WriteLine("         else")
    info.WriteLine("         {x.style.display=(iMode==1 ? 'inline' : 'none');}")
    info.WriteLine("     }")
    info.WriteLine("//]]>")
    info.WriteLine("</script>")

  End Sub

End Class

Friend Class ReportPageWriter

  ''' <summary>
  ''' Signature for the caller's code that writes banner rows between the title row and the version
  ''' row.
  ''' </summary>
  Public Delegate Sub BodyWriterDelegate(ByVal t As ReportOutput.MultiFormatWriter, ByVal runSet As App.RunSets.RunSetBuilder)

  Public Shared Sub WriteHeader(ByVal bodyInfoIn As ReportOutput.MultiFormatWriter,
      ByVal R As App.RunSets.RunSetBuilder, ByVal bCostOrEmissions As Boolean, ByVal moDelegate As BodyWriterDelegate)

    Dim sRpt As String
    bodyInfoIn.WriteLine("<html xmlns:v='urn:schemas-microsoft-com:vml'>")
    bodyInfoIn.WriteLine("<head>")
    ' Only the Small and Medium font schemes select a bundled style sheet; with any other scheme,
    ' styles keeps its initial value.
    Dim styles As String = "?"
    Select Case App.Common.AppHost.SettingsFramework.ReportsFontSize
      Case Framework.Utilities.App_Options.EnumReportFontScheme.Small
        styles = FrameworkGui.Resources.report_styles_SMALL
      Case Framework.Utilities.App_Options.EnumReportFontScheme.Medium
        styles = FrameworkGui.Resources.report_styles_MEDIUM
    End Select
    'Ensure this font name is available on linux

    styles = Replace(styles, "Verdana, Geneva,", "Arial", 1, -1, CompareMethod.Text)
    ' Newlines and tabs are stripped so the style sheet is written as a single line.
    styles = Replace(Replace(styles, vbNewLine, ""), vbTab, "")
    bodyInfoIn.Write(String.Format("<style type='text/css'>{0}</style>", styles))

    bodyInfoIn.WriteLine("<style>v\:* { behavior: url(#default#VML); }</style>")
    bodyInfoIn.WriteLine("<meta http-equiv='MSThemeCompatible' CONTENT='Yes'/>")

    ' The script goes into the head so the toggle functions exist before any contents button is
    ' clicked.
    ToggleScriptWriter.WriteScript(bodyInfoIn, R)

    bodyInfoIn.WriteLine("</head>")

    sRpt = "white"

    bodyInfoIn.Write(String.Format("<body bgcolor='{0}' ", sRpt))

    bodyInfoIn.WriteLine(">")

    'variable bits
    WriteHtmlHeaderBodyTop(bodyInfoIn, R, moDelegate)

    ' The warning comes after the banner and is written only when the run set reports missing
    ' results.
    If App.Base.UtilityRegistry.UtilReport.HasMissingResults(R) Then
      bodyInfoIn.Write("<p style='background-color:yellow;color:red'><b>")
      bodyInfoIn.Write(Translator.Translate("Results are NOT up to date.  You should run the file and then refresh this report."))
      bodyInfoIn.Write("</b></p>")
    End If


  End Sub

  ''' <summary>
  ''' bDoMasterFile chooses the layout. False prints the name and path of the first run-set item's
  ''' master file. True prints that item's master file and each of its comparison files, each in its
  ''' own colour, with analysis-set and demand-set details. The generation time follows in both
  ''' cases.
  ''' </summary>
  Public Shared Sub WriteFileInfo(ByVal bodyInfoIn As ReportOutput.MultiFormatWriter, ByVal runSet As App.RunSets.RunSetBuilder, ByVal bDoMasterFile As Boolean)

    bodyInfoIn.Write("<p>")


    If Not bDoMasterFile Then
      bodyInfoIn.WriteLine(String.Format("<b>" & Translator.Translate("Filename: ") & "</b>{0}<br />", GetSafeFilenameForFile(runSet.RunSetItems.First.MasterFile.DataFile)))

      'description of what comparisons are being made etc
      bodyInfoIn.WriteLine(String.Format("<b>" & Translator.Translate("Path: ") & "</b>{0}<br />", GetFilePathForFile(runSet.RunSetItems.First.MasterFile.DataFile)))
    Else
      bodyInfoIn.WriteLine(String.Format("<b>" & Translator.Translate("Master File: ") & "</b><span style='color:{0};'>{1}</span><br />", Drawing.ColorTranslator.ToHtml(runSet.RunSetItems.First.MasterFile.Color), GetSafeFilenameForAnalysisSetAndFile(runSet, runSet.RunSetItems.First.MasterFile)))
      For Each rs In runSet.RunSetItems.First.CompareFiles
        bodyInfoIn.WriteLine(String.Format("<b>" & Translator.Translate("Comparison File: ") & "</b><span style='color:{0};'>{1}</span><br />", Drawing.ColorTranslator.ToHtml(rs.Color), GetSafeFilenameForAnalysisSetAndFile(runSet, rs)))
      Next
      bodyInfoIn.Write("")
    End If

    bodyInfoIn.WriteLine(String.Format("<b>{0} </b>{1}", Translator.Translate("Report generation date:"), Now))
    bodyInfoIn.Write("</p>")

    bodyInfoIn.WriteLine("<HR/>")

  End Sub

  ''' <summary>
  ''' Escapes the file name and uses a translated "(new file)" label when the name is empty. It then
  ''' appends the analysis-set and demand-set headings, each only when the run set does not include
  ''' all sets of that kind.
  ''' </summary>
  Private Shared Function GetSafeFilenameForAnalysisSetAndFile(R As App.RunSets.RunSetBuilder, rs As App.RunSets.FileSetPair) As String
    Dim safe As String = App.Base.UtilityRegistry.UtilReport.XmlEscape(rs.DataFile.FileName.FileName)
    If safe = "" Then
      safe = Translator.Translate("(new file)")
    End If
    If Not R.IncludesAllAnalysisSets Then
      ' The translated pattern contains markup, so it is used unchanged and only the heading is
      ' escaped.
      safe &= String.Format(Translator.Translate(", <b>Analysis Set:</b> {0}"), (App.Base.UtilityRegistry.UtilReport.XmlEscape(DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(rs.DataFile, rs.AnalysisSet).Heading)))
    End If

    If Not R.IncludesAllDemandSets Then
      safe &= String.Format(Translator.Translate(", <b>Demand Set:</b> {0}"), (App.Base.UtilityRegistry.UtilReport.XmlEscape(DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(rs.DataFile, rs.DemandSet).Heading)))
    End If

    Return safe
  End Function

  ''' <summary>
  ''' A file with an empty name shows no path.
  ''' </summary>
  Private Shared Function GetFilePathForFile(ByVal file As DataFile) As String
    If file.FileName.FileName = "" Then
      Return ""
    Else
      Return App.Base.UtilityRegistry.UtilReport.XmlEscape(file.FileName.Path)
    End If
  End Function

  ''' <summary>
  ''' Returns the escaped file name without its folder, or the "(new file)" label when the name is
  ''' empty.
  ''' </summary>
  Private Shared Function GetSafeFilenameForFile(ByVal file As DataFile) As String
    If file.FileName.FileName = "" Then
      Return Translator.Translate("(new file)")
    Else
      Return App.Base.UtilityRegistry.UtilReport.XmlEscape(file.FileName.FileNameNoPath)
    End If
  End Function

  Private Shared Sub WriteHtmlHeaderBodyTop(ByVal bodyInfoIn As ReportOutput.MultiFormatWriter, ByVal runSet As App.RunSets.RunSetBuilder, ByVal moDelegate As BodyWriterDelegate)

    bodyInfoIn.WriteLine("<center>")
    bodyInfoIn.WriteLine("<br /><table class='tableborder' cellspacing='0'>")
    bodyInfoIn.WriteLine(String.Format("<tr><td  class='bannertitles' colspan='3' style='font-size:18pt'>{0}</td></tr>", My.Application.Info.Title))

    ' The delegate writes straight into the same writer, so its output lands between the title row
    ' and the version row and has to be whole table rows to keep the table well formed.
    moDelegate.Invoke(bodyInfoIn, runSet)

    Dim sDescription As String = App.Common.AppHost.ElvitroApplication.AssemblyDescription
    If sDescription <> "" Then
      sDescription = "[" & sDescription & "]"
    End If
    bodyInfoIn.WriteLine(String.Format("<tr><td  {0} class='bannernormal' colspan='3'>{1} {2} {3} ", "", Translator.Translate("Version:"), App.Common.AppHost.ElvitroApplication.Version.ToString(), sDescription))
    If App.Common.AppHost.ElvitroApplication.Student Then
      bodyInfoIn.WriteLine(String.Format("<h2>{0}</h2>", Translator.Translate("STUDENT EDITION")))
    Else
      bodyInfoIn.WriteLine("")
    End If
    bodyInfoIn.WriteLine(String.Format("{0} " & Translator.Translate("Copyright Contoso Ltd, 2019"), "©"c))
    bodyInfoIn.WriteLine("</td></tr>")
    bodyInfoIn.WriteLine(String.Format("<tr><td {0} class='bannernormal' colspan='3'>{1}<br />{2}&nbsp;&nbsp;&nbsp;&nbsp;{3} <a href='mailto:{4}' style='color:black'>{4}</a>&nbsp;&nbsp;&nbsp;&nbsp;{5} <a href=""https://{6}"" style='color:black' target='new'>{6}</a></td></tr>", "", Translator.Translate("For sales and distribution information, program advice and maintenance, contact Contoso:"), Translator.Translate("+44 (0)1632 960000"), Translator.Translate(""), Translator.Translate("software@contoso.example"), Translator.Translate(""), Translator.Translate("www.contoso.example")))
    bodyInfoIn.WriteLine(String.Format("<tr><td {0} class='bannersmall' colspan='3'>{1}</td></tr>", "", Translator.Translate("The users of this computer program for the solution of an engineering problem are in no way relieved of their responsibility for the correctness of the solution")))
    bodyInfoIn.WriteLine("</table>")
    bodyInfoIn.WriteLine("</center>")
    bodyInfoIn.WriteLine("")

  End Sub

End Class
End Namespace
