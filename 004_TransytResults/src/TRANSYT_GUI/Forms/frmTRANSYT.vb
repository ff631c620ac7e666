' Builds the main window's menu bar, its horizontal toolbar of mostly image-only buttons and its
' vertical left-hand toolbar. It works in three phases. First every strip and item is created with
' New, then layout is suspended while each item is configured and nested into its parent through
' DropDownItems.AddRange or Items.AddRange. Last, the three top-level controls are put in z-order
' and layout is resumed from the innermost container outwards. The items are fields of frmTRANSYT
' shared with the rest of the class, while pnlAnalysisSets, ToolStripContainer1 and
' FileListControl1 are used here but must already exist. Icons come from the form's own resources
' and from GuiResources.UiResources.
Namespace TRANSYT_GUI.Forms
Partial Class frmTRANSYT
    Inherits FrameworkGui.Forms.frmMain

    ''' <summary>
    ''' In the debugger, stepping passes over this method instead of going into it. To see a
    ''' property being set, put the breakpoint in the caller or on the control instead.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub BuildToolbarsAndMenus()
        ' Keys passed to GetObject, such as "cmdCommonData.Image", are looked up in the resources
        ' for frmTRANSYT because of the type given here. The keys are plain strings, so renaming a
        ' field does not rename its key. A key with no entry gives Nothing, and that button then
        ' shows no image without any error.
        Dim componentResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTRANSYT))
        ' Only the strips and their items are created in this block; pnlAnalysisSets,
        ' ToolStripContainer1 and FileListControl1 are used further down but never get a New here.
        ' Each AddRange below builds its array from whatever object each field holds when that
        ' line runs, so every field named in an AddRange must be assigned in this block first. A
        ' ToolStripItem belongs to one owner at a time, so adding the same item to a second
        ' AddRange moves it out of the first list rather than showing it twice.
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.SummaryResultsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdNetcon = New System.Windows.Forms.ToolStripButton()
        Me.cmdAnimationControl = New System.Windows.Forms.ToolStripButton()
        Me.AnimationControlSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCommonData = New System.Windows.Forms.ToolStripButton()
        Me.cmdOdmatrixData = New System.Windows.Forms.ToolStripButton()
        Me.cmdTrafficstreamsData = New System.Windows.Forms.ToolStripButton()
        Me.cmdLinksData = New System.Windows.Forms.ToolStripButton()
        Me.cmdPedcrossingData = New System.Windows.Forms.ToolStripButton()
        Me.LinksDataSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdSignalsData = New System.Windows.Forms.ToolStripButton()
        Me.cmdIntergreenMatrix = New System.Windows.Forms.ToolStripButton()
        Me.cmdStageSequence = New System.Windows.Forms.ToolStripButton()
        Me.cmdPhaseTimings = New System.Windows.Forms.ToolStripButton()
        Me.btnQSIM = New System.Windows.Forms.ToolStripButton()
        Me.IntergreenMatrixSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdFlowGraph = New System.Windows.Forms.ToolStripButton()
        Me.cmdSpatialGraph = New System.Windows.Forms.ToolStripButton()
        Me.TrafficstreamsDataSeparator = New System.Windows.Forms.ToolStripSeparator()
        ' cmdResults is a split button: its face raises its own click, and its arrow opens the
        ' seven entries created next, which are filled in at the cmdResults block. Those seven are
        ' its children, not items of the left strip.
        Me.cmdResults = New System.Windows.Forms.ToolStripSplitButton()
        Me.cmdResultsNetwork = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdResultsTrafficStream = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdResultsLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdResultsPed = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdResultsCollections = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSummaryResults = New System.Windows.Forms.ToolStripButton()
        ' cmdCustomGrids is a drop-down button, but unlike cmdResults it is given no DropDownItems
        ' anywhere in this method.
        Me.cmdCustomGrids = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFilePlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNewR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCloseR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCloseAllFilesR = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseAllFilesSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCloneFileR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOpenFolderR = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFolderSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSaveR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAsR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveFullData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveTemplate = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveTemplateSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportT12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportTND = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportTIN = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportT13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportT14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportSynchro = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportLinSig3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportT12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportOsc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportT13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportT14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMergeNetwork = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergeNetworkSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPrintR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintPreviewR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintSetupR = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssAudittrail = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAudittrail = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCreateCustomerCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintSetupSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPreferencesR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWizardScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreferencesSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuQuickFileListR = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuickFileListSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExitR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEditPlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGoToPlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGotoNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGotoLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGotoTrafficstream = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGotoCrossing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModelAndResultOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModelAndResultOptionsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuToolsPlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRoutes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRoutesStoreCurrent = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataImportSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRoutesCalcAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRoutesFindBest = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeConvertPathToRoute = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRoutesConvertPathToRoute = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeMirrorFile = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAllocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAssignmentTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMirrorFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeXyGraphR = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuXyGraphR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPIOffsetGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCyop = New System.Windows.Forms.ToolStripMenuItem()
        ' The parent entry is spelled Minimum and its two children Minumum. Visual Basic ignores
        ' case in names, so the spelling is the only difference, and a field reference must keep
        ' it exactly to reach the intended item.
        Me.mnuReduceCycleTimetoMinimum = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReduceCycleTimeToMinumum = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReduceCycleTimeToMinumumAbsolute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTimeDistanceDiagram = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportGraphsSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuReportGraphs = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeTransytVissim = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTRANSYTVISSIM = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVissimImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVissimReconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeVissimDialog = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVissimDialog = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeVissimHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVissimHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVissimOnlineHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeVissimLicence = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVissimLicence = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTRANSYTAIMSUN = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAimsunImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAimsunReconnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeAimsunDialog = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAimsunDialog = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeAimsunHelp = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAimsunHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAimsunOnlineHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeAimsunLicence = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAimsunLicence = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSCATS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuImportSCATS = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSCOOT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSCOOTFlows = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeCompareFiles = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCompareFilesR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBatchRun = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeAutomaticNaming = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAutomaticNamingTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorAfterCyop = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCalcLinkIntergreens = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCalcIGConflict = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCalcIGConflictValues = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeRoutes = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuWindowsPlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpPlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFeatureUsageTracking = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDebugLoadNetcon = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDebugLoadTdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAlterForm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuThrowError = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreamsToLinks = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuBatchRunDebug = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDataPlaceholder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMonetaryValues = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFuelConsumption = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuReadFromExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFastMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuUnits = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSorting = New System.Windows.Forms.ToolStripMenuItem()
        ' mnuTRANSYT is the menu bar itself, a MenuStrip. It is created here among its own items
        ' and only gets its top-level entries at the mnuTRANSYT block near the end.
        Me.mnuTRANSYT = New System.Windows.Forms.MenuStrip()
        Me.regARCRegressionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddRegressionTests = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdNewR = New System.Windows.Forms.ToolStripButton()
        Me.cmdOpenR = New System.Windows.Forms.ToolStripButton()
        Me.cmdSaveR = New System.Windows.Forms.ToolStripButton()
        Me.FileEditSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCopyR = New System.Windows.Forms.ToolStripButton()
        Me.cmdPasteR = New System.Windows.Forms.ToolStripButton()
        Me.PrintSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdPrintR = New System.Windows.Forms.ToolStripButton()
        Me.cmdPrintPreviewR = New System.Windows.Forms.ToolStripButton()
        Me.UndoRedoSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdUndoR = New System.Windows.Forms.ToolStripButton()
        Me.cmdRedoR = New System.Windows.Forms.ToolStripButton()
        Me.DataOutlineSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdDataOutlineR = New System.Windows.Forms.ToolStripButton()
        Me.cmdDataEditorR = New System.Windows.Forms.ToolStripButton()
        Me.cmdDataGridR = New System.Windows.Forms.ToolStripButton()
        Me.cmdTasklistR = New System.Windows.Forms.ToolStripButton()
        Me.cmdAuditTrailR = New System.Windows.Forms.ToolStripButton()
        Me.cmdWindowManagerR = New System.Windows.Forms.ToolStripButton()
        Me.SeparatorAfterWindowManager = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdPrevR = New System.Windows.Forms.ToolStripButton()
        Me.cmdNextR = New System.Windows.Forms.ToolStripButton()
        Me.cmdSync = New System.Windows.Forms.ToolStripButton()
        Me.cmdUpR = New System.Windows.Forms.ToolStripButton()
        Me.cmdDownR = New System.Windows.Forms.ToolStripButton()
        Me.SeparatorAfterAutorun = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAutorunR = New System.Windows.Forms.ToolStripButton()
        ' Both run buttons are split buttons, so the face and the arrow act separately. Each arrow
        ' opens a single entry, the variant for all data sets, added at the button's own block.
        Me.cmdRunModelEvaluationTRANSYT = New System.Windows.Forms.ToolStripSplitButton()
        Me.cmdRunAllSetsEvalTRANSYT = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdRunModelFullTRANSYT = New System.Windows.Forms.ToolStripSplitButton()
        Me.cmdRunAllSetsFullTRANSYT = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorAfterRunAllFull = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdConfigureReport = New System.Windows.Forms.ToolStripButton()
        Me.cmdGenerateReportR = New System.Windows.Forms.ToolStripButton()
        ' toolsTRANSYT is the horizontal toolbar under the menu bar. ToolStrip1, created first, is
        ' the vertical strip docked on the left.
        Me.toolsTRANSYT = New System.Windows.Forms.ToolStrip()
        Me.cmdStoreUndoPointR = New System.Windows.Forms.ToolStripButton()
        ' Layout is suspended on every container that gets items before any properties are set.
        ' This means the many Size, Location and AddRange changes below cause no layout passes one
        ' by one. A control added to this method that also gets children should be suspended here
        ' and resumed in the same block at the end.
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.mnuTRANSYT.SuspendLayout()
        Me.toolsTRANSYT.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAnalysisSets
        '
        Me.pnlAnalysisSets.BackColor = System.Drawing.SystemColors.ControlLightLight
        ' The panel spans y 68 to 68 + 28 = 96. That bottom edge equals the 96 px height given to
        ' ToolStripContainer1 and the y at which ToolStrip1 starts. Moving or resizing it breaks
        ' that alignment. This method does not create the panel, so it must already exist when
        ' this runs.
        Me.pnlAnalysisSets.Location = New System.Drawing.Point(0, 68)
        Me.pnlAnalysisSets.Size = New System.Drawing.Size(1279, 28)
        '
        'ToolStripContainer1
        '
        '
        'ToolStripContainer1.ContentPanel
        '
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.toolsTRANSYT)
        ' Both strips are placed by explicit Location rather than Dock, the menu at y 0 and the
        ' toolbar at y 27. The order of these Add calls therefore does not affect where they
        ' appear. The 1279 px widths used here, for the content panel, the menu, the toolbar and
        ' FileListControl1, all equal the client width set at the end of the method.
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.mnuTRANSYT)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(1279, 96)
        Me.ToolStripContainer1.Size = New System.Drawing.Size(1279, 96)
        '
        'FileListControl1
        '
        Me.FileListControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.FileListControl1.Size = New System.Drawing.Size(1279, 34)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Left
        ' A hidden grip takes no space and offers no drag handle, so the strip cannot be picked up
        ' and moved by the user.
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        ' Top-to-bottom order on the left strip comes only from this array, not from the field
        ' names. SummaryResultsSeparator is the first item, and TrafficstreamsDataSeparator sits
        ' just before Results. The stored item heights add up to 623 px: five 6 px separators,
        ' eleven 31 px single-line buttons and six 42 px two-line buttons. That is more than the
        ' 560 px strip height stored here, and with VerticalStackWithOverflow any items that do
        ' not fit at run time go behind the overflow button rather than being clipped.
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SummaryResultsSeparator, Me.cmdNetcon, Me.cmdAnimationControl, Me.AnimationControlSeparator, Me.cmdCommonData, Me.cmdOdmatrixData, Me.cmdTrafficstreamsData, Me.cmdLinksData, Me.cmdPedcrossingData, Me.LinksDataSeparator, Me.cmdSignalsData, Me.cmdIntergreenMatrix, Me.cmdStageSequence, Me.cmdPhaseTimings, Me.btnQSIM, Me.IntergreenMatrixSeparator, Me.cmdFlowGraph, Me.cmdSpatialGraph, Me.TrafficstreamsDataSeparator, Me.cmdResults, Me.cmdSummaryResults, Me.cmdCustomGrids})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.VerticalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 96)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(53, 560)
        ' TabIndex orders keyboard focus only among controls with the same parent. The menu (31)
        ' and the top toolbar (30) share the content panel, so the toolbar comes before the menu.
        ' This strip, at 36, is compared with the form's other direct children.
        Me.ToolStrip1.TabIndex = 36
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'SummaryResultsSeparator
        '
        Me.SummaryResultsSeparator.Name = "tss19"
        Me.SummaryResultsSeparator.Size = New System.Drawing.Size(50, 6)
        '
        'cmdNetcon
        '
        Me.cmdNetcon.Font = New System.Drawing.Font("Tahoma", 6.5!)
        ' UiResources images are read through a typed property, so removing that property stops
        ' the build at this line. A GetObject key that is missing only yields Nothing at run time.
        Me.cmdNetcon.Image = Global.GuiResources.UiResources.pic_camera
        ' Every pixel of exactly Magenta in the image is drawn transparent. Replacement images for
        ' these buttons must use Magenta for their background, or the background shows as a solid
        ' block.
        Me.cmdNetcon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNetcon.Name = "cmdNetcon"
        Me.cmdNetcon.Size = New System.Drawing.Size(50, 31)
        Me.cmdNetcon.Text = "Diagram"
        ' With ImageAboveText the label sits under the icon inside the 50 px width. Labels longer
        ' than that width need a line break, as the two-line buttons use, to stay inside the
        ' strip.
        Me.cmdNetcon.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdAnimationControl
        '
        Me.cmdAnimationControl.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdAnimationControl.Image = Global.GuiResources.UiResources.pic_play
        Me.cmdAnimationControl.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAnimationControl.Name = "cmdAnimationControl"
        Me.cmdAnimationControl.Size = New System.Drawing.Size(50, 31)
        Me.cmdAnimationControl.Text = "Animate"
        Me.cmdAnimationControl.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'AnimationControlSeparator
        '
        Me.AnimationControlSeparator.Name = "tss20"
        Me.AnimationControlSeparator.Size = New System.Drawing.Size(50, 6)
        '
        'cmdCommonData
        '
        Me.cmdCommonData.Font = New System.Drawing.Font("Tahoma", 6.5!)
        ' Images come from two places. Some buttons use the form's own resource keys through
        ' componentResources, and others use the shared Global.GuiResources.UiResources
        ' properties. To change an icon, edit the source that the line for that item uses.
        Me.cmdCommonData.Image = CType(componentResources.GetObject("cmdCommonData.Image"), System.Drawing.Image)
        Me.cmdCommonData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCommonData.Name = "cmdCommonData"
        Me.cmdCommonData.Size = New System.Drawing.Size(50, 31)
        Me.cmdCommonData.Text = "Main"
        Me.cmdCommonData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdOdmatrixData
        '
        Me.cmdOdmatrixData.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdOdmatrixData.Image = CType(componentResources.GetObject("cmdOdmatrixData.Image"), System.Drawing.Image)
        Me.cmdOdmatrixData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOdmatrixData.Name = "cmdOdmatrixData"
        Me.cmdOdmatrixData.Size = New System.Drawing.Size(50, 42)
        ' ChrW(13) followed by ChrW(10) is a carriage return plus line feed, which splits the
        ' label onto two lines. Two-line labels are stored at 42 px high against 31 px for one
        ' line, so one extra line of this 6.5 pt text adds 11 px. Adding or removing a break means
        ' the stored height no longer matches.
        Me.cmdOdmatrixData.Text = "OD" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Flows"
        Me.cmdOdmatrixData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdTrafficstreamsData
        '
        Me.cmdTrafficstreamsData.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdTrafficstreamsData.Image = CType(componentResources.GetObject("cmdTrafficstreamsData.Image"), System.Drawing.Image)
        Me.cmdTrafficstreamsData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdTrafficstreamsData.Name = "cmdTrafficstreamsData"
        Me.cmdTrafficstreamsData.Size = New System.Drawing.Size(50, 42)
        Me.cmdTrafficstreamsData.Text = "Traffic" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Streams"
        Me.cmdTrafficstreamsData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdLinksData
        '
        Me.cmdLinksData.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdLinksData.Image = CType(componentResources.GetObject("cmdLinksData.Image"), System.Drawing.Image)
        Me.cmdLinksData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdLinksData.Name = "cmdLinksData"
        Me.cmdLinksData.Size = New System.Drawing.Size(50, 31)
        Me.cmdLinksData.Text = "Links"
        Me.cmdLinksData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdPedcrossingData
        '
        Me.cmdPedcrossingData.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdPedcrossingData.Image = CType(componentResources.GetObject("cmdPedcrossingData.Image"), System.Drawing.Image)
        Me.cmdPedcrossingData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPedcrossingData.Name = "cmdPedcrossingData"
        Me.cmdPedcrossingData.Size = New System.Drawing.Size(50, 31)
        Me.cmdPedcrossingData.Text = "Crossings"
        Me.cmdPedcrossingData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'LinksDataSeparator
        '
        Me.LinksDataSeparator.Name = "tss22"
        Me.LinksDataSeparator.Size = New System.Drawing.Size(50, 6)
        '
        'cmdSignalsData
        '
        Me.cmdSignalsData.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdSignalsData.Image = CType(componentResources.GetObject("cmdSignalsData.Image"), System.Drawing.Image)
        Me.cmdSignalsData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSignalsData.Name = "cmdSignalsData"
        Me.cmdSignalsData.Size = New System.Drawing.Size(50, 42)
        Me.cmdSignalsData.Text = "Controller" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Streams"
        Me.cmdSignalsData.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdIntergreenMatrix
        '
        Me.cmdIntergreenMatrix.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdIntergreenMatrix.Image = Global.GuiResources.UiResources.pic_IG
        Me.cmdIntergreenMatrix.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdIntergreenMatrix.Name = "cmdIntergreenMatrix"
        Me.cmdIntergreenMatrix.Size = New System.Drawing.Size(50, 31)
        Me.cmdIntergreenMatrix.Text = "Matrices"
        Me.cmdIntergreenMatrix.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdStageSequence
        '
        Me.cmdStageSequence.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdStageSequence.Image = Global.GuiResources.UiResources.pic_stage_sequence
        Me.cmdStageSequence.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStageSequence.Name = "cmdStageSequence"
        Me.cmdStageSequence.Size = New System.Drawing.Size(50, 31)
        Me.cmdStageSequence.Text = "Stages"
        Me.cmdStageSequence.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdPhaseTimings
        '
        Me.cmdPhaseTimings.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdPhaseTimings.Image = Global.GuiResources.UiResources.pic_link_timings
        Me.cmdPhaseTimings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPhaseTimings.Name = "cmdPhaseTimings"
        Me.cmdPhaseTimings.Size = New System.Drawing.Size(50, 31)
        Me.cmdPhaseTimings.Text = "Timings"
        Me.cmdPhaseTimings.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'btnQSIM
        '
        Me.btnQSIM.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnQSIM.Image = CType(componentResources.GetObject("btnQSIM.Image"), System.Drawing.Image)
        Me.btnQSIM.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnQSIM.Name = "btnQSIM"
        Me.btnQSIM.Size = New System.Drawing.Size(50, 31)
        Me.btnQSIM.Text = "Simulation"
        Me.btnQSIM.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'IntergreenMatrixSeparator
        '
        Me.IntergreenMatrixSeparator.Name = "tss21"
        Me.IntergreenMatrixSeparator.Size = New System.Drawing.Size(50, 6)
        '
        'cmdFlowGraph
        '
        Me.cmdFlowGraph.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdFlowGraph.Image = CType(componentResources.GetObject("cmdFlowGraph.Image"), System.Drawing.Image)
        Me.cmdFlowGraph.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFlowGraph.Name = "cmdFlowGraph"
        Me.cmdFlowGraph.Size = New System.Drawing.Size(50, 42)
        Me.cmdFlowGraph.Text = "Flow" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Graphs"
        Me.cmdFlowGraph.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdSpatialGraph
        '
        Me.cmdSpatialGraph.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdSpatialGraph.Image = CType(componentResources.GetObject("cmdSpatialGraph.Image"), System.Drawing.Image)
        Me.cmdSpatialGraph.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSpatialGraph.Name = "cmdSpatialGraph"
        ' cmdSpatialGraph is the one left-strip button stored at 38 px wide rather than 50, and
        ' the separator after it is stored at 48 rather than 50.
        Me.cmdSpatialGraph.Size = New System.Drawing.Size(38, 42)
        Me.cmdSpatialGraph.Text = "Spatial" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Graphs"
        Me.cmdSpatialGraph.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'TrafficstreamsDataSeparator
        '
        Me.TrafficstreamsDataSeparator.Name = "tss23"
        Me.TrafficstreamsDataSeparator.Size = New System.Drawing.Size(48, 6)
        '
        'cmdResults
        '
        Me.cmdResults.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdResultsNetwork, Me.ToolStripSeparator5, Me.cmdResultsTrafficStream, Me.cmdResultsLink, Me.cmdResultsPed, Me.ToolStripSeparator6, Me.cmdResultsCollections})
        Me.cmdResults.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResults.Image = CType(componentResources.GetObject("cmdResults.Image"), System.Drawing.Image)
        Me.cmdResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdResults.Name = "cmdResults"
        Me.cmdResults.Size = New System.Drawing.Size(50, 31)
        Me.cmdResults.Text = "Results"
        Me.cmdResults.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdResultsNetwork
        '
        Me.cmdResultsNetwork.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultsNetwork.Name = "cmdResultsNetwork"
        ' Within each drop-down, every separator is stored 3 px narrower than its entries: 202
        ' against 205 here. The same gap holds in File (196, 199), Tools (329, 332), Collections
        ' (337, 340), VISSIM (201, 204), Aimsun (185, 188), Debug (264, 267) and Data (240, 243).
        Me.cmdResultsNetwork.Size = New System.Drawing.Size(205, 22)
        Me.cmdResultsNetwork.Text = "Network Results"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(202, 6)
        '
        'cmdResultsTrafficStream
        '
        Me.cmdResultsTrafficStream.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultsTrafficStream.Name = "cmdResultsTrafficStream"
        Me.cmdResultsTrafficStream.Size = New System.Drawing.Size(205, 22)
        Me.cmdResultsTrafficStream.Text = "Traffic Stream Results"
        '
        'cmdResultsLink
        '
        Me.cmdResultsLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultsLink.Name = "cmdResultsLink"
        Me.cmdResultsLink.Size = New System.Drawing.Size(205, 22)
        Me.cmdResultsLink.Text = "Link Results"
        '
        'cmdResultsPed
        '
        Me.cmdResultsPed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultsPed.Name = "cmdResultsPed"
        Me.cmdResultsPed.Size = New System.Drawing.Size(205, 22)
        Me.cmdResultsPed.Text = "Pedestrian Crossing Results"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(202, 6)
        '
        'cmdResultsCollections
        '
        Me.cmdResultsCollections.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultsCollections.Name = "cmdResultsCollections"
        Me.cmdResultsCollections.Size = New System.Drawing.Size(205, 22)
        Me.cmdResultsCollections.Text = "Collections"
        '
        'cmdSummaryResults
        '
        Me.cmdSummaryResults.Font = New System.Drawing.Font("Tahoma", 6.5!)
        Me.cmdSummaryResults.Image = Global.GuiResources.UiResources.pic_summary_results
        Me.cmdSummaryResults.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSummaryResults.Name = "cmdSummaryResults"
        Me.cmdSummaryResults.Size = New System.Drawing.Size(50, 42)
        Me.cmdSummaryResults.Text = "Summary" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Results"
        Me.cmdSummaryResults.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdCustomGrids
        '
        Me.cmdCustomGrids.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCustomGrids.Image = CType(componentResources.GetObject("cmdCustomGrids.Image"), System.Drawing.Image)
        Me.cmdCustomGrids.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCustomGrids.Name = "cmdCustomGrids"
        Me.cmdCustomGrids.Size = New System.Drawing.Size(50, 31)
        Me.cmdCustomGrids.Text = "Custom"
        Me.cmdCustomGrids.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        ' ToolStripSeparator8 is created among the left-strip items but is added to the Data menu,
        ' between Read data from Excel and Fast Mode. Its 240 px width fits the 243 px Data
        ' entries.
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(240, 6)
        '
        'mnuFilePlaceholder
        '
        Me.mnuFilePlaceholder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNewR, Me.mnuOpenR, Me.mnuCloseR, Me.mnuCloseAllFilesR, Me.CloseAllFilesSeparator, Me.mnuCloneFileR, Me.mnuOpenFolderR, Me.OpenFolderSeparator, Me.mnuSaveR, Me.mnuSaveAsR, Me.mnuSaveFullData, Me.mnuSaveTemplate, Me.SaveTemplateSeparator, Me.mnuImport, Me.mnuExport, Me.mnuMergeNetwork, Me.MergeNetworkSeparator, Me.mnuPrintR, Me.mnuPrintPreviewR, Me.mnuPrintSetupR, Me.tssAudittrail, Me.mnuAudittrail, Me.mnuCreateCustomerCopy, Me.PrintSetupSeparator, Me.mnuPreferencesR, Me.mnuWizardScreen, Me.PreferencesSeparator, Me.mnuQuickFileListR, Me.QuickFileListSeparator, Me.mnuExitR})
        Me.mnuFilePlaceholder.Name = "mnuFilePlaceholder"
        ' Top-level menu entries are stored 19 px high, the item height used in the 27 px menu-bar
        ' sum at the mnuTRANSYT block.
        Me.mnuFilePlaceholder.Size = New System.Drawing.Size(46, 19)
        ' The Text values set in these menus, such as File_r or ToolStripMenuItem3, are what the
        ' entries display for as long as nothing assigns their Text again.
        Me.mnuFilePlaceholder.Text = "File_r"
        '
        'mnuNewR
        '
        Me.mnuNewR.Name = "mnuNewR"
        Me.mnuNewR.Size = New System.Drawing.Size(199, 22)
        Me.mnuNewR.Text = "mnu_new_r"
        '
        'mnuOpenR
        '
        Me.mnuOpenR.Name = "mnuOpenR"
        Me.mnuOpenR.Size = New System.Drawing.Size(199, 22)
        Me.mnuOpenR.Text = "mnu_open_r"
        '
        'mnuCloseR
        '
        Me.mnuCloseR.Name = "mnuCloseR"
        Me.mnuCloseR.Size = New System.Drawing.Size(199, 22)
        Me.mnuCloseR.Text = "ToolStripMenuItem3"
        '
        'mnuCloseAllFilesR
        '
        Me.mnuCloseAllFilesR.Name = "mnuCloseAllFilesR"
        Me.mnuCloseAllFilesR.Size = New System.Drawing.Size(199, 22)
        Me.mnuCloseAllFilesR.Text = "ToolStripMenuItem4"
        '
        'CloseAllFilesSeparator
        '
        Me.CloseAllFilesSeparator.Name = "tss29"
        Me.CloseAllFilesSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuCloneFileR
        '
        Me.mnuCloneFileR.Name = "mnuCloneFileR"
        Me.mnuCloneFileR.Size = New System.Drawing.Size(199, 22)
        Me.mnuCloneFileR.Text = "ToolStripMenuItem5"
        '
        'mnuOpenFolderR
        '
        Me.mnuOpenFolderR.Name = "mnuOpenFolderR"
        Me.mnuOpenFolderR.Size = New System.Drawing.Size(199, 22)
        Me.mnuOpenFolderR.Text = "ToolStripMenuItem6"
        '
        'OpenFolderSeparator
        '
        Me.OpenFolderSeparator.Name = "tss30"
        Me.OpenFolderSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuSaveR
        '
        Me.mnuSaveR.Name = "mnuSaveR"
        Me.mnuSaveR.Size = New System.Drawing.Size(199, 22)
        Me.mnuSaveR.Text = "ToolStripMenuItem7"
        '
        'mnuSaveAsR
        '
        Me.mnuSaveAsR.Name = "mnuSaveAsR"
        Me.mnuSaveAsR.Size = New System.Drawing.Size(199, 22)
        Me.mnuSaveAsR.Text = "ToolStripMenuItem8"
        '
        'mnuSaveFullData
        '
        Me.mnuSaveFullData.Name = "mnuSaveFullData"
        Me.mnuSaveFullData.Size = New System.Drawing.Size(199, 22)
        Me.mnuSaveFullData.Text = "Save With Full Run Data"
        '
        'mnuSaveTemplate
        '
        Me.mnuSaveTemplate.Name = "mnuSaveTemplate"
        Me.mnuSaveTemplate.Size = New System.Drawing.Size(199, 22)
        Me.mnuSaveTemplate.Text = "Save As Library File"
        '
        'SaveTemplateSeparator
        '
        Me.SaveTemplateSeparator.Name = "tss31"
        Me.SaveTemplateSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuImport
        '
        Me.mnuImport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuImportT12, Me.mnuImportTND, Me.mnuImportTIN, Me.mnuImportT13, Me.mnuImportT14, Me.mnuImportSynchro, Me.mnuImportLinSig3})
        Me.mnuImport.Name = "mnuImport"
        Me.mnuImport.Size = New System.Drawing.Size(199, 22)
        Me.mnuImport.Text = "Import"
        '
        'mnuImportT12
        '
        Me.mnuImportT12.Name = "mnuImportT12"
        Me.mnuImportT12.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportT12.Text = "from TRANSYT 7-SET/10/11/12..."
        '
        'mnuImportTND
        '
        Me.mnuImportTND.Name = "mnuImportTND"
        Me.mnuImportTND.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportTND.Text = "from TRANED 2..."
        '
        'mnuImportTIN
        '
        Me.mnuImportTIN.Name = "mnuImportTIN"
        Me.mnuImportTIN.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportTIN.Text = "from TRANSYT 7F..."
        '
        'mnuImportT13
        '
        Me.mnuImportT13.Name = "mnuImportT13"
        Me.mnuImportT13.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportT13.Text = "from TRANSYT 13"
        '
        'mnuImportT14
        '
        Me.mnuImportT14.Name = "mnuImportT14"
        Me.mnuImportT14.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportT14.Text = "from TRANSYT 14"
        '
        'mnuImportSynchro
        '
        Me.mnuImportSynchro.Name = "mnuImportSynchro"
        Me.mnuImportSynchro.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportSynchro.Text = "from Synchro 7 CSV (Beta)"
        '
        'mnuImportLinSig3
        '
        Me.mnuImportLinSig3.Name = "mnuRTFParser"
        Me.mnuImportLinSig3.Size = New System.Drawing.Size(247, 22)
        Me.mnuImportLinSig3.Text = "from LinSig 3 RTF report..."
        '
        'mnuExport
        '
        Me.mnuExport.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExportT12, Me.mnuExportOsc, Me.mnuExportT13, Me.mnuExportT14})
        Me.mnuExport.Name = "mnuExport"
        Me.mnuExport.Size = New System.Drawing.Size(199, 22)
        Me.mnuExport.Text = "Export"
        ' A hidden parent hides its whole submenu, so none of the Export entries appear while this
        ' is False. The flag on the parent is separate from the flags on its children.
        Me.mnuExport.Visible = False
        '
        'mnuExportT12
        '
        Me.mnuExportT12.Name = "mnuExportT12"
        Me.mnuExportT12.Size = New System.Drawing.Size(169, 22)
        Me.mnuExportT12.Text = "to TRANSYT 12..."
        ' This child is hidden on its own as well. Making the Export parent visible would show the
        ' OSCADY PRO, TRANSYT 13 and TRANSYT 14 entries but still not this one.
        Me.mnuExportT12.Visible = False
        '
        'mnuExportOsc
        '
        Me.mnuExportOsc.Name = "mnuExportOsc"
        Me.mnuExportOsc.Size = New System.Drawing.Size(169, 22)
        Me.mnuExportOsc.Text = "to OSCADY PRO..."
        '
        'mnuExportT13
        '
        Me.mnuExportT13.Name = "mnuExportT13"
        Me.mnuExportT13.Size = New System.Drawing.Size(169, 22)
        Me.mnuExportT13.Text = "to TRANSYT 13..."
        '
        'mnuExportT14
        '
        Me.mnuExportT14.Name = "mnuExportT14"
        Me.mnuExportT14.Size = New System.Drawing.Size(169, 22)
        Me.mnuExportT14.Text = " to TRANSYT 14 ..."
        '
        'mnuMergeNetwork
        '
        Me.mnuMergeNetwork.Name = "mnuMergeNetwork"
        Me.mnuMergeNetwork.Size = New System.Drawing.Size(199, 22)
        Me.mnuMergeNetwork.Text = "Merge Network..."
        '
        'MergeNetworkSeparator
        '
        Me.MergeNetworkSeparator.Name = "tss32"
        Me.MergeNetworkSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuPrintR
        '
        Me.mnuPrintR.Name = "mnuPrintR"
        Me.mnuPrintR.Size = New System.Drawing.Size(199, 22)
        Me.mnuPrintR.Text = "ToolStripMenuItem13"
        '
        'mnuPrintPreviewR
        '
        Me.mnuPrintPreviewR.Name = "mnuPrintPreviewR"
        Me.mnuPrintPreviewR.Size = New System.Drawing.Size(199, 22)
        Me.mnuPrintPreviewR.Text = "ToolStripMenuItem14"
        '
        'mnuPrintSetupR
        '
        Me.mnuPrintSetupR.Name = "mnuPrintSetupR"
        Me.mnuPrintSetupR.Size = New System.Drawing.Size(199, 22)
        Me.mnuPrintSetupR.Text = "ToolStripMenuItem15"
        '
        'tssAudittrail
        '
        Me.tssAudittrail.Name = "tssAudittrail"
        Me.tssAudittrail.Size = New System.Drawing.Size(196, 6)
        '
        'mnuAudittrail
        '
        Me.mnuAudittrail.Name = "mnuAudittrail"
        Me.mnuAudittrail.Size = New System.Drawing.Size(199, 22)
        Me.mnuAudittrail.Text = "Audit Trail..."
        '
        'mnuCreateCustomerCopy
        '
        Me.mnuCreateCustomerCopy.Name = "mnuCreateCustomerCopy"
        Me.mnuCreateCustomerCopy.Size = New System.Drawing.Size(199, 22)
        Me.mnuCreateCustomerCopy.Text = "Create Client Copy..."
        '
        'PrintSetupSeparator
        '
        Me.PrintSetupSeparator.Name = "tss33"
        Me.PrintSetupSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuPreferencesR
        '
        Me.mnuPreferencesR.Name = "mnuPreferencesR"
        Me.mnuPreferencesR.Size = New System.Drawing.Size(199, 22)
        Me.mnuPreferencesR.Text = "ToolStripMenuItem16"
        '
        'mnuWizardScreen
        '
        Me.mnuWizardScreen.Name = "mnuWizardScreen"
        Me.mnuWizardScreen.Size = New System.Drawing.Size(199, 22)
        Me.mnuWizardScreen.Text = "First time wizard..."
        '
        'PreferencesSeparator
        '
        Me.PreferencesSeparator.Name = "tss34"
        Me.PreferencesSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuQuickFileListR
        '
        Me.mnuQuickFileListR.Name = "mnuQuickFileListR"
        Me.mnuQuickFileListR.Size = New System.Drawing.Size(199, 22)
        Me.mnuQuickFileListR.Text = "ToolStripMenuItem17"
        '
        'QuickFileListSeparator
        '
        Me.QuickFileListSeparator.Name = "tss35"
        Me.QuickFileListSeparator.Size = New System.Drawing.Size(196, 6)
        '
        'mnuExitR
        '
        Me.mnuExitR.Name = "mnuExitR"
        Me.mnuExitR.Size = New System.Drawing.Size(199, 22)
        Me.mnuExitR.Text = "ToolStripMenuItem18"
        '
        'mnuEditPlaceholder
        '
        Me.mnuEditPlaceholder.Name = "mnuEditPlaceholder"
        ' Edit, and Windows further down, get no DropDownItems in this method. The other top-level
        ' entries, including the two hidden ones, all get theirs here.
        Me.mnuEditPlaceholder.Size = New System.Drawing.Size(48, 19)
        Me.mnuEditPlaceholder.Text = "Edit_r"
        '
        'mnuGoToPlaceholder
        '
        Me.mnuGoToPlaceholder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGotoNode, Me.mnuGotoLink, Me.mnuGotoTrafficstream, Me.mnuGotoCrossing})
        Me.mnuGoToPlaceholder.Name = "mnuGoToPlaceholder"
        Me.mnuGoToPlaceholder.Size = New System.Drawing.Size(57, 19)
        Me.mnuGoToPlaceholder.Text = "GoTo_r"
        '
        'mnuGotoNode
        '
        Me.mnuGotoNode.Name = "mnuGotoNode"
        Me.mnuGotoNode.Size = New System.Drawing.Size(208, 22)
        Me.mnuGotoNode.Text = "Go to Controller Stream..."
        '
        'mnuGotoLink
        '
        Me.mnuGotoLink.Name = "mnuGotoLink"
        Me.mnuGotoLink.Size = New System.Drawing.Size(208, 22)
        Me.mnuGotoLink.Text = "Go to Link..."
        '
        'mnuGotoTrafficstream
        '
        Me.mnuGotoTrafficstream.Name = "mnuGotoTrafficstream"
        Me.mnuGotoTrafficstream.Size = New System.Drawing.Size(208, 22)
        Me.mnuGotoTrafficstream.Text = "Go to Traffic Stream..."
        '
        'mnuGotoCrossing
        '
        Me.mnuGotoCrossing.Name = "mnuGotoCrossing"
        Me.mnuGotoCrossing.Size = New System.Drawing.Size(208, 22)
        Me.mnuGotoCrossing.Text = "Go to Crossing..."
        '
        'mnuModelAndResultOptions
        '
        Me.mnuModelAndResultOptions.Name = "mnuModelAndResultOptions"
        ' mnuModelAndResultOptions is configured here among the GoTo entries but belongs to the
        ' Data menu, where it comes last. Its 243 px width matches the other Data entries.
        Me.mnuModelAndResultOptions.Size = New System.Drawing.Size(243, 22)
        Me.mnuModelAndResultOptions.Text = "Model and Result options..."
        '
        'ModelAndResultOptionsSeparator
        '
        Me.ModelAndResultOptionsSeparator.Name = "tss41"
        Me.ModelAndResultOptionsSeparator.Size = New System.Drawing.Size(205, 6)
        '
        'mnuToolsPlaceholder
        '
        Me.mnuToolsPlaceholder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRoutes, Me.SeparatorBeforeMirrorFile, Me.mnuAllocation, Me.mnuAssignmentTool, Me.ToolStripSeparator2, Me.mnuMirrorFile, Me.SeparatorBeforeXyGraphR, Me.mnuXyGraphR, Me.mnuPIOffsetGraph, Me.mnuCyop, Me.mnuReduceCycleTimetoMinimum, Me.mnuTimeDistanceDiagram, Me.ReportGraphsSeparator, Me.mnuReportGraphs, Me.SeparatorBeforeTransytVissim, Me.mnuTRANSYTVISSIM, Me.mnuTRANSYTAIMSUN, Me.mnuSCATS, Me.mnuSCOOT, Me.SeparatorBeforeCompareFiles, Me.mnuCompareFilesR, Me.mnuBatchRun, Me.SeparatorBeforeAutomaticNaming, Me.mnuAutomaticNamingTool})
        Me.mnuToolsPlaceholder.Name = "mnuToolsPlaceholder"
        Me.mnuToolsPlaceholder.Size = New System.Drawing.Size(57, 19)
        Me.mnuToolsPlaceholder.Text = "Tools_r"
        '
        'mnuRoutes
        '
        Me.mnuRoutes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRoutesStoreCurrent, Me.DataImportSeparator, Me.mnuRoutesCalcAll, Me.mnuRoutesFindBest, Me.SeparatorBeforeConvertPathToRoute, Me.mnuRoutesConvertPathToRoute})
        Me.mnuRoutes.Name = "mnuRoutes"
        Me.mnuRoutes.Size = New System.Drawing.Size(332, 22)
        Me.mnuRoutes.Text = "Collections"
        '
        'mnuRoutesStoreCurrent
        '
        Me.mnuRoutesStoreCurrent.Name = "mnuRoutesStoreCurrent"
        Me.mnuRoutesStoreCurrent.Size = New System.Drawing.Size(340, 22)
        Me.mnuRoutesStoreCurrent.Text = "Store new Collection from currently selected items"
        '
        'DataImportSeparator
        '
        Me.DataImportSeparator.Name = "tss49"
        Me.DataImportSeparator.Size = New System.Drawing.Size(337, 6)
        '
        'mnuRoutesCalcAll
        '
        Me.mnuRoutesCalcAll.Name = "mnuRoutesCalcAll"
        Me.mnuRoutesCalcAll.Size = New System.Drawing.Size(340, 22)
        Me.mnuRoutesCalcAll.Text = "Calculate All Routes In Network"
        '
        'mnuRoutesFindBest
        '
        Me.mnuRoutesFindBest.Name = "mnuRoutesFindBest"
        Me.mnuRoutesFindBest.Size = New System.Drawing.Size(340, 22)
        Me.mnuRoutesFindBest.Text = "Find Shortest/Best Route"
        '
        'SeparatorBeforeConvertPathToRoute
        '
        Me.SeparatorBeforeConvertPathToRoute.Name = "tss44"
        Me.SeparatorBeforeConvertPathToRoute.Size = New System.Drawing.Size(337, 6)
        '
        'mnuRoutesConvertPathToRoute
        '
        Me.mnuRoutesConvertPathToRoute.Name = "mnuRoutesConvertPathToRoute"
        Me.mnuRoutesConvertPathToRoute.Size = New System.Drawing.Size(340, 22)
        Me.mnuRoutesConvertPathToRoute.Text = "Convert Selected Path to Route"
        '
        'SeparatorBeforeMirrorFile
        '
        Me.SeparatorBeforeMirrorFile.Name = "tss9"
        Me.SeparatorBeforeMirrorFile.Size = New System.Drawing.Size(329, 6)
        '
        'mnuAllocation
        '
        Me.mnuAllocation.Name = "mnuAllocation"
        Me.mnuAllocation.Size = New System.Drawing.Size(332, 22)
        Me.mnuAllocation.Text = "Flow Allocation (Local Matrices)"
        '
        'mnuAssignmentTool
        '
        Me.mnuAssignmentTool.Name = "mnuAssignmentTool"
        Me.mnuAssignmentTool.Size = New System.Drawing.Size(332, 22)
        Me.mnuAssignmentTool.Text = "Flow Assignment (Wide-Area Matrices)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(329, 6)
        '
        'mnuMirrorFile
        '
        Me.mnuMirrorFile.Name = "mnuMirrorFile"
        Me.mnuMirrorFile.Size = New System.Drawing.Size(332, 22)
        Me.mnuMirrorFile.Text = "Mirror file (swap driving side)"
        '
        'SeparatorBeforeXyGraphR
        '
        Me.SeparatorBeforeXyGraphR.Name = "tss11"
        Me.SeparatorBeforeXyGraphR.Size = New System.Drawing.Size(329, 6)
        '
        'mnuXyGraphR
        '
        Me.mnuXyGraphR.Name = "mnuXyGraphR"
        Me.mnuXyGraphR.Size = New System.Drawing.Size(332, 22)
        Me.mnuXyGraphR.Text = "X-Y Graph Designer"
        '
        'mnuPIOffsetGraph
        '
        Me.mnuPIOffsetGraph.Name = "mnuPIOffsetGraph"
        Me.mnuPIOffsetGraph.Size = New System.Drawing.Size(332, 22)
        Me.mnuPIOffsetGraph.Text = "PI-Offset Graph"
        '
        'mnuCyop
        '
        Me.mnuCyop.Name = "mnuCyop"
        Me.mnuCyop.Size = New System.Drawing.Size(332, 22)
        Me.mnuCyop.Text = "Cycle Time Optimiser (CYOP)"
        '
        'mnuReduceCycleTimetoMinimum
        '
        Me.mnuReduceCycleTimetoMinimum.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuReduceCycleTimeToMinumum, Me.mnuReduceCycleTimeToMinumumAbsolute})
        Me.mnuReduceCycleTimetoMinimum.Name = "mnuReduceCycleTimetoMinimum"
        Me.mnuReduceCycleTimetoMinimum.Size = New System.Drawing.Size(332, 22)
        Me.mnuReduceCycleTimetoMinimum.Text = "Reduce network cycle time to minimum possible"
        '
        'mnuReduceCycleTimeToMinumum
        '
        Me.mnuReduceCycleTimeToMinumum.Name = "mnuReduceCycleTimeToMinumum"
        Me.mnuReduceCycleTimeToMinumum.Size = New System.Drawing.Size(330, 22)
        Me.mnuReduceCycleTimeToMinumum.Text = "Use current stage sequences"
        '
        'mnuReduceCycleTimeToMinumumAbsolute
        '
        Me.mnuReduceCycleTimeToMinumumAbsolute.Name = "mnuReduceCycleTimeToMinumumAbsolute"
        Me.mnuReduceCycleTimeToMinumumAbsolute.Size = New System.Drawing.Size(330, 22)
        Me.mnuReduceCycleTimeToMinumumAbsolute.Text = "Use stage sequences that give lowest cycle times"
        '
        'mnuTimeDistanceDiagram
        '
        Me.mnuTimeDistanceDiagram.Name = "mnuTimeDistanceDiagram"
        Me.mnuTimeDistanceDiagram.Size = New System.Drawing.Size(332, 22)
        Me.mnuTimeDistanceDiagram.Text = "Time Distance Diagram (TDD)"
        '
        'ReportGraphsSeparator
        '
        Me.ReportGraphsSeparator.Name = "tss88"
        Me.ReportGraphsSeparator.Size = New System.Drawing.Size(329, 6)
        '
        'mnuReportGraphs
        '
        Me.mnuReportGraphs.Name = "mnuReportGraphs"
        Me.mnuReportGraphs.Size = New System.Drawing.Size(332, 22)
        Me.mnuReportGraphs.Text = "Graphs to include in reports..."
        '
        'SeparatorBeforeTransytVissim
        '
        Me.SeparatorBeforeTransytVissim.Name = "tss13"
        Me.SeparatorBeforeTransytVissim.Size = New System.Drawing.Size(329, 6)
        '
        'mnuTRANSYTVISSIM
        '
        Me.mnuTRANSYTVISSIM.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVissimImport, Me.mnuVissimReconnect, Me.SeparatorBeforeVissimDialog, Me.mnuVissimDialog, Me.SeparatorBeforeVissimHelp, Me.mnuVissimHelp, Me.mnuVissimOnlineHelp, Me.SeparatorBeforeVissimLicence, Me.mnuVissimLicence})
        Me.mnuTRANSYTVISSIM.Name = "mnuTRANSYTVISSIM"
        Me.mnuTRANSYTVISSIM.Size = New System.Drawing.Size(332, 22)
        Me.mnuTRANSYTVISSIM.Text = "TRANSYT - VISSIM"
        '
        'mnuVissimImport
        '
        Me.mnuVissimImport.Name = "mnuVissimImport"
        Me.mnuVissimImport.Size = New System.Drawing.Size(204, 22)
        Me.mnuVissimImport.Text = "Import VISSIM File"
        '
        'mnuVissimReconnect
        '
        Me.mnuVissimReconnect.Name = "mnuVissimReconnect"
        Me.mnuVissimReconnect.Size = New System.Drawing.Size(204, 22)
        Me.mnuVissimReconnect.Text = "Reconnect to VISSIM File"
        '
        'SeparatorBeforeVissimDialog
        '
        Me.SeparatorBeforeVissimDialog.Name = "tss36"
        Me.SeparatorBeforeVissimDialog.Size = New System.Drawing.Size(201, 6)
        '
        'mnuVissimDialog
        '
        Me.mnuVissimDialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuVissimDialog.Name = "mnuVissimDialog"
        Me.mnuVissimDialog.Size = New System.Drawing.Size(204, 22)
        Me.mnuVissimDialog.Text = "Show VISSIM Dialog"
        '
        'SeparatorBeforeVissimHelp
        '
        Me.SeparatorBeforeVissimHelp.Name = "tss37"
        Me.SeparatorBeforeVissimHelp.Size = New System.Drawing.Size(201, 6)
        '
        'mnuVissimHelp
        '
        Me.mnuVissimHelp.Image = Global.GuiResources.UiResources.pic_question_mark_shadow
        Me.mnuVissimHelp.Name = "mnuVissimHelp"
        Me.mnuVissimHelp.Size = New System.Drawing.Size(204, 22)
        Me.mnuVissimHelp.Text = "Help"
        '
        'mnuVissimOnlineHelp
        '
        Me.mnuVissimOnlineHelp.Name = "mnuVissimOnlineHelp"
        Me.mnuVissimOnlineHelp.Size = New System.Drawing.Size(204, 22)
        Me.mnuVissimOnlineHelp.Text = "Online Help"
        '
        'SeparatorBeforeVissimLicence
        '
        Me.SeparatorBeforeVissimLicence.Name = "tss38"
        Me.SeparatorBeforeVissimLicence.Size = New System.Drawing.Size(201, 6)
        '
        'mnuVissimLicence
        '
        Me.mnuVissimLicence.Name = "mnuVissimLicence"
        Me.mnuVissimLicence.Size = New System.Drawing.Size(204, 22)
        Me.mnuVissimLicence.Text = "Configure Licence"
        '
        'mnuTRANSYTAIMSUN
        '
        Me.mnuTRANSYTAIMSUN.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAimsunImport, Me.mnuAimsunReconnect, Me.SeparatorBeforeAimsunDialog, Me.mnuAimsunDialog, Me.SeparatorBeforeAimsunHelp, Me.mnuAimsunHelp, Me.mnuAimsunOnlineHelp, Me.SeparatorBeforeAimsunLicence, Me.mnuAimsunLicence})
        Me.mnuTRANSYTAIMSUN.Name = "mnuTRANSYTAIMSUN"
        Me.mnuTRANSYTAIMSUN.Size = New System.Drawing.Size(332, 22)
        Me.mnuTRANSYTAIMSUN.Text = "TRANSYT - Aimsun"
        '
        'mnuAimsunImport
        '
        Me.mnuAimsunImport.Name = "mnuAimsunImport"
        Me.mnuAimsunImport.Size = New System.Drawing.Size(188, 22)
        Me.mnuAimsunImport.Text = "Connect to Aimsun"
        '
        'mnuAimsunReconnect
        '
        Me.mnuAimsunReconnect.Name = "mnuAimsunReconnect"
        Me.mnuAimsunReconnect.Size = New System.Drawing.Size(188, 22)
        Me.mnuAimsunReconnect.Text = "Reconnect to Aimsun"
        '
        'SeparatorBeforeAimsunDialog
        '
        Me.SeparatorBeforeAimsunDialog.Name = "tss45"
        Me.SeparatorBeforeAimsunDialog.Size = New System.Drawing.Size(185, 6)
        '
        'mnuAimsunDialog
        '
        Me.mnuAimsunDialog.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuAimsunDialog.Name = "mnuAimsunDialog"
        Me.mnuAimsunDialog.Size = New System.Drawing.Size(188, 22)
        Me.mnuAimsunDialog.Text = "Show Aimsun Dialog"
        '
        'SeparatorBeforeAimsunHelp
        '
        Me.SeparatorBeforeAimsunHelp.Name = "tss46"
        Me.SeparatorBeforeAimsunHelp.Size = New System.Drawing.Size(185, 6)
        '
        'mnuAimsunHelp
        '
        Me.mnuAimsunHelp.Image = Global.GuiResources.UiResources.pic_question_mark_shadow
        ' Only the Aimsun help entry sets ImageAlign to MiddleLeft. The VISSIM help entry, which
        ' shows the same UiResources image, leaves ImageAlign at its default.
        Me.mnuAimsunHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.mnuAimsunHelp.Name = "mnuAimsunHelp"
        Me.mnuAimsunHelp.Size = New System.Drawing.Size(188, 22)
        Me.mnuAimsunHelp.Text = "Help"
        '
        'mnuAimsunOnlineHelp
        '
        Me.mnuAimsunOnlineHelp.Name = "mnuAimsunOnlineHelp"
        Me.mnuAimsunOnlineHelp.Size = New System.Drawing.Size(188, 22)
        Me.mnuAimsunOnlineHelp.Text = "Online Help"
        '
        'SeparatorBeforeAimsunLicence
        '
        Me.SeparatorBeforeAimsunLicence.Name = "tss47"
        Me.SeparatorBeforeAimsunLicence.Size = New System.Drawing.Size(185, 6)
        '
        'mnuAimsunLicence
        '
        Me.mnuAimsunLicence.Name = "mnuAimsunLicence"
        Me.mnuAimsunLicence.Size = New System.Drawing.Size(188, 22)
        Me.mnuAimsunLicence.Text = "Configure Licence"
        '
        'mnuSCATS
        '
        Me.mnuSCATS.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuImportSCATS})
        Me.mnuSCATS.Name = "mnuSCATS"
        Me.mnuSCATS.Size = New System.Drawing.Size(332, 22)
        Me.mnuSCATS.Text = "SCATS"
        '
        'mnuImportSCATS
        '
        Me.mnuImportSCATS.Name = "mnuImportSCATS"
        Me.mnuImportSCATS.Size = New System.Drawing.Size(222, 22)
        Me.mnuImportSCATS.Text = "Import SCATS volume flows"
        ' This is the only menu entry in the method that sets TextAlign explicitly.
        Me.mnuImportSCATS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mnuSCOOT
        '
        Me.mnuSCOOT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSCOOTFlows})
        Me.mnuSCOOT.Name = "mnuSCOOT"
        Me.mnuSCOOT.Size = New System.Drawing.Size(332, 22)
        Me.mnuSCOOT.Text = "SCOOT"
        '
        'mnuSCOOTFlows
        '
        Me.mnuSCOOTFlows.Name = "mnuSCOOTFlows"
        Me.mnuSCOOTFlows.Size = New System.Drawing.Size(205, 22)
        Me.mnuSCOOTFlows.Text = "Import SCOOT link flows"
        '
        'SeparatorBeforeCompareFiles
        '
        Me.SeparatorBeforeCompareFiles.Name = "tss48"
        Me.SeparatorBeforeCompareFiles.Size = New System.Drawing.Size(329, 6)
        '
        'mnuCompareFilesR
        '
        Me.mnuCompareFilesR.Name = "mnuCompareFilesR"
        Me.mnuCompareFilesR.Size = New System.Drawing.Size(332, 22)
        Me.mnuCompareFilesR.Text = "compare_files_r"
        '
        'mnuBatchRun
        '
        Me.mnuBatchRun.Name = "mnuBatchRun"
        Me.mnuBatchRun.Size = New System.Drawing.Size(332, 22)
        Me.mnuBatchRun.Text = "Run multiple files..."
        '
        'SeparatorBeforeAutomaticNaming
        '
        Me.SeparatorBeforeAutomaticNaming.Name = "tss89"
        Me.SeparatorBeforeAutomaticNaming.Size = New System.Drawing.Size(329, 6)
        ' Only the separator is hidden here. mnuAutomaticNamingTool stays visible and sits
        ' directly under mnuBatchRun with no divider. A divider appears there only if this flag is
        ' turned back on.
        Me.SeparatorBeforeAutomaticNaming.Visible = False
        '
        'mnuAutomaticNamingTool
        '
        Me.mnuAutomaticNamingTool.Name = "mnuAutomaticNamingTool"
        Me.mnuAutomaticNamingTool.Size = New System.Drawing.Size(332, 22)
        Me.mnuAutomaticNamingTool.Text = "Automatic network item naming... "
        '
        'SeparatorAfterCyop
        '
        Me.SeparatorAfterCyop.Name = "tss12"
        Me.SeparatorAfterCyop.Size = New System.Drawing.Size(277, 6)
        '
        'mnuCalcLinkIntergreens
        '
        Me.mnuCalcLinkIntergreens.Name = "mnuCalcLinkIntergreens"
        Me.mnuCalcLinkIntergreens.Size = New System.Drawing.Size(32, 19)
        '
        'mnuCalcIGConflict
        '
        Me.mnuCalcIGConflict.Name = "mnuCalcIGConflict"
        Me.mnuCalcIGConflict.Size = New System.Drawing.Size(32, 19)
        '
        'mnuCalcIGConflictValues
        '
        Me.mnuCalcIGConflictValues.Name = "mnuCalcIGConflictValues"
        Me.mnuCalcIGConflictValues.Size = New System.Drawing.Size(32, 19)
        '
        'SeparatorBeforeRoutes
        '
        Me.SeparatorBeforeRoutes.Name = "tss8"
        Me.SeparatorBeforeRoutes.Size = New System.Drawing.Size(230, 6)
        '
        'mnuWindowsPlaceholder
        '
        Me.mnuWindowsPlaceholder.Name = "mnuWindowsPlaceholder"
        Me.mnuWindowsPlaceholder.Size = New System.Drawing.Size(77, 19)
        Me.mnuWindowsPlaceholder.Text = "Windows_r"
        '
        'mnuHelpPlaceholder
        '
        Me.mnuHelpPlaceholder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFeatureUsageTracking})
        Me.mnuHelpPlaceholder.Name = "mnuHelpPlaceholder"
        Me.mnuHelpPlaceholder.Size = New System.Drawing.Size(53, 19)
        Me.mnuHelpPlaceholder.Text = "Help_r"
        '
        'mnuFeatureUsageTracking
        '
        Me.mnuFeatureUsageTracking.Name = "mnuFeatureUsageTracking"
        Me.mnuFeatureUsageTracking.Size = New System.Drawing.Size(200, 22)
        Me.mnuFeatureUsageTracking.Text = "Help improve TRANSYT"
        '
        'mnuDebugR
        '
        Me.mnuDebugR.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator1, Me.mnuDebugLoadNetcon, Me.mnuDebugLoadTdd, Me.mnuAlterForm, Me.mnuThrowError, Me.mnuStreamsToLinks, Me.mnuBatchRunDebug})
        Me.mnuDebugR.Name = "mnuDebugR"
        Me.mnuDebugR.Size = New System.Drawing.Size(108, 19)
        Me.mnuDebugR.Text = "TRANSYT Debug"
        ' Hiding the top-level TRANSYT Debug entry also hides every item in its drop-down, so none
        ' of them can be reached from the menu bar while this stays False. The items inside are
        ' not hidden one by one, so setting only this flag to True shows all of them together.
        Me.mnuDebugR.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(264, 6)
        '
        'mnuDebugLoadNetcon
        '
        Me.mnuDebugLoadNetcon.Name = "mnuDebugLoadNetcon"
        Me.mnuDebugLoadNetcon.Size = New System.Drawing.Size(267, 22)
        Me.mnuDebugLoadNetcon.Text = "Load NetCon (Debug)"
        '
        'mnuDebugLoadTdd
        '
        Me.mnuDebugLoadTdd.Name = "mnuDebugLoadTdd"
        Me.mnuDebugLoadTdd.Size = New System.Drawing.Size(267, 22)
        Me.mnuDebugLoadTdd.Text = "Load Time Distance (Debug)"
        '
        'mnuAlterForm
        '
        Me.mnuAlterForm.Name = "mnuAlterForm"
        Me.mnuAlterForm.Size = New System.Drawing.Size(267, 22)
        Me.mnuAlterForm.Text = "Make Form External and Transparent"
        '
        'mnuThrowError
        '
        Me.mnuThrowError.Name = "mnuThrowError"
        Me.mnuThrowError.Size = New System.Drawing.Size(267, 22)
        Me.mnuThrowError.Text = "Throw Error (To Test Error Handling)"
        '
        'mnuStreamsToLinks
        '
        Me.mnuStreamsToLinks.Name = "mnuStreamsToLinks"
        Me.mnuStreamsToLinks.Size = New System.Drawing.Size(267, 22)
        Me.mnuStreamsToLinks.Text = "Convert Streams to Links"
        '
        'mnuBatchRunDebug
        '
        Me.mnuBatchRunDebug.Name = "mnuBatchRunDebug"
        Me.mnuBatchRunDebug.Size = New System.Drawing.Size(267, 22)
        Me.mnuBatchRunDebug.Text = "Batch Run"
        '
        'mnuDataPlaceholder
        '
        Me.mnuDataPlaceholder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator3, Me.mnuMonetaryValues, Me.mnuFuelConsumption, Me.ToolStripSeparator7, Me.mnuReadFromExcel, Me.ToolStripSeparator8, Me.mnuFastMode, Me.ToolStripSeparator4, Me.mnuUnits, Me.mnuSorting, Me.mnuModelAndResultOptions})
        Me.mnuDataPlaceholder.Name = "mnuDataPlaceholder"
        Me.mnuDataPlaceholder.Size = New System.Drawing.Size(52, 19)
        Me.mnuDataPlaceholder.Text = "Data_r"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(240, 6)
        '
        'mnuMonetaryValues
        '
        Me.mnuMonetaryValues.Name = "mnuMonetaryValues"
        Me.mnuMonetaryValues.Size = New System.Drawing.Size(243, 22)
        Me.mnuMonetaryValues.Text = "Monetary Values..."
        '
        'mnuFuelConsumption
        '
        Me.mnuFuelConsumption.Name = "mnuFuelConsumption"
        Me.mnuFuelConsumption.Size = New System.Drawing.Size(243, 22)
        Me.mnuFuelConsumption.Text = "Fuel Consumption Parameters..."
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(240, 6)
        '
        'mnuReadFromExcel
        '
        Me.mnuReadFromExcel.Name = "mnuReadFromExcel"
        Me.mnuReadFromExcel.Size = New System.Drawing.Size(243, 22)
        Me.mnuReadFromExcel.Text = "Read data from Excel..."
        '
        'mnuFastMode
        '
        Me.mnuFastMode.Name = "mnuFastMode"
        Me.mnuFastMode.Size = New System.Drawing.Size(243, 22)
        Me.mnuFastMode.Text = "Fast Mode"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(240, 6)
        '
        'mnuUnits
        '
        Me.mnuUnits.Name = "mnuUnits"
        Me.mnuUnits.Size = New System.Drawing.Size(243, 22)
        Me.mnuUnits.Text = "Units..."
        '
        'mnuSorting
        '
        Me.mnuSorting.Name = "mnuSorting"
        Me.mnuSorting.Size = New System.Drawing.Size(243, 22)
        Me.mnuSorting.Text = "Sorting..."
        '
        'mnuTRANSYT
        '
        Me.mnuTRANSYT.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFilePlaceholder, Me.mnuEditPlaceholder, Me.mnuGoToPlaceholder, Me.mnuDataPlaceholder, Me.mnuToolsPlaceholder, Me.mnuWindowsPlaceholder, Me.mnuHelpPlaceholder, Me.mnuDebugR, Me.regARCRegressionToolStripMenuItem})
        Me.mnuTRANSYT.Location = New System.Drawing.Point(0, 0)
        Me.mnuTRANSYT.Name = "mnuTRANSYT"
        ' Menu height is item height plus vertical padding: 19 + 4 + 4 = 27, which matches the
        ' stored 27 px height. It is also the y of toolsTRANSYT below. Changing this padding
        ' without moving the toolbar makes the two strips overlap or leaves a gap.
        Me.mnuTRANSYT.Padding = New System.Windows.Forms.Padding(6, 4, 0, 4)
        ' The stored height is kept as given: Mono sizes an auto-sized strip to its stored height
        ' plus its padding, which would push the toolbar down.
        Me.mnuTRANSYT.AutoSize = False
        Me.mnuTRANSYT.Size = New System.Drawing.Size(1279, 27)
        Me.mnuTRANSYT.TabIndex = 31
        Me.mnuTRANSYT.Text = "MenuStrip1"
        '
        'regARCRegressionToolStripMenuItem
        '
        Me.regARCRegressionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddRegressionTests})
        Me.regARCRegressionToolStripMenuItem.Name = "regARCRegressionToolStripMenuItem"
        Me.regARCRegressionToolStripMenuItem.Size = New System.Drawing.Size(76, 19)
        Me.regARCRegressionToolStripMenuItem.Text = "Regression"
        ' The Regression menu is hidden the same way. Its single child can only be reached once
        ' this top-level item is made visible.
        Me.regARCRegressionToolStripMenuItem.Visible = False
        '
        'mnuAddRegressionTests
        '
        Me.mnuAddRegressionTests.Name = "mnuAddRegressionTests"
        Me.mnuAddRegressionTests.Size = New System.Drawing.Size(206, 22)
        Me.mnuAddRegressionTests.Text = "Regression Control Panel"
        '
        'cmdNewR
        '
        Me.cmdNewR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNewR.Image = CType(componentResources.GetObject("cmdNewR.Image"), System.Drawing.Image)
        Me.cmdNewR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNewR.Name = "cmdNewR"
        ' Image-only buttons are stored 23 by 31. Buttons that also draw a label under the image,
        ' such as Sync, Eval Run, Full Run and Config report, are stored wider, from 30 to 64 px.
        Me.cmdNewR.Size = New System.Drawing.Size(23, 31)
        Me.cmdNewR.Text = "cmd_New_R"
        '
        'cmdOpenR
        '
        Me.cmdOpenR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOpenR.Image = CType(componentResources.GetObject("cmdOpenR.Image"), System.Drawing.Image)
        Me.cmdOpenR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpenR.Name = "cmdOpenR"
        Me.cmdOpenR.Size = New System.Drawing.Size(23, 31)
        Me.cmdOpenR.Text = "ToolStripButton2"
        '
        'cmdSaveR
        '
        Me.cmdSaveR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdSaveR.Image = CType(componentResources.GetObject("cmdSaveR.Image"), System.Drawing.Image)
        Me.cmdSaveR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSaveR.Name = "cmdSaveR"
        Me.cmdSaveR.Size = New System.Drawing.Size(23, 31)
        Me.cmdSaveR.Text = "ToolStripButton1"
        '
        'FileEditSeparator
        '
        Me.FileEditSeparator.Name = "tss1"
        ' Separators in this horizontal toolbar are 6 px wide and 34 px tall, the height of the
        ' button row. The ones in the vertical side strip are the other way round, 50 px wide and
        ' 6 px tall, to span the 50 px buttons.
        Me.FileEditSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdCopyR
        '
        Me.cmdCopyR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCopyR.Image = CType(componentResources.GetObject("cmdCopyR.Image"), System.Drawing.Image)
        Me.cmdCopyR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCopyR.Name = "cmdCopyR"
        Me.cmdCopyR.Size = New System.Drawing.Size(23, 31)
        Me.cmdCopyR.Text = "ToolStripButton1"
        '
        'cmdPasteR
        '
        Me.cmdPasteR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPasteR.Image = CType(componentResources.GetObject("cmdPasteR.Image"), System.Drawing.Image)
        Me.cmdPasteR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPasteR.Name = "cmdPasteR"
        Me.cmdPasteR.Size = New System.Drawing.Size(23, 31)
        Me.cmdPasteR.Text = "ToolStripButton2"
        '
        'PrintSeparator
        '
        Me.PrintSeparator.Name = "tss2"
        Me.PrintSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdPrintR
        '
        Me.cmdPrintR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPrintR.Image = CType(componentResources.GetObject("cmdPrintR.Image"), System.Drawing.Image)
        Me.cmdPrintR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrintR.Name = "cmdPrintR"
        Me.cmdPrintR.Size = New System.Drawing.Size(23, 31)
        Me.cmdPrintR.Text = "ToolStripButton1"
        '
        'cmdPrintPreviewR
        '
        Me.cmdPrintPreviewR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPrintPreviewR.Image = CType(componentResources.GetObject("cmdPrintPreviewR.Image"), System.Drawing.Image)
        Me.cmdPrintPreviewR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrintPreviewR.Name = "cmdPrintPreviewR"
        Me.cmdPrintPreviewR.Size = New System.Drawing.Size(23, 31)
        Me.cmdPrintPreviewR.Text = "ToolStripButton2"
        '
        'UndoRedoSeparator
        '
        Me.UndoRedoSeparator.Name = "tss3"
        Me.UndoRedoSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdUndoR
        '
        Me.cmdUndoR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdUndoR.Image = CType(componentResources.GetObject("cmdUndoR.Image"), System.Drawing.Image)
        Me.cmdUndoR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdUndoR.Name = "cmdUndoR"
        Me.cmdUndoR.Size = New System.Drawing.Size(23, 31)
        Me.cmdUndoR.Text = "ToolStripButton1"
        '
        'cmdRedoR
        '
        Me.cmdRedoR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdRedoR.Image = CType(componentResources.GetObject("cmdRedoR.Image"), System.Drawing.Image)
        Me.cmdRedoR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRedoR.Name = "cmdRedoR"
        Me.cmdRedoR.Size = New System.Drawing.Size(23, 31)
        Me.cmdRedoR.Text = "ToolStripButton2"
        '
        'DataOutlineSeparator
        '
        Me.DataOutlineSeparator.Name = "tss4"
        Me.DataOutlineSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdDataOutlineR
        '
        Me.cmdDataOutlineR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDataOutlineR.Image = CType(componentResources.GetObject("cmdDataOutlineR.Image"), System.Drawing.Image)
        Me.cmdDataOutlineR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDataOutlineR.Name = "cmdDataOutlineR"
        Me.cmdDataOutlineR.Size = New System.Drawing.Size(23, 31)
        Me.cmdDataOutlineR.Text = "ToolStripButton1"
        '
        'cmdDataEditorR
        '
        Me.cmdDataEditorR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDataEditorR.Image = CType(componentResources.GetObject("cmdDataEditorR.Image"), System.Drawing.Image)
        Me.cmdDataEditorR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDataEditorR.Name = "cmdDataEditorR"
        Me.cmdDataEditorR.Size = New System.Drawing.Size(23, 31)
        Me.cmdDataEditorR.Text = "ToolStripButton1"
        '
        'cmdDataGridR
        '
        Me.cmdDataGridR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDataGridR.Image = CType(componentResources.GetObject("cmdDataGridR.Image"), System.Drawing.Image)
        Me.cmdDataGridR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDataGridR.Name = "cmdDataGridR"
        Me.cmdDataGridR.Size = New System.Drawing.Size(23, 31)
        Me.cmdDataGridR.Text = "ToolStripButton2"
        '
        'cmdTasklistR
        '
        Me.cmdTasklistR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdTasklistR.Image = CType(componentResources.GetObject("cmdTasklistR.Image"), System.Drawing.Image)
        Me.cmdTasklistR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdTasklistR.Name = "cmdTasklistR"
        Me.cmdTasklistR.Size = New System.Drawing.Size(23, 31)
        Me.cmdTasklistR.Text = "ToolStripButton3"
        '
        'cmdAuditTrailR
        '
        Me.cmdAuditTrailR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdAuditTrailR.Image = CType(componentResources.GetObject("cmdAuditTrailR.Image"), System.Drawing.Image)
        Me.cmdAuditTrailR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAuditTrailR.Name = "cmdAuditTrailR"
        Me.cmdAuditTrailR.Size = New System.Drawing.Size(23, 31)
        ' ToolTipText is set, so the tooltip shows it instead of the Text value. The other
        ' image-only buttons in this toolbar do not set ToolTipText.
        Me.cmdAuditTrailR.Text = "Event Log"
        Me.cmdAuditTrailR.ToolTipText = "Audit Trail - Event Log"
        '
        'cmdWindowManagerR
        '
        Me.cmdWindowManagerR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdWindowManagerR.Image = CType(componentResources.GetObject("cmdWindowManagerR.Image"), System.Drawing.Image)
        Me.cmdWindowManagerR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdWindowManagerR.Name = "cmdWindowManagerR"
        Me.cmdWindowManagerR.Size = New System.Drawing.Size(23, 31)
        Me.cmdWindowManagerR.Text = "ToolStripButton1"
        '
        'SeparatorAfterWindowManager
        '
        Me.SeparatorAfterWindowManager.Name = "tss5"
        Me.SeparatorAfterWindowManager.Size = New System.Drawing.Size(6, 34)
        '
        'cmdPrevR
        '
        Me.cmdPrevR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdPrevR.Image = CType(componentResources.GetObject("cmdPrevR.Image"), System.Drawing.Image)
        Me.cmdPrevR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrevR.Name = "cmdPrevR"
        Me.cmdPrevR.Size = New System.Drawing.Size(23, 31)
        Me.cmdPrevR.Text = "ToolStripButton1"
        '
        'cmdNextR
        '
        Me.cmdNextR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdNextR.Image = CType(componentResources.GetObject("cmdNextR.Image"), System.Drawing.Image)
        Me.cmdNextR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdNextR.Name = "cmdNextR"
        Me.cmdNextR.Size = New System.Drawing.Size(23, 31)
        Me.cmdNextR.Text = "ToolStripButton2"
        '
        'cmdSync
        '
        Me.cmdSync.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSync.Image = CType(componentResources.GetObject("cmdSync.Image"), System.Drawing.Image)
        Me.cmdSync.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSync.Name = "cmdSync"
        Me.cmdSync.Size = New System.Drawing.Size(30, 31)
        Me.cmdSync.Text = "Sync"
        Me.cmdSync.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdUpR
        '
        Me.cmdUpR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdUpR.Image = CType(componentResources.GetObject("cmdUpR.Image"), System.Drawing.Image)
        Me.cmdUpR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdUpR.Name = "cmdUpR"
        Me.cmdUpR.Size = New System.Drawing.Size(23, 31)
        Me.cmdUpR.Text = "ToolStripButton3"
        '
        'cmdDownR
        '
        Me.cmdDownR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDownR.Image = CType(componentResources.GetObject("cmdDownR.Image"), System.Drawing.Image)
        Me.cmdDownR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDownR.Name = "cmdDownR"
        Me.cmdDownR.Size = New System.Drawing.Size(23, 31)
        Me.cmdDownR.Text = "ToolStripButton4"
        '
        'SeparatorAfterAutorun
        '
        Me.SeparatorAfterAutorun.Name = "tss6"
        Me.SeparatorAfterAutorun.Size = New System.Drawing.Size(6, 34)
        '
        'cmdAutorunR
        '
        Me.cmdAutorunR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdAutorunR.Image = CType(componentResources.GetObject("cmdAutorunR.Image"), System.Drawing.Image)
        Me.cmdAutorunR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAutorunR.Name = "cmdAutorunR"
        Me.cmdAutorunR.Size = New System.Drawing.Size(23, 31)
        Me.cmdAutorunR.Text = "ToolStripButton5"
        '
        'cmdRunModelEvaluationTRANSYT
        '
        Me.cmdRunModelEvaluationTRANSYT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdRunAllSetsEvalTRANSYT})
        Me.cmdRunModelEvaluationTRANSYT.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRunModelEvaluationTRANSYT.Image = Global.GuiResources.UiResources.btn_runUnoptimised
        Me.cmdRunModelEvaluationTRANSYT.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRunModelEvaluationTRANSYT.Name = "cmdRunModelEvaluationTRANSYT"
        Me.cmdRunModelEvaluationTRANSYT.Size = New System.Drawing.Size(64, 31)
        Me.cmdRunModelEvaluationTRANSYT.Text = "Eval Run"
        Me.cmdRunModelEvaluationTRANSYT.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdRunModelEvaluationTRANSYT.ToolTipText = "Evaluation Run (use existing signal timings)"
        '
        'cmdRunAllSetsEvalTRANSYT
        '
        Me.cmdRunAllSetsEvalTRANSYT.Name = "cmdRunAllSetsEvalTRANSYT"
        Me.cmdRunAllSetsEvalTRANSYT.Size = New System.Drawing.Size(227, 22)
        Me.cmdRunAllSetsEvalTRANSYT.Text = "Evaluation Run for all Data Sets"
        '
        'cmdRunModelFullTRANSYT
        '
        Me.cmdRunModelFullTRANSYT.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdRunAllSetsFullTRANSYT})
        Me.cmdRunModelFullTRANSYT.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRunModelFullTRANSYT.Image = CType(componentResources.GetObject("cmdRunModelFullTRANSYT.Image"), System.Drawing.Image)
        Me.cmdRunModelFullTRANSYT.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRunModelFullTRANSYT.Name = "cmdRunModelFullTRANSYT"
        Me.cmdRunModelFullTRANSYT.Size = New System.Drawing.Size(61, 31)
        Me.cmdRunModelFullTRANSYT.Text = "Full Run"
        Me.cmdRunModelFullTRANSYT.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdRunModelFullTRANSYT.ToolTipText = "Full run (optimises signal timings)"
        '
        'cmdRunAllSetsFullTRANSYT
        '
        Me.cmdRunAllSetsFullTRANSYT.Name = "cmdRunAllSetsFullTRANSYT"
        Me.cmdRunAllSetsFullTRANSYT.Size = New System.Drawing.Size(193, 22)
        Me.cmdRunAllSetsFullTRANSYT.Text = "Full Run for all Data Sets"
        '
        'SeparatorAfterRunAllFull
        '
        Me.SeparatorAfterRunAllFull.Name = "tss7"
        Me.SeparatorAfterRunAllFull.Size = New System.Drawing.Size(6, 34)
        '
        'cmdConfigureReport
        '
        Me.cmdConfigureReport.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConfigureReport.Image = CType(componentResources.GetObject("cmdConfigureReport.Image"), System.Drawing.Image)
        ' This is the only item whose transparent colour is Silver rather than Magenta. Silver
        ' pixels in its image are drawn as see-through and Magenta pixels are drawn as they are,
        ' so a replacement image must use Silver as its background key.
        Me.cmdConfigureReport.ImageTransparentColor = System.Drawing.Color.Silver
        Me.cmdConfigureReport.Name = "cmdConfigureReport"
        Me.cmdConfigureReport.Size = New System.Drawing.Size(63, 31)
        Me.cmdConfigureReport.Text = "Config report"
        Me.cmdConfigureReport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdGenerateReportR
        '
        Me.cmdGenerateReportR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdGenerateReportR.Image = CType(componentResources.GetObject("cmdGenerateReportR.Image"), System.Drawing.Image)
        Me.cmdGenerateReportR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdGenerateReportR.Name = "cmdGenerateReportR"
        Me.cmdGenerateReportR.Size = New System.Drawing.Size(23, 31)
        Me.cmdGenerateReportR.Text = "ToolStripButton7"
        '
        'toolsTRANSYT
        '
        Me.toolsTRANSYT.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        ' The order of this array sets the left-to-right order of the top toolbar, and
        ' cmdStoreUndoPointR sits between undo and redo. That button is created with the others at
        ' the top of the method but only configured after this block. That works because the array
        ' stores whatever object the field holds at this moment, and layout is still suspended, so
        ' later property changes are picked up on resume. Its New must stay ahead of this
        ' AddRange, otherwise Nothing is placed in the array instead of the button.
        Me.toolsTRANSYT.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdNewR, Me.cmdOpenR, Me.cmdSaveR, Me.FileEditSeparator, Me.cmdCopyR, Me.cmdPasteR, Me.PrintSeparator, Me.cmdPrintR, Me.cmdPrintPreviewR, Me.UndoRedoSeparator, Me.cmdUndoR, Me.cmdStoreUndoPointR, Me.cmdRedoR, Me.DataOutlineSeparator, Me.cmdDataOutlineR, Me.cmdDataEditorR, Me.cmdDataGridR, Me.cmdTasklistR, Me.cmdAuditTrailR, Me.cmdWindowManagerR, Me.SeparatorAfterWindowManager, Me.cmdPrevR, Me.cmdNextR, Me.cmdSync, Me.cmdUpR, Me.cmdDownR, Me.SeparatorAfterAutorun, Me.cmdAutorunR, Me.cmdRunModelEvaluationTRANSYT, Me.cmdRunModelFullTRANSYT, Me.SeparatorAfterRunAllFull, Me.cmdConfigureReport, Me.cmdGenerateReportR})
        ' The toolbar starts at y 27, directly under the 27 px menu strip. Menu plus toolbar reach
        ' 27 + 44 = 71 px of the 96 px content panel.
        Me.toolsTRANSYT.Location = New System.Drawing.Point(0, 27)
        Me.toolsTRANSYT.Name = "toolsTRANSYT"
        ' The toolbar height follows the same sum: the 34 px separator rows plus 5 px above and 5
        ' px below give the stored 44 px. The 31 px buttons fit inside that 34 px row.
        Me.toolsTRANSYT.Padding = New System.Windows.Forms.Padding(0, 5, 1, 5)
        ' With AutoSize off, the strip keeps the 44 px height from the padding sum above instead
        ' of sizing itself to its tallest item.
        Me.toolsTRANSYT.AutoSize = False
        Me.toolsTRANSYT.Size = New System.Drawing.Size(1279, 44)
        Me.toolsTRANSYT.Stretch = True
        Me.toolsTRANSYT.TabIndex = 30
        '
        'cmdStoreUndoPointR
        '
        Me.cmdStoreUndoPointR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdStoreUndoPointR.Image = CType(componentResources.GetObject("cmdStoreUndoPointR.Image"), System.Drawing.Image)
        Me.cmdStoreUndoPointR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStoreUndoPointR.Name = "cmdStoreUndoPointR"
        Me.cmdStoreUndoPointR.Size = New System.Drawing.Size(23, 31)
        Me.cmdStoreUndoPointR.Text = "ToolStripButton1"
        '
        'frmTRANSYT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1279, 715)
        ' ToolStrip1 is the only control this method adds straight to the form. The top menu and
        ' toolbar go into the content panel of ToolStripContainer1 instead.
        Me.Controls.Add(Me.ToolStrip1)
        ' "$this.Icon" is the resource key for the form's own icon, which is stored in the same
        ' frmTRANSYT resources as the button images.
        Me.Icon = CType(componentResources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(0, 0)
        Me.Name = "frmTRANSYT"
        Me.Text = "TRANSYT"
        ' Each SetChildIndex to 0 moves that control to the front and pushes the control moved
        ' before it back by one. After these three calls the order is ToolStrip1 at 0,
        ' ToolStripContainer1 at 1 and FileListControl1 at 2. Windows Forms docks controls from
        ' the back of the z-order to the front, so the other two claim their edges before
        ' ToolStrip1 takes the left edge of whatever space is left. Reordering these three calls
        ' changes which control docks first. SetChildIndex throws an ArgumentException for a
        ' control that is not in Me.Controls. FileListControl1 and ToolStripContainer1 must
        ' therefore already be in that collection before this method runs, because only ToolStrip1
        ' is added here.
        Me.Controls.SetChildIndex(Me.FileListControl1, 0)
        Me.Controls.SetChildIndex(Me.ToolStripContainer1, 0)
        Me.Controls.SetChildIndex(Me.ToolStrip1, 0)
        ' Each ResumeLayout(False) ends a SuspendLayout from the start of the method without
        ' laying out at once, and the PerformLayout that follows then runs a single pass. Inner
        ' containers are resumed before their parents, and the form comes last, so each parent
        ' measures children that are already in their final state. Every SuspendLayout at the top
        ' needs a matching resume here, otherwise that control stays suspended.
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.ContentPanel.PerformLayout()
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.mnuTRANSYT.ResumeLayout(False)
        Me.mnuTRANSYT.PerformLayout()
        Me.toolsTRANSYT.ResumeLayout(False)
        Me.toolsTRANSYT.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
