' Writes the opening parts of a TRANSYT report. The first part is a file summary with the file
' description and the options. The second is a summary with data errors, run results for each time
' segment, and details of the current analysis and demand sets. Both methods cast the run set
' item's master data file to a TRANSYT file and pass data-model nodes to the section and grid
' writers, which turn them into report tables.
Option Strict Off
Option Explicit On

Imports TRANSYTDataModel
Imports FrameworkGui.Reports
Imports FrameworkGui.Reports.ReportInputs
Imports FrameworkGui.Reports.ReportWriters
Imports Localisation
Imports TRANSYT.DataFileNS
Imports ReportOutput
Imports ReportSections
Imports App.Common
Namespace TransytReports
Friend Class FileSummaryReports

    Public Shared Sub WriteFileSummary(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem)

        Dim transytFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)

        context._pageBreaks.BeginSection()
        SectionWriter.WriteTableHeader(context, Translator.Translate("File summary"), 1, True)
        SectionListWriter.WriteSectionGrid(context, runSetItem, transytFile.TransytData.FileDescription, False)
        ' A second BeginSection before the options grid places the options in their own page-break
        ' section after the description grid.
        context._pageBreaks.BeginSection()
        GridWriter.WriteItem(context, runSetItem, transytFile.TransytData.Options)

    End Sub

    Public Shared Sub WriteSummary(ByVal context As ReportContext, ByVal runSetItem As ReportRunSetItem)

        Dim transytFile As DataFileTransyt = CType(runSetItem.MasterFile.DataFile, DataFileTransyt)

        SectionWriter.WriteSectionHeader(context, Translator.Translate("Summary"))

        ' Data errors are written before any results, directly under the Summary header.
        DataErrorsWriter.WriteErrorsSection(context, runSetItem)

        Dim columns As List(Of GridWriter.GridColumn)

        For Each timeSegment As Integer In context._timeSegments.TimeSegments
            ' The time-segment title is written only when more than one segment is selected; with
            ' a single selected segment, the Run Summary grid appears without a title.
            If context._timeSegments.TimeSegments.Count > 1 Then
                SectionWriter.WriteTitle(context, String.Format(Translator.Translate("Time segment: {0}"), transytFile.TimeSegmentManager.FormatTimeSegment(timeSegment, False)))
            End If
            ' NetworkResultss is indexed by the time segment value itself, so each selected
            ' segment must be a valid index into it.
            GridWriter.WriteNode(context, runSetItem, Translator.Translate("Run Summary"), transytFile.TransytData.Network.NetworkResultss(timeSegment), Nothing, Nothing, Nothing, Nothing, False, False, 4, BasicTableWriter.TableSectionMode.Full, "", False, False)
        Next

        ' Both set lookups use the index of the manager's current data set, so the report shows
        ' only the current analysis and demand sets, once, rather than one per time segment.
        GridWriter.WriteNode(context, runSetItem, Translator.Translate("Analysis Set Details"), ReportPartialHelpers.GetAnalysisSetById(transytFile.TransytData, transytFile.AnalysisSetManager.CurrentDataSet.Index.Value), AppHost.ElvitroApplication.ComparerUniversal, Nothing, Nothing, Nothing, False, False, 0, BasicTableWriter.TableSectionMode.Full, "", False, False)
        columns = New List(Of GridWriter.GridColumn)()
        ' Only the demand set grid gets an explicit column list: a single column headed Demand Set
        ' with no time-segment delegate. The analysis set grid passes Nothing instead.
        columns.Add(New GridWriter.GridColumn(".", Translator.Translate("Demand Set"), True, CType(Nothing, Report.TimeSegmentDelegate), ""))
        GridWriter.WriteNode(context, runSetItem, Translator.Translate("Demand Set Details"), ReportPartialHelpers.GetDemandSetById(transytFile.TransytData, transytFile.DemandSetManager.CurrentDataSet.Index.Value), AppHost.ElvitroApplication.ComparerUniversal, columns, Nothing, Nothing, False, False, 0, BasicTableWriter.TableSectionMode.Full, "", False, False)

    End Sub

End Class
End Namespace
