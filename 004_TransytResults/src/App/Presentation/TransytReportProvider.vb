' Supplies this application's reporting behaviour to the shared report code by overriding the base
' provider. The data file is cast to the application's own file type throughout, so passing any
' other DataFile subclass fails at the cast. The report body depends on the network's traffic
' model, and section headings come from the current analysis and demand sets. The property that
' allows files with stale results to be run is switched off.
Namespace App.Presentation

    Friend Class TransytReportProvider
        Inherits App.Base.ReportProviderBase

        Public Overrides Function CreateReport(dataFile As Framework.DataFileNS.DataFile) As FrameworkGui.Reports.Report
            ' The AIMSUN and VISSIM models get their own report bodies; every other traffic model
            ' uses the standard body.
            Select Case CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN
                    Return New Aimsun.ReportBodyAimsun
                Case TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM
                    Return New App.VissimIntegration.TransytReportBody
                Case Else
                    Return New TRANSYT_GUI.Reports.ReportBodyTransyt
            End Select

        End Function

        Public Overrides Function GetScope() As App.Base.ReportProviderBase.ReportScope
            Return App.Base.ReportProviderBase.ReportScope.Scoped
        End Function

        Public Overrides Function ShowConfigurator(dataFile As Framework.DataFileNS.DataFile) As Boolean
            Dim _genericSettings As New TRANSYT_GUI.Forms.frmReportConfigurator(CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt))
            _genericSettings.ShowDialog()
            ' Only Cancel counts as a refusal; any other way of closing the dialog returns True.
            If _genericSettings.DialogResult = DialogResult.Cancel Then Return False
            Return True
        End Function


        Public Overrides Function GetSectionHeaders(runSet As App.RunSets.RunSetBuilder, runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem, showAnalysisFirst As Boolean) As List(Of String)
            Dim _dataFile = CType(runSetItem.MasterFile.DataFile, Global.TRANSYT.DataFileNS.DataFileTransyt)
            ' Outside advanced mode no headers are returned, giving Nothing rather than an empty
            ' list. Otherwise it returns two headings, analysis set then demand set, each taken
            ' from the section presentation rules.
            If _dataFile.TransytData.Mode.AdvancedMode.Value = False Then Return Nothing Else Return New List(Of String) From {
                DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, _dataFile.AnalysisSetManager.CurrentDataSet).Heading, DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(_dataFile, _dataFile.DemandSetManager.CurrentDataSet).Heading
            }

        End Function

        Public Overrides ReadOnly Property CanRunFileIfNotUptoDate As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Function ShouldShowAllAnalysisSets(dataFile As Framework.DataFileNS.DataFile) As Boolean
            Return CType(dataFile, Global.TRANSYT.DataFileNS.DataFileTransyt).TransytData.Options.Reporting.ReportStyles.ShowAllAnalysisSets.Value
        End Function

        Public Overrides Function GetColumnStyle(iXMLReport As Core.IModelObject, onMainColumn As Boolean, [Property] As FrameworkGui.Reports.ReportWriters.GridWriter.GridColumn, runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem) As String
            ' Only columns whose field path ends in PathItems get left-aligned, non-wrapping text;
            ' the empty string means no extra style.
            If [Property].FieldXPath.EndsWith("PathItems") Then
                Return "text-align:left;white-space:nowrap;"
            Else
                Return ""
            End If
        End Function

        Public Overrides Function GetTimeSegmentXPath() As String
            ' Reads the attribute one level up, whereas the base reads it on the node itself.
            Return "../@TimeSegment"
        End Function
    End Class

End Namespace
