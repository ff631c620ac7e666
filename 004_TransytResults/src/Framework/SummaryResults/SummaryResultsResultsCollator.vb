Imports Framework.DataFileNS
Imports Framework.FileValidation
Imports SummaryTables
Imports ItemEditors
Imports DataEditorFields
Imports ValidationResults
Imports ProgressReporting
Imports App.FileLoading

Namespace Framework.SummaryResults
    ''' <summary>
    ''' Abstract base class for collating summary results.
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class SummaryResultsResultsCollator

        ''' <summary>
        ''' Value object holding the data file and the settings for the summary results.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Class CollatorContext
            Public ReadOnly DataFile As DataFile
            Public ReadOnly AnalysisSets As List(Of AnalysisSet)
            Public ReadOnly ResultsToShow As List(Of ColumnDefinition)
            Public ReadOnly JunctionsToShow As List(Of String)
            Public ReadOnly Settings As SummaryTableSettings

            ''' <summary>
            ''' Default constructor
            ''' </summary>
            ''' <param name="dataFileIn">The data file for which to collate the summary results.</param>
            ''' <param name="settingsIn">The settings to use when collating the results.</param>
            ''' <param name="analysisSetsIn"></param>
            ''' <param name="resultsToShowIn"></param>
            ''' <param name="junctionsToShowIn"></param>
            ''' <remarks></remarks>
            Public Sub New(dataFileIn As DataFile, settingsIn As SummaryTableSettings, _
                           analysisSetsIn As List(Of AnalysisSet), _
                           resultsToShowIn As List(Of ColumnDefinition), _
                           junctionsToShowIn As List(Of String))
                DataFile = dataFileIn
                AnalysisSets = analysisSetsIn
                ResultsToShow = resultsToShowIn
                JunctionsToShow = junctionsToShowIn
                Settings = settingsIn
            End Sub
        End Class

        ''' <summary>
        ''' Abstract method to collate the summary results for a set of included elements.
        ''' </summary>
        ''' <param name="context">The object containing details of the elements to include and the data file to find them.</param>
        ''' <returns>A results model containing how the results should be compiled.</returns>
        ''' <remarks></remarks>
        Protected MustOverride Function CollectResults(ByVal context As CollatorContext) As List(Of NetworkElementResults)

        ''' <summary>
        ''' Method to collate the summary results on per analysis set and per demand set basis.
        ''' </summary>
        ''' <param name="sourceDataFile">The data file for which to collate the summary results.</param>
        ''' <param name="settings">The settings when collating the results.</param>
        ''' <param name="analysisSets">The analysis sets for which to collate the results.</param>
        ''' <param name="resultsToShow">The results to show on the report.</param>
        ''' <param name="junctionsToShow">The names of the junctions to show on the report.</param>
        ''' <returns>A collection of the model results to include in the report, ordered in the same way as the iteration through the analysis sets and demand sets.</returns>
        ''' <remarks></remarks>
        Public Function Collate(ByVal sourceDataFile As DataFile, ByVal settings As SummaryTableSettings, _
                                ByVal analysisSets As List(Of AnalysisSet), _
                                ByVal resultsToShow As List(Of ColumnDefinition), _
                                ByVal junctionsToShow As List(Of String), _
                                ByVal progressBar As IWorkerBase) As List(Of ModelResults)

            Dim context As New CollatorContext(sourceDataFile, settings, analysisSets, resultsToShow, junctionsToShow)

            Return CollateResults(context, progressBar)
        End Function

        ''' <summary>
        ''' Method to collate the summary results on per analysis set and per demand set basis.
        ''' </summary>
        ''' <param name="context">The collection of objects defining what should be included in the results and the data file on which to do it.</param>
        ''' <returns>A collection of the model results to include in the report, ordered in the same way as the iteration through the analysis sets and demand sets.</returns>
        ''' <remarks></remarks>
        Private Function CollateResults(ByVal context As CollatorContext, ByVal progressBar As IWorkerBase) As List(Of ModelResults)
            ' First remember the current analysis set and demand set
            Dim analysisSet_original As Framework.FrameworkData.IFrameworkAnalysisSet = context.DataFile.AnalysisSetManager.CurrentDataSet
            Dim demandSet_original As Framework.FrameworkData.IFrameworkDemandSet = context.DataFile.DemandSetManager.CurrentDataSet

            Dim totalModelResults As Integer = 0
            For Each currentAnalysisSet As AnalysisSet In context.AnalysisSets
                For Each currentDemandSet As DemandSet In currentAnalysisSet._demands
                    ' Time/dataset instantiation - TRANSYT does compile data on a per analysis set, demand set basis.
                    totalModelResults += 1
                Next
            Next

            Dim progressForm As New ProgressReporter(progressBar, totalModelResults, "")
            Dim allModelResults As New List(Of ModelResults)

            ' Do the multiple analysis set/demand set "set" things. 
            For Each currentAnalysisSet In context.AnalysisSets
                For Each currentDemandSet In currentAnalysisSet._demands
                    allModelResults.Add(CollateResultsForDemandAnalysisSet(context, currentAnalysisSet, currentDemandSet, progressForm))

                    ' Do we need to cancel?
                    If progressForm.CancellationPending Then
                        context.DataFile.AnalysisSetManager.SelectAnalysisSet(analysisSet_original, True, False)
                        context.DataFile.DemandSetManager.SelectDemandSet(demandSet_original, True, False)
                        context.DataFile.RefreshSystem(True, Nothing, False)
                        Return allModelResults
                    End If

                    progressForm.Start(String.Format(Localisation.Translator.Translate(("Generating Summary Results screen: A{0}, D{1}")), currentAnalysisSet._name, currentDemandSet._name), False)

                Next
            Next

            ' Restore the original analysis set and demand set
            context.DataFile.AnalysisSetManager.SelectAnalysisSet(analysisSet_original, True, False)
            context.DataFile.DemandSetManager.SelectDemandSet(demandSet_original, True, False)

            ' calculate
            context.DataFile.RefreshSystem(True, Nothing, False)

            Return allModelResults
        End Function

        ''' <summary>
        ''' Method to compile the summary results table for a specific model results.
        ''' </summary>
        ''' <param name="context">The data file on which to do the analysis and the items to include in the results.</param>
        ''' <param name="selectedAnalysisSet">The analysis set.</param>
        ''' <param name="selectedDemandSet">The demand set.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CollateResultsForDemandAnalysisSet(ByVal context As CollatorContext, ByVal selectedAnalysisSet As AnalysisSet, ByVal selectedDemandSet As DemandSet, ByVal progressWindow As IWorkerBase) As ModelResults
            ' make sure dataset is set
            Dim databaseChanged As Boolean = False
            Dim analysisSetOriginal As Framework.FrameworkData.IFrameworkAnalysisSet = context.DataFile.AnalysisSetManager.GetDataSetByIndex(selectedAnalysisSet._runCount)

            databaseChanged = databaseChanged Or context.DataFile.AnalysisSetManager.SelectAnalysisSet(analysisSetOriginal, True, False)

            Dim demandSetOriginal As Framework.FrameworkData.IFrameworkDemandSet = context.DataFile.DemandSetManager.GetDataSetByIndex(selectedDemandSet._priority)
            context.DataFile.DemandSetManager.SelectDemandSet(demandSetOriginal, True, False)

            ' calculate
            context.DataFile.RefreshSystem(True, Nothing, False)

            Dim warnings As Boolean = context.DataFile.Validator.Warnings.Where(Function(validatorIssue As FileValidatorIssue) validatorIssue.SeverityValue = ViewMode.Critical2 Or validatorIssue.SeverityValue = ViewMode.Error2 Or validatorIssue.SeverityValue = ViewMode.Warning).Count > 0

            Dim elementResults As List(Of NetworkElementResults) = CollectResults(context)

            Return New ModelResults(selectedAnalysisSet, selectedDemandSet, elementResults, warnings)

        End Function

        ''' <summary>
        ''' Method to fit a <paramref name="propertyState">property's state</paramref> into a summary results table.
        ''' </summary>
        ''' <param name="propertyState">The state of the property.</param>
        ''' <param name="showRealValue">Optional value show the real value of the state.</param>
        ''' <returns>A <see cref="CellValue">summary results table cell</see>  representative of the state.</returns>
        ''' <remarks></remarks>
        Protected Function CreateCell(ByVal propertyState As DataItemEditor, Optional ByVal showRealValue As Boolean = False) As CellValue
            Dim iSimplePropertyState As FieldDisplayState = propertyState.State
            Dim propertyDisplayValueString As String

            If showRealValue = True Then
                propertyDisplayValueString = propertyState.DisplayValue
            Else
                propertyDisplayValueString = iSimplePropertyState.GetDisplayText(propertyState.DisplayValue)
            End If

            Dim strTextColor As Boolean = False
            Dim cellForeColor As Drawing.Color = Nothing
            Dim strBackColor As Boolean = False
            Dim cellBackColor As Drawing.Color = Nothing

            If iSimplePropertyState.IsHighlighted = True Then
                strTextColor = True
                cellForeColor = iSimplePropertyState.DisplayColor
            End If

            If iSimplePropertyState.ResultsUpToDate = True Then
                strBackColor = True
                cellBackColor = ColorPalette.UpToDateResultColor
            Else
                strBackColor = True
                cellBackColor = ColorPalette.OutOfDateResultColor
            End If

            Return New CellValue(propertyDisplayValueString, strTextColor, cellForeColor, strBackColor, cellBackColor)

        End Function
    End Class
End Namespace
