' Defines the TRANSYT summary results table. The constructor installs the TRANSYT collator.
' CreateColumns chooses the result columns from the file's summary-results options. GetRowKeys and
' GetRowDefinitions group the collated model results by junction and by analysis/demand
' combination. Each column carries a SummaryResultColumn value that the collator switches on to
' fill its cells, so a new column needs both a definition here and a matching case in the
' collator. The table has no footer.
Imports Framework.SummaryResults
Imports Framework.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports ItemEditors
Imports SummaryTables
Imports TRANSYT.DataFileNS

Namespace SummaryResultsTables
    ''' <summary>
    ''' Class to define the summary results table contents and format for TRANSYT
    ''' </summary>
    ''' <remarks></remarks>

    Friend Class TransytSummaryResultsTable
        Inherits SummaryResultsTable

        ''' <summary>
        ''' Wires in the TRANSYT collator, whose CollectResults produces one cell for each column
        ''' that CreateColumns returns.
        ''' </summary>
        Sub New()
            MyBase.Collator = New TRANSYT_GUI.SummaryResults.SummaryResultsResultsCollatorTRANSYT
        End Sub

        ''' <summary>
        ''' Method to get the headers for the summary results table
        ''' </summary>
        ''' <param name="sourceDataFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateColumns(ByVal sourceDataFile As DataFile) As List(Of ColumnDefinition)

            ' The order of the adds below fixes the left-to-right column order: set ID, cycle
            ' time, PI, unweighted PI, average speed, total delay, highest DOS, number
            ' oversaturated, within capacity.
            Dim listResults As New List(Of ColumnDefinition)

            ' get headings
            Dim transytdataFile As DataFileTransyt = sourceDataFile
            ' First throws if the network holds no results entries. The first entry only supplies
            ' the editors whose State.Value goes into header text, never cell values.
            Dim firstNetworkResults As NetworkResults = transytdataFile.TransytData.Network.NetworkResultss.First
            Dim performanceIndex As DataTypes.DoubleField = firstNetworkResults.Advanced.PerformanceIndex
            ' This editor's State.Value fills the {2} slot of both the weighted and the unweighted
            ' PI headers.
            Dim performanceIndexValue As DataItemEditor = DataItemEditorFactory.Create(sourceDataFile, performanceIndex)

            Dim meanSpeed As DataTypes.SpeedNode = firstNetworkResults.JourneyTimes.MeanJourneySpeed
            Dim meanSpeedValue As DataItemEditor = DataItemEditorFactory.Create(sourceDataFile, meanSpeed)

            Dim totalDelay As DataTypes.NestedMeasureNode = firstNetworkResults.TotalNetworkDelay
            Dim totalDelayValue As DataItemEditor = DataItemEditorFactory.Create(sourceDataFile, totalDelay)

            ' The set ID column appears only when its option is on and there is more than one
            ' analysis set or more than one demand set. Example: one analysis set with three
            ' demand sets shows it, while one of each hides it. Or evaluates both counts.
            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowAnalysisDemandSetID.Value _
                AndAlso (sourceDataFile.AnalysisSetManager.GetDataSets().Count > 1 Or sourceDataFile.DemandSetManager.GetDataSets().Count > 1) Then
                ' Each header string is translated with its placeholders intact, then {0} and {1}
                ' wrap it as a bold HTML table cell. This column is ResultKind.Header, while every
                ' other column is ResultKind.Standard.
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Set ID{1}")), "<TD><B>", "</B></TD>"), _
                                             ResultKind.Header, _
                                             SummaryResultColumn.SetId, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowCycleTime.IsTrue Then
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Cycle time (s){1}")), "<TD><B>", "</B></TD>"), _
                                             ResultKind.Standard, _
                                             SummaryResultColumn.CycleTime, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowPI.IsTrue Then
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}PI ({2}){1}")), "<TD><B>", "</B></TD>", performanceIndexValue.State.Value), _
                             ResultKind.Standard, _
                             SummaryResultColumn.PerformanceIndex, True))

            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowPIunweighted.IsTrue Then
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}PI (unweighted) ({2}){1}")), "<TD><B>", "</B></TD>", performanceIndexValue.State.Value), _
                            ResultKind.Standard, _
                            SummaryResultColumn.UnweightedPerformanceIndex, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowAverageSpeed.IsTrue Then
                ' {2} takes the State.Value of the mean journey speed editor built from the first
                ' results entry.
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Average speed ({2}){1}")), "<TD><B>", "</B></TD>", meanSpeedValue.State.Value), _
                            ResultKind.Standard, _
                            SummaryResultColumn.AverageSpeed, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowTotalDelay.IsTrue Then
                ' {2} takes the State.Value of the total network delay editor built from the first
                ' results entry.
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Total delay ({2}){1}")), "<TD><B>", "</B></TD>", totalDelayValue.State.Value), _
                             ResultKind.Standard, _
                             SummaryResultColumn.TotalDelay, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowHighestDOS.IsTrue Then
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Highest DOS{1}")), "<TD><B>", "</B></TD>"), _
                             ResultKind.Standard, _
                             SummaryResultColumn.HighestDos, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowNumberOversaturated.IsTrue Then
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Number oversaturated{1}")), "<TD><B>", "</B></TD>"), _
                             ResultKind.Standard, _
                             SummaryResultColumn.NumberOversaturated, True))
            End If

            If transytdataFile.TransytData.Options.SummaryResults.SummaryResultsShowWithinCapacity.IsTrue Then
                listResults.Add(New ColumnDefinition(String.Format(Localisation.Translator.Translate(("{0}Within capacity{1}")), "<TD><B>", "</B></TD>"), _
                             ResultKind.Standard, _
                             SummaryResultColumn.WithinCapacity, True))
            End If

            Return listResults

        End Function

        ''' <summary>
        ''' Method to get the footer of the summary results table
        ''' </summary>
        ''' <param name="sourceDataFile"></param>
        ''' <param name="settings"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetFooterHtml(ByVal sourceDataFile As DataFile, ByVal settings As SummaryTableSettings) As String
            ' An empty string leaves the table without a footer.
            Return ""
        End Function

        ''' <summary>
        ''' Method to get the label for each table column
        ''' </summary>
        ''' <param name="list"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetRowKeys(ByVal list As List(Of ModelResults)) As List(Of String)
            ' Collects each distinct junction ID across every analysis/demand combination, in
            ' first-seen order. Example: combinations listing J1, J2 and then J2, J3 give J1, J2,
            ' J3. List.Contains makes each check a linear scan.
            Dim listColumns As New List(Of String)
            For Each analysisSetDemandSetModelResults In list
                For Each elementResults In analysisSetDemandSetModelResults._networkElementResults
                    If Not listColumns.Contains(elementResults._networkElement._junctionId) Then
                        listColumns.Add(elementResults._networkElement._junctionId)
                    End If
                Next
            Next

            Return listColumns
        End Function

        ''' <summary>
        ''' Method to get the distinct network elements of a column for one analysis set and demand set
        ''' </summary>
        ''' <param name="list"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetRowDefinitions(ByVal list As List(Of ModelResults), ByVal identifier As String, ByVal selectedAnalysisSet As Framework.SummaryResults.AnalysisSet, ByVal demandSetKey As String) As List(Of NetworkElementDefinition)
            ' Keyed by element xpath, so an element listed more than once for the junction yields
            ' one row definition, and the first one seen is kept.
            Dim dictRows As New Dictionary(Of String, NetworkElementDefinition)
            For Each analysisSetDemandSetModelResults In list


                ' is this specific analysis set demand set combination?
                If analysisSetDemandSetModelResults._selectedAnalysis._runCount = selectedAnalysisSet._runCount _
                    AndAlso analysisSetDemandSetModelResults._selectedDemand._origin.Trim = demandSetKey.Trim Then

                    For Each elementResults In analysisSetDemandSetModelResults._networkElementResults
                        ' Only elements of the requested junction (one of the keys from
                        ' GetRowKeys) belong to this row group.
                        If elementResults._networkElement._junctionId = identifier Then
                            If Not dictRows.ContainsKey(elementResults._networkElement._xpath) Then
                                dictRows.Add(elementResults._networkElement._xpath, elementResults._networkElement)
                            End If
                        End If
                    Next
                End If
            Next

            Return dictRows.Values.ToList

        End Function

    End Class
End Namespace
