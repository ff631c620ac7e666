' Builds HTML summary tables of model results for a data file, grouped by analysis set, scenario
' and time period. RenderHtml optionally prepends a stylesheet and calls CreateTable. CreateTable
' groups analysis sets with their demand sets through CreateAnalysisPeriods, and WriteTables
' renders one table per group with CreateTableForAnalysisSets. WriteTables then appends one
' warning note and the subclass footer. Subclasses supply the columns, row keys, row definitions
' and footer. Collator must be assigned before rendering, and cancellation through the IWorkerBase
' is checked between groups and inside the row loops.
Imports Localisation.Translator
Imports SummaryTables
Imports ProgressReporting

Namespace Framework.SummaryResults
    Public MustInherit Class SummaryResultsTable

        ''' <summary>
        ''' Must be set before RenderHtml is called, because every non-empty group is passed to
        ''' Collator.Collate to produce the ModelResults that the rows and cells are read from.
        ''' </summary>
        Public Collator As SummaryResultsResultsCollator

        ''' <summary>
        ''' The same list is used for every table. Each cell is found by using these column objects
        ''' as keys into an element's _results, and only columns with _isVisible are counted or
        ''' rendered.
        ''' </summary>
        Protected MustOverride Function CreateColumns(ByVal dataFile As DataFileNS.DataFile) As List(Of ColumnDefinition)

        ''' <summary>
        ''' Called twice per section, once to total the rows for Header rowspans and once to render
        ''' them, so both calls must return the same keys for the spans to line up.
        ''' </summary>
        Protected MustOverride Function GetRowKeys(ByVal modelResultsList As List(Of ModelResults)) As List(Of String)

        ''' <summary>
        ''' Also called twice per section with the same arguments, so the number of rows returned
        ''' must not change between the calls.
        ''' </summary>
        Protected MustOverride Function GetRowDefinitions(ByVal modelResultsList As List(Of ModelResults), ByVal rowKey As String, ByVal analysisPeriod As AnalysisSet, ByVal scenarioName As String) As List(Of NetworkElementDefinition)

        ''' <summary>
        ''' Create bottom footer (if any)
        ''' </summary>
        Protected MustOverride Function GetFooterHtml(ByVal dataFile As DataFileNS.DataFile, ByVal summaryResultsSaveSummaryResultsTablesToHTMLSupport As SummaryTableSettings) As String

        Public Function RenderHtml(
                                    ByVal dataFile As DataFileNS.DataFile,
                                    ByVal summaryResultsSaveSummaryResultsTablesToHTMLSupport As SummaryTableSettings,
                                    ByVal includeStyleInnerHTMLTags As Boolean,
                                    ByVal backgroundWorker As IWorkerBase
                                    ) As String

            Dim result As String = ""

            ' When the style tags are left out, the caller must supply the SummaryResults classes
            ' itself, for example by using GetStyleSheet.
            If includeStyleInnerHTMLTags Then
                result += "<style type='text/css'>"
                result += "BODY {background-color:white;font-family: Verdana;font-size: 7.5pt;margin:4px; }"
                result += SummaryResultsTable.GetStyleSheet(False)
                result += "</style>"
            End If

            ' If cancellation occurs, CreateTable yields an empty string, so the result is just
            ' the html wrapper around any style block.
            Return String.Format("<html>{0}{1}</html>", result, CreateTable(dataFile, summaryResultsSaveSummaryResultsTablesToHTMLSupport, backgroundWorker))

        End Function

        Private Function CreateTable(
                                ByVal dataFile As DataFileNS.DataFile,
                                ByVal summaryResultsSaveSummaryResultsTablesToHTMLSupport As SummaryTableSettings,
                                ByVal backgroundWorker As IWorkerBase
                                ) As String

            ' With ShowAllSets off, this gives a single group holding only the current analysis
            ' set.
            Dim analysisSets As List(Of List(Of AnalysisSet)) = CreateAnalysisPeriods(dataFile, summaryResultsSaveSummaryResultsTablesToHTMLSupport.ShowAllSets)

            Dim columns As List(Of ColumnDefinition) = Me.CreateColumns(dataFile)

            Return Me.WriteTables(dataFile, summaryResultsSaveSummaryResultsTablesToHTMLSupport, analysisSets, columns, summaryResultsSaveSummaryResultsTablesToHTMLSupport._items, backgroundWorker)

        End Function

        ''' <summary>
        ''' Returns a list of groups. Index 0 is always present, even if empty, and holds the
        ''' analysis sets that share the automatically run demand sets (or the current demand set in
        ''' single-set mode). Each set that names specific demand sets gets a group of its own.
        ''' Example: sets A and B use defaults and set C names demand sets, which gives [[A, B],
        ''' [C]].
        ''' </summary>
        Private Function CreateAnalysisPeriods(dataFile As DataFileNS.DataFile, ByVal showAllSets As Boolean) As List(Of List(Of AnalysisSet))

            Dim demandSetsByIndex As New Dictionary(Of Integer, DemandSet)

            Dim analysisDemandSetExtra As List(Of List(Of AnalysisSet)) = Nothing

            ' Demand sets are keyed by Index. A duplicate Index makes Dictionary.Add throw.
            ' Scenario names are stored in _origin and time period names in _destination, and
            ' later code reads them that way.
            For Each frameworkDemandSet In dataFile.Data.DemandSets.DemandSet
                Dim demandSetTemp As New DemandSet With {
                    ._name = frameworkDemandSet.ID.Value,
                    ._priority = frameworkDemandSet.Index.Value,
                    ._origin = frameworkDemandSet.ScenarioName.Value,
                    ._destination = frameworkDemandSet.TimePeriodName.Value,
                    ._isActive = frameworkDemandSet.RunAutomatically.Value
                }
                demandSetsByIndex.Add(frameworkDemandSet.Index.Value, demandSetTemp)
            Next

            analysisDemandSetExtra = New List(Of List(Of AnalysisSet))

            Dim analysisSetModels As List(Of AnalysisSet) = New List(Of AnalysisSet)
            ' Added before the loop so that the shared group stays at index 0. If no set ends up
            ' in it, CreateTableForAnalysisSets renders it as an empty string.
            analysisDemandSetExtra.Add(analysisSetModels)

            For Each frameworkAnalysisSet As Framework.FrameworkData.IFrameworkAnalysisSet In dataFile.Data.AnalysisSets.AnalysisSet

                ' Single-set mode keeps only the analysis set whose Index matches the current one.
                If showAllSets = False AndAlso frameworkAnalysisSet.Index.Value <> dataFile.AnalysisSetManager.CurrentDataSet.Index.Value Then Continue For

                ' All-sets mode skips sets excluded from the report.
                If showAllSets AndAlso frameworkAnalysisSet.IncludeInReport.IsFalse Then Continue For

                Dim analysisSetExtra2 As New AnalysisSet With {
                    ._name = frameworkAnalysisSet.ID.Value,
                    ._runCount = frameworkAnalysisSet.Index.Value,
                    ._description = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, frameworkAnalysisSet).Heading
                }

                ' Keeps only the text after the first " - " of the heading. Example: "A1 - Morning
                ' peak" has the separator at index 2, and the 1-based Mid from 5 gives "Morning
                ' peak", which then becomes "Morning peak - " ready for the scenario name. A
                ' separator at index 0 is not stripped.
                Dim separatorIndex As Integer = analysisSetExtra2._description.IndexOf(" - ")
                If separatorIndex > 0 Then
                    analysisSetExtra2._description = Trim(Mid(analysisSetExtra2._description, separatorIndex + 3))
                End If
                If analysisSetExtra2._description <> "" Then analysisSetExtra2._description += " - "

                If showAllSets Then

                    If frameworkAnalysisSet.UseSpecificDemandSet.Value Then
                        analysisSetExtra2._demands = New List(Of DemandSet)

                        ' Names that FindDemandSet cannot match are skipped. A matched set whose
                        ' Index is missing from demandSetsByIndex makes the dictionary lookup
                        ' throw.
                        Dim demandSetNames As New App.Utilities.CommaSeparatedList(frameworkAnalysisSet.DemandSet.Value, False)
                        For Each demandSetName In demandSetNames.ListItems

                            Dim matchedDemandSet As Framework.FrameworkData.IFrameworkDemandSet = dataFile.DemandSetManager.FindDemandSet(demandSetName.Trim(), True)
                            If matchedDemandSet IsNot Nothing Then analysisSetExtra2._demands.Add(demandSetsByIndex(matchedDemandSet.Index.Value))
                        Next
                        Dim specificSets As New List(Of AnalysisSet)
                        specificSets.Add(analysisSetExtra2)
                        ' Its own group gives this set a table whose time period columns and
                        ' scenario sections come only from its chosen demand sets.
                        analysisDemandSetExtra.Add(specificSets)
                    Else
                        ' Sets without a specific choice get every demand set flagged
                        ' RunAutomatically.
                        analysisSetExtra2._demands = demandSetsByIndex.Values.Where(Function(ds) ds._isActive).ToList
                        analysisSetModels.Add(analysisSetExtra2)
                    End If
                Else
                    analysisSetExtra2._demands = New List(Of DemandSet)

                    ' Single-set mode pairs the analysis set with the current demand set only. The
                    ' lookup throws if that Index was not loaded above.
                    analysisSetExtra2._demands.Add(demandSetsByIndex(dataFile.DemandSetManager.CurrentDataSet.Index.Value))

                    analysisSetModels.Add(analysisSetExtra2)
                End If
            Next

            Return analysisDemandSetExtra
        End Function

        Private Function WriteTables(
                dataFile As DataFileNS.DataFile,
                summaryResultsSaveSummaryResultsTablesToHTMLSupport As SummaryTableSettings,
                listAnalysisPeriod As List(Of List(Of AnalysisSet)),
                columns As List(Of ColumnDefinition),
                selectedItems As List(Of String),
                backgroundWorker As IWorkerBase
            ) As String

            Dim anyRuntimeWarnings As Boolean = False

            Dim tablesHtml As String = ""

            ' Progress total is the number of groups, advanced once per table written.
            Dim backgroundWorkerProgress As New ProgressReporter(backgroundWorker, listAnalysisPeriod.Count, "")

            For Each analysisPeriod In listAnalysisPeriod

                Dim renderedPeriod As RenderedTable = Me.CreateTableForAnalysisSets(dataFile, summaryResultsSaveSummaryResultsTablesToHTMLSupport, analysisPeriod, columns, selectedItems, summaryResultsSaveSummaryResultsTablesToHTMLSupport._tableBackColour, backgroundWorkerProgress)

                ' Cancellation discards any tables already built and returns nothing.
                If backgroundWorker.CancellationPending Then
                    Return String.Empty
                End If

                tablesHtml = tablesHtml + renderedPeriod.Html

                If renderedPeriod.HasWarnings = True Then anyRuntimeWarnings = True

                backgroundWorkerProgress.Start("Table written", False)

            Next

            ' This wrapper, closed after the footer, holds the warning note and the footer. The
            ' negative top margin pulls it up into the two breaks that end each table.
            tablesHtml = tablesHtml + "<DIV style='font-size:7pt;margin:-15 0 0 0;'><I>"

            If anyRuntimeWarnings Then
                Dim warningText As String
                Dim linkText As String

                If summaryResultsSaveSummaryResultsTablesToHTMLSupport._isInteractive Then
                    ' The CLICK_XPATH attribute matches the one on row headers, and onclick
                    ' returning false stops the browser from following the '#' link.
                    linkText = String.Format("<A {0}='{1}' HREF='#' onclick='return false'>" + Translate("Task List") + "</A>", "CLICK_XPATH", "TASKLIST")
                Else
                    linkText = Translate("'Data Errors and Warnings' tables")
                End If

                ' The wording depends on ShowAllSets, because several runs may have contributed
                ' warnings in that mode.
                If summaryResultsSaveSummaryResultsTablesToHTMLSupport.ShowAllSets Then
                    warningText = String.Format(Translate("There are warnings associated with one or more model runs - see the {0} for each Analysis or Demand Set."), linkText)
                Else
                    warningText = String.Format(Translate("There are warnings associated with this model run - see the {0}."), linkText)
                End If

                If summaryResultsSaveSummaryResultsTablesToHTMLSupport._isInteractive Then
                    tablesHtml = tablesHtml + "<I>" + warningText + "</I><BR/><BR/>"
                Else
                    ' Only non-interactive output colours the note red.
                    tablesHtml = tablesHtml + "<I><span style='color:red;'>" + warningText + "</span></I><BR/><BR/>"
                End If

            End If

            tablesHtml = tablesHtml + GetFooterHtml(dataFile, summaryResultsSaveSummaryResultsTablesToHTMLSupport)

            tablesHtml = tablesHtml + "</I></DIV>"

            Return tablesHtml

        End Function

        ''' <summary>
        ''' Matches a run by analysis set _runCount and by trimmed time period and scenario names,
        ''' then matches the element by _xpath. It returns the first hit, or Nothing, in which case
        ''' the caller renders blank cells.
        ''' </summary>
        Private Function FindElementResults(modelResultsList As List(Of ModelResults), ByVal targetAnalysisSet As AnalysisSet, ByVal timePeriodName As String, ByVal scenarioName As String, ByVal rowSpec As NetworkElementDefinition) As NetworkElementResults

            Return (From modelRun In modelResultsList
                    Where modelRun._selectedAnalysis._runCount = targetAnalysisSet._runCount AndAlso modelRun._selectedDemand._destination.Trim() = timePeriodName.Trim() AndAlso modelRun._selectedDemand._origin.Trim() = scenarioName.Trim()
                    From result In modelRun._networkElementResults
                    Where result._networkElement._xpath = rowSpec._xpath
                    Select result).FirstOrDefault()

        End Function


        Private Function CreateTableForAnalysisSets(
                    dataFile As DataFileNS.DataFile,
                    summaryResultsSaveSummaryResultsTablesToHTMLSupport As SummaryTableSettings,
                    listAnalysisSets As List(Of AnalysisSet),
                    columns As List(Of ColumnDefinition),
                    selectedItems As List(Of String),
                    tableBackColour As Color,
                    backgroundWorkerProgress As IWorkerBase
                ) As RenderedTable

            ' An empty group produces no HTML and no warning. In all-sets mode the shared group is
            ' empty when every included set names specific demand sets.
            If listAnalysisSets.Count = 0 Then Return New RenderedTable("", False)

            Dim modelResultsList As List(Of ModelResults) = Me.Collator.Collate(dataFile, summaryResultsSaveSummaryResultsTablesToHTMLSupport, listAnalysisSets, columns, selectedItems, backgroundWorkerProgress)

            ' Despite its name, years collects scenario names. Both lists keep first-seen order:
            ' each scenario becomes a section per analysis set, and each time period becomes a
            ' column group.
            Dim years As New List(Of String)
            Dim timePeriods As New List(Of String)

            For Each currentAnalysisSet In listAnalysisSets

                For Each currentDemandSet In currentAnalysisSet._demands
                    Dim scenarioName As String = Trim(currentDemandSet._origin)
                    Dim timePeriodName As String = Trim(currentDemandSet._destination)

                    If (years.Contains(scenarioName) = False) Then years.Add(scenarioName)
                    If (timePeriods.Contains(timePeriodName) = False) Then timePeriods.Add(timePeriodName)

                    If backgroundWorkerProgress.CancellationPending Then Return New RenderedTable("", False)

                Next

            Next

            ' Used as the COLSPAN of each time period header. Example: 3 visible columns give
            ' COLSPAN='3' per period.
            Dim number_of_column_per_year As Integer = 0
            For Each dc_all_column In columns
                If (dc_all_column._isVisible) Then
                    number_of_column_per_year = number_of_column_per_year + 1
                End If
            Next

            Dim htmlResult As String = ""

            htmlResult = htmlResult + "<DIV class='SummaryResults' >"

            htmlResult += $"<TABLE id='main_table'  style='background-color:{ColorTranslator.ToHtml(tableBackColour)};'>"

            htmlResult += "<TR>"

            htmlResult += "<TH  class='SummaryResults_thickleftrightborder'>&nbsp;</TH>"

            For Each dc_Year As String In timePeriods

                htmlResult += $"<TH class='SummaryResults_thickleftrightborder'  COLSPAN='{number_of_column_per_year}'><B>{dc_Year}</B></TH>"

            Next

            htmlResult += "</TR>"

            ' The titles for every period are concatenated into one string. After each period the
            ' last "<TD" is swapped for a "<ZZ" marker, and that marker is replaced with a cell
            ' carrying the thicker right border. Example: 2 periods of 3 visible columns mark
            ' titles 3 and 6. This relies on the titles containing no other "<ZZ".
            Dim columnTitles = ""
            For Each timePeriodViaDemandSet In timePeriods
                For Each dc_all_column In columns
                    If (dc_all_column._isVisible) Then
                        columnTitles = columnTitles + dc_all_column._columnTitle
                    End If
                Next

                If columnTitles.Length > 0 Then
                    Dim startIndexOf_td = columnTitles.LastIndexOf("<TD")
                    If startIndexOf_td >= 0 Then
                        Mid(columnTitles, startIndexOf_td + 1, 4) = "<ZZ"
                        columnTitles = Replace(columnTitles, "<ZZ", "<TD class='SummaryResults_thickerrightborder' ")
                    End If
                End If
            Next

            htmlResult += "<TR><TD class='SummaryResults_thickleftrightborder' >&nbsp;</TD>" + columnTitles + "</TR>"

            ' Sets left with no demand sets get no sections. If none remain, the whole table is
            ' cleared near the end.
            Dim analysisSets = (From candidate In listAnalysisSets Where candidate._demands.Count > 0).ToList

            Dim any_list_hv_element As Boolean = False

            If analysisSets.Count > 0 Then
                any_list_hv_element = True
            End If

            For Each currentAnalysisSet In analysisSets

                For Each scenarioName In years
                    ' Cancellation here returns Nothing, not an empty RenderedTable.
                    If backgroundWorkerProgress.CancellationPending Then Return Nothing

                    ' Example: "Morning peak - " & "2030" gives "Morning peak - 2030". With an
                    ' empty scenario name the trimmed "Morning peak -" loses its trailing dash.
                    Dim sectionTitle As String = Trim(currentAnalysisSet._description & scenarioName)
                    If sectionTitle.EndsWith("-") Then
                        sectionTitle = Trim(Mid(sectionTitle, 1, sectionTitle.Length - 1))
                    End If

                    ' Spans every data column. Example: 2 periods × 3 visible columns gives
                    ' COLSPAN='6'.
                    htmlResult = htmlResult + $"<TR><TH>&nbsp;</TH><TH COLSPAN='{CStr((timePeriods.Count * number_of_column_per_year))}'><B>{sectionTitle}</B></TH></TR>"

                    ' Total rows in this section, used as the rowspan of Header cells. Example:
                    ' keys with 3 and 2 definitions give 5.
                    Dim col_4_base_count As Integer = 0
                    For Each rowKey In Me.GetRowKeys(modelResultsList)
                        col_4_base_count = col_4_base_count + GetRowDefinitions(modelResultsList, rowKey, currentAnalysisSet, scenarioName).Count
                    Next

                    ' Header cells are written only in the section's first row, and this flag is
                    ' cleared once that row closes.
                    Dim top_row = True

                    For Each rowKey In Me.GetRowKeys(modelResultsList)

                        ' The first row of each row key gets the thick top border and is the only
                        ' row that writes Detail cells.
                        Dim firstInGroup = True

                        Dim rowDefinitions As List(Of NetworkElementDefinition) = GetRowDefinitions(modelResultsList, rowKey, currentAnalysisSet, scenarioName)

                        For Each rowSpec In rowDefinitions

                            If firstInGroup Then
                                htmlResult += "<TR class='SummaryResults_thicktopborder'>"
                            Else
                                htmlResult += "<TR>"
                            End If

                            ' The CLICK_XPATH attribute carries the element's _xpathResults.
                            ' Display names are inserted as given.
                            htmlResult += $"<TD class='SummaryResults_thickleftrightborder' style='text-align:left;white-space:nowrap;cursor:pointer' CLICK_XPATH=""{rowSpec._xpathResults}""><B>{rowSpec._displayName}</B></TD>"

                            ' Record whether the last visible column is a spanning kind. Rows that
                            ' skip a spanning cell must not put the right border on some other
                            ' cell.
                            Dim lastColumnSpansGroup As Boolean = False
                            Dim lastColumnSpansTable As Boolean = False
                            For Each timePeriodName In timePeriods

                                Dim elementResults As NetworkElementResults = Me.FindElementResults(modelResultsList, currentAnalysisSet, timePeriodName, scenarioName, rowSpec)

                                For Each column In columns

                                    If Not column._isVisible Then Continue For

                                    Dim cell As CellValue = Nothing

                                    If elementResults IsNot Nothing AndAlso elementResults._results.ContainsKey(column) Then
                                        cell = elementResults._results(column)
                                    Else
                                        ' A missing result becomes an empty cell. Both colour
                                        ' flags are False, so the black colours are never used.
                                        cell = New CellValue("", False, Color.Black, False, Color.Black)
                                    End If

                                    Dim cellRowSpan = 1
                                    ' Example: a row key with 3 definitions gives Detail cells
                                    ' rowspan 3. Header cells span col_4_base_count rows. Standard
                                    ' cells span 1.
                                    Select Case column._resultKind
                                        Case ResultKind.Standard
                                            cellRowSpan = 1
                                        Case ResultKind.Detail
                                            ' A Detail cell spans only the rows of the current
                                            ' row key.
                                            cellRowSpan = rowDefinitions.Count
                                            If column Is columns.Last(Function(c) c._isVisible) Then lastColumnSpansGroup = True
                                        Case ResultKind.Header
                                            cellRowSpan = col_4_base_count
                                            If column Is columns.Last(Function(c) c._isVisible) Then lastColumnSpansTable = True
                                    End Select

                                    ' Cells covered by an earlier rowspan are skipped, so later
                                    ' rows do not shift the table columns.
                                    If column._resultKind = ResultKind.Header AndAlso Not top_row Then Continue For
                                    If column._resultKind = ResultKind.Detail AndAlso Not firstInGroup Then Continue For

                                    Dim cellHtml = "?"
                                    If cell._useForeColour Then
                                        cellHtml = $"<SPAN style='color:{ColorTranslator.ToHtml(cell._foreColour)}'>{cell._value}</SPAN>"
                                    Else
                                        cellHtml = cell._value
                                    End If

                                    Dim highlightCell = False
                                    'Need to highlight the cell
                                    Dim activeDemandSet = dataFile.DemandSetManager.CurrentDataSet
                                    Dim activeAnalysisSet = dataFile.AnalysisSetManager.CurrentDataSet

                                    ' Highlights results for the current analysis set, scenario
                                    ' and time period. The non-short-circuit And evaluates every
                                    ' comparison.
                                    highlightCell = currentAnalysisSet._runCount = activeAnalysisSet.Index.Value And scenarioName = activeDemandSet.ScenarioName.Value And timePeriodName = activeDemandSet.TimePeriodName.Value

                                    If cell._useBackColour Then

                                        Dim fontWeight As String = ""
                                        Dim backgroundColor = cell._backColour

                                        ' Applies only in interactive output: bold in all-sets
                                        ' mode, and LightGray replaces the cell colour while the
                                        ' file is running.
                                        If summaryResultsSaveSummaryResultsTablesToHTMLSupport._isInteractive And highlightCell Then
                                            If summaryResultsSaveSummaryResultsTablesToHTMLSupport.ShowAllSets Then
                                                fontWeight = "font-weight:bold;"
                                            End If
                                            If summaryResultsSaveSummaryResultsTablesToHTMLSupport.FileCurrentlyRunning Then
                                                backgroundColor = Color.LightGray
                                            End If
                                        End If

                                        ' A cell's own back colour is drawn only when
                                        ' _highlightResults is on.
                                        If summaryResultsSaveSummaryResultsTablesToHTMLSupport._highlightResults Then
                                            htmlResult += $"<TD rowspan='{cellRowSpan}' style='background-color:{ColorTranslator.ToHtml(backgroundColor)};{fontWeight}'>{cellHtml}</TD>"
                                        Else
                                            htmlResult += $"<TD rowspan='{cellRowSpan}'>{cellHtml}</TD>"
                                        End If

                                    Else

                                        htmlResult += $"<TD rowspan='{cellRowSpan}'>{cellHtml}</TD>"

                                    End If

                                Next

                                ' Example: if the last visible column is Header, only the top row
                                ' ends with that cell. Later rows skip it, so they get no border
                                ' mark. Detail behaves the same per row key. Standard columns are
                                ' marked on every row.
                                Dim writeRightSeparationLine As Boolean = False
                                If lastColumnSpansTable Then
                                    If top_row Then writeRightSeparationLine = True
                                ElseIf lastColumnSpansGroup Then
                                    If firstInGroup Then writeRightSeparationLine = True
                                Else
                                    writeRightSeparationLine = True
                                End If
                                If writeRightSeparationLine Then
                                    ' Uses the same "<ZZ" marker swap on the whole accumulated
                                    ' HTML, so it relies on no cell value containing "<ZZ". The
                                    ' "<DIV" prefix means a real "<TD" is never at index 0.
                                    Dim startIndexOf_td = htmlResult.LastIndexOf("<TD")
                                    If startIndexOf_td > 0 Then
                                        Mid(htmlResult, startIndexOf_td + 1, 4) = "<ZZ"
                                        htmlResult = Replace(htmlResult, "<ZZ", "<TD class='SummaryResults_thickerrightborder'")
                                    End If
                                End If
                            Next

                            htmlResult += "</TR>"
                            top_row = False
                            firstInGroup = False

                        Next
                    Next

                Next

            Next

            htmlResult += "</TABLE>"

            htmlResult += "</DIV>"
            htmlResult += "<BR/><BR/>"
            ' No sets with demand sets means no table at all, even though the headers were built.
            If any_list_hv_element = False Then htmlResult = ""

            ' Counts warnings from every collated run, including runs whose rows were not
            ' rendered.
            Dim anyRuntimeWarnings = modelResultsList.Where(Function(mr) mr._runtimeWarnings).Count > 0

            Return New RenderedTable(htmlResult, anyRuntimeWarnings)

        End Function

        ''' <summary>
        ''' Defines the classes the table markup uses. The Arial variant also indents the table by
        ''' 10px.
        ''' </summary>
        Public Shared Function GetStyleSheet(ByVal useArialFont As Boolean) As String
            Dim result As String = ""

            If useArialFont Then
                result += ".SummaryResults TABLE {font-family: Arial;  font-size: 7.5pt; border-collapse:collapse; border:3px solid gray; margin-left:10px;}"
            Else
                result += ".SummaryResults TABLE {font-family: Verdana;font-size: 7.5pt; border-collapse:collapse; border:3px solid gray;}"
            End If

            result += ".SummaryResults TD {padding: 2px 4px 2px 4px;border:1px solid Gray;text-align: center;}"

            result += ".SummaryResults TH {padding: 2px 8px 2px 8px;border:1px solid Gray;text-align: center;font-size:9pt; background-color:#336699;color:white;}"

            result += "TD.SummaryResults_thickrightborder {border-right:2px solid gray;}"
            result += "TD.SummaryResults_thickerrightborder {border-right:3px solid gray;}"
            result += "TD.SummaryResults_thickleftborder  {border-left:2px solid gray;}"
            result += "TD.SummaryResults_thickleftrightborder  {border-left:2px solid gray;border-right:2px solid gray;}"

            ' These classes go on a TR and style its TD children. The thick top border marks the
            ' start of each row key group.
            result += ".SummaryResults_thickbottomborder TD  {border-bottom:2px solid gray;}"

            result += ".SummaryResults_thicktopborder TD {border-top:2px solid gray;}"

            Return result

        End Function

        ''' <summary>
        ''' An immutable pair carrying one group's markup and whether any of its runs reported
        ''' runtime warnings.
        ''' </summary>
        Private Class RenderedTable
            Public ReadOnly Html As String
            Public ReadOnly HasWarnings As Boolean

            Public Sub New(htmlIn As String, anyRuntimeWarningsIn As Boolean)
                Me.Html = htmlIn
                Me.HasWarnings = anyRuntimeWarningsIn
            End Sub

        End Class

    End Class

End Namespace
