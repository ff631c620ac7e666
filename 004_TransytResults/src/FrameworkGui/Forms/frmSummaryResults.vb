Imports Framework.DataFileNS
Imports App.Base
Imports App.Common

Namespace FrameworkGui.Forms
''' <summary>
''' Shows the summary results table of the file's analysis and demand sets as a web page. Cells
''' that name a network item carry its data path; clicking one selects the item and opens its data.
''' </summary>
Friend MustInherit Class frmSummaryResults
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

    Protected WithEvents webResults As WebBrowser
    Private _html As String = ""
    ' Collating the table switches the file's sets, which refreshes the file's windows, this one too.
    Private _refreshing As Boolean

    Public Sub New(ByVal dataFileIn As DataFile)
        MyBase.New(dataFileIn)
        Me.Size = New Size(700, 300)
        SetTitle(Localisation.Translator.Translate("Summary Results"))
        webResults = New WebBrowser With {.Dock = DockStyle.Fill, .AllowWebBrowserDrop = False, .IsWebBrowserContextMenuEnabled = False}
        Me.Controls.Add(webResults)
        RefreshTable()
    End Sub

    ''' <summary>The table the window shows.</summary>
    Protected MustOverride Function CreateTable() As Framework.SummaryResults.SummaryResultsTable

    ''' <summary>Whether every analysis set included in reports is shown, or only the current one.</summary>
    Protected MustOverride ReadOnly Property ShowAllSets As Boolean

    Protected MustOverride ReadOnly Property ShowCollections As Boolean

    ''' <summary>The page shown.</summary>
    Public ReadOnly Property Html As String
        Get
            Return _html
        End Get
    End Property

    Public Sub RefreshTable()
        If _refreshing Then Return
        _refreshing = True
        Try
            RenderTable()
        Finally
            _refreshing = False
        End Try
    End Sub

    Private Sub RenderTable()
        Dim settings As New SummaryTables.SummaryTableSettings(dataFile, True, True, Color.White)
        settings.ShowAllSets = ShowAllSets
        settings.ShowCollections = ShowCollections
        _html = CreateTable().RenderHtml(dataFile, settings, True, New ProgressReporting.ProgressReporter(Nothing, 1, ""))
        webResults.DocumentText = _html
    End Sub

    Protected Overrides Sub OnRefresh(ByVal shouldActivate As Boolean, ByVal sender As Object)
        MyBase.OnRefresh(shouldActivate, sender)
        RefreshTable()
    End Sub

    Private Sub webResults_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs) Handles webResults.DocumentCompleted
        If webResults.Document IsNot Nothing Then AddHandler webResults.Document.Click, AddressOf OnDocumentClick
    End Sub

    ''' <summary>
    ''' The clicked element, or the nearest element around it, that carries a data path is opened.
    ''' </summary>
    Private Sub OnDocumentClick(ByVal sender As Object, ByVal e As HtmlElementEventArgs)
        Dim element As HtmlElement = webResults.Document.GetElementFromPoint(e.ClientMousePosition)
        While element IsNot Nothing
            Dim path As String = element.GetAttribute(SummaryTables.SummaryTableSettings.ClickXPathKey)
            If Not String.IsNullOrEmpty(path) Then
                OpenPath(path)
                Return
            End If
            element = element.Parent
        End While
    End Sub

    ''' <summary>
    ''' Selects the item at the data path and opens it in the default editor.
    ''' </summary>
    Public Sub OpenPath(ByVal path As String)
        If path = SummaryTables.SummaryTableSettings.TaskListKey Then Return
        Dim node As Core.IModelObject = Global.Utilities.DataModelUtilities.UtilDataModelXPathHelper.SelectNode(dataFile.Data, path)
        If node Is Nothing Then Return
        dataFile.SelectedItems.SetActiveDataNode(Me, node)
        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFile, AppHost.SettingsFramework.DefaultEditor, node, Nothing)
    End Sub

    Public Overrides ReadOnly Property CanPrint() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanPrintPreview() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Sub Print()
        webResults.ShowPrintDialog()
    End Sub

    Public Overrides Sub PrintPreview()
        webResults.ShowPrintPreviewDialog()
    End Sub

    Public Overrides ReadOnly Property CanCopy() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function CopyData(Optional ByVal copyAllDemandSets As Boolean = False) As String
        Return _html
    End Function

End Class
End Namespace
