' Fills an HTML report template with values read from data files, and can show several files'
' values in one table cell. PopulateReport parses the template as XML and groups each td that
' carries a RunSetID. For each group it refreshes, and if needed reruns, every file of the
' matching run set item. PerformReplacementSimple resolves a cell's query to a data node and turns
' it into text through PopulateXMLForCustomTextElementEtc, rewriting set indices first in
' comparison mode. MakeXmlWithMultipleTimePeriods then writes the collected per-file texts into
' each cell once all files of that run set are done.
Imports System.Xml
Imports Framework.DataFileNS
Imports Core
Imports Utilities
Imports ItemEditors
Imports ReportOutput
Imports HtmlTableRowspan
Imports App.RunSets
Imports App.Base
Imports DataEditorFields
Imports App.FileLoading
Imports App.Common
Imports ProgressReporting
Imports Animation
Imports DataTypes

Namespace FrameworkGui.Reports.PostProcessing
Public Class ReportPopulating

    ''' <summary>
    ''' Returns the filled report as a new HtmlBuffer, or Nothing when the progress reporter signals
    ''' cancellation. showValueOnlyOnce is passed to the helpers below as their comparison-mode
    ''' flag, showValues.
    ''' </summary>
    Public Shared Function PopulateReport(report As Report,
                                          reportTemplate As HtmlBuffer,
                                          ByVal tableNameLinkMap As StringIndexTable,
                                          dataFilesAndValues As RunSetBuilder,
                                          showValueOnlyOnce As Boolean,
                                          addTextAbovePreviousLine As Boolean,
                                          iprogress As IWorkerBase) As HtmlBuffer
        ' The HTML is copied out here because reportTemplate is cleared below, before parsing.
        Dim schematicHTMLString As String = reportTemplate.Html

        'Fix for RAP-2974
        schematicHTMLString = schematicHTMLString.Replace("&nbsp;", "&#160;")
        ' The full "&nbsp;" form is replaced first. Doing "&nbsp" first would leave a stray ";"
        ' after each "&#160;". XML has no &nbsp; entity, so LoadXml would fail on it.
        schematicHTMLString = schematicHTMLString.Replace("&nbsp", "&#160;")

        reportTemplate.Clear()

        'Fix for RAP-2971

        Dim xmlDoc = New XmlDocument()
        ' With no resolver, LoadXml does not fetch external DTDs or entities the template refers
        ' to. The template must be well-formed XML, or LoadXml throws.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(schematicHTMLString)


        ' Every td gets a style attribute, even an empty one, so later code can append to its
        ' InnerText without a null check.
        Dim NodeList = xmlDoc.SelectNodes("//td")
        For Each node As XmlNode In NodeList
            If (node.Attributes("style") Is Nothing) Then
                Dim style As XmlAttribute = node.OwnerDocument.CreateAttribute("style")
                node.Attributes.Append(style)

            End If
        Next

        ' Cells are grouped by their RunSetID text, keeping document order within each group. Each
        ' run set's files are then refreshed and run once for all of its cells rather than once
        ' per cell.
        Dim toProcess As New Dictionary(Of String, List(Of XmlNode))
        For Each node As XmlNode In NodeList
            If (node.Attributes("RunSetID") IsNot Nothing) Then
                Dim idStr As String = node.Attributes("RunSetID").InnerText
                If Not toProcess.ContainsKey(idStr) Then
                    toProcess.Add(idStr, New List(Of XmlNode))
                End If
                toProcess(idStr).Add(node)

            End If
        Next
        ' One progress step per group per file: for example, 3 RunSetID groups with 4 files in
        ' total gives 12 steps.
        Dim runsProgress As New ProgressReporter(iprogress, toProcess.Count * dataFilesAndValues.AllFiles.Count, "Running Final Pass")

        For Each kvp As KeyValuePair(Of String, List(Of XmlNode)) In toProcess

            If runsProgress.CancellationPending Then
                Return Nothing
            End If

            ' CInt throws if a RunSetID attribute is not a number.
            Dim runSetIDRead As Integer = CInt(kvp.Key)

            Dim forTheRunSetItem = (From mRI In dataFilesAndValues.RunSetItems
                                     Where mRI.Id = runSetIDRead
                                     Select mRI).FirstOrDefault
            ' Maps each cell to the text computed for each file. Cells are written only after all
            ' files are done, because a comparison cell needs every file's value.
            Dim processingXmlForSingleRunSet As New Dictionary(Of XmlNode, Dictionary(Of FileSetPair, String))
            For Each file In forTheRunSetItem.AllFiles
                If runsProgress.CancellationPending Then
                    Return Nothing
                End If
                ' SwitchToSets is called before the set names are read for the progress text and
                ' before the file is refreshed.
                file.SwitchToSets()

                runsProgress.Start(String.Format("'{0}','{1}'", file.AnalysisSet.Name.Value, file.DemandSet.Name.Value), False)

                file.DataFile.RefreshSystem(True, report, False)

                ' Only files whose results need refreshing are run, in background mode. Otherwise
                ' the progress text is blanked so the previous file's set names do not stay on
                ' screen.
                If App.Base.UtilityRegistry.UtilReport.NeedsResultsRefresh(dataFilesAndValues, file.DataFile) Then
                    file.DataFile.Runner.Execute(True, Animation.ModelRunner.RunMode.Background, False, runsProgress, True)
                Else

                    'We do nothing? No, set the text in the runsProgress to blank
                    runsProgress.Start("", False)
                End If

                For Each xmlNode As XmlNode In kvp.Value
                    If Not processingXmlForSingleRunSet.ContainsKey(xmlNode) Then
                        processingXmlForSingleRunSet.Add(xmlNode, New Dictionary(Of FileSetPair, String))
                    End If
                    ' Dictionary.Add throws if the same file appears twice in a run set item's
                    ' AllFiles.
                    processingXmlForSingleRunSet(xmlNode).Add(file, PerformReplacementSimple(report, xmlNode, tableNameLinkMap, file, showValueOnlyOnce))


                Next
            Next
            For Each kvpIn As KeyValuePair(Of XmlNode, Dictionary(Of FileSetPair, String)) In processingXmlForSingleRunSet
                MakeXmlWithMultipleTimePeriods(kvpIn.Key, tableNameLinkMap, forTheRunSetItem, showValueOnlyOnce, kvpIn.Value)

            Next
        Next


        ' Collapsing and merging act on the whole document after every group is filled, so they
        ' see the final cell contents.
        If report.IsDisabled = True Then
            HtmlTableRowspan.TableCollapser.CollapseTables(xmlDoc)
        End If

        'fix RAP-2978
        HtmlTableRowspan.TableRowMerger.MergeKeyColumnCells(xmlDoc)

        ' Returns the serialised document as a new buffer, while the template passed in stays
        ' cleared.
        Return New HtmlBuffer(xmlDoc.OuterXml)


    End Function

    ''' <summary>
    ''' Returns the display text for one cell and one file: empty if the cell has no ID, "?" if its
    ''' query finds no node, otherwise the node's text. Outside comparison mode it also appends
    ''' colour styles to the cell itself.
    ''' </summary>
    Private Shared Function PerformReplacementSimple(report As Report,
                                                     existingXmlNode As XmlNode,
                                                     tableNameLinkMap As StringIndexTable,
                                                     runSetItem As FileSetPair, showValues As Boolean) As String


        If existingXmlNode.Attributes("ID") Is Nothing Then
            Return ""
        End If
        Dim idString As String = existingXmlNode.Attributes("ID").InnerText
        Dim query As String = idString

        ' A numeric ID is an index into tableNameLinkMap that yields the query, while any other ID
        ' is itself the query. Double quotes are stripped either way.
        If IsNumeric(idString) Then
            query = tableNameLinkMap.GetValue(CInt(idString))
        End If
        query = query.Replace(Chr(34), "")

        Dim runDelegate As Report.TimeSegmentDelegate
        runDelegate = Nothing

        ' run_delegate names a Report delegate, created here by name and invoked later on the
        ' node's content.
        If existingXmlNode.Attributes("run_delegate") IsNot Nothing Then
            Dim tReportRun As String = existingXmlNode.Attributes("run_delegate").InnerText
            runDelegate = report.CreateDelegateByName(tReportRun)
        End If


        Dim newQuery As String = query


        ' In comparison mode, the set indices in the query are replaced by this file's current
        ' analysis and demand sets. This lets each file read its own sets from the same template
        ' query.
        If showValues Then
            newQuery = ChangeQueryForAnalysisAndDemandSetsSpecialised(query, runSetItem.DataFile)
        End If

        'Getting an object from the dataset 
        Dim dataNode As Core.IHierarchyNode = Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectFirstItem(runSetItem.DataFile.Data, newQuery)

        If dataNode Is Nothing Then
            Return "?"
        End If

        Dim x = PopulateXMLForCustomTextElementEtc(runSetItem.DataFile, dataNode, runDelegate, showValues)

        Dim hasStyle As Boolean = x.Item1
        Dim content As String = x.Item2
        Dim textColor As Color = x.Item3
        Dim isResult As Boolean = x.Item4
        Dim upToDate As Boolean = x.Item5

        If existingXmlNode.Attributes("style") Is Nothing Then
            Dim style As XmlAttribute = existingXmlNode.OwnerDocument.CreateAttribute("style")
            existingXmlNode.Attributes.Append(style)
        End If

        ' Styles are written only when not comparing, because MakeXmlWithMultipleTimePeriods
        ' colours comparison cells with spans instead. For example, an empty style with red text
        ' becomes ";color:Red".
        If showValues = False Then
            If hasStyle Then
                existingXmlNode.Attributes("style").InnerText += (";color:" + ColorTranslator.ToHtml(textColor))

                ' The background shows result freshness only when the node is a result and the
                ' report is enabled.
                If isResult And report.IsEnabled Then
                    If upToDate Then
                        existingXmlNode.Attributes("style").InnerText += String.Format(";background-color:{0};", ColorTranslator.ToHtml(App.FileLoading.ColorPalette.UpToDateResultColor))
                    Else
                        existingXmlNode.Attributes("style").InnerText += String.Format(";background-color:{0};", ColorTranslator.ToHtml(App.FileLoading.ColorPalette.OutOfDateResultColor))


                    End If

                End If

            End If
        End If


        Return content

    End Function

    ''' <summary>
    ''' Writes the final content of one cell from the per-file texts; outside comparison mode the
    ''' master text is used as-is. In comparison mode the master value comes first in its colour,
    ''' followed by a coloured span for each compare file whose text differs, with blank differing
    ''' values shown as "-". Example: master 5.2 with compares 5.2 and 6.0 gives the master span 5.2
    ''' followed by one span 6.0.
    ''' </summary>
    Private Shared Sub MakeXmlWithMultipleTimePeriods(xmlNodeOriginal As XmlNode,
                                                    tableNameLinkMap As StringIndexTable,
                                                     doneRunSetItem As ReportInputs.ReportRunSetItem, showValues As Boolean, cellValueDict As Dictionary(Of FileSetPair, String))


        ' The ID attribute is removed so it does not appear in the output HTML.
        If xmlNodeOriginal.Attributes("ID") IsNot Nothing Then
            xmlNodeOriginal.Attributes.Remove(xmlNodeOriginal.Attributes("ID"))
        End If

        Dim isKeyColumn As Boolean = False


        If (xmlNodeOriginal.Attributes("IsKeyColumn") IsNot Nothing) Then
            isKeyColumn = CBool(xmlNodeOriginal.Attributes("IsKeyColumn").InnerText)
        End If
        ' The master must have an entry in cellValueDict, which holds when it was among the files
        ' processed for this run set item; otherwise this lookup throws.
        Dim myStr As String = cellValueDict(doneRunSetItem.MasterFile)

        If Not showValues Then
            xmlNodeOriginal.InnerXml = myStr

        Else
            Dim valuePerLine As String = ""

            Dim masterBlank As Boolean = String.IsNullOrWhiteSpace(myStr.Replace("&nbsp;", ""))
            'Is the master blank? meaning the value is '-', '?', '' etc

            Dim everythingSame As Boolean = True
            'Is all the values the same? (Ignoring colours) ..,, all the values are 5.2 , so it should become '-', '5.2'

            For Each timePeriod As FileSetPair In doneRunSetItem.CompareFiles

                Dim val As String = cellValueDict(timePeriod)

                Dim hexColor As String = (ColorTranslator.ToHtml(timePeriod.Color))
                ' Comparison is by exact string, so a compare value equal to the master text adds
                ' no span.
                If Not val = myStr Then

                    If String.IsNullOrWhiteSpace(val.Replace("&nbsp;", "")) Then
                        val = "-"
                    End If
                    valuePerLine += String.Format(" <SPAN style='COLOR:{0};'>{1}</SPAN>", hexColor, val)
                    everythingSame = False
                End If


            Next

            ' A blank master is shown as "-" only when some compare file differs; if all files
            ' agree, its "&nbsp;" text is kept.
            If masterBlank And Not everythingSame Then
                ' Removing the first two hex digits drops the alpha byte: an opaque red, FFFF0000,
                ' becomes #FF0000.
                valuePerLine = String.Format("<SPAN style='COLOR:{0};'>{1}</SPAN>", "#" + Hex(doneRunSetItem.MasterFile.Color.ToArgb()).ToString.Remove(0, 2), "-") + valuePerLine
            Else         'This is the master value
                valuePerLine = String.Format("<SPAN style='COLOR:{0};'>{1}</SPAN>", "#" + Hex(doneRunSetItem.MasterFile.Color.ToArgb()).ToString.Remove(0, 2), myStr) + valuePerLine
            End If

            ' With the show-only-differences setting, a non-key cell whose files all agree is
            ' blanked to a non-breaking space. Key columns always keep their value.
            If Not isKeyColumn And App.Common.AppHost.SettingsFramework.Compare_show_only_differences And everythingSame Then
                xmlNodeOriginal.InnerXml = "&#160;"
            Else
                xmlNodeOriginal.InnerXml = valuePerLine
            End If


        End If


    End Sub

    ''' <summary>
    ''' Returns (hasStyle, content, textColor, isResult, upToDate) for one data node, defaulting to
    ''' unstyled black text that is not a result and is up to date. Branch order matters: a node
    ''' that is an IModelObject takes the subheading path even if it would also fit a later branch.
    ''' </summary>
    Private Shared Function PopulateXMLForCustomTextElementEtc(
                                        dataItem As DataFile,
                                        iNode As IHierarchyNode,
                                        runDelegate As Report.TimeSegmentDelegate, showValues As Boolean) As Tuple(Of Boolean, String, Color, Boolean, Boolean)

        Dim overrideContent As String = ""
        Dim hasStyle As Boolean = False
        Dim textColor As Color = Color.Black
        Dim isResult As Boolean = False
        Dim upToDate As Boolean = True

        If TypeOf iNode Is IModelObject Then
            Dim iSectionFormattingRulesHolder As IModelObject = CType(iNode, IModelObject)
            Dim sectionPresentationStyleRule As ReportSection = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataItem, iSectionFormattingRulesHolder)
            overrideContent = App.Base.UtilityRegistry.UtilReport.XmlEscape(sectionPresentationStyleRule.Subheading)
            hasStyle = True
        ElseIf TypeOf iNode Is IAttributeValue Then
            ' Only IntValueField and StringDataItem attributes are handled; any other
            ' IAttributeValue throws.
            If TypeOf iNode Is IntValueField Then
                Dim intValueField As IntValueField = CType(iNode, IntValueField)
                overrideContent = App.Base.UtilityRegistry.UtilReport.XmlEscape(CStr(intValueField.Value))
                hasStyle = True
            ElseIf TypeOf iNode Is StringDataItem Then
                Dim stringDataItem As StringDataItem = CType(iNode, StringDataItem)
                overrideContent = App.Base.UtilityRegistry.UtilReport.XmlEscape(stringDataItem.Value)
                hasStyle = True
            Else
                'throw the unknown attribute type exception
                Throw New Exception("Unknown Attribute type!")
            End If
        ElseIf TypeOf iNode Is IDataItem Then
            Dim iNodeItem As IDataItem = CType(iNode, IDataItem)
            Dim itemEditor As DataItemEditor = DataItemEditorFactory.Create(dataItem, iNodeItem)
            Dim displayState As FieldDisplayState = itemEditor.State

            If displayState.HasOverride Then
                overrideContent = App.Base.UtilityRegistry.UtilReport.XmlEscape(displayState.WarningText)
            Else
                overrideContent = App.Base.UtilityRegistry.UtilReport.XmlEscape(displayState.GetDisplayText(itemEditor.DisplayValue))
            End If

            If itemEditor.DataItem.Schema.ElementType = "dt:hyperlink" Then
                If overrideContent.StartsWith("www") Then overrideContent = "http://" + overrideContent
                overrideContent = String.Format("<a href='{0}'  target='_blank'>{0}</a>", overrideContent)

            End If


            ' Booleans replace the text set above. True shows a translated "X" for the banned
            ' interstage lookup, or a Wingdings character otherwise. False shows a translated "No"
            ' only in comparison mode, so unset flags stay blank in normal reports.
            If TypeOf itemEditor Is BooleanFieldEditor Then
                Dim booleanEditor As BooleanFieldEditor = CType(itemEditor, BooleanFieldEditor)
                If booleanEditor.Value Then

                    If itemEditor.DataItem.Schema.Lookup.EndsWith("InterstageMatrix/ISelement/Banned") Then
                        overrideContent = Localisation.Translator.Translate("X")

                    Else

                        overrideContent = "<span style='font-family: wingdings; font-size: 120%;'>&#252;</span>"
                    End If
                Else
                    If showValues Then
                        overrideContent = Localisation.Translator.Translate("No")
                    Else
                        overrideContent = ""
                    End If

                End If

            End If

            ' A cell is styled only if it is editable or forced read-only. Hiding the value clears
            ' both style and content, overriding everything above.
            hasStyle = (displayState.IsEditable Or displayState.IsForcedReadOnly)
            If displayState.IsHighlighted Then textColor = displayState.DisplayColor
            isResult = displayState.IsResult
            upToDate = displayState.ResultsUpToDate
            If Not displayState.ShowValue Then
                hasStyle = False
                overrideContent = ""
            End If

        End If
        ' The delegate receives the data file, the node and the current content, and runs only for
        ' nodes that are IXmlTextSerializable.
        If Not runDelegate Is Nothing AndAlso TypeOf iNode Is IXmlTextSerializable Then
            runDelegate.Invoke(dataItem, CType(iNode, IXmlTextSerializable), overrideContent)
        End If
        ' Empty content becomes "&nbsp;" so the cell is never empty; the blank tests in
        ' MakeXmlWithMultipleTimePeriods strip it again.
        If String.IsNullOrWhiteSpace(overrideContent) Then
            overrideContent = "&nbsp;"
        End If

        Return New Tuple(Of Boolean, String, Color, Boolean, Boolean)(hasStyle, overrideContent, textColor, isResult, upToDate)

    End Function


    ''' <summary>
    ''' Rewrites the analysis set index, then the demand set index, in the query to the Index of
    ''' each manager's current data set in this file.
    ''' </summary>
    Private Shared Function ChangeQueryForAnalysisAndDemandSetsSpecialised(ByVal query As String, dataFile As DataFile) As String

        Dim asID As Integer = dataFile.AnalysisSetManager.CurrentDataSet.Index.Value
        query = ChangeQueryForSets(query, asID, "AnalysisSets/AnalysisSet[@Index=")

        Dim dsID As Integer = dataFile.DemandSetManager.CurrentDataSet.Index.Value
        query = ChangeQueryForSets(query, dsID, "DemandSets/DemandSet[@Index=")

        Return query
    End Function

    Private Shared Function ChangeQueryForSets(query As String,
                                                 setIndex As Integer,
                                                 marker As String) As String

        If Not query.Contains(marker) Then
            Return query
        Else

            Dim first_part As String = query.Substring(0, query.IndexOf(marker) + marker.Length)
            Dim rest As String = query.Substring(first_part.Length, query.Length - first_part.Length)
            Dim last_part As String = rest.Substring(rest.IndexOf("]"), rest.Length - rest.IndexOf("]"))
            Return String.Format("{0}'{1}'{2}", first_part, setIndex, last_part)
        End If

    End Function


End Class

End Namespace
