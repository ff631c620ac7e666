Imports Framework.FrameworkData
Imports Framework.DataFileNS
Imports FrameworkGui.Reports
Imports FrameworkGui.Reports.ReportInputs
Imports Localisation
Imports Core
Imports SchemaModel
Imports DataEditorFields
Imports App.RunSets
Imports App.Common
Imports App.Utilities

Namespace App.Base

    ''' <summary>
    ''' Base for application report providers. Members each application must supply throw when not
    ''' overridden; the rest return neutral defaults.
    ''' </summary>
    Friend Class ReportProviderBase

        ''' <summary>
        ''' Protected Friend, so instances come only from derived providers or code in this
        ''' assembly.
        ''' </summary>
        Protected Friend Sub New()
        End Sub

        ''' <summary>
        ''' Override this function to define the appropriate report class
        ''' </summary>
        ''' <param name="dataFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function CreateReport(ByVal dataFile As DataFile) As Report
            Throw New Exception("Report not implemented Override this function and inject the dependancy to enable reporting in your application")
        End Function

        Public Overridable Function GetScope() As ReportScope
            Throw New Exception("Report not implemented Override this function and inject the dependancy to enable reporting in your application")
        End Function

        ''' <summary>
        ''' Get the report settings for this dataFile
        ''' if there are global report settings which apply
        ''' to all datafiles then just return the reference
        ''' to the globally available settings
        ''' </summary>
        ''' <param name="dataFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetReportSettings(ByVal dataFile As DataFile) As AppGlobals.ReportSettings
            Throw New Exception("Report not implemented Override this function and inject the dependancy to enable reporting in your application")
        End Function

        ''' <summary>
        ''' Override this function to configure the reports for the application and return true if the initialisation is successful
        ''' false if the user has cancelled.
        ''' </summary>
        ''' <param name="dataFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function ShowConfigurator(ByVal dataFile As DataFile) As Boolean
            Throw New Exception("Report not implemented Override this function and inject the dependancy to enable reporting in your application")
        End Function

        Public Overridable Function ValidateSelection(ByVal comparisonGroup As ComparisonGroup) As Boolean
            If comparisonGroup.CompareFiles.Count < 1 Then
                MsgBox(Translator.Translate("You must select at least two files to compare!"), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
                Return False
            End If
            Return True
        End Function

        Public Overridable ReadOnly Property ReportDefaultInsideMDIParent As Boolean
            Get
                Return True
            End Get
        End Property


        ''' <summary>
        ''' Override to return a list of report paths which should be the display for the report
        ''' </summary>
        ''' <param name="dataFile"></param>
        ''' <param name="node"></param>
        ''' <param name="showAllInstances">if the node is a parent should all of its children be returned or only the chosen instance</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function GetIncludedChildren(dataFile As DataFile, node As SchemaElement, showAllInstances As Boolean) As List(Of SchemaElement)

            Dim _returnValue = New List(Of SchemaElement)

            For Each item In node.Children.Values
                ' Child nodes and unique-id fields are never listed; only plain fields are
                ' candidates.
                If item.Children.Count = 0 AndAlso Not item.UniqueId Then
                    Dim _props = PresentationRulesProvider.FieldPresentationStyleRules.BuildField(dataFile, item)
                    ' ShowValue is always required. showAllInstances only lifts the visibility
                    ' requirement.
                    If _props.ShowValue And (_props.IsVisible Or showAllInstances) Then _returnValue.Add(item)
                End If
            Next

            'analyse the items from the data grid and find the differences
            Dim _gridListItemNames = UtilityRegistry.UtilDataGrid.ListItems(dataFile, node)
            ' Fields already shown on the data grid for this node are dropped so they do not
            ' appear twice. Matching uses the full lookup: node lookup "A/B" plus grid item "C"
            ' matches "A/B/C".
            If _gridListItemNames.Count > 0 Then
                'remove the items identified on the datagrid from the nodes to show the user
                Dim _toRemove As New List(Of SchemaElement)
                For Each _testnode In _returnValue
                    For Each _gridItem In _gridListItemNames
                        If _testnode.Lookup.Equals(String.Format("{0}/{1}", node.Lookup, _gridItem)) Then _toRemove.Add(_testnode)
                    Next
                Next
                For Each item In _toRemove
                    _returnValue.Remove(item)
                Next
            End If

            'return the new node list
            Return _returnValue

        End Function

        Public Overridable Function ShouldShowAllAnalysisSets(dataFile As DataFile) As Boolean
            Return False
        End Function

        Public Function ShouldIncludeSet(ByVal analysisSet As IFrameworkAnalysisSet, ByVal demandSet As IFrameworkDemandSet) As Boolean

            ' With a specific demand-set list, the RunAutomatically and IncludeInReport flags are
            ' not consulted. The demand set is included only if "D" plus its trimmed ID equals a
            ' trimmed entry, e.g. ID "3" matches "D3" in "D1, D3".
            If analysisSet.UseSpecificDemandSet.Value Then
                Dim _demandList = New CommaSeparatedList(analysisSet.DemandSet.Value, False).ListItems
                For Each _demandSetDitem As String In _demandList
                    If String.Format("D{0}", demandSet.ID.Value.Trim) = (_demandSetDitem.Trim) Then Return True
                Next
                Return False
            Else
                ' Otherwise the demand set must run automatically and the analysis set must be
                ' included in the report.
                If demandSet.RunAutomatically.Value = False Then Return False
                If analysisSet.IncludeInReport.Value = False Then Return False
                Return True
            End If

        End Function

        Public Overridable Function GetColumnStyle(iXMLReport As IModelObject, onMainColumn As Boolean, [Property] As FrameworkGui.Reports.ReportWriters.GridWriter.GridColumn, runSetItem As ReportRunSetItem) As String
            Return ""
        End Function

        Public Function XmlEscape(stringToConvert As String) As String
            If stringToConvert Is Nothing Then Return Nothing
            ' "&" is replaced first; doing it later would turn the "&" of "&lt;" into "&amp;lt;".
            ' Nothing in gives Nothing out.
            Return stringToConvert.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&apos;")
        End Function


        Public Overridable Function GetSectionHeaders(runSet As RunSetBuilder, runSetItem As ReportRunSetItem, showAnalysisFirst As Boolean) As List(Of String)
            Dim dataFile = runSetItem.MasterFile.DataFile
            ' Only the names of sets the run set includes in full are joined, giving e.g. "AS1 -
            ' DS2", "AS1", "DS2", or "" when neither is included.
            If showAnalysisFirst = True Then
                Dim _addAS = runSet.IncludesAllAnalysisSets
                Dim _addDS = runSet.IncludesAllDemandSets
                Dim _setName = ""
                If _addAS Then _setName = dataFile.AnalysisSetManager.CurrentDataSet.Name.Value
                If _addDS Then
                    If _setName.Length > 0 Then _setName += " - "
                    _setName += dataFile.DemandSetManager.CurrentDataSet.Name.Value
                End If
                Return New List(Of String) From {_setName}
            Else
                ' Otherwise the header always names both current sets, as "analysis - demand".
                Return New List(Of String) From {
                String.Format("{0} - {1}", dataFile.AnalysisSetManager.CurrentDataSet.Name.Value, dataFile.DemandSetManager.CurrentDataSet.Name.Value)
            }
            End If
        End Function

        Public Overridable Function ShouldIncludeItem(nodeClass As String, runSetItem As ReportRunSetItem) As Boolean
            Return True
        End Function

        Public Overridable Function HasMissingResults(runSet As RunSetBuilder) As Boolean
            ' Each item is checked at its own analysis and demand indices. One item without
            ' results is enough to report missing results; an empty run set reports none.
            For Each runSetItem In runSet.RunSetItems
                Dim _analysisIndex = runSetItem.MasterFile.AnalysisSet.Index.Value
                Dim _demandIndex = runSetItem.MasterFile.DemandSet.Index.Value
                If Not runSetItem.MasterFile.DataFile.ResultsUptoDate(_analysisIndex, _demandIndex) Then Return True
            Next
            Return False
        End Function

        Public Overridable Function NeedsResultsRefresh(runSet As RunSetBuilder, dataFile As DataFile) As Boolean
            ' A refresh is needed only when the run set allows running stale files and this file's
            ' results are out of date.
            If runSet.RunFilesIfNotUpToDate = False Then Return False
            Return dataFile.ResultsUptoDate = False
        End Function

        Public Overridable ReadOnly Property CanRunFileIfNotUptoDate As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Function IsAtMostOne(ByVal InstanceCount As Integer) As Boolean
            ' Zero and negative counts also count as at most one.
            Return InstanceCount <= 1
        End Function

        Public Overridable Function GetNoSetsMessage() As String
            Return Translator.Translate("No Analysis or Demand Sets are selected for inclusion in the report.  Check the 'Include in Report' property of each Analysis Set and the 'Run Automatically' property of each Demand Set.")
        End Function

        ''' <summary>
        ''' True once the file holds results for its current analysis and demand sets that no later
        ''' change has made stale, so a report can be built from them.
        ''' </summary>
        Public Overridable Function HasCalculationOccurred(ByVal dataFile As DataFile) As Boolean
            Return dataFile.ResultsUptoDate
        End Function

        ''' <summary>
        ''' Called before a comparison report opens on dataFile. The base keeps no per-file report
        ''' state, so there is nothing to reset.
        ''' </summary>
        Public Overridable Sub CurrentShownFileReset(ByVal dataFile As DataFile)
        End Sub

        Public Overridable Function GetTimeSegmentXPath() As String
            Return "@TimeSegment"
        End Function


        ''' <summary>
        ''' Values are explicit (0 and 1), so stored or compared numbers keep their meaning if
        ''' members are reordered.
        ''' </summary>
        Public Enum ReportScope As Integer
            Unscoped = 0
            Scoped = 1
        End Enum

    End Class

End Namespace
