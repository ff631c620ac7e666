' Writes the report's title paragraphs and section and table headings as HTML, and at the same
' time builds the matching entries in the report's table of contents. WriteSectionHeader adds an
' anchor, a contents link and a toggle control, and it also stores the section name on the
' context. WriteTableHeader later reads that name when it names level 1 table entries. A shared
' counter numbers every table heading written, so each "Table:n" anchor gets a new number.
Imports Core
Imports Utilities
Imports App.Base
Imports Wrappers.Excel
Imports ReportOutput
Imports RangeSelectors
Imports RangeSelectors.Classes
Imports FrameworkGui.Reports.ReportInputs

Namespace ReportSections
Friend Class SectionWriter

    ''' <summary>
    ''' Shared across all reports in the process and never reset here, so table numbering continues
    ''' from one report to the next.
    ''' </summary>
    Shared tableCount As Integer
    Public Shared Sub WriteTitle(context As ReportContext, title As String)
        context._pageBreaks.BeginSection()
        context._writer.WriteLine("<p  class='titleV3'>" & UtilityRegistry.UtilReport.XmlEscape(title) & "</p>")
    End Sub

    Public Shared Sub WriteSectionHeader(context As ReportContext, title As String)


        ' Updates the application status line with the data set ID and section title while the
        ' section is written.
        App.Common.AppState.StatusManager.ShowStatus(String.Format(Localisation.Translator.Translate("Writing Report: Analysis Set {0}: {1}"), CStr(context.CurrentDataSetID), title), True)

        context._pageBreaks.BeginSection()
        context._writer.WriteLine("<p  class='titleV2'>" &
                                            "<a name='Section:" & CStr(context.CurrentDataSetID) & ":" & UtilityRegistry.UtilReport.XmlEscape(title) & "'></a>" &
                                              UtilityRegistry.UtilReport.XmlEscape(title) &
                                              "</p>")

        Dim style As String = ""
        Dim hide As String = ""
        If context._contents.ShowContentsExpanded = False Then
            style = ";display:none"
            hide = "style='display:none'"
        End If

        Dim s2 As String
        ' The placeholders "aaa" and "bbb" are replaced after formatting, so the button text and
        ' the comparison inside onClick both end up as the » and « arrows. The click toggles the
        ' "Contents2:{id}:{title}" entries and flips the arrow.
        s2 = CStr(String.Format("<A CLASS='togglebutton'  style='margin:0 0 0 30{1}' name='Contents1:{0}' " & _
                                "  onClick='toggle(""Contents2:{2}:{3}"",-1);this.innerHTML=(this.innerHTML==""aaa"" ? ""bbb"" : ""aaa"");'  onmouseover='this.className=""togglebutton2""' onmouseleave='this.className=""togglebutton""'>aaa</A>", CStr(context.CurrentDataSetID), style, CStr(context.CurrentDataSetID), title))
        s2 = s2.Replace("aaa", "»")
        s2 = s2.Replace("bbb", "«")

        ' When contents are collapsed, both the toggle button and this link get display:none, so
        ' they start hidden.
        context._contents.AppendLine(s2 & CStr(String.Format("  <A class='Contents1'  name='Contents1:{0}'  {1} HREF='#Section:{2}:{3}'>{4}<br /></A>", CStr(context.CurrentDataSetID), hide, CStr(context.CurrentDataSetID), title, title)))

        context.SetSectionName(title)

    End Sub

    Public Shared Sub WriteTableHeader(
                               context As ReportContext,
                               title As String,
                               Optional level As Integer = 1,
                               Optional startBlock As Boolean = True
                               )
        ' Level 1 table entries in the contents always start hidden, to be revealed by the
        ' section's toggle button.
        Dim hide As String = " style='display:none' "
        Dim tablenameid As String = CStr(tableCount)
        ' The number is taken before the level check, so a call with a level other than 1 or 2
        ' still uses up a number but writes nothing.
        tableCount += 1

        If startBlock Then
            context._pageBreaks.BeginSection()
        End If

        If level = 1 Then

            context._writer.WriteLine(String.Format("<p class='tablenameLevel1'><a name='Table:{0}'></a>{1}</p>", tablenameid, UtilityRegistry.UtilReport.XmlEscape(title)))
            ' The entry's name combines the data set ID with the section name last set by
            ' WriteSectionHeader. This lets that section's toggle find it.
            context._contents.AppendLine(CStr(String.Format("<A class='Contents2'   name='Contents2:{0}:{1}' {2} HREF='#Table:{3}'>{4}<br /></A>", CStr(context.CurrentDataSetID), UtilityRegistry.UtilReport.XmlEscape(context.CurrentSectionName), hide, tablenameid, UtilityRegistry.UtilReport.XmlEscape(title))))

        ElseIf level = 2 Then
            context._writer.WriteLine(String.Format("<p class='tablenameLevel2'><a name='Table:{0}'></a>{1}</p>", tablenameid, UtilityRegistry.UtilReport.XmlEscape(title)))
        End If

    End Sub

End Class
End Namespace
