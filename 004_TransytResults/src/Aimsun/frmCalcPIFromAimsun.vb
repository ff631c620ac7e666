' Two pieces of report tooling for Aimsun-based runs. The first is a form whose handlers move
' entries from ListBox1 into ListBox2, toggle the add and remove buttons, and enable and prefill a
' text box. The second is a TRANSYT report body that writes a fixed sequence of sections for one
' run set. Most of those sections are gated by Boolean reporting options on the file's TRANSYT
' data. The Aimsun sections read the AIMSUN traffic options of the same data file.
Imports TransytResults
Imports Core

Namespace Aimsun
Friend Class frmCalcPIFromAimsun


    ''' <summary>
    ''' Picking an entry in the source list enables Add and disables Remove. A cleared selection
    ''' (Nothing) leaves both buttons unchanged.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles ListBox1.SelectedIndexChanged
        If Not ListBox1.SelectedItem Is Nothing Then
            Me.addButton.Enabled = True
            Me.removeButton.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The item is added before it is removed, so SelectedItem is read while the entry is still
    ''' selected. Removing it clears the selection, and the source-list handler then ignores the
    ''' resulting Nothing.
    ''' </summary>
    Private Sub addButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles addButton.Click
        If Not ListBox1.SelectedItem Is Nothing Then
            Me.ListBox2.Items.Add(Me.ListBox1.SelectedItem)
            Me.ListBox1.Items.Remove(Me.ListBox1.SelectedItem)
        End If

    End Sub

    ''' <summary>
    ''' Every new selection in the destination list enables TextBox1 and overwrites any typed value
    ''' with "1.2".
    ''' </summary>
    Private Sub ListBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox2.SelectedIndexChanged
        If Not ListBox2.SelectedItem Is Nothing Then
            Me.TextBox1.Enabled = True
            Me.TextBox1.Text = "1.2"

        End If
    End Sub


End Class

Friend Class ReportBodyAimsun
    Inherits TRANSYT_GUI.Reports.ReportBodyTransyt

    ''' <summary>
    ''' Each image mode gets its own StringWriter, so metafile output (EMF) and bitmap output (PNG)
    ''' build separate texts within one MultiFormatWriter.
    ''' </summary>
    Public Overrides Function CreateWriter() As ReportOutput.MultiFormatWriter
        Dim writers As New Dictionary(Of FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat, ReportOutput.MultiFormatWriter.FormatWriter)()
        writers.Add(FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat.UseMetafiles, New ReportOutput.MultiFormatWriter.FormatWriter(New IO.StringWriter, Drawing.Imaging.ImageFormat.Emf))
        writers.Add(FrameworkGui.Reports.ReportGeneration.EnumReportImageFormat.UseBitmaps, New ReportOutput.MultiFormatWriter.FormatWriter(New IO.StringWriter, Drawing.Imaging.ImageFormat.Png))
        Return New ReportOutput.MultiFormatWriter(writers)
    End Function
    ''' <summary>
    ''' Sections are written in a fixed order: summary, Aimsun settings, Aimsun results, network
    ''' diagram, signals, custom grids, resultant offsets. The cast throws InvalidCastException if
    ''' the master file's data is not a DataFileTransyt.
    ''' </summary>
    Protected Overrides Sub WriteDataSetSection(ByVal progress As ProgressReporting.ProgressReporter, ByVal context As ReportOutput.ReportContext, ByVal runSets As App.RunSets.RunSetBuilder, ByVal runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)
        Dim dataFile As TRANSYT.DataFileNS.DataFileTransyt = CType(runSetItem.MasterFile.DataFile, TRANSYT.DataFileNS.DataFileTransyt)
        If (dataFile.TransytData.Options.Reporting.ReportSections.ReportSummary.Value = True) Then
            TransytReports.FileSummaryReports.WriteFileSummary(context, runSetItem)
        End If
        ' The Aimsun settings and results sections are switched by the ReportVISSIMInput and
        ' ReportVISSIMOutput options respectively.
        If (dataFile.TransytData.Options.Reporting.ReportVISSIMInput.Value = True) Then
            WriteAimsunSettings(context, runSetItem)
        End If
        If (dataFile.TransytData.Options.Reporting.ReportVISSIMOutput.Value = True) Then
            WriteAimsunResults(context, runSetItem)
        End If
        If (dataFile.TransytData.Options.Reporting.ReportSections.ReportNetCon.ReportNetConDiagram.Value = True) Then
            TransytReports.NetworkDiagramReport.Generate(context, runSetItem)
        End If
        ' The signals report is the only section written with no option check.
        TRANSYT_GUI.Reports.ReportBodyTransytSignals.WriteSignalsReport(context, runSetItem)
        If (dataFile.TransytData.Options.Reporting.ReportSections.ReportCustomGrids.Value = True) Then
            ReportSections.GridLayoutWriter.WriteLayouts(context, runSetItem, Nothing)
        End If
        If (dataFile.TransytData.Options.Reporting.ReportSections.ReportSignals.ReportSignalsOutput.ResultantOffSets.Value = True) Then
            TRANSYT_GUI.Reports.ReportBodyTransytSignals.WriteResultantOffsets(context, runSetItem)
        End If
    End Sub

    ''' <summary>
    ''' Writes a translated header, then renders the whole RunSettings node of the AIMSUN options as
    ''' a full-mode grid.
    ''' </summary>
    Private Shared Sub WriteAimsunSettings(ByVal context As ReportOutput.ReportContext, ByVal runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)
        Dim aimsunData As AimsunSettings = CType(runSetItem.MasterFile.DataFile, TRANSYT.DataFileNS.DataFileTransyt).TransytData.Network.NetworkOptions.TrafficOptions.AIMSUN
        ReportSections.SectionWriter.WriteSectionHeader(context, Localisation.Translator.Translate("Aimsun Settings"))
        FrameworkGui.Reports.ReportWriters.GridWriter.WriteNode(context, runSetItem, "", aimsunData.RunSettings, Nothing, Nothing, Nothing, Nothing, False, False, 4, FrameworkGui.Reports.ReportWriters.BasicTableWriter.TableSectionMode.Full, "", False, False)
    End Sub

    Private Shared Sub WriteAimsunResults(ByVal context As ReportOutput.ReportContext, ByVal runSetItem As FrameworkGui.Reports.ReportInputs.ReportRunSetItem)


        Dim dataFile As TRANSYT.DataFileNS.DataFileTransyt = CType(runSetItem.MasterFile.DataFile, TRANSYT.DataFileNS.DataFileTransyt)
        Dim aimsunData As AimsunSettings = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.AIMSUN

        ReportSections.SectionWriter.WriteSectionHeader(context, Localisation.Translator.Translate("Aimsun Results"))


        ' Despite its name, this variable holds the AResults section of the run settings, not the
        ' settings themselves.
        Dim runSettings As ResultsSection = aimsunData.RunSettings.AResults

        ' Only children whose schema element type is "b:AIMSUNResultItems" are written, each as
        ' its own grid of its ResultItem. Other children are skipped, and if none match, only the
        ' header appears.
        For Each item As IModelObject In Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(runSettings)
            If item.Schema.ElementType = "b:AIMSUNResultItems" Then

                FrameworkGui.Reports.ReportWriters.GridWriter.WriteGrid(context, runSetItem, Utilities.DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, item, True), CType(item, IResultItemCollection).ResultItem, Nothing, Nothing, Nothing, Nothing, False, False, 4, FrameworkGui.Reports.ReportWriters.BasicTableWriter.TableSectionMode.Full, "", False, False, False, False, "")

            End If


        Next

    End Sub


End Class
End Namespace
