' Main application window for TRANSYT, wiring its menus and tool items into the framework main
' form and answering the framework's hooks. The constructor builds and links menus, translates
' them, initialises the window, then sets which debug and regression items are visible. The hooks
' open result, animation, analyser and editor windows for the current file, show one-time startup
' prompts whose progress is kept in saved settings, and read command-line arguments to open a
' file, run an Aimsun import or find template paths. Menu handlers either open MDI child forms for
' the current file or hand that file to RouteCreator.
Imports FrameworkGui.Forms
Imports Localisation
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT_GUI.Forms.TimeDistance
Imports TRANSYT_GUI.Forms.Graphs
Imports App.Base
Imports App.Common
Imports App.FileLoading
Imports App.RouteCreation
Imports Utilities
Imports OptimiserAnalysis

Namespace TRANSYT_GUI.Forms
Partial Public Class frmTRANSYT
    Inherits FrameworkGui.Forms.frmMain

#Region "Toolstrip Buttons"

    ''' <summary>
    ''' The data buttons on the left open windows of the current file, so they work only while one is open.
    ''' </summary>
    Protected Overrides Sub RefreshExtraPanels()
        ' Setting Enabled on the strip itself switches off every item on it together, so no
        ' per-button checks are needed.
        ToolStrip1.Enabled = CurrentFile IsNot Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Overrides method to show the summary results form and optionally the Sim form
    ''' </summary>
    ''' <param name="showSim">Determines whether to open the sim form</param>
    Protected Overrides Sub OnRunCompleted(Optional showSim As Boolean = True)
        'Always show summary form
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmSummaryResultsAPP), False, True, True)
        'Optionally show sim form too
        If showSim AndAlso DirectCast(CurrentFile, DataFileTransyt).UseEntryLaneSimulation() Then _
            frmTemplateMDIChild.LoadForm(CurrentFile, GetType(frmSimulation), False, True, True)
    End Sub

    Protected Overrides Function GetAppTitle() As String
        ' The title is the word TRANSYT, a space, then the running application's version string.
        Return String.Format("TRANSYT {0}", AppHost.ElvitroApplication.Version.ToString)
    End Function

    ''' <summary>
    ''' Overrides method to edit the correct file
    ''' </summary>
    Protected Overrides Sub OnViewReset()

        'Show editor
        UtilityRegistry.UtilFormDisplayer.OpenItem(CurrentFile,
                                             AppHost.SettingsFramework.DefaultEditor,
                                             DirectCast(CurrentFile, DataFileTransyt).TransytData.Network.NetworkOptions.NetworkTimings,
                                             Nothing)
    End Sub

    Private Sub ShowRegressionControl()
        ' ShowDialog makes the form modal and owned by this window; a form shown this way is not
        ' disposed when it closes, so the Using block disposes it.
        Using regressionForm As frmRegressionControl = New frmRegressionControl()
            regressionForm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' Call required by the Windows Form Designer
        Call BuildToolbarsAndMenus()

        ' Add in any initialisation after the InitializeComponent() call.
        Call InitializeRibbonLinks()


        'Translate form controls
        Translator.TranslateFormAndComponents(Me, _components)

        ' Runs after translation, so the window is initialised with menus already linked and
        ' translated.
        Call InitializeMainWindow()
        ' Because this constant is False, the full-data save item and the custom grids command are
        ' always hidden, while the debugging menu and the regression item follow the application's
        ' mode flags.
        Const debug As Boolean = False
        mnuDebugging.Visible = App.Common.AppState.DebugMode
        regARCRegressionToolStripMenuItem.Visible = App.Common.AppState.RegressionMode
        mnuSaveFullData.Visible = debug
        cmdCustomGrids.Visible = debug
    End Sub

    Protected Overrides Sub RefreshWindowState()
        ' The welcome wizard appears only while the setting is on; clearing and saving it straight
        ' after means later starts skip it.
        If App.Startup.AppState.settings.ShowWelcomeScreen Then
            Using wtest As frmWelcomeWizard = New frmWelcomeWizard()
                wtest.ShowDialog()
            End Using
            App.Startup.AppState.settings.ShowWelcomeScreen = False
            App.Startup.AppState.settings.Save()
        End If

        Dim val As Integer = App.Startup.AppState.settings.UsageTrackingRunCount
        ' Trace from a stored count of 0: the first call stores 1, the second stores 2, and the
        ' third shows the prompt and stores -1. From then on no branch matches, so the prompt
        ' never returns.
        If val = 2 Then
            Using p As frmUsageTrackingPrompt = New frmUsageTrackingPrompt()
                p.ClearSelections()
                p.ShowDialog()
            End Using
            App.Startup.AppState.settings.UsageTrackingRunCount = -1
            App.Startup.AppState.settings.Save()
        ElseIf val >= 0 Then
            App.Startup.AppState.settings.UsageTrackingRunCount = val + 1
            App.Startup.AppState.settings.Save()
        End If

        ' The base refresh runs only after any prompts have closed.
        MyBase.RefreshWindowState()
    End Sub

    Private Sub InitializeRibbonLinks()
        ' Each call pairs an item whose name ends in R with its counterpart on this form; the same
        ' pattern covers the toolbar commands first and then the file menu items.
        ReplaceToolItem(cmdNewR, cmdNew)
        ReplaceToolItem(cmdOpenR, cmdOpen)
        ReplaceToolItem(cmdSaveR, cmdSave)
        ReplaceToolItem(cmdCopyR, cmdCopy)
        ReplaceToolItem(cmdPasteR, cmdPaste)
        ReplaceToolItem(cmdPrintR, cmdPrint)
        ReplaceToolItem(cmdPrintPreviewR, cmdPrintPreview)
        ReplaceToolItem(cmdUndoR, cmdUndo)
        ReplaceToolItem(cmdStoreUndoPointR, cmdStoreUndoPoint)
        ReplaceToolItem(cmdRedoR, cmdRedo)

        ReplaceToolItem(cmdDataOutlineR, cmdDataOutline)
        ReplaceToolItem(cmdDataEditorR, cmdDataEditor)
        ReplaceToolItem(cmdDataGridR, cmdDataGrid)
        ReplaceToolItem(cmdTasklistR, cmdTaskList)
        ReplaceToolItem(cmdAuditTrailR, cmdAuditTrail)
        ReplaceToolItem(cmdWindowManagerR, cmdWindowManager)
        ReplaceToolItem(cmdPrevR, cmdPrev)
        ReplaceToolItem(cmdNextR, cmdNext)
        ReplaceToolItem(cmdUpR, cmdUp)
        ReplaceToolItem(cmdDownR, cmdDown)
        ReplaceToolItem(cmdAutorunR, cmdAutorun)
        ReplaceToolItem(cmdGenerateReportR, cmdGenerateReport)

        ReplaceToolItem(mnuNewR, mnuNew)
        ReplaceToolItem(mnuOpenR, mnuOpen)
        ReplaceToolItem(mnuCloseR, mnuClose)
        ReplaceToolItem(mnuCloseAllFilesR, mnuCloseAllFiles)
        ReplaceToolItem(mnuCloneFileR, mnuCloneFile)
        ReplaceToolItem(mnuOpenFolderR, mnuOpenFolder)
        ReplaceToolItem(mnuSaveR, mnuSave)
        ReplaceToolItem(mnuSaveAsR, mnuSaveAs)
        ReplaceToolItem(mnuPrintR, mnuPrint)
        ReplaceToolItem(mnuPrintPreviewR, mnuPrintPreview)
        ReplaceToolItem(mnuPrintSetupR, mnuPrintSetup)
        ReplaceToolItem(mnuPreferencesR, mnuPreferences)
        ReplaceToolItem(mnuQuickFileListR, mnuQuickFileList)
        ReplaceToolItem(mnuExitR, mnuExit)
        ReplaceToolItem(mnuCompareFilesR, mnuCompareFiles)

        ' Each placeholder's drop-down items go to a top-level menu, with a different DisplayState
        ' option given per menu.
        MoveDropDownItems(mnuFilePlaceholder, mnuFile, FrameworkGui.Forms.frmMain.DisplayState.SecondOption)
        MoveDropDownItems(mnuEditPlaceholder, mnuEdit, FrameworkGui.Forms.frmMain.DisplayState.FirstOption)
        MoveDropDownItems(mnuGoToPlaceholder, mnuGoTo, FrameworkGui.Forms.frmMain.DisplayState.ThirdOption)
        MoveDropDownItems(mnuDataPlaceholder, mnuData, FrameworkGui.Forms.frmMain.DisplayState.ThirdOption)
        MoveDropDownItems(mnuToolsPlaceholder, mnuTools, FrameworkGui.Forms.frmMain.DisplayState.SecondOption)
        MoveDropDownItems(mnuWindowsPlaceholder, mnuWindows, FrameworkGui.Forms.frmMain.DisplayState.FirstOption)
        MoveDropDownItems(mnuHelpPlaceholder, mnuHelp, FrameworkGui.Forms.frmMain.DisplayState.ThirdOption)

        ReplaceToolItem(mnuXyGraphR, mnuXYGraph)

        MoveDropDownItems(mnuDebugR, mnuDebugging, FrameworkGui.Forms.frmMain.DisplayState.ThirdOption)

        SetToolStripRenderer(toolsTRANSYT)

        ' Setting MainMenuStrip makes this strip the form's main menu for MDI merging, and
        ' MdiWindowListItem makes WinForms list the open child windows under mnuWindows.
        MainMenuStrip = mnuTRANSYT
        mnuTRANSYT.MdiWindowListItem = mnuWindows
    End Sub

    Protected Overrides Function HasPendingChanges() As Boolean
        ' Element 0 is the program path, so args(1) is the first argument the user passed.
        Dim args As String() = Environment.GetCommandLineArgs()
        If args.Length >= 2 Then
            ' This exact switch sends the call to the Aimsun import, and its result is returned as
            ' it stands.
            If args(1) = "/TRANSYT_AIMSUN_LINK=Start" Then
                ' then this is the TransytAimsunLinkNameSpace process opening us
                Return ImportAimsunFile()
            Else
                Dim file As String = args(1)
                Try
                    ' Any other first argument is tried as a data file path; True comes back only
                    ' if opening throws nothing.
                    DataFileUtilities.UtilDataFile.OpenFileByName(file, False, False)
                    ' A failed open is swallowed and execution falls through to return False, so a
                    ' switch the framework cannot open as a file leaves this method reporting
                    ' False.
                    Return True
                Catch ex As Exception
                    ' then Framework cannot open the file - so it is probably an operation instead

                End Try
            End If
        End If
        Return False
    End Function

    Public Shared Function IsTemplateBuildMode() As Boolean
        Dim args As String() = Environment.GetCommandLineArgs()
        If args.Length >= 2 Then
            ' True only for this exact first argument; with no arguments, or any other one, the
            ' result is False.
            If args(1) = "/Build_UpdateTemplates" Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Sub OpenDirectoryFromArguments()
        Dim args As String() = Environment.GetCommandLineArgs()
        ' Needs at least two user arguments, and the second is taken as the folder; with fewer,
        ' nothing happens.
        If args.Length >= 3 Then
            Dim templatePath As String = args(2)
            ' FullName resolves a relative path against the current directory, so
            ' UpdateFilesInFolder always receives an absolute path.
            Dim folder As IO.DirectoryInfo = New IO.DirectoryInfo(templatePath)
            Call UpdateFilesInFolder(folder.FullName)
        End If
    End Sub

    ''' <summary>
    ''' Opens the animation control window
    ''' </summary>
    Private Sub OnAnimationMenuClick(sender As System.Object, e As System.EventArgs) Handles cmdAnimationControl.Click
        ' Delegating here means the menu click and the file-opened hook open the same animation
        ' control window.
        OnFileOpened()
    End Sub

    Public Overrides Sub OnFileOpened()
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmAnimationControl), False, True, True)
    End Sub

    ''' <summary>
    ''' Opens the New time distance window
    ''' </summary>
    Private Sub OnTimeDistanceMenuClick(sender As System.Object, e As System.EventArgs) Handles mnuTimeDistanceDiagram.Click
        ' Unlike the other LoadForm calls in this class, this one passes True as the second
        ' argument.
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmTimeDistance), True, True, True)
    End Sub

    Private Sub OnReportGraphMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuReportGraphs.Click
        Dim file As DataFileTransyt = CurrentFileManager.CurrentFile
        ' With no file open there are no graphs to show, so the click does nothing.
        If file Is Nothing Then Exit Sub
        Dim graph As CFPGraph = file.TransytData.Options.Reporting.CFPGraphs.CFPGraphs.FirstOrDefault()
        ' When the file has no graph yet, one is created and attached to the CFPGraphs collection,
        ' so the grid always has a graph to open.
        If graph Is Nothing Then graph = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of CFPGraph)(file, file.TransytData.Options.Reporting.CFPGraphs, True, False)
        ' The data grid is chosen here whatever the user's default editor setting.
        UtilityRegistry.UtilFormDisplayer.OpenItem(file, Framework.Utilities.App_Options.EnumShowDataEditorOrGrid.DataGrid, graph, Nothing)
    End Sub

    Protected Overrides Sub OnNewsRefreshed()


        ' In demo mode only the demo message is shown, and no usage event is tracked.
        If AppHost.ElvitroApplication.Demo Then
            Call DemoMode.ShowDemoMessage()
            Exit Sub
        End If
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(AnalysisForm), False, True, True)
        UtilityRegistry.UtilUsageTracking.TrackEvent("X-Y Analyser form opened", Nothing, Nothing)

    End Sub

    Public Overrides Function OpenAnalyser(showifClosed As Boolean) As OptimiserAnalysis.frmAnalyser
        Dim analyser As OptimiserAnalysis.frmAnalyser
        ' True uses LoadForm; False uses OpenOrActivate. Both results are cast to AnalysisForm and
        ' returned as its frmAnalyser base type.
        If showifClosed Then
            ' DirectCast throws if a different form type comes back, but passes Nothing through
            ' unchanged.
            analyser = DirectCast(frmTemplateMDIChild.LoadForm(CurrentFile, GetType(AnalysisForm), False, True, True), AnalysisForm)
        Else
            analyser = DirectCast(frmTemplateMDIChild.OpenOrActivate(CurrentFile, GetType(AnalysisForm)), AnalysisForm)
        End If

        Return analyser
    End Function

    Private Sub OnCyopMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCyop.Click
        ' Same demo check as the analyser menu: the CYOP form opens, and its tracking event is
        ' sent, only outside demo mode.
        If AppHost.ElvitroApplication.Demo Then
            Call DemoMode.ShowDemoMessage()
            Exit Sub
        End If
        frmTemplateMDIChild.LoadForm(CurrentFileManager.CurrentFile, GetType(frmCYOP), False, True, True)
        UtilityRegistry.UtilUsageTracking.TrackEvent("CYOP form opened", Nothing, Nothing)

    End Sub

    Private Sub OnToolsAction0Click(sender As System.Object, e As System.EventArgs) Handles mnuRoutesCalcAll.Click
        ' Each route command casts the current file with DirectCast, so with no file open
        ' RouteCreator receives Nothing.
        RouteCreator.CalculateAllRoutes(DirectCast(CurrentFileManager.CurrentFile, DataFileTransyt))
    End Sub

    Private Sub OnToolsAction4Click(sender As System.Object, e As System.EventArgs) Handles mnuRoutesStoreCurrent.Click
        ' Passes the current file to RouteCreator.AddCollection.
        RouteCreator.AddCollection(DirectCast(CurrentFileManager.CurrentFile, DataFileTransyt))
    End Sub

    Private Sub OnToolsAction2Click(sender As System.Object, e As System.EventArgs) Handles mnuRoutesConvertPathToRoute.Click
        ' Passes the current file to RouteCreator.CreateRouteFromSelectedPath.
        RouteCreator.CreateRouteFromSelectedPath(DirectCast(CurrentFileManager.CurrentFile, DataFileTransyt))
    End Sub
End Class
End Namespace
