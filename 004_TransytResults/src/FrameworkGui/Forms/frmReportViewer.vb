Imports Framework.DataFileNS
Imports App.Base
Imports App.RunSets
Imports Localisation

Namespace FrameworkGui.Forms
''' <summary>
''' Configures, generates and shows the report of a file, or the comparison report of several
''' files. The report is written as HTML (and its pictures) into the report folder; the page is
''' shown here and can be saved as PDF.
''' </summary>
Friend Class frmReportViewer
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Private WithEvents webReport As WebBrowser
    Private WithEvents cmdConfigure As ToolStripButton
    Private WithEvents cmdRefresh As ToolStripButton
    Private WithEvents cmdSavePdf As ToolStripButton
    Private _reportPath As String
    Private _lastGroup As ComparisonGroup
    Private _lastOnlyDifferences As Boolean
    Private _lastRunIfNotUpToDate As Boolean

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(800, 600)
        SetTitle(Translator.Translate("Report"))
        webReport = New WebBrowser With {.Dock = DockStyle.Fill, .AllowWebBrowserDrop = False}
        Dim tools As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        cmdConfigure = New ToolStripButton(Translator.Translate("Configure..."))
        cmdRefresh = New ToolStripButton(Translator.Translate("Refresh"))
        cmdSavePdf = New ToolStripButton(Translator.Translate("Save as PDF..."))
        tools.Items.AddRange(New ToolStripItem() {cmdConfigure, cmdRefresh, cmdSavePdf})
        Me.Controls.Add(webReport)
        Me.Controls.Add(tools)
    End Sub

    ''' <summary>
    ''' The main page of the last report, or Nothing before one has been written.
    ''' </summary>
    Public ReadOnly Property ReportPath As String
        Get
            Return _reportPath
        End Get
    End Property

    ''' <summary>
    ''' Shows the report configuration; when it is accepted and generate is set, writes the report.
    ''' </summary>
    Public Sub ShowConfigureReportDialog(ByVal generate As Boolean)
        If UtilityRegistry.UtilReport.ShowConfigurator(dataFile) AndAlso generate Then
            GenerateReport(False)
        End If
    End Sub

    ''' <summary>
    ''' Writes and shows the report of this file. A file whose report was never configured is
    ''' configured first when configureIfNeeded is set.
    ''' </summary>
    Public Sub GenerateReport(ByVal configureIfNeeded As Boolean)
        Dim transytFile As TRANSYT.DataFileNS.DataFileTransyt = TryCast(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        If configureIfNeeded AndAlso transytFile IsNot Nothing AndAlso Not transytFile.ReportConfigurationInitialised Then
            ShowConfigureReportDialog(True)
            Return
        End If
        ' All analysis and demand sets, or only the current pair.
        Dim master As ComparisonFile
        If UtilityRegistry.UtilReport.ShouldShowAllAnalysisSets(dataFile) Then
            master = New ComparisonFile(dataFile, Color.Black, Nothing, Nothing)
        Else
            master = New ComparisonFile(dataFile, Color.Black, dataFile.AnalysisSetManager.CurrentDataSet, dataFile.DemandSetManager.CurrentDataSet)
        End If
        RunReport(New ComparisonGroup(master, New List(Of ComparisonFile)), False, UtilityRegistry.UtilReport.CanRunFileIfNotUptoDate)
    End Sub

    ''' <summary>
    ''' Writes and shows the report comparing the files of the group against its master file.
    ''' </summary>
    Public Sub ShowCompareReport(ByVal filesPackage As ComparisonGroup, ByVal onlyShowDifferences As Boolean, ByVal runFilesIfNotUptoDate As Boolean)
        SetTitle(Translator.Translate("Comparison Report"))
        RunReport(filesPackage, onlyShowDifferences, runFilesIfNotUptoDate)
    End Sub

    Private Sub RunReport(ByVal group As ComparisonGroup, ByVal onlyShowDifferences As Boolean, ByVal runIfNotUpToDate As Boolean)
        _lastGroup = group
        _lastOnlyDifferences = onlyShowDifferences
        _lastRunIfNotUpToDate = runIfNotUpToDate
        Dim masterFile As DataFile = group.MasterFile.DataFile
        Dim report As FrameworkGui.Reports.Report = UtilityRegistry.UtilReport.CreateReport(masterFile)
        report.ProcessDataFile(masterFile)
        If Not report.CreateReportFolder(masterFile) Then Return
        Dim allSetsInOneReport As Boolean = UtilityRegistry.UtilReport.GetScope() = ReportProviderBase.ReportScope.Unscoped
        Using runSet As RunSetBuilder = RunSetBuilder.BuildRunSets(group, runIfNotUpToDate, allSetsInOneReport)
            If runSet.RunSetItems.Count = 0 Then
                MsgBox(UtilityRegistry.UtilReport.GetNoSetsMessage(), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                Return
            End If
            Dim outcome As App.RunResults.RunOutcome = report.RunWithProgress(runSet, onlyShowDifferences)
            If outcome Is Nothing OrElse Not outcome.Succeeded Then
                Dim message As String = If(outcome IsNot Nothing AndAlso outcome.Error IsNot Nothing, outcome.Error.Message, Translator.Translate("The report could not be written."))
                MsgBox(message, MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                Return
            End If
        End Using
        _reportPath = report.GetReportFullPath(report.GetImageFormat(masterFile))
        webReport.Navigate(New Uri(_reportPath))
    End Sub

    Private Sub cmdConfigure_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdConfigure.Click
        ' A comparison shown here is written again as a comparison with the new configuration.
        If _lastGroup IsNot Nothing AndAlso _lastGroup.CompareFiles.Count > 0 Then
            If UtilityRegistry.UtilReport.ShowConfigurator(dataFile) Then RunReport(_lastGroup, _lastOnlyDifferences, _lastRunIfNotUpToDate)
        Else
            ShowConfigureReportDialog(True)
        End If
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
        If _lastGroup Is Nothing Then
            GenerateReport(True)
        Else
            RunReport(_lastGroup, _lastOnlyDifferences, _lastRunIfNotUpToDate)
        End If
    End Sub

    Private Sub cmdSavePdf_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSavePdf.Click
        If _reportPath Is Nothing Then Return
        Using dialog As New SaveFileDialog()
            dialog.Filter = Translator.Translate("PDF files (*.pdf)|*.pdf")
            dialog.FileName = IO.Path.ChangeExtension(IO.Path.GetFileName(_reportPath), ".pdf")
            dialog.InitialDirectory = IO.Path.GetDirectoryName(_reportPath)
            If dialog.ShowDialog(Me) = DialogResult.OK Then SavePdf(dialog.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Saves the last report as a PDF file.
    ''' </summary>
    Public Sub SavePdf(ByVal fileName As String)
        App.FileLoading.PdfReportExporter.SaveReportPdf(New Uri(_reportPath).AbsoluteUri, fileName, dataFile.FileName.FileNameNoPath, True, False)
    End Sub

    Public Overrides ReadOnly Property CanPrint() As Boolean
        Get
            Return _reportPath IsNot Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property CanPrintPreview() As Boolean
        Get
            Return _reportPath IsNot Nothing
        End Get
    End Property

    Public Overrides Sub Print()
        webReport.ShowPrintDialog()
    End Sub

    Public Overrides Sub PrintPreview()
        webReport.ShowPrintPreviewDialog()
    End Sub

End Class
End Namespace
