' Builds the TRANSYT summary result rows: one row per run summary, each mapping every requested
' column to a formatted cell. When the settings ask for collections, summaries come from the
' collections marked for the report, followed by the whole network. All summaries are read at the
' same results index. Each cell starts from an item editor on the relevant result, and some are
' then rewritten as set IDs, highest DOS with an optional clickable reference, oversaturation
' counts, or a coloured capacity flag. Under entry lane simulation, three of these cells are
' blanked.
Imports Framework.SummaryResults
Imports Framework
Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports App.TransytHelpers
Imports Core
Imports Utilities
Imports SummaryTables
Imports ItemEditors
Imports TransytResults

Namespace TRANSYT_GUI.SummaryResults
    ''' <summary>
    ''' Class to collate results for TRANSYT analysis
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class SummaryResultsResultsCollatorTRANSYT
        Inherits SummaryResultsResultsCollator

        ''' <summary>
        ''' Method to collate the results
        ''' </summary>
        ''' <param name="context"></param>
        ''' <returns>List of results for network elements to include</returns>
        ''' <remarks></remarks>
        Protected Overrides Function CollectResults(context As CollatorContext) As List(Of NetworkElementResults)

            Dim lNetworkElementResults As New List(Of NetworkElementResults)


            ' First of all, we want a list of collections that are to be reported on
            Dim transytdataFile As DataFileTransyt = context.DataFile
            ' Index into every Resultss list: 1 when the file has exactly one time segment,
            ' otherwise 0. Example: one segment reads Resultss(1), while four segments read
            ' Resultss(0).
            Dim iDOS As Integer = 0
            If transytdataFile.TimeSegmentManager.NumberOfTimeSegments = 1 Then iDOS = 1


            Dim freewayList As New List(Of IRunSummary)
            ' Collections are considered only when ShowCollections is on, and then only those with
            ' IncludeInReport true, in their stored order.
            If context.Settings.ShowCollections = True Then
                For Each reportCollection As TRANSYTDataModel.TRANSYTData.Collection In _
                        transytdataFile.TransytData.Network.Collections.Collections.Where(Function(coll) coll.IncludeInReport.IsTrue)

                    freewayList.Add(reportCollection.Resultss(iDOS))

                Next

            End If
            ' The network summary is appended last, so its row follows any collection rows.
            freewayList.Add(transytdataFile.TransytData.Network.NetworkResultss(iDOS))

            For Each summaryResultsFreeway As IRunSummary In freewayList

                ' local dictionary
                Dim newDictionary As New Dictionary(Of ColumnDefinition, CellValue)

                ' For each result to include, find the value and relevant flags for setting the cell text, background color etc
                For Each result As ColumnDefinition In context.ResultsToShow

                    Dim newSummaryResultsTableItem As CellValue = Nothing

                    ' Switches on the column's xpath, which CreateColumns sets to a
                    ' SummaryResultColumn value. Each column CreateColumns can produce has a case
                    ' here, and any other value throws.
                    Select Case result._xpath
                        Case SummaryResultColumn.SetId
                            ' The HighestDOS editor only seeds the cell. Its value is then
                            ' replaced by the current set IDs, and fore colouring is turned off.
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.HighestDOS), False)
                            newSummaryResultsTableItem._useForeColour = False
                            ' With a single analysis set only the demand ID shows, because the
                            ' format has no {0} and ignores the analysis ID argument. Example:
                            ' analysis 2 with demand 3 gives "A2<br/>D3", or "D3" when there is
                            ' only one analysis set.
                            If (context.DataFile.AnalysisSetManager.GetDataSets()).Count = 1 Then
                                newSummaryResultsTableItem._value = _
                                    String.Format("D{1}", context.DataFile.AnalysisSetManager.CurrentDataSet.ID.Value, _
                                                  context.DataFile.DemandSetManager.CurrentDataSet.ID.Value)
                            Else
                                newSummaryResultsTableItem._value = _
                                    String.Format("A{0}<br/>D{1}", context.DataFile.AnalysisSetManager.CurrentDataSet.ID.Value, _
                                                  context.DataFile.DemandSetManager.CurrentDataSet.ID.Value)
                            End If
                        Case SummaryResultColumn.PerformanceIndex
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.PerformanceIndex))
                        Case SummaryResultColumn.TotalDelay
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.TotalNetworkDelay))
                        Case SummaryResultColumn.HighestDos
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.HighestDOS))

                            ' The form of this reference decides whether it is resolved as a
                            ' traffic stream or as a link.
                            Dim value As String = summaryResultsFreeway.LTSWithHighestDOS.Value

                            ' Under entry lane simulation the cell is left blank, with no
                            ' percentage or reference.
                            If transytdataFile.UseEntryLaneSimulation() Then
                                newSummaryResultsTableItem._value = ""
                            Else


                                ' handle legacy where node ref is stored and need to translate to TS ref
                                Dim selectXpathResult As IModelObject = Nothing

                                ' Math.Round with no rounding mode sends halves to the even
                                ' neighbour, so 87.6 gives "88% " and 84.5 gives "84% ".
                                Dim prefix As String = String.Format("{0}% ", Math.Round(summaryResultsFreeway.HighestDOS.Value, 0))
                                Dim postfix As String = ""

                                ' A value containing the traffic stream separator is shown as "(TS
                                ' value)". Any other non-empty value is looked up as a link and
                                ' shown as "(L value)". An empty value leaves both the postfix and
                                ' the selected object empty.
                                If ArmTrafficStreamId.HasSeparator(value) Then

                                    Dim tsReference As New ArmTrafficStreamId(value)
                                    selectXpathResult = ArmTrafficStreamId.GetTrafficStream(transytdataFile.TransytData, tsReference)
                                    postfix = String.Format("(TS {0})", value)

                                ElseIf value <> "" Then
                                    selectXpathResult = transytdataFile.TransytData.Network.FindLink(value)
                                    postfix = String.Format("(L {0})", value)
                                End If

                                ' Before a run no stream or link is named, and the cell shows the value alone.
                                If context.Settings._isInteractive AndAlso selectXpathResult IsNot Nothing Then
                                    Dim selectXpathResultXpath As String = ""
                                    ' Reached only in interactive mode with a resolved stream or
                                    ' link. Its node xpath goes into a CLICK_XPATH attribute on an
                                    ' underlined, pointer-cursor span around the postfix.
                                    selectXpathResultXpath = DataModelUtilities.UtilDataModelXPathHelper.GetNodeXPath(selectXpathResult)

                                    newSummaryResultsTableItem._value = String.Format("{0}<span style='text-decoration:underline;cursor:pointer;' {1}=""{2}"">{3}</span>", prefix, "CLICK_XPATH", selectXpathResultXpath, postfix)
                                Else
                                    ' Non-interactive output, or a reference that did not resolve,
                                    ' gets plain text such as "88% (L 12)".
                                    newSummaryResultsTableItem._value = String.Format("{0}{1}", prefix, postfix)
                                End If
                            End If
                        Case SummaryResultColumn.NumberOversaturated
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.NumberOfOversaturatedLTS))
                            If transytdataFile.UseEntryLaneSimulation() Then
                                newSummaryResultsTableItem._value = ""

                            Else
                                ' Shows the count and percentage through a translated format.
                                ' Example: 3 and 25 become "3 (25%)".
                                newSummaryResultsTableItem._value = String.Format(Localisation.Translator.Translate(("{0} ({1}%)")), summaryResultsFreeway.NumberOfOversaturatedLTS.Value, summaryResultsFreeway.PercentageOfOversaturatedLTS.Value)
                            End If

                        Case SummaryResultColumn.CycleTime
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.CycleTimeUsed))

                        Case SummaryResultColumn.UnweightedPerformanceIndex
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.Advanced.UnweightedPerformanceIndex), True)

                        Case SummaryResultColumn.AverageSpeed
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.JourneyTimes.MeanJourneySpeed))

                        Case SummaryResultColumn.WithinCapacity
                            newSummaryResultsTableItem = CreateCell(DataItemEditorFactory.Create(context.DataFile, summaryResultsFreeway.NetworkWithinCapacity))

                            If transytdataFile.UseEntryLaneSimulation() Then
                                newSummaryResultsTableItem._value = ""
                            Else


                                Dim tempString As String
                                Dim backGroundColour As Drawing.Color
                                ' YES is coloured LimeGreen and NO Red through the cell's fore
                                ' colour, and _useForeColour is switched on alongside it.
                                If summaryResultsFreeway.NetworkWithinCapacity.IsTrue Then
                                    tempString = Localisation.Translator.Translate("YES")
                                    backGroundColour = Drawing.Color.LimeGreen
                                Else
                                    tempString = Localisation.Translator.Translate("NO")
                                    backGroundColour = Drawing.Color.Red
                                End If

                                newSummaryResultsTableItem._useForeColour = True
                                newSummaryResultsTableItem._foreColour = backGroundColour
                                newSummaryResultsTableItem._value = tempString
                            End If
                        Case Else
                            Throw New System.Exception("Unknown Result Item")
                    End Select

                    ' Dictionary.Add throws if the same ColumnDefinition appears twice in
                    ' ResultsToShow.
                    newDictionary.Add(result, newSummaryResultsTableItem)


                Next result

                ' Produces one row per summary in freewayList order, so collections come first and
                ' the network last. BuildRowDefinition supplies that summary's row definition.
                lNetworkElementResults.Add(New NetworkElementResults(BuildRowDefinition(context.DataFile, summaryResultsFreeway), newDictionary))


            Next

            Return lNetworkElementResults
        End Function
    End Class
End Namespace
