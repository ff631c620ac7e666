Namespace FrameworkGui.Forms
Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me._components = New System.ComponentModel.Container()
		Dim componentResourceManager As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.MainMenu = New System.Windows.Forms.MenuStrip()
		Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCloseAllFiles = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorOne = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuCloneFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuOpenFolder = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorTwo = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorThree = New System.Windows.Forms.ToolStripSeparator()
		Me.MenuSeparatorFour = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPrintPreview = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPrintSetup = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorFive = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuPreferences = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorSix = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuQuickFileList = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorTen = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuCopyPasteall = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuGoTo = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuData = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuAdvancedMode = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuXYGraph = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuCompareFiles = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuWindows = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCloseAll = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuLayouts = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuAddLayout = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuModifyLayouts = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuLayoutItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuContents = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuTranslator = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuGlossary = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuOnlineHelp = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuHelpDataFieldFinder = New System.Windows.Forms.ToolStripMenuItem()
		Me.MenuSeparatorSixty = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuEmailDataFileToELVITRO = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuLicenceManager = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCheckForLatestVersion = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
		Me.ScreenCaptureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuDebugging = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuViewXML = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuViewXMLofFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuViewFileVersion = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuViewXPath = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPutAllSchemaOnClipboard = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCreateDemandAnalysisSetOverview = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCreateAdvancedModeOverview = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuShowChangedItems = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuCheckGUICulture = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuChangeGUICulture = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuGUICultureNeutral = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuGUICultureFrench = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuDebugListFilesWithErrors = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuRunHIDDEN = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
		Me.toolstripMain = New System.Windows.Forms.ToolStrip()
		Me.cmdNew = New System.Windows.Forms.ToolStripButton()
		Me.cmdOpen = New System.Windows.Forms.ToolStripButton()
		Me.cmdSave = New System.Windows.Forms.ToolStripButton()
		Me.cmdSep1 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdCopy = New System.Windows.Forms.ToolStripButton()
		Me.cmdPaste = New System.Windows.Forms.ToolStripButton()
		Me.cmdSep2 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdPrint = New System.Windows.Forms.ToolStripButton()
		Me.cmdPrintPreview = New System.Windows.Forms.ToolStripButton()
		Me.cmdSep3 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdUndo = New System.Windows.Forms.ToolStripSplitButton()
		Me.cmdStoreUndoPoint = New System.Windows.Forms.ToolStripButton()
		Me.cmdRedo = New System.Windows.Forms.ToolStripSplitButton()
		Me.cmdSep4 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdDataOutline = New System.Windows.Forms.ToolStripButton()
		Me.cmdDataEditor = New System.Windows.Forms.ToolStripButton()
		Me.cmdDataGrid = New System.Windows.Forms.ToolStripSplitButton()
		Me.cmdTaskList = New System.Windows.Forms.ToolStripButton()
		Me.cmdWindowManager = New System.Windows.Forms.ToolStripSplitButton()
		Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdPrev = New System.Windows.Forms.ToolStripButton()
		Me.cmdNext = New System.Windows.Forms.ToolStripButton()
		Me.cmdUp = New System.Windows.Forms.ToolStripButton()
		Me.cmdDown = New System.Windows.Forms.ToolStripButton()
		Me.cmdSep6 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdAutorun = New System.Windows.Forms.ToolStripButton()
		Me.cmdReport = New System.Windows.Forms.ToolStripButton()
		Me.cmdSep8 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdGenerateReport = New System.Windows.Forms.ToolStripButton()
		Me.cmdXyGraph = New System.Windows.Forms.ToolStripButton()
		Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
		Me.cmdGlossary = New System.Windows.Forms.ToolStripButton()
		Me.cmdHelp = New System.Windows.Forms.ToolStripButton()
		Me.cmdAuditTrail = New System.Windows.Forms.ToolStripButton()
		Me.statusBar = New System.Windows.Forms.StatusStrip()
		Me.statusLabelA = New System.Windows.Forms.ToolStripStatusLabel()
		Me.statusProgressBar = New System.Windows.Forms.ToolStripProgressBar()
		Me.statusLabelUpdate = New System.Windows.Forms.ToolStripStatusLabel()
		Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
		Me.statusLabelNews = New System.Windows.Forms.ToolStripStatusLabel()
		Me.statusLabelRightA = New System.Windows.Forms.ToolStripStatusLabel()
		Me.statusLabelRightB = New System.Windows.Forms.ToolStripStatusLabel()
		Me.ToolTipFancy = New System.Windows.Forms.ToolTip(Me._components)
		Me.NumericalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.AlphabeticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
		Me.LinksToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
		Me.BySharedLinkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.BySignalsNodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.SourcesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
		Me.ByParentLinkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
		Me.pnlAnalysisSets = New System.Windows.Forms.Panel()
		Me.TableLayoutPanelAnalysisSets = New System.Windows.Forms.TableLayoutPanel()
		Me.cmdAnalysisSet = New System.Windows.Forms.PictureBox()
		Me.ctlTimeSegments = New FrameworkGui.Controls.ColourComboBox()
		Me.ctlDemandSets = New FrameworkGui.Controls.ColourComboBox()
		Me.ctlAnalysisSets = New FrameworkGui.Controls.ColourComboBox()
		Me.cmdDemandSet = New System.Windows.Forms.PictureBox()
		Me.cmdTimeSegment = New System.Windows.Forms.PictureBox()
		Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
		Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
		Me.Button1 = New System.Windows.Forms.Button()
		Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
		Me.ToolTipDull = New System.Windows.Forms.ToolTip(Me._components)
		Me.ctxAnalysisSet = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.mnuAddAnalysisSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCopyAnalysisSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuDeleteAnalysisSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuPropertiesAnalysisSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.ctxDemandSet = New System.Windows.Forms.ContextMenuStrip(Me._components)
		Me.mnuAddDemandSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuCopyDemandSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuDeleteDemandSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuPropertiesDemandSet = New System.Windows.Forms.ToolStripMenuItem()
		Me.FileListControl1 = New FrameworkGui.Controls.File_List_Control()
		Me.mnuCopySignals = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuPasteSignals = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
		Me.MainMenu.SuspendLayout()
		Me.toolstripMain.SuspendLayout()
		Me.statusBar.SuspendLayout()
		Me.pnlAnalysisSets.SuspendLayout()
		Me.TableLayoutPanelAnalysisSets.SuspendLayout()
		CType(Me.cmdAnalysisSet, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cmdDemandSet, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cmdTimeSegment, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.ToolStripContainer1.ContentPanel.SuspendLayout()
		Me.ToolStripContainer1.SuspendLayout()
		Me.ctxAnalysisSet.SuspendLayout()
		Me.ctxDemandSet.SuspendLayout()
		Me.SuspendLayout()
		'
		'MainMenu
		'
		Me.MainMenu.Dock = System.Windows.Forms.DockStyle.None
		Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuEdit, Me.mnuGoTo, Me.mnuData, Me.mnuTools, Me.mnuWindows, Me.mnuHelp, Me.mnuDebugging, Me.mnuRunHIDDEN})
		Me.MainMenu.Location = New System.Drawing.Point(51, 261)
		Me.MainMenu.MdiWindowListItem = Me.mnuWindows
		Me.MainMenu.Name = "mnu1"
		Me.MainMenu.Size = New System.Drawing.Size(591, 24)
		Me.MainMenu.TabIndex = 5
		Me.MainMenu.Text = "MenuStrip"
		'
		'mnuFile
		'
		Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuOpen, Me.mnuClose, Me.mnuCloseAllFiles, Me.MenuSeparatorOne, Me.mnuCloneFile, Me.mnuOpenFolder, Me.MenuSeparatorTwo, Me.mnuSave, Me.mnuSaveAs, Me.MenuSeparatorThree, Me.MenuSeparatorFour, Me.mnuPrint, Me.mnuPrintPreview, Me.mnuPrintSetup, Me.MenuSeparatorFive, Me.mnuPreferences, Me.MenuSeparatorSix, Me.mnuQuickFileList, Me.ToolStripSeparator19, Me.mnuExit})
		Me.mnuFile.ImageTransparentColor = System.Drawing.SystemColors.ActiveBorder
		Me.mnuFile.Name = "mnuFile"
		Me.mnuFile.Size = New System.Drawing.Size(37, 20)
		Me.mnuFile.Text = "File"
		'
		'mnuNew
		'
		Me.mnuNew.Image = CType(componentResourceManager.GetObject("mnuNew.Image"), System.Drawing.Image)
		Me.mnuNew.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuNew.Name = "mnuNew"
		Me.mnuNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
		Me.mnuNew.Size = New System.Drawing.Size(197, 22)
		Me.mnuNew.Text = "&New"
		'
		'mnuOpen
		'
		Me.mnuOpen.Image = CType(componentResourceManager.GetObject("mnuOpen.Image"), System.Drawing.Image)
		Me.mnuOpen.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuOpen.Name = "mnuOpen"
		Me.mnuOpen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
		Me.mnuOpen.Size = New System.Drawing.Size(197, 22)
		Me.mnuOpen.Text = "&Open..."
		'
		'mnuClose
		'
		Me.mnuClose.Name = "mnuClose"
		Me.mnuClose.Size = New System.Drawing.Size(197, 22)
		Me.mnuClose.Text = "Close"
		'
		'mnuCloseAllFiles
		'
		Me.mnuCloseAllFiles.Name = "mnuCloseAllFiles"
		Me.mnuCloseAllFiles.Size = New System.Drawing.Size(197, 22)
		Me.mnuCloseAllFiles.Text = "Close all files"
		'
		'MenuSeparatorOne
		'
		Me.MenuSeparatorOne.Name = "mnuSep1"
		Me.MenuSeparatorOne.Size = New System.Drawing.Size(194, 6)
		'
		'mnuCloneFile
		'
		Me.mnuCloneFile.Name = "mnuCloneFile"
		Me.mnuCloneFile.Size = New System.Drawing.Size(197, 22)
		Me.mnuCloneFile.Text = "Copy into new file"
		'
		'mnuOpenFolder
		'
		Me.mnuOpenFolder.Name = "mnuOpenFolder"
		Me.mnuOpenFolder.Size = New System.Drawing.Size(197, 22)
		Me.mnuOpenFolder.Text = "Open containing folder"
		'
		'MenuSeparatorTwo
		'
		Me.MenuSeparatorTwo.Name = "mnuSep2"
		Me.MenuSeparatorTwo.Size = New System.Drawing.Size(194, 6)
		'
		'mnuSave
		'
		Me.mnuSave.Image = CType(componentResourceManager.GetObject("mnuSave.Image"), System.Drawing.Image)
		Me.mnuSave.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuSave.Name = "mnuSave"
		Me.mnuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
		Me.mnuSave.Size = New System.Drawing.Size(197, 22)
		Me.mnuSave.Text = "&Save"
		'
		'mnuSaveAs
		'
		Me.mnuSaveAs.Name = "mnuSaveAs"
		Me.mnuSaveAs.Size = New System.Drawing.Size(197, 22)
		Me.mnuSaveAs.Text = "Save &As..."
		'
		'MenuSeparatorThree
		'
		Me.MenuSeparatorThree.Name = "mnuSep3"
		Me.MenuSeparatorThree.Size = New System.Drawing.Size(194, 6)
		'
		'MenuSeparatorFour
		'
		Me.MenuSeparatorFour.Name = "mnuSep4"
		Me.MenuSeparatorFour.Size = New System.Drawing.Size(194, 6)
		'
		'mnuPrint
		'
		Me.mnuPrint.Image = CType(componentResourceManager.GetObject("mnuPrint.Image"), System.Drawing.Image)
		Me.mnuPrint.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuPrint.Name = "mnuPrint"
		Me.mnuPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
		Me.mnuPrint.Size = New System.Drawing.Size(197, 22)
		Me.mnuPrint.Text = "&Print..."
		'
		'mnuPrintPreview
		'
		Me.mnuPrintPreview.Image = CType(componentResourceManager.GetObject("mnuPrintPreview.Image"), System.Drawing.Image)
		Me.mnuPrintPreview.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuPrintPreview.Name = "mnuPrintPreview"
		Me.mnuPrintPreview.Size = New System.Drawing.Size(197, 22)
		Me.mnuPrintPreview.Text = "Print Pre&view"
		'
		'mnuPrintSetup
		'
		Me.mnuPrintSetup.Name = "mnuPrintSetup"
		Me.mnuPrintSetup.Size = New System.Drawing.Size(197, 22)
		Me.mnuPrintSetup.Text = "Print Setup..."
		'
		'MenuSeparatorFive
		'
		Me.MenuSeparatorFive.Name = "mnuSep5"
		Me.MenuSeparatorFive.Size = New System.Drawing.Size(194, 6)
		'
		'mnuPreferences
		'
		Me.mnuPreferences.Name = "mnuPreferences"
		Me.mnuPreferences.Size = New System.Drawing.Size(197, 22)
		Me.mnuPreferences.Text = "Preferences..."
		'
		'MenuSeparatorSix
		'
		Me.MenuSeparatorSix.Name = "mnuSep6"
		Me.MenuSeparatorSix.Size = New System.Drawing.Size(194, 6)
		'
		'mnuQuickFileList
		'
		Me.mnuQuickFileList.Name = "mnuQuickFileList"
		Me.mnuQuickFileList.Size = New System.Drawing.Size(197, 22)
		Me.mnuQuickFileList.Text = "ToolStripMenuItem2"
		'
		'ToolStripSeparator19
		'
		Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
		Me.ToolStripSeparator19.Size = New System.Drawing.Size(194, 6)
		'
		'mnuExit
		'
		Me.mnuExit.Name = "mnuExit"
		Me.mnuExit.Size = New System.Drawing.Size(197, 22)
		Me.mnuExit.Text = "E&xit"
		'
		'mnuEdit
		'
		Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.MenuSeparatorTen, Me.mnuCopy, Me.mnuPaste, Me.ToolStripSeparator1, Me.mnuCopySignals, Me.mnuPasteSignals, Me.ToolStripSeparator9, Me.mnuCopyPasteall})
		Me.mnuEdit.Name = "mnuEdit"
		Me.mnuEdit.Size = New System.Drawing.Size(39, 20)
		Me.mnuEdit.Text = "Edit"
		'
		'mnuUndo
		'
		Me.mnuUndo.Image = CType(componentResourceManager.GetObject("mnuUndo.Image"), System.Drawing.Image)
		Me.mnuUndo.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuUndo.Name = "mnuUndo"
		Me.mnuUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
		Me.mnuUndo.Size = New System.Drawing.Size(315, 22)
		Me.mnuUndo.Text = "&Undo"
		'
		'mnuRedo
		'
		Me.mnuRedo.Image = CType(componentResourceManager.GetObject("mnuRedo.Image"), System.Drawing.Image)
		Me.mnuRedo.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuRedo.Name = "mnuRedo"
		Me.mnuRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
		Me.mnuRedo.Size = New System.Drawing.Size(315, 22)
		Me.mnuRedo.Text = "&Redo"
		'
		'MenuSeparatorTen
		'
		Me.MenuSeparatorTen.Name = "mnuSep10"
		Me.MenuSeparatorTen.Size = New System.Drawing.Size(312, 6)
		'
		'mnuCopy
		'
		Me.mnuCopy.Image = CType(componentResourceManager.GetObject("mnuCopy.Image"), System.Drawing.Image)
		Me.mnuCopy.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuCopy.Name = "mnuCopy"
		Me.mnuCopy.Size = New System.Drawing.Size(315, 22)
		Me.mnuCopy.Text = "&Copy"
		'
		'mnuPaste
		'
		Me.mnuPaste.Image = CType(componentResourceManager.GetObject("mnuPaste.Image"), System.Drawing.Image)
		Me.mnuPaste.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuPaste.Name = "mnuPaste"
		Me.mnuPaste.Size = New System.Drawing.Size(315, 22)
		Me.mnuPaste.Text = "&Paste"
		'
		'ToolStripSeparator1
		'
		Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
		Me.ToolStripSeparator1.Size = New System.Drawing.Size(312, 6)
		'
		'mnuCopyPasteall
		'
		Me.mnuCopyPasteall.Name = "mnuCopyPasteall"
		Me.mnuCopyPasteall.Size = New System.Drawing.Size(324, 22)
		Me.mnuCopyPasteall.Text = "Copy/Paste all Demand Sets / Time Segments..."
		'
		'mnuGoTo
		'
		Me.mnuGoTo.Name = "mnuGoTo"
		Me.mnuGoTo.Size = New System.Drawing.Size(51, 20)
		Me.mnuGoTo.Text = "Go To"
		'
		'mnuData
		'
		Me.mnuData.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAdvancedMode})
		Me.mnuData.Name = "mnuData"
		Me.mnuData.Size = New System.Drawing.Size(43, 20)
		Me.mnuData.Text = "Data"
		'
		'mnuAdvancedMode
		'
		Me.mnuAdvancedMode.CheckOnClick = True
		Me.mnuAdvancedMode.Name = "mnuAdvancedMode"
		Me.mnuAdvancedMode.Size = New System.Drawing.Size(183, 22)
		Me.mnuAdvancedMode.Tag = "*/Mode/AdvancedMode"
		Me.mnuAdvancedMode.Text = "Use Advanced Mode"
		'
		'mnuTools
		'
		Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator24, Me.mnuXYGraph, Me.ToolStripSeparator11, Me.mnuCompareFiles})
		Me.mnuTools.Name = "mnuTools"
		Me.mnuTools.Size = New System.Drawing.Size(48, 20)
		Me.mnuTools.Text = "Tools"
		'
		'ToolStripSeparator24
		'
		Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
		Me.ToolStripSeparator24.Size = New System.Drawing.Size(220, 6)
		'
		'mnuXYGraph
		'
		Me.mnuXYGraph.Name = "mnuXYGraph"
		Me.mnuXYGraph.Size = New System.Drawing.Size(223, 22)
		Me.mnuXYGraph.Text = "Analyser Screen"
		'
		'ToolStripSeparator11
		'
		Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
		Me.ToolStripSeparator11.Size = New System.Drawing.Size(220, 6)
		'
		'mnuCompareFiles
		'
		Me.mnuCompareFiles.Name = "mnuCompareFiles"
		Me.mnuCompareFiles.Size = New System.Drawing.Size(223, 22)
		Me.mnuCompareFiles.Text = "Compare files or data sets..."
		'
		'mnuWindows
		'
		Me.mnuWindows.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCloseAll, Me.ToolStripSeparator3, Me.mnuLayouts})
		Me.mnuWindows.Name = "mnuWindows"
		Me.mnuWindows.Size = New System.Drawing.Size(68, 20)
		Me.mnuWindows.Text = "Windows"
		'
		'mnuCloseAll
		'
		Me.mnuCloseAll.Name = "mnuCloseAll"
		Me.mnuCloseAll.Size = New System.Drawing.Size(168, 22)
		Me.mnuCloseAll.Text = "Close all windows"
		'
		'ToolStripSeparator3
		'
		Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
		Me.ToolStripSeparator3.Size = New System.Drawing.Size(165, 6)
		'
		'mnuLayouts
		'
		Me.mnuLayouts.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddLayout, Me.mnuModifyLayouts, Me.ToolStripSeparator2, Me.mnuLayoutItems})
		Me.mnuLayouts.Image = CType(componentResourceManager.GetObject("mnuLayouts.Image"), System.Drawing.Image)
		Me.mnuLayouts.Name = "mnuLayouts"
		Me.mnuLayouts.Size = New System.Drawing.Size(168, 22)
		Me.mnuLayouts.Text = "Window Layouts"
		'
		'mnuAddLayout
		'
		Me.mnuAddLayout.Name = "mnuAddLayout"
		Me.mnuAddLayout.Size = New System.Drawing.Size(232, 22)
		Me.mnuAddLayout.Text = "Store current window layout..."
		'
		'mnuModifyLayouts
		'
		Me.mnuModifyLayouts.Name = "mnuModifyLayouts"
		Me.mnuModifyLayouts.Size = New System.Drawing.Size(232, 22)
		Me.mnuModifyLayouts.Text = "Window layout manager..."
		'
		'ToolStripSeparator2
		'
		Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
		Me.ToolStripSeparator2.Size = New System.Drawing.Size(229, 6)
		'
		'mnuLayoutItems
		'
		Me.mnuLayoutItems.Name = "mnuLayoutItems"
		Me.mnuLayoutItems.Size = New System.Drawing.Size(232, 22)
		Me.mnuLayoutItems.Text = "<<Layouts>>"
		Me.mnuLayoutItems.Visible = False
		'
		'mnuHelp
		'
		Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuContents, Me.mnuTranslator, Me.mnuGlossary, Me.mnuOnlineHelp, Me.mnuHelpDataFieldFinder, Me.MenuSeparatorSixty, Me.mnuEmailDataFileToELVITRO, Me.ToolStripMenuItem1, Me.mnuLicenceManager, Me.mnuCheckForLatestVersion, Me.mnuAbout, Me.ScreenCaptureToolStripMenuItem})
		Me.mnuHelp.Name = "mnuHelp"
		Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
		Me.mnuHelp.Text = "Help"
		'
		'mnuContents
		'
		Me.mnuContents.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mnuContents.Image = FrameworkGui.Resources.pic_question_mark_shadow
		Me.mnuContents.Name = "mnuContents"
		Me.mnuContents.ShortcutKeys = System.Windows.Forms.Keys.F1
		Me.mnuContents.Size = New System.Drawing.Size(232, 22)
		Me.mnuContents.Text = "&User Guide"
		'
		'mnuTranslator
		'
		Me.mnuTranslator.ImageTransparentColor = System.Drawing.Color.Black
		Me.mnuTranslator.Name = "mnuTranslator"
		Me.mnuTranslator.Size = New System.Drawing.Size(232, 22)
		Me.mnuTranslator.Text = "Translator"
		'
		'mnuGlossary
		'
		Me.mnuGlossary.Image = FrameworkGui.Resources.books
		Me.mnuGlossary.Name = "mnuGlossary"
		Me.mnuGlossary.Size = New System.Drawing.Size(232, 22)
		Me.mnuGlossary.Text = "Glossary"
		'
		'mnuOnlineHelp
		'
		Me.mnuOnlineHelp.Name = "mnuOnlineHelp"
		Me.mnuOnlineHelp.Size = New System.Drawing.Size(232, 22)
		Me.mnuOnlineHelp.Text = "Online help / Knowledge Base"
		'
		'mnuHelpDataFieldFinder
		'
		Me.mnuHelpDataFieldFinder.Name = "mnuHelpDataFieldFinder"
		Me.mnuHelpDataFieldFinder.ShortcutKeys = System.Windows.Forms.Keys.F3
		Me.mnuHelpDataFieldFinder.Size = New System.Drawing.Size(232, 22)
		Me.mnuHelpDataFieldFinder.Text = "Data Field Finder..."
		'
		'MenuSeparatorSixty
		'
		Me.MenuSeparatorSixty.Name = "mnuSep60"
		Me.MenuSeparatorSixty.Size = New System.Drawing.Size(229, 6)
		'
		'mnuEmailDataFileToELVITRO
		'
		Me.mnuEmailDataFileToELVITRO.Name = "mnuEmailDataFileToELVITRO"
		Me.mnuEmailDataFileToELVITRO.Size = New System.Drawing.Size(232, 22)
		Me.mnuEmailDataFileToELVITRO.Text = "E-mail Data File to Support..."
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(229, 6)
		'
		'mnuLicenceManager
		'
		Me.mnuLicenceManager.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mnuLicenceManager.Name = "mnuLicenceManager"
		Me.mnuLicenceManager.Size = New System.Drawing.Size(232, 22)
		Me.mnuLicenceManager.Text = "Manage Licences..."
		'
		'mnuCheckForLatestVersion
		'
		Me.mnuCheckForLatestVersion.Name = "mnuCheckForLatestVersion"
		Me.mnuCheckForLatestVersion.Size = New System.Drawing.Size(232, 22)
		Me.mnuCheckForLatestVersion.Text = "Check for program updates"
		'
		'mnuAbout
		'
		Me.mnuAbout.Name = "mnuAbout"
		Me.mnuAbout.Size = New System.Drawing.Size(232, 22)
		Me.mnuAbout.Text = "&About..."
		'
		'ScreenCaptureToolStripMenuItem
		'
		Me.ScreenCaptureToolStripMenuItem.Name = "ScreenCaptureToolStripMenuItem"
		Me.ScreenCaptureToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F10
		Me.ScreenCaptureToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
		Me.ScreenCaptureToolStripMenuItem.Text = "Screen capture"
		Me.ScreenCaptureToolStripMenuItem.Visible = False
		'
		'mnuDebugging
		'
		Me.mnuDebugging.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuViewXML, Me.mnuViewXMLofFile, Me.mnuViewFileVersion, Me.mnuViewXPath, Me.mnuPutAllSchemaOnClipboard, Me.mnuCreateDemandAnalysisSetOverview, Me.mnuCreateAdvancedModeOverview, Me.mnuShowChangedItems, Me.ToolStripSeparator25, Me.mnuCheckGUICulture, Me.mnuChangeGUICulture, Me.ToolStripMenuItem7, Me.mnuDebugListFilesWithErrors})
		Me.mnuDebugging.Name = "mnuDebugging"
		Me.mnuDebugging.Size = New System.Drawing.Size(78, 20)
		Me.mnuDebugging.Text = "Debugging"
		Me.mnuDebugging.Visible = False
		'
		'mnuViewXML
		'
		Me.mnuViewXML.Name = "mnuViewXML"
		Me.mnuViewXML.Size = New System.Drawing.Size(373, 22)
		Me.mnuViewXML.Text = "View XML of current file (may be sanitised)"
		'
		'mnuViewXMLofFile
		'
		Me.mnuViewXMLofFile.Name = "mnuViewXMLofFile"
		Me.mnuViewXMLofFile.Size = New System.Drawing.Size(373, 22)
		Me.mnuViewXMLofFile.Text = "View XML of file from disk (raw)"
		'
		'mnuViewFileVersion
		'
		Me.mnuViewFileVersion.Name = "mnuViewFileVersion"
		Me.mnuViewFileVersion.Size = New System.Drawing.Size(373, 22)
		Me.mnuViewFileVersion.Text = "View File Version"
		'
		'mnuViewXPath
		'
		Me.mnuViewXPath.Name = "mnuViewXPath"
		Me.mnuViewXPath.Size = New System.Drawing.Size(373, 22)
		Me.mnuViewXPath.Text = "View Current XPath"
		'
		'mnuPutAllSchemaOnClipboard
		'
		Me.mnuPutAllSchemaOnClipboard.Name = "mnuPutAllSchemaOnClipboard"
		Me.mnuPutAllSchemaOnClipboard.Size = New System.Drawing.Size(373, 22)
		Me.mnuPutAllSchemaOnClipboard.Text = "Put all schema items on clipboard"
		'
		'mnuCreateDemandAnalysisSetOverview
		'
		Me.mnuCreateDemandAnalysisSetOverview.Name = "mnuCreateDemandAnalysisSetOverview"
		Me.mnuCreateDemandAnalysisSetOverview.Size = New System.Drawing.Size(373, 22)
		Me.mnuCreateDemandAnalysisSetOverview.Text = "Show which schema items are per Analysis/Demand Sets"
		'
		'mnuCreateAdvancedModeOverview
		'
		Me.mnuCreateAdvancedModeOverview.Name = "mnuCreateAdvancedModeOverview"
		Me.mnuCreateAdvancedModeOverview.Size = New System.Drawing.Size(373, 22)
		Me.mnuCreateAdvancedModeOverview.Text = "Show which schema items are in Advanced Mode"
		'
		'mnuShowChangedItems
		'
		Me.mnuShowChangedItems.Name = "mnuShowChangedItems"
		Me.mnuShowChangedItems.Size = New System.Drawing.Size(373, 22)
		Me.mnuShowChangedItems.Text = "Show DataFile Changes"
		'
		'ToolStripSeparator25
		'
		Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
		Me.ToolStripSeparator25.Size = New System.Drawing.Size(370, 6)
		'
		'mnuCheckGUICulture
		'
		Me.mnuCheckGUICulture.Name = "mnuCheckGUICulture"
		Me.mnuCheckGUICulture.Size = New System.Drawing.Size(373, 22)
		Me.mnuCheckGUICulture.Text = "Check UI Culture"
		'
		'mnuChangeGUICulture
		'
		Me.mnuChangeGUICulture.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGUICultureNeutral, Me.mnuGUICultureFrench})
		Me.mnuChangeGUICulture.Name = "mnuChangeGUICulture"
		Me.mnuChangeGUICulture.Size = New System.Drawing.Size(373, 22)
		Me.mnuChangeGUICulture.Text = "Change UI Culture"
		'
		'mnuGUICultureNeutral
		'
		Me.mnuGUICultureNeutral.Name = "mnuGUICultureNeutral"
		Me.mnuGUICultureNeutral.Size = New System.Drawing.Size(113, 22)
		Me.mnuGUICultureNeutral.Text = "Neutral"
		'
		'mnuGUICultureFrench
		'
		Me.mnuGUICultureFrench.Name = "mnuGUICultureFrench"
		Me.mnuGUICultureFrench.Size = New System.Drawing.Size(113, 22)
		Me.mnuGUICultureFrench.Text = "French"
		'
		'ToolStripMenuItem7
		'
		Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
		Me.ToolStripMenuItem7.Size = New System.Drawing.Size(370, 6)
		'
		'mnuDebugListFilesWithErrors
		'
		Me.mnuDebugListFilesWithErrors.Name = "mnuDebugListFilesWithErrors"
		Me.mnuDebugListFilesWithErrors.Size = New System.Drawing.Size(373, 22)
		Me.mnuDebugListFilesWithErrors.Text = "Load all files in folder and report ones with errors"
		'
		'mnuRunHIDDEN
		'
		Me.mnuRunHIDDEN.Name = "mnuRunHIDDEN"
		Me.mnuRunHIDDEN.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.mnuRunHIDDEN.Size = New System.Drawing.Size(83, 20)
		Me.mnuRunHIDDEN.Text = "RunHIDDEN"
		Me.mnuRunHIDDEN.Visible = False
		'
		'ToolStripSeparator4
		'
		Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
		Me.ToolStripSeparator4.Size = New System.Drawing.Size(179, 6)
		'
		'toolstripMain
		'
		Me.toolstripMain.Dock = System.Windows.Forms.DockStyle.None
		Me.toolstripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.toolstripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdNew, Me.cmdOpen, Me.cmdSave, Me.cmdSep1, Me.cmdCopy, Me.cmdPaste, Me.cmdSep2, Me.cmdPrint, Me.cmdPrintPreview, Me.cmdSep3, Me.cmdUndo, Me.cmdStoreUndoPoint, Me.cmdRedo, Me.cmdSep4, Me.cmdDataOutline, Me.cmdDataEditor, Me.cmdDataGrid, Me.cmdTaskList, Me.cmdWindowManager, Me.ToolStripSeparator14, Me.cmdPrev, Me.cmdNext, Me.cmdUp, Me.cmdDown, Me.cmdSep6, Me.cmdAutorun, Me.cmdReport, Me.cmdSep8, Me.cmdGenerateReport, Me.cmdXyGraph, Me.ToolStripSeparator5, Me.cmdGlossary, Me.cmdHelp, Me.cmdAuditTrail})
		Me.toolstripMain.Location = New System.Drawing.Point(51, 188)
		Me.toolstripMain.Name = "toolstripMain"
		Me.toolstripMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
		Me.toolstripMain.Size = New System.Drawing.Size(962, 34)
		Me.toolstripMain.TabIndex = 6
		Me.toolstripMain.Text = "ToolStrip"
		'
		'cmdNew
		'
		Me.cmdNew.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNew.Image = CType(componentResourceManager.GetObject("cmdNew.Image"), System.Drawing.Image)
		Me.cmdNew.ImageTransparentColor = System.Drawing.SystemColors.GradientInactiveCaption
		Me.cmdNew.Name = "cmdNew"
		Me.cmdNew.Size = New System.Drawing.Size(29, 31)
		Me.cmdNew.Text = "New"
		Me.cmdNew.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdOpen
		'
		Me.cmdOpen.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdOpen.Image = CType(componentResourceManager.GetObject("cmdOpen.Image"), System.Drawing.Image)
		Me.cmdOpen.ImageTransparentColor = System.Drawing.Color.Black
		Me.cmdOpen.Name = "cmdOpen"
		Me.cmdOpen.Size = New System.Drawing.Size(32, 31)
		Me.cmdOpen.Text = "Open"
		Me.cmdOpen.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdSave
		'
		Me.cmdSave.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSave.Image = CType(componentResourceManager.GetObject("cmdSave.Image"), System.Drawing.Image)
		Me.cmdSave.ImageTransparentColor = System.Drawing.Color.Black
		Me.cmdSave.Name = "cmdSave"
		Me.cmdSave.Size = New System.Drawing.Size(31, 31)
		Me.cmdSave.Text = "Save"
		Me.cmdSave.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdSep1
		'
		Me.cmdSep1.Name = "cmdSep1"
		Me.cmdSep1.Size = New System.Drawing.Size(6, 34)
		'
		'cmdCopy
		'
		Me.cmdCopy.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdCopy.Image = CType(componentResourceManager.GetObject("cmdCopy.Image"), System.Drawing.Image)
		Me.cmdCopy.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdCopy.Name = "cmdCopy"
		Me.cmdCopy.Size = New System.Drawing.Size(32, 31)
		Me.cmdCopy.Text = "Copy"
		Me.cmdCopy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdPaste
		'
		Me.cmdPaste.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPaste.Image = CType(componentResourceManager.GetObject("cmdPaste.Image"), System.Drawing.Image)
		Me.cmdPaste.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdPaste.Name = "cmdPaste"
		Me.cmdPaste.Size = New System.Drawing.Size(32, 31)
		Me.cmdPaste.Text = "Paste"
		Me.cmdPaste.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdSep2
		'
		Me.cmdSep2.Name = "cmdSep2"
		Me.cmdSep2.Size = New System.Drawing.Size(6, 34)
		'
		'cmdPrint
		'
		Me.cmdPrint.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPrint.Image = CType(componentResourceManager.GetObject("cmdPrint.Image"), System.Drawing.Image)
		Me.cmdPrint.ImageTransparentColor = System.Drawing.Color.Black
		Me.cmdPrint.Name = "cmdPrint"
		Me.cmdPrint.Size = New System.Drawing.Size(28, 31)
		Me.cmdPrint.Text = "Print"
		Me.cmdPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdPrintPreview
		'
		Me.cmdPrintPreview.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPrintPreview.Image = CType(componentResourceManager.GetObject("cmdPrintPreview.Image"), System.Drawing.Image)
		Me.cmdPrintPreview.ImageTransparentColor = System.Drawing.Color.Black
		Me.cmdPrintPreview.Name = "cmdPrintPreview"
		Me.cmdPrintPreview.Size = New System.Drawing.Size(44, 31)
		Me.cmdPrintPreview.Text = "Preview"
		Me.cmdPrintPreview.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdSep3
		'
		Me.cmdSep3.Name = "cmdSep3"
		Me.cmdSep3.Size = New System.Drawing.Size(6, 34)
		'
		'cmdUndo
		'
		Me.cmdUndo.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdUndo.Image = CType(componentResourceManager.GetObject("cmdUndo.Image"), System.Drawing.Image)
		Me.cmdUndo.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdUndo.Name = "cmdUndo"
		Me.cmdUndo.Size = New System.Drawing.Size(43, 31)
		Me.cmdUndo.Text = "Undo"
		Me.cmdUndo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdStoreUndoPoint
		'
		Me.cmdStoreUndoPoint.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdStoreUndoPoint.Image = CType(componentResourceManager.GetObject("cmdStoreUndoPoint.Image"), System.Drawing.Image)
		Me.cmdStoreUndoPoint.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdStoreUndoPoint.Name = "cmdStoreUndoPoint"
		Me.cmdStoreUndoPoint.Size = New System.Drawing.Size(31, 31)
		Me.cmdStoreUndoPoint.Text = "Store"
		Me.cmdStoreUndoPoint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdRedo
		'
		Me.cmdRedo.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdRedo.Image = CType(componentResourceManager.GetObject("cmdRedo.Image"), System.Drawing.Image)
		Me.cmdRedo.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdRedo.Name = "cmdRedo"
		Me.cmdRedo.Size = New System.Drawing.Size(42, 31)
		Me.cmdRedo.Text = "Redo"
		Me.cmdRedo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdSep4
		'
		Me.cmdSep4.Name = "cmdSep4"
		Me.cmdSep4.Size = New System.Drawing.Size(6, 34)
		'
		'cmdDataOutline
		'
		Me.cmdDataOutline.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDataOutline.Image = CType(componentResourceManager.GetObject("cmdDataOutline.Image"), System.Drawing.Image)
		Me.cmdDataOutline.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdDataOutline.Name = "cmdDataOutline"
		Me.cmdDataOutline.Size = New System.Drawing.Size(39, 31)
		Me.cmdDataOutline.Text = "Outline"
		Me.cmdDataOutline.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdDataOutline.ToolTipText = "Show Data Outline"
		'
		'cmdDataEditor
		'
		Me.cmdDataEditor.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDataEditor.Image = CType(componentResourceManager.GetObject("cmdDataEditor.Image"), System.Drawing.Image)
		Me.cmdDataEditor.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdDataEditor.Name = "cmdDataEditor"
		Me.cmdDataEditor.Size = New System.Drawing.Size(33, 31)
		Me.cmdDataEditor.Text = "Editor"
		Me.cmdDataEditor.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdDataEditor.ToolTipText = "Left click: Show a new Data Editor" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Right click: Switch active Data Gr" &
	"id (if any) to a Data Editor"
		'
		'cmdDataGrid
		'
		Me.cmdDataGrid.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDataGrid.Image = CType(componentResourceManager.GetObject("cmdDataGrid.Image"), System.Drawing.Image)
		Me.cmdDataGrid.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdDataGrid.Name = "cmdDataGrid"
		Me.cmdDataGrid.Size = New System.Drawing.Size(38, 31)
		Me.cmdDataGrid.Text = "Grid"
		Me.cmdDataGrid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdDataGrid.ToolTipText = "Left click: Show a new Data Grid" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Right click: Switch active Da" &
	"ta Editor (if any) to a Data Grid"
		'
		'cmdTaskList
		'
		Me.cmdTaskList.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTaskList.Image = CType(componentResourceManager.GetObject("cmdTaskList.Image"), System.Drawing.Image)
		Me.cmdTaskList.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdTaskList.Name = "cmdTaskList"
		Me.cmdTaskList.Size = New System.Drawing.Size(33, 31)
		Me.cmdTaskList.Text = "Errors"
		Me.cmdTaskList.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdTaskList.ToolTipText = "Show Errors and Warnings for this file"
		'
		'cmdWindowManager
		'
		Me.cmdWindowManager.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdWindowManager.Image = CType(componentResourceManager.GetObject("cmdWindowManager.Image"), System.Drawing.Image)
		Me.cmdWindowManager.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdWindowManager.Name = "cmdWindowManager"
		Me.cmdWindowManager.Size = New System.Drawing.Size(58, 31)
		Me.cmdWindowManager.Text = "Windows"
		Me.cmdWindowManager.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'ToolStripSeparator14
		'
		Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
		Me.ToolStripSeparator14.Size = New System.Drawing.Size(6, 34)
		'
		'cmdPrev
		'
		Me.cmdPrev.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPrev.Image = CType(componentResourceManager.GetObject("cmdPrev.Image"), System.Drawing.Image)
		Me.cmdPrev.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdPrev.Name = "cmdPrev"
		Me.cmdPrev.Size = New System.Drawing.Size(29, 31)
		Me.cmdPrev.Text = "Back"
		Me.cmdPrev.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdPrev.ToolTipText = "Go back to previous item"
		'
		'cmdNext
		'
		Me.cmdNext.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdNext.Image = CType(componentResourceManager.GetObject("cmdNext.Image"), System.Drawing.Image)
		Me.cmdNext.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdNext.Name = "cmdNext"
		Me.cmdNext.Size = New System.Drawing.Size(48, 31)
		Me.cmdNext.Text = "Forwards"
		Me.cmdNext.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdNext.ToolTipText = "Go forwards to next item"
		'
		'cmdUp
		'
		Me.cmdUp.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdUp.Image = CType(componentResourceManager.GetObject("cmdUp.Image"), System.Drawing.Image)
		Me.cmdUp.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdUp.Name = "cmdUp"
		Me.cmdUp.Size = New System.Drawing.Size(29, 31)
		Me.cmdUp.Text = "Prev"
		Me.cmdUp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdUp.ToolTipText = "Previous item in list"
		'
		'cmdDown
		'
		Me.cmdDown.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDown.Image = CType(componentResourceManager.GetObject("cmdDown.Image"), System.Drawing.Image)
		Me.cmdDown.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.cmdDown.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdDown.Name = "cmdDown"
		Me.cmdDown.Size = New System.Drawing.Size(28, 31)
		Me.cmdDown.Text = "Next"
		Me.cmdDown.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdDown.ToolTipText = "Next item in list"
		'
		'cmdSep6
		'
		Me.cmdSep6.Name = "cmdSep6"
		Me.cmdSep6.Size = New System.Drawing.Size(6, 34)
		'
		'cmdAutorun
		'
		Me.cmdAutorun.CheckOnClick = True
		Me.cmdAutorun.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAutorun.Image = CType(componentResourceManager.GetObject("cmdAutorun.Image"), System.Drawing.Image)
		Me.cmdAutorun.ImageTransparentColor = System.Drawing.Color.Silver
		Me.cmdAutorun.Name = "cmdAutorun"
		Me.cmdAutorun.Size = New System.Drawing.Size(48, 31)
		Me.cmdAutorun.Text = "Auto Run"
		Me.cmdAutorun.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdAutorun.ToolTipText = "Toggle Auto Run mode"
		'
		'cmdReport
		'
		Me.cmdReport.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdReport.Image = CType(componentResourceManager.GetObject("cmdReport.Image"), System.Drawing.Image)
		Me.cmdReport.ImageTransparentColor = System.Drawing.Color.Silver
		Me.cmdReport.Name = "cmdReport"
		Me.cmdReport.Size = New System.Drawing.Size(36, 31)
		Me.cmdReport.Text = "Report"
		Me.cmdReport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdReport.Visible = False
		'
		'cmdSep8
		'
		Me.cmdSep8.Name = "cmdSep8"
		Me.cmdSep8.Size = New System.Drawing.Size(6, 34)
		'
		'cmdGenerateReport
		'
		Me.cmdGenerateReport.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdGenerateReport.Image = CType(componentResourceManager.GetObject("cmdGenerateReport.Image"), System.Drawing.Image)
		Me.cmdGenerateReport.ImageTransparentColor = System.Drawing.Color.Silver
		Me.cmdGenerateReport.Name = "cmdGenerateReport"
		Me.cmdGenerateReport.Size = New System.Drawing.Size(36, 31)
		Me.cmdGenerateReport.Text = "Report"
		Me.cmdGenerateReport.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'cmdXyGraph
		'
		Me.cmdXyGraph.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdXyGraph.Image = FrameworkGui.Resources.pic_xy_graph
		Me.cmdXyGraph.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdXyGraph.Name = "cmdXyGraph"
		Me.cmdXyGraph.Size = New System.Drawing.Size(23, 31)
		Me.cmdXyGraph.Text = "X-Y"
		Me.cmdXyGraph.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'ToolStripSeparator5
		'
		Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
		Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 34)
		'
		'cmdGlossary
		'
		Me.cmdGlossary.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdGlossary.Image = FrameworkGui.Resources.books
		Me.cmdGlossary.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdGlossary.Name = "cmdGlossary"
		Me.cmdGlossary.Size = New System.Drawing.Size(45, 31)
		Me.cmdGlossary.Text = "Glossary"
		Me.cmdGlossary.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdGlossary.ToolTipText = "Glossary"
		'
		'cmdHelp
		'
		Me.cmdHelp.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdHelp.Image = FrameworkGui.Resources.pic_question_mark_shadow
		Me.cmdHelp.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdHelp.Name = "cmdHelp"
		Me.cmdHelp.Size = New System.Drawing.Size(28, 31)
		Me.cmdHelp.Text = "Help"
		Me.cmdHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		Me.cmdHelp.ToolTipText = "User Guide"
		'
		'cmdAuditTrail
		'
		Me.cmdAuditTrail.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAuditTrail.Image = FrameworkGui.Resources.EditInfo
		Me.cmdAuditTrail.ImageTransparentColor = System.Drawing.Color.Magenta
		Me.cmdAuditTrail.Name = "cmdAuditTrail"
		Me.cmdAuditTrail.Size = New System.Drawing.Size(52, 31)
		Me.cmdAuditTrail.Text = "Audit Trail"
		Me.cmdAuditTrail.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
		'
		'statusBar
		'
		Me.statusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabelA, Me.statusProgressBar, Me.statusLabelUpdate, Me.ToolStripStatusLabel1, Me.statusLabelNews, Me.statusLabelRightA, Me.statusLabelRightB})
		Me.statusBar.Location = New System.Drawing.Point(0, 690)
		Me.statusBar.Name = "statusBar"
		Me.statusBar.Size = New System.Drawing.Size(942, 25)
		Me.statusBar.TabIndex = 7
		Me.statusBar.Text = "StatusStrip"
		'
		'statusLabelA
		'
		Me.statusLabelA.AutoSize = False
		Me.statusLabelA.BackColor = System.Drawing.Color.Transparent
		Me.statusLabelA.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.statusLabelA.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
		Me.statusLabelA.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
		Me.statusLabelA.ImageTransparentColor = System.Drawing.Color.White
		Me.statusLabelA.Name = "statusLabelA"
		Me.statusLabelA.Size = New System.Drawing.Size(450, 20)
		Me.statusLabelA.Text = "Status"
		Me.statusLabelA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'statusProgressBar
		'
		Me.statusProgressBar.Name = "statusProgressBar"
		Me.statusProgressBar.Size = New System.Drawing.Size(100, 19)
		Me.statusProgressBar.Visible = False
		'
		'statusLabelUpdate
		'
		Me.statusLabelUpdate.BackColor = System.Drawing.Color.Transparent
		Me.statusLabelUpdate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.statusLabelUpdate.IsLink = True
		Me.statusLabelUpdate.Name = "statusLabelUpdate"
		Me.statusLabelUpdate.Size = New System.Drawing.Size(146, 20)
		Me.statusLabelUpdate.Text = "No Update Info Available"
		'
		'ToolStripStatusLabel1
		'
		Me.ToolStripStatusLabel1.BackColor = System.Drawing.Color.Transparent
		Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
		Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(16, 20)
		Me.ToolStripStatusLabel1.Text = "   "
		'
		'statusLabelNews
		'
		Me.statusLabelNews.BackColor = System.Drawing.Color.Transparent
		Me.statusLabelNews.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.statusLabelNews.IsLink = True
		Me.statusLabelNews.Name = "statusLabelNews"
		Me.statusLabelNews.Size = New System.Drawing.Size(108, 20)
		Me.statusLabelNews.Text = "No News Available"
		'
		'statusLabelRightA
		'
		Me.statusLabelRightA.BackColor = System.Drawing.Color.Transparent
		Me.statusLabelRightA.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.statusLabelRightA.Name = "statusLabelRightA"
		Me.statusLabelRightA.Size = New System.Drawing.Size(153, 20)
		Me.statusLabelRightA.Spring = True
		Me.statusLabelRightA.Text = "Status A"
		Me.statusLabelRightA.TextAlign = System.Drawing.ContentAlignment.MiddleRight
		Me.statusLabelRightA.Visible = False
		'
		'statusLabelRightB
		'
		Me.statusLabelRightB.BackColor = System.Drawing.Color.Transparent
		Me.statusLabelRightB.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
		Me.statusLabelRightB.Name = "statusLabelRightB"
		Me.statusLabelRightB.Size = New System.Drawing.Size(54, 20)
		Me.statusLabelRightB.Text = "Status B"
		Me.statusLabelRightB.Visible = False
		'
		'ToolTipFancy
		'
		Me.ToolTipFancy.IsBalloon = True
		Me.ToolTipFancy.ToolTipTitle = "Main form"
		'
		'NumericalToolStripMenuItem
		'
		Me.NumericalToolStripMenuItem.Checked = True
		Me.NumericalToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
		Me.NumericalToolStripMenuItem.Name = "NumericalToolStripMenuItem"
		Me.NumericalToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
		Me.NumericalToolStripMenuItem.Text = "Numerical"
		'
		'AlphabeticalToolStripMenuItem
		'
		Me.AlphabeticalToolStripMenuItem.Name = "AlphabeticalToolStripMenuItem"
		Me.AlphabeticalToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
		Me.AlphabeticalToolStripMenuItem.Text = "Alphabetical"
		'
		'ToolStripSeparator6
		'
		Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
		Me.ToolStripSeparator6.Size = New System.Drawing.Size(140, 6)
		'
		'LinksToolStripMenuItem1
		'
		Me.LinksToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BySharedLinkToolStripMenuItem, Me.BySignalsNodeToolStripMenuItem})
		Me.LinksToolStripMenuItem1.Name = "LinksToolStripMenuItem1"
		Me.LinksToolStripMenuItem1.Size = New System.Drawing.Size(143, 22)
		Me.LinksToolStripMenuItem1.Text = "Links"
		'
		'BySharedLinkToolStripMenuItem
		'
		Me.BySharedLinkToolStripMenuItem.Name = "BySharedLinkToolStripMenuItem"
		Me.BySharedLinkToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
		Me.BySharedLinkToolStripMenuItem.Text = "By Shared Link"
		'
		'BySignalsNodeToolStripMenuItem
		'
		Me.BySignalsNodeToolStripMenuItem.Name = "BySignalsNodeToolStripMenuItem"
		Me.BySignalsNodeToolStripMenuItem.Size = New System.Drawing.Size(183, 22)
		Me.BySignalsNodeToolStripMenuItem.Text = "By Controller Stream"
		'
		'SourcesToolStripMenuItem1
		'
		Me.SourcesToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ByParentLinkToolStripMenuItem})
		Me.SourcesToolStripMenuItem1.Name = "SourcesToolStripMenuItem1"
		Me.SourcesToolStripMenuItem1.Size = New System.Drawing.Size(143, 22)
		Me.SourcesToolStripMenuItem1.Text = "Sources"
		'
		'ByParentLinkToolStripMenuItem
		'
		Me.ByParentLinkToolStripMenuItem.Name = "ByParentLinkToolStripMenuItem"
		Me.ByParentLinkToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
		Me.ByParentLinkToolStripMenuItem.Text = "By Parent Link"
		'
		'pnlAnalysisSets
		'
		Me.pnlAnalysisSets.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.pnlAnalysisSets.Controls.Add(Me.TableLayoutPanelAnalysisSets)
		Me.pnlAnalysisSets.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlAnalysisSets.Location = New System.Drawing.Point(0, 55)
		Me.pnlAnalysisSets.Margin = New System.Windows.Forms.Padding(0)
		Me.pnlAnalysisSets.Name = "pnlAnalysisSets"
		Me.pnlAnalysisSets.Size = New System.Drawing.Size(942, 25)
		Me.pnlAnalysisSets.TabIndex = 15
		Me.pnlAnalysisSets.Text = "toolstrip_analysissets"
		'
		'TableLayoutPanelAnalysisSets
		'
		Me.TableLayoutPanelAnalysisSets.BackColor = System.Drawing.SystemColors.ButtonFace
		Me.TableLayoutPanelAnalysisSets.ColumnCount = 7
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.14621!))
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 44.14621!))
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 11.70758!))
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 28.0!))
		Me.TableLayoutPanelAnalysisSets.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 323.0!))
		Me.TableLayoutPanelAnalysisSets.Controls.Add(Me.cmdAnalysisSet, 0, 0)
		Me.TableLayoutPanelAnalysisSets.Controls.Add(Me.ctlTimeSegments, 6, 0)
		Me.TableLayoutPanelAnalysisSets.Controls.Add(Me.ctlDemandSets, 3, 0)
		Me.TableLayoutPanelAnalysisSets.Controls.Add(Me.ctlAnalysisSets, 1, 0)
		Me.TableLayoutPanelAnalysisSets.Controls.Add(Me.cmdDemandSet, 2, 0)
		Me.TableLayoutPanelAnalysisSets.Controls.Add(Me.cmdTimeSegment, 5, 0)
		Me.TableLayoutPanelAnalysisSets.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.TableLayoutPanelAnalysisSets.Location = New System.Drawing.Point(0, 0)
		Me.TableLayoutPanelAnalysisSets.Name = "TableLayoutPanelAnalysisSets"
		Me.TableLayoutPanelAnalysisSets.RowCount = 1
		Me.TableLayoutPanelAnalysisSets.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanelAnalysisSets.Size = New System.Drawing.Size(942, 25)
		Me.TableLayoutPanelAnalysisSets.TabIndex = 6
		'
		'cmdAnalysisSet
		'
		Me.cmdAnalysisSet.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cmdAnalysisSet.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdAnalysisSet.Image = FrameworkGui.Resources.pic_Analysis_Sets
		Me.cmdAnalysisSet.Location = New System.Drawing.Point(1, 1)
		Me.cmdAnalysisSet.Margin = New System.Windows.Forms.Padding(1)
		Me.cmdAnalysisSet.Name = "cmdAnalysisSet"
		Me.cmdAnalysisSet.Size = New System.Drawing.Size(26, 23)
		Me.cmdAnalysisSet.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.cmdAnalysisSet.TabIndex = 0
		Me.cmdAnalysisSet.TabStop = False
		Me.ToolTipDull.SetToolTip(Me.cmdAnalysisSet, "Show properties of current Analysis Set; right-click for options")
		'
		'ctlTimeSegments
		'
		Me.ctlTimeSegments.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.ctlTimeSegments.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ctlTimeSegments.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.ctlTimeSegments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ctlTimeSegments.DropDownWidth = 150
		Me.ctlTimeSegments.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ctlTimeSegments.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ctlTimeSegments.ItemHeight = 17
		Me.ctlTimeSegments.Location = New System.Drawing.Point(617, 0)
		Me.ctlTimeSegments.Margin = New System.Windows.Forms.Padding(0)
		Me.ctlTimeSegments.MaxDropDownItems = 30
		Me.ctlTimeSegments.Name = "ctlTimeSegments"
		Me.ctlTimeSegments.Size = New System.Drawing.Size(325, 23)
		Me.ctlTimeSegments.TabIndex = 4
		Me.ToolTipDull.SetToolTip(Me.ctlTimeSegments, "The currently active Time Segment for results")
		Me.ctlTimeSegments.UseColourForDropDown = False
		'
		'ctlDemandSets
		'
		Me.ctlDemandSets.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.ctlDemandSets.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ctlDemandSets.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.ctlDemandSets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ctlDemandSets.DropDownWidth = 150
		Me.ctlDemandSets.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ctlDemandSets.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ctlDemandSets.ItemHeight = 17
		Me.ctlDemandSets.Location = New System.Drawing.Point(298, 0)
		Me.ctlDemandSets.Margin = New System.Windows.Forms.Padding(0)
		Me.ctlDemandSets.MaxDropDownItems = 20
		Me.ctlDemandSets.Name = "ctlDemandSets"
		Me.ctlDemandSets.Size = New System.Drawing.Size(230, 23)
		Me.ctlDemandSets.TabIndex = 3
		Me.ToolTipDull.SetToolTip(Me.ctlDemandSets, "The currently active Demand Set (stores traffic demand for different times of day " &
        "etc)")
		Me.ctlDemandSets.UseColourForDropDown = False
		'
		'ctlAnalysisSets
		'
		Me.ctlAnalysisSets.BackColor = System.Drawing.SystemColors.ControlLightLight
		Me.ctlAnalysisSets.Dock = System.Windows.Forms.DockStyle.Fill
		Me.ctlAnalysisSets.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.ctlAnalysisSets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ctlAnalysisSets.DropDownWidth = 150
		Me.ctlAnalysisSets.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.ctlAnalysisSets.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.ctlAnalysisSets.ItemHeight = 17
		Me.ctlAnalysisSets.Location = New System.Drawing.Point(28, 0)
		Me.ctlAnalysisSets.Margin = New System.Windows.Forms.Padding(0)
		Me.ctlAnalysisSets.MaxDropDownItems = 20
		Me.ctlAnalysisSets.Name = "ctlAnalysisSets"
		Me.ctlAnalysisSets.Size = New System.Drawing.Size(230, 23)
		Me.ctlAnalysisSets.TabIndex = 1
		Me.ToolTipDull.SetToolTip(Me.ctlAnalysisSets, "The currently active Analysis Set  (used for different geometric layout options et" &
        "c)")
		Me.ctlAnalysisSets.UseColourForDropDown = False
		'
		'cmdDemandSet
		'
		Me.cmdDemandSet.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cmdDemandSet.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDemandSet.Image = FrameworkGui.Resources.pic_Demand_Sets
		Me.cmdDemandSet.Location = New System.Drawing.Point(273, 1)
		Me.cmdDemandSet.Margin = New System.Windows.Forms.Padding(15, 1, 1, 1)
		Me.cmdDemandSet.Name = "cmdDemandSet"
		Me.cmdDemandSet.Size = New System.Drawing.Size(24, 23)
		Me.cmdDemandSet.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.cmdDemandSet.TabIndex = 2
		Me.cmdDemandSet.TabStop = False
		Me.ToolTipDull.SetToolTip(Me.cmdDemandSet, "Show properties of current Demand Set; right-click for options")
		'
		'cmdTimeSegment
		'
		Me.cmdTimeSegment.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cmdTimeSegment.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdTimeSegment.Image = FrameworkGui.Resources.pic_clock
		Me.cmdTimeSegment.Location = New System.Drawing.Point(590, 1)
		Me.cmdTimeSegment.Margin = New System.Windows.Forms.Padding(1)
		Me.cmdTimeSegment.Name = "cmdTimeSegment"
		Me.cmdTimeSegment.Size = New System.Drawing.Size(26, 23)
		Me.cmdTimeSegment.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
		Me.cmdTimeSegment.TabIndex = 5
		Me.cmdTimeSegment.TabStop = False
		Me.ToolTipDull.SetToolTip(Me.cmdTimeSegment, "Show to timings section of Data Outline")
		'
		'ToolStripLabel2
		'
		Me.ToolStripLabel2.Name = "ToolStripLabel2"
		Me.ToolStripLabel2.Size = New System.Drawing.Size(16, 22)
		Me.ToolStripLabel2.Text = "   "
		'
		'ToolStripLabel1
		'
		Me.ToolStripLabel1.Name = "ToolStripLabel1"
		Me.ToolStripLabel1.Size = New System.Drawing.Size(16, 22)
		Me.ToolStripLabel1.Text = "   "
		'
		'Button1
		'
		Me.Button1.Location = New System.Drawing.Point(0, 0)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(1, 1)
		Me.Button1.TabIndex = 20
		Me.Button1.Text = "Button1"
		Me.Button1.UseVisualStyleBackColor = True
		'
		'ToolStripContainer1
		'
		Me.ToolStripContainer1.BottomToolStripPanelVisible = False
		'
		'ToolStripContainer1.ContentPanel
		'
		Me.ToolStripContainer1.ContentPanel.BackColor = System.Drawing.SystemColors.ControlLight
		Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.pnlAnalysisSets)
		Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(942, 80)
		Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Top
		Me.ToolStripContainer1.LeftToolStripPanelVisible = False
		Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
		Me.ToolStripContainer1.Name = "ToolStripContainer1"
		Me.ToolStripContainer1.RightToolStripPanelVisible = False
		Me.ToolStripContainer1.Size = New System.Drawing.Size(942, 80)
		Me.ToolStripContainer1.TabIndex = 28
		Me.ToolStripContainer1.Text = "ToolStripContainer1"
		Me.ToolStripContainer1.TopToolStripPanelVisible = False
		'
		'ctxAnalysisSet
		'
		Me.ctxAnalysisSet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddAnalysisSet, Me.mnuCopyAnalysisSet, Me.mnuDeleteAnalysisSet, Me.ToolStripSeparator29, Me.mnuPropertiesAnalysisSet})
		Me.ctxAnalysisSet.Name = "ctxAnalysisSet"
		Me.ctxAnalysisSet.Size = New System.Drawing.Size(196, 98)
		'
		'mnuAddAnalysisSet
		'
		Me.mnuAddAnalysisSet.Name = "mnuAddAnalysisSet"
		Me.mnuAddAnalysisSet.Size = New System.Drawing.Size(195, 22)
		Me.mnuAddAnalysisSet.Text = "Add a new Analysis Set"
		'
		'mnuCopyAnalysisSet
		'
		Me.mnuCopyAnalysisSet.Name = "mnuCopyAnalysisSet"
		Me.mnuCopyAnalysisSet.Size = New System.Drawing.Size(195, 22)
		Me.mnuCopyAnalysisSet.Text = "(copy set)"
		'
		'mnuDeleteAnalysisSet
		'
		Me.mnuDeleteAnalysisSet.Name = "mnuDeleteAnalysisSet"
		Me.mnuDeleteAnalysisSet.Size = New System.Drawing.Size(195, 22)
		Me.mnuDeleteAnalysisSet.Text = "(delete set)"
		'
		'ToolStripSeparator29
		'
		Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
		Me.ToolStripSeparator29.Size = New System.Drawing.Size(192, 6)
		'
		'mnuPropertiesAnalysisSet
		'
		Me.mnuPropertiesAnalysisSet.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mnuPropertiesAnalysisSet.Name = "mnuPropertiesAnalysisSet"
		Me.mnuPropertiesAnalysisSet.Size = New System.Drawing.Size(195, 22)
		Me.mnuPropertiesAnalysisSet.Text = "Properties"
		'
		'ctxDemandSet
		'
		Me.ctxDemandSet.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddDemandSet, Me.mnuCopyDemandSet, Me.mnuDeleteDemandSet, Me.ToolStripSeparator26, Me.mnuPropertiesDemandSet})
		Me.ctxDemandSet.Name = "ctxAnalysisSet"
		Me.ctxDemandSet.Size = New System.Drawing.Size(198, 98)
		'
		'mnuAddDemandSet
		'
		Me.mnuAddDemandSet.Name = "mnuAddDemandSet"
		Me.mnuAddDemandSet.Size = New System.Drawing.Size(197, 22)
		Me.mnuAddDemandSet.Text = "Add a new Demand Set"
		'
		'mnuCopyDemandSet
		'
		Me.mnuCopyDemandSet.Name = "mnuCopyDemandSet"
		Me.mnuCopyDemandSet.Size = New System.Drawing.Size(197, 22)
		Me.mnuCopyDemandSet.Text = "(copy set)"
		'
		'mnuDeleteDemandSet
		'
		Me.mnuDeleteDemandSet.Name = "mnuDeleteDemandSet"
		Me.mnuDeleteDemandSet.Size = New System.Drawing.Size(197, 22)
		Me.mnuDeleteDemandSet.Text = "(delete set)"
		'
		'ToolStripSeparator26
		'
		Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
		Me.ToolStripSeparator26.Size = New System.Drawing.Size(194, 6)
		'
		'mnuPropertiesDemandSet
		'
		Me.mnuPropertiesDemandSet.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.mnuPropertiesDemandSet.Name = "mnuPropertiesDemandSet"
		Me.mnuPropertiesDemandSet.Size = New System.Drawing.Size(197, 22)
		Me.mnuPropertiesDemandSet.Text = "Properties"
		'
		'FileListControl1
		'
		Me.FileListControl1.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.FileListControl1.Location = New System.Drawing.Point(0, 656)
		Me.FileListControl1.Name = "FileListControl1"
		Me.FileListControl1.Size = New System.Drawing.Size(942, 34)
		Me.FileListControl1.TabIndex = 24
		Me.FileListControl1.Visible = False
		'
		'mnuCopySignals
		'
		Me.mnuCopySignals.Name = "mnuCopySignals"
		Me.mnuCopySignals.Size = New System.Drawing.Size(324, 22)
		Me.mnuCopySignals.Text = "Copy signals"
		'
		'mnuPasteSignals
		'
		Me.mnuPasteSignals.Name = "mnuPasteSignals"
		Me.mnuPasteSignals.Size = New System.Drawing.Size(324, 22)
		Me.mnuPasteSignals.Text = "Paste signals"
		'
		'ToolStripSeparator9
		'
		Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
		Me.ToolStripSeparator9.Size = New System.Drawing.Size(312, 6)
		'
		'frmMain
		'
		Me.AllowDrop = True
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.ActiveBorder
		Me.ClientSize = New System.Drawing.Size(942, 715)
		Me.Controls.Add(Me.ToolStripContainer1)
		Me.Controls.Add(Me.FileListControl1)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.toolstripMain)
		Me.Controls.Add(Me.MainMenu)
		Me.Controls.Add(Me.statusBar)
		Me.DoubleBuffered = True
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(componentResourceManager.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.IsMdiContainer = True
		Me.MainMenuStrip = Me.MainMenu
		Me.Name = "frmMain"
		Me.Text = "TRANSYT 13"
		Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
		Me.MainMenu.ResumeLayout(False)
		Me.MainMenu.PerformLayout()
		Me.toolstripMain.ResumeLayout(False)
		Me.toolstripMain.PerformLayout()
		Me.statusBar.ResumeLayout(False)
		Me.statusBar.PerformLayout()
		Me.pnlAnalysisSets.ResumeLayout(False)
		Me.TableLayoutPanelAnalysisSets.ResumeLayout(False)
		CType(Me.cmdAnalysisSet, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cmdDemandSet, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cmdTimeSegment, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
		Me.ToolStripContainer1.ResumeLayout(False)
		Me.ToolStripContainer1.PerformLayout()
		Me.ctxAnalysisSet.ResumeLayout(False)
		Me.ctxDemandSet.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region

End Class
End Namespace
