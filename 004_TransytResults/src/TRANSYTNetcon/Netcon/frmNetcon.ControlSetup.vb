' Builds the network diagram window's controls in one method of the frmNetcon partial class. These
' are a top toolbar of view and display options, a bottom toolbar of Add a new... and
' Manipulate... buttons, and eighteen right-click menus. Each item is a field of the form. Lookups
' by Name string follow the Names set here, and these do not always match the field names. The
' menus belong to the shared _components container, and images come either from the form's
' resource file or from ProjectResources.ResourceAssets. No event handlers are attached; the
' method only sets each item's starting text, image, tick, visibility and place.
Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    ''' <summary>
    ''' Builds the diagram window's two toolbars, their drop-downs and the right-click menus in
    ''' three passes: create every item, set each one's properties, then resume layout.
    ''' DebuggerStepThrough makes the debugger step over this method, but breakpoints set inside it
    ''' still stop.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeControls()
        ' The container must exist before any ContextMenuStrip below is constructed with it. All
        ' the menu constructors take Me._components.
        Me._components = New System.ComponentModel.Container()
        ' Images fetched through resources.GetObject use keys such as "cmdSelectModeR.Image" from
        ' this form's resource file. Renaming an item without renaming its key makes GetObject
        ' return Nothing, and the item then shows no image.
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNetcon))
        ' Every item is created before any property or AddRange call, so the AddRange arrays below
        ' never hold an item that has not been constructed yet.
        Me.tspTRANSYT1 = New System.Windows.Forms.ToolStrip()
        ' A split button has two click targets: its face raises ButtonClick, and its arrow opens
        ' DropDownItems and raises DropDownItemClicked. cmdSelectModeR is the only split button
        ' created here. Every other top-strip item with a list is a ToolStripDropDownButton, whose
        ' whole face opens the list. Changing this item's type therefore changes which event a
        ' click on its face produces.
        Me.cmdSelectModeR = New System.Windows.Forms.ToolStripSplitButton()
        ' cmdViewModes is the drop-down captioned View. Its list is filled by an AddRange further
        ' down. It holds the (fit), (zoom), (zoomrect) and (pan) entries, then (printzone), (Hide
        ' toolbars), Always centre on current data item, (Available Views) and (Store View), split
        ' into groups by four separators.
        Me.cmdViewModes = New System.Windows.Forms.ToolStripDropDownButton()
        ' The drop-down entries are ToolStripMenuItems. An entry that has its own DropDownItems
        ' draws a submenu arrow and opens that list on hover; an entry with none raises Click when
        ' chosen. Both kinds start with an empty caption until Text is assigned in the
        ' configuration pass below.
        Me.cmdFitToScreenR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdZoomModeR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdZoomModeRectR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdPanModeR = New System.Windows.Forms.ToolStripMenuItem()
        ' Each separator is its own ToolStripSeparator field, so one separator can be shown or
        ' hidden without touching its neighbours. The separators that start hidden in the context
        ' menus below depend on this.
        Me.ToolStripSeparator50 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdPrintZoneR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator83 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHideToolbarsR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator57 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdFollowDataOutline = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator59 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuViewsR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStoreViewR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScreenModeSeparator = New System.Windows.Forms.ToolStripSeparator()
        ' Despite its field name, cmdArrows is the drop-down captioned Show. In order, it holds
        ' Grid and Scale, the stopline, bend and connector toggles, (key), (compass) and (floating
        ' info), and then the four cone and box entries.
        Me.cmdArrows = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdToggleGridR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdScale = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator52 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdToggleStopLine = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdToggleBends = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdToggleConnectors = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdToggleConnectorBends = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdToggleConnectorView = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator38 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShowKeyR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNorthIndicatorR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFloatingInfoR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator56 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator54 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdTrafficCones = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSignalsCones = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSignalsBoxes = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdFlowCones = New System.Windows.Forms.ToolStripMenuItem()
        ' cmdSignalStates, captioned Signals, groups the choices of where signal states are drawn.
        ' First come links and streams, stoplines and connectors; then phases and controller
        ' streams; last is the effective greens entry, which starts hidden. Two separators divide
        ' the three groups.
        Me.cmdSignalStates = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdLinkSignalStates = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdStoplineSignalStates = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdConnectorSignalStates = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator45 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdPhaseSignalStates = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdControllerSignalStates = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator58 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdEffectiveGreens = New System.Windows.Forms.ToolStripMenuItem()
        ' cmdFading is the drop-down captioned Filter. Its entries pick the Normal, Bus, Tram or
        ' Pedestrian network, each with its own tick. The list ends with a Reset entry below
        ' ToolStripSeparator53.
        Me.cmdFading = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdHighCars = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdHighBus = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdHighTram = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdHighPed = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator53 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdHighNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdTexts = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdBackgroundsR = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripSeparator80 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdDataOverlays = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdLocalMatrixDemand = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator87 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdFlowOverlays = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator82 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdLinkLengthToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator39 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdMMQQueuesToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator40 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTRAFFIC = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdUniformQueuesToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdCTMCellFlowArrows = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdCTMCellFlows = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdCTMCellOccupancy = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdCTMSources = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator41 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator42 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdNoQueuesEtc = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdQueuesTransparency = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAltCTMQueues = New System.Windows.Forms.ToolStripMenuItem()
        ' cmdAnimation, cmdToggleMinimalR, cmdOptionsR and mnuTestLinkGeneration are the top
        ' strip's four ToolStripButtons. Every other top-strip item that is not a separator is a
        ' drop-down or split button. A ToolStripButton raises Click from its whole face, and
        ' without CheckOnClick it keeps no pressed state, which is the case for cmdAnimation.
        Me.cmdAnimation = New System.Windows.Forms.ToolStripButton()
        Me.OverlaySeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdToggleMinimalR = New System.Windows.Forms.ToolStripButton()
        Me.ToggleGridSeparator = New System.Windows.Forms.ToolStripSeparator()
        ' cmd3DCamera, captioned 3D, collects the 3D switch, Show 3D models, the mouse and
        ' keyboard help entry, Fly through..., the 3D Mean Max Queue entry, four blade entries and
        ' a Reset. Five separators divide these into groups.
        Me.cmd3DCamera = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuSwitchTo3D = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShow3DModelsAppliesIn2DModeAsWell = New System.Windows.Forms.ToolStripMenuItem()
        Me.DMousekeyboardControlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuFlythroughs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShow3DMMQ = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShowTrafficBlades = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowCellFlowBlades = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowCellQueueBlades = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowCellOccupancyBlades = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDisableCellBlades = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.OptionsSeparator = New System.Windows.Forms.ToolStripSeparator()
        ' cmdOptionsR is a ToolStripButton captioned (options). mnuTestLinkGeneration after it is
        ' also a ToolStripButton despite its mnu prefix. It therefore sits on the strip itself and
        ' not inside a drop-down list.
        Me.cmdOptionsR = New System.Windows.Forms.ToolStripButton()
        Me.mnuTestLinkGeneration = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdOverlayR = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayTrafficModelBoxes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator49 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdOverlayDOS = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayUtilisedStorage = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayPRC = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayMeanDelay = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayMeanStops = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayJourneySpeed = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayOptimisationLevel = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdOverlayLevelOfService = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUnderCursor = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdUpstreams = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdDownstreams = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator51 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdNoArrows = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuManageViews = New System.Windows.Forms.ToolStripMenuItem()
        Me.EwqewewqToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EqweToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EqweToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EqwewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EqwewToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdRotateModeR = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectModeSeparator = New System.Windows.Forms.ToolStripSeparator()
        ' ToolStrip1 becomes the bottom toolbar; it is docked to the bottom of Panel1 further
        ' down. It holds the Add a new... group, from Controller Stream to Label, and the
        ' Manipulate... group of Connect, Move Lanes, Spacing and Share Links.
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        ' cmdAddSignalNode and the other bottom-strip buttons without a list are ToolStripButtons,
        ' so a click on them raises Click. cmdAddOD, cmdAddArm and cmdAddLink are drop-down
        ' buttons; their face only opens a list of variants to pick from, and the pick raises the
        ' chosen entry's Click.
        Me.cmdAddSignalNode = New System.Windows.Forms.ToolStripButton()
        Me.cmdAddOD = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdAddODMatrix = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddODLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddWideAreaMatrix = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddWideAreaLocation = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddArm = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdAddArmSignal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator71 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddArmSignalGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddArmBottleneckGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddArmGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator72 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddArmBottleneck = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddArmUnrestricted = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddLink = New System.Windows.Forms.ToolStripDropDownButton()
        Me.cmdAddLinkSignal = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator73 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddLinkSignalGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddLinkBottleneckGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddLinkGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator74 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddLinkBottleneck = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddLinkUnrestricted = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdAddPedLink = New System.Windows.Forms.ToolStripButton()
        Me.cmdAddBottleNode = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator75 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddJunction = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdAddLabelR = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.cmdConnectItems = New System.Windows.Forms.ToolStripButton()
        Me.cmdMoveLanes = New System.Windows.Forms.ToolStripButton()
        Me.cmdSharedLinks = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator44 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdExplodeView = New System.Windows.Forms.ToolStripButton()
        Me.cmdAddSignalController = New System.Windows.Forms.ToolStripButton()
        ' A ContextMenuStrip is not a child control, so the Controls collection never disposes it.
        ' Passing Me._components adds it to that container, and disposing the container disposes
        ' every context menu built this way.
        Me.ctxNode = New System.Windows.Forms.ContextMenuStrip(Me._components)
        ' The items for ctxNode are created right after the menu itself, but they join it only at
        ' the Items.AddRange call in the configuration pass. Until then each item has no owner,
        ' and setting its properties does not touch the menu.
        Me.mnuAddCopyNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.NodeMenuSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddNewNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisplayMenuSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNodeProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNode = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddCopySignalController = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteSignalController = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxSignalController = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuAddNewSignalController = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator70 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShowTimingWheel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator81 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuShowIntergreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStageSequenceDiagram = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowLinkTimings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxODMatrix = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuOdMatrixAddCopyOf = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOdMatrixDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOdMatrixAddNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator33 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOdMatrixShowFlowAllocationTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxSource = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuSegmentDeleteUpstream = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator61 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddSourceSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteSourceSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStraightenSource = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecurveSourceBends = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator60 = New System.Windows.Forms.ToolStripSeparator()
        Me.ctxLinkNode = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuDeleteBend = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxLinkSegment = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuAddCopyLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSplitLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddNewLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddLinkBend = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteSegment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStraightenLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLeftMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStraightMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRightMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLinkControlType = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkSignalised = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator78 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLinkSignalisedGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkGivewayBottleneck = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator79 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLinkBottleneck = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkUnrestricted = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkControllingPhases = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkSegmentSecondPhase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLinkProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuModelling = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkFlows = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEntrySource = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGiveWayData = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedDoubleHeaded = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxODLocation = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuOdLocationAddCopyOf = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOdLocationDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOdLocationAddNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator36 = New System.Windows.Forms.ToolStripSeparator()
        ' ctxDefaultTransyt holds the Tools submenu, (maximise), Copy, Export and the selection
        ' and collection entries. Its runtime Name is set to a shorter string further down.
        Me.ctxDefaultTransyt = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuToolsTransyt = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoToLinkToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoToTrafficStreamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoToCrossingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoToControllerStreamToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GoToScaleRulerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorBeforeAdjustLinkSpacing = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAdjustLinkSpacing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAdjustNetworkSpacing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuReCurveAllSourceBends = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStraightenAllSources = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator55 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuALignNowR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator43 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAutoArrange = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorAfterNetworkSpacing = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMaximiseR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator84 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCopyR = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportR = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssDeleteSelection = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeleteSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.tssStoreCollection = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuStoreNewCollection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddToExistingCollection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuViewR = New System.Windows.Forms.ToolStripMenuItem()
        Me.SeparatorAfterToolsTransyt = New System.Windows.Forms.ToolStripSeparator()
        ' ctxArmSegment holds entries tagged Arm, TrafficStream and Lane in a single menu. In this
        ' method the Tag strings are the only thing that marks which group an entry belongs to, so
        ' the Tag is what code must match to treat a group as a unit.
        Me.ctxArmSegment = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuAddCopyArm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteArm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddNewArm = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSplitArm = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddArmSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteArmSection = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStraightenArm = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator46 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuArmProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddCopyTrafficStream = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddNewTrafficStream = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdSeparateTrafficStream = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteTrafficStream = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuStreamLeftMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreamAheadMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreamRightMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreamAutoSetUserMovements = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTrafficStreamControlType = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrafficStreamSignalised = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator76 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTrafficStreamSignalisedGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrafficStreamGivewayBottleneck = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrafficStreamGiveway = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator77 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTrafficStreamBottleneck = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrafficStreamUnrestricted = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTrafficStreamControllingPhases = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuArmSegmentSecondPhase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator48 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddCopyLane = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddNewLane = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparateLane = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteLane = New System.Windows.Forms.ToolStripMenuItem()
        Me.StreamControlSeparator = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxTrafficStream = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ctxLane = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ctxPriorityElement = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuAddPriority = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddCopyPriority = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeletePriority = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator86 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPriorityAddToCollection = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator85 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPriorityProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxSourceBend = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuBendDeleteUpstream = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecurveSourceBends2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSourceProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeleteSourceBend = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxODConnection = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.ctxODConnectionRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxPedCrossing = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuCopyPedCrossing = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeletePedCrossing = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator62 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddnewPedCrossing = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator63 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddNewPedCrossingSegment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDeletePedCrossingSegment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStraightedPedCrossing = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator64 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedCrossingPhase = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPedCrossingSecondPhase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator65 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedCrossingProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxPedCrossingNode = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuDeletePedCrossingBendHandle = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator66 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedCrossingPavement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPedCrossingIsland = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator67 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedCrossingLookLeft = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPedCrossingLookRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPedCrossingLookLeftAndRight = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator68 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedCrossingViewCFP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPedCrossingViewQueue = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator69 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuPedCrossingSideProperties = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxPedCrossingConnector = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuDeletePedCrossingConnector = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxTimingWheel = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuHideTimingWheel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRepairTimingTimingWheel = New System.Windows.Forms.ToolStripMenuItem()
        ' Panel1 and OpenGlControl are used here but not created in this method. They must already
        ' be set when this method runs, or the first SuspendLayout throws NullReferenceException.
        Me.Panel1.SuspendLayout()
        Me.tspTRANSYT1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.ctxNode.SuspendLayout()
        Me.ctxSignalController.SuspendLayout()
        Me.ctxODMatrix.SuspendLayout()
        Me.ctxSource.SuspendLayout()
        Me.ctxLinkNode.SuspendLayout()
        Me.ctxLinkSegment.SuspendLayout()
        Me.ctxODLocation.SuspendLayout()
        Me.ctxDefaultTransyt.SuspendLayout()
        Me.ctxArmSegment.SuspendLayout()
        Me.ctxPriorityElement.SuspendLayout()
        Me.ctxSourceBend.SuspendLayout()
        Me.ctxODConnection.SuspendLayout()
        Me.ctxPedCrossing.SuspendLayout()
        Me.ctxPedCrossingNode.SuspendLayout()
        Me.ctxPedCrossingConnector.SuspendLayout()
        Me.ctxTimingWheel.SuspendLayout()
        ' Every SuspendLayout here needs a matching ResumeLayout at the end of the method. With
        ' layout held off, the hundreds of property and AddRange calls below do not each trigger a
        ' layout pass. Adding a strip or menu to one list without adding it to the other leaves
        ' that control's layout suspended.
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStrip1)
        ' Adding the two strips makes Panel1 their parent. OpenGlControl is not added here, yet
        ' SetChildIndex is called for it below, so it must already be in Panel1's Controls.
        ' Passing a control that is not in the collection makes SetChildIndex throw
        ' ArgumentException.
        Me.Panel1.Controls.Add(Me.tspTRANSYT1)
        ' Margin is the space a layout container keeps around a child. Under the default dock and
        ' anchor layout it neither moves nor shrinks Panel1, so this 4-pixel margin does not
        ' change where the panel is drawn.
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        ' Panel1's 856 width is also given to tspTRANSYT1, OpenGlControl, ToolStrip1 and the
        ' form's client area. These five widths must change together, or the strips and the
        ' drawing area stop lining up with the panel's edges.
        Me.Panel1.Size = New System.Drawing.Size(856, 566)
        ' Each SetChildIndex(…, 0) moves its control to the front of Panel1's z-order, so the last
        ' call wins. After these three calls OpenGlControl is at index 0, ToolStrip1 at 1 and
        ' tspTRANSYT1 at 2. Reordering the calls changes which control is drawn on top where they
        ' overlap, and docked controls are laid out from the highest index down.
        Me.Panel1.Controls.SetChildIndex(Me.tspTRANSYT1, 0)
        Me.Panel1.Controls.SetChildIndex(Me.ToolStrip1, 0)
        Me.Panel1.Controls.SetChildIndex(Me.OpenGlControl, 0)
        '
        'OpenGlControl
        '
        Me.OpenGlControl.Location = New System.Drawing.Point(0, 34)
        ' Margin only matters to a parent that lays its children out in a flow or a table. Here
        ' Location and Size are given directly, so the 5-pixel margin does not shrink the 856 by
        ' 487 drawing area.
        Me.OpenGlControl.Margin = New System.Windows.Forms.Padding(5)
        ' ScrollBars.Both asks for a horizontal and a vertical scroll bar. It uses the standard
        ' WinForms ScrollBars values None, Horizontal, Vertical and Both.
        Me.OpenGlControl.ScrollBars = System.Windows.Forms.ScrollBars.Both
        ' The drawing area fills the gap between the two strips. It starts at 34, the height of
        ' tspTRANSYT1, and 34 + 487 = 521, where ToolStrip1 starts; 521 + 45 = 566, Panel1's
        ' height. If either strip's height changes, these four numbers must move together or a gap
        ' or overlap appears.
        Me.OpenGlControl.Size = New System.Drawing.Size(856, 487)
        '
        'tspTRANSYT1
        '
        Me.tspTRANSYT1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        ' The order of this array is the left-to-right order on the top strip. The separators only
        ' group buttons visually, and moving an item means moving it within this array.
        Me.tspTRANSYT1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdSelectModeR, Me.cmdViewModes, Me.ScreenModeSeparator, Me.cmdArrows, Me.cmdSignalStates, Me.cmdFading, Me.cmdTexts, Me.cmdBackgroundsR, Me.ToolStripSeparator80, Me.cmdDataOverlays, Me.cmdAnimation, Me.OverlaySeparator, Me.cmdToggleMinimalR, Me.ToggleGridSeparator, Me.cmd3DCamera, Me.OptionsSeparator, Me.cmdOptionsR, Me.mnuTestLinkGeneration})
        ' No Dock is set for tspTRANSYT1, and a ToolStrip docks to the top by default, which
        ' agrees with this Location of (0, 0). The hidden grip set above removes the drag handle
        ' at the strip's left end, so the first button starts at the edge.
        Me.tspTRANSYT1.Location = New System.Drawing.Point(0, 0)
        ' This Name matches the field, so a lookup such as Controls.Find("tspTRANSYT1", True)
        ' finds the strip. Several separators and menus further down get Names that differ from
        ' their fields, and lookups by string must use those Names.
        Me.tspTRANSYT1.Name = "tspTRANSYT1"
        ' With ShowItemToolTips False, no item on this strip shows a tooltip. Any ToolTipText or
        ' AutoToolTip setting on its buttons has no visible effect.
        Me.tspTRANSYT1.ShowItemToolTips = False
        ' Top-strip buttons are 31 tall and bottom-strip buttons 42. The strip heights of 34 and
        ' 45 therefore each leave 3 pixels around the items.
        Me.tspTRANSYT1.Size = New System.Drawing.Size(856, 34)
        ' ToolStrip.TabStop is False by default, so TabIndex 5 here and 6 on the bottom strip only
        ' set a Tab order if TabStop is turned on for the strips.
        Me.tspTRANSYT1.TabIndex = 5
        ' A ToolStrip does not draw its own Text, so the caption ToolStrip1 never appears on
        ' screen. The bottom strip is given the same string.
        Me.tspTRANSYT1.Text = "ToolStrip1"
        '
        'cmdSelectModeR
        '
        Me.cmdSelectModeR.AutoToolTip = False
        ' Toolbar buttons use 6.75-point Tahoma and drop-down entries use 8.25-point. The trailing
        ' ! marks a Single literal. The last argument, 0, is the GDI character set value passed to
        ' the Font constructor.
        Me.cmdSelectModeR.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' GetObject returns an Object, and CType turns it into an Image. If the resource file held
        ' some other type under this key, the cast would throw InvalidCastException while the form
        ' is being built, and the form would not open.
        Me.cmdSelectModeR.Image = CType(resources.GetObject("cmdSelectModeR.Image"), System.Drawing.Image)
        ' Pixels of exactly Magenta in this image are drawn transparent. Items below use White or
        ' Silver instead, and then every pixel of that colour in their image vanishes.
        Me.cmdSelectModeR.ImageTransparentColor = System.Drawing.Color.Magenta
        ' Item Names are the keys a ToolStripItemCollection uses for lookups by string, such as
        ' Items("cmdSelectModeR") on the strip. Changing a Name breaks such lookups, while code
        ' that uses the field keeps working.
        Me.cmdSelectModeR.Name = "cmdSelectModeR"
        ' ToolStripItem.AutoSize is True by default and is not turned off for any item here.
        ' Layout measures each item again from its text, image and font, so the sizes written in
        ' this method are starting values that layout may replace.
        Me.cmdSelectModeR.Size = New System.Drawing.Size(55, 31)
        Me.cmdSelectModeR.Text = "(pointer)"
        ' ImageAboveText stacks the icon over the caption instead of setting them side by side.
        ' Every captioned button on both strips uses it, so captions sit in a row beneath the
        ' icons.
        Me.cmdSelectModeR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdViewModes
        '
        Me.cmdViewModes.AutoToolTip = False
        ' The order of this array sets the View drop-down order.
        Me.cmdViewModes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdFitToScreenR, Me.cmdZoomModeR, Me.cmdZoomModeRectR, Me.cmdPanModeR, Me.ToolStripSeparator50, Me.cmdPrintZoneR, Me.ToolStripSeparator83, Me.mnuHideToolbarsR, Me.ToolStripSeparator57, Me.cmdFollowDataOutline, Me.ToolStripSeparator59, Me.mnuViewsR, Me.mnuStoreViewR})
        Me.cmdViewModes.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Like most top-strip buttons, cmdViewModes treats Magenta as transparent. The transparent
        ' colour applies to this button's own image only. Each entry in its list keeps its own
        ' setting, or none.
        Me.cmdViewModes.Image = CType(resources.GetObject("cmdViewModes.Image"), System.Drawing.Image)
        Me.cmdViewModes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdViewModes.Name = "cmdViewModes"
        Me.cmdViewModes.Size = New System.Drawing.Size(40, 31)
        Me.cmdViewModes.Text = "View"
        Me.cmdViewModes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdFitToScreenR
        '
        Me.cmdFitToScreenR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' ImageScalingSize is not set on either strip, so it keeps its 16 by 16 default. Images
        ' are scaled to that size unless an item sets ImageScaling to None, as cmdExplodeView
        ' does.
        Me.cmdFitToScreenR.Image = CType(resources.GetObject("cmdFitToScreenR.Image"), System.Drawing.Image)
        Me.cmdFitToScreenR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFitToScreenR.Name = "cmdFitToScreenR"
        ' Entries in one drop-down share a width, here 241. The separators in the same drop-down
        ' are 3 pixels narrower, 238.
        Me.cmdFitToScreenR.Size = New System.Drawing.Size(241, 22)
        ' (fit) is the first View entry. No View entry sets CheckOnClick or Checked, so choosing
        ' any of them raises Click and never shows a tick unless code sets one.
        Me.cmdFitToScreenR.Text = "(fit)"
        '
        'cmdZoomModeR
        '
        Me.cmdZoomModeR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdZoomModeR.Image = CType(resources.GetObject("cmdZoomModeR.Image"), System.Drawing.Image)
        Me.cmdZoomModeR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdZoomModeR.Name = "cmdZoomModeR"
        Me.cmdZoomModeR.Size = New System.Drawing.Size(241, 22)
        Me.cmdZoomModeR.Text = "(zoom)"
        '
        'cmdZoomModeRectR
        '
        Me.cmdZoomModeRectR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdZoomModeRectR.Image = CType(resources.GetObject("cmdZoomModeRectR.Image"), System.Drawing.Image)
        Me.cmdZoomModeRectR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdZoomModeRectR.Name = "cmdZoomModeRectR"
        Me.cmdZoomModeRectR.Size = New System.Drawing.Size(241, 22)
        Me.cmdZoomModeRectR.Text = "(zoomrect)"
        '
        'cmdPanModeR
        '
        Me.cmdPanModeR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPanModeR.Image = CType(resources.GetObject("cmdPanModeR.Image"), System.Drawing.Image)
        Me.cmdPanModeR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPanModeR.Name = "cmdPanModeR"
        Me.cmdPanModeR.Size = New System.Drawing.Size(241, 22)
        Me.cmdPanModeR.Text = "(pan)"
        '
        'ToolStripSeparator50
        '
        Me.ToolStripSeparator50.Name = "ToolStripSeparator50"
        ' The separator width of 238 is 3 less than the 241-pixel item width in this drop-down.
        Me.ToolStripSeparator50.Size = New System.Drawing.Size(238, 6)
        '
        'cmdPrintZoneR
        '
        Me.cmdPrintZoneR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPrintZoneR.Image = CType(resources.GetObject("cmdPrintZoneR.Image"), System.Drawing.Image)
        Me.cmdPrintZoneR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdPrintZoneR.Name = "cmdPrintZoneR"
        Me.cmdPrintZoneR.Size = New System.Drawing.Size(241, 22)
        Me.cmdPrintZoneR.Text = "(printzone)"
        '
        'ToolStripSeparator83
        '
        Me.ToolStripSeparator83.Name = "ToolStripSeparator83"
        Me.ToolStripSeparator83.Size = New System.Drawing.Size(238, 6)
        '
        'mnuHideToolbarsR
        '
        Me.mnuHideToolbarsR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' mnuHideToolbarsR has no image and no transparent colour. Its slot in the image margin
        ' down the list's left side stays empty, while the mode entries above it show icons.
        Me.mnuHideToolbarsR.Name = "mnuHideToolbarsR"
        Me.mnuHideToolbarsR.Size = New System.Drawing.Size(241, 22)
        Me.mnuHideToolbarsR.Text = "(Hide toolbars)"
        '
        'ToolStripSeparator57
        '
        Me.ToolStripSeparator57.Name = "ToolStripSeparator57"
        Me.ToolStripSeparator57.Size = New System.Drawing.Size(238, 6)
        '
        'cmdFollowDataOutline
        '
        Me.cmdFollowDataOutline.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' This entry has no CheckOnClick, so clicking it does not tick it; its Checked state is
        ' set only from code.
        Me.cmdFollowDataOutline.Name = "cmdFollowDataOutline"
        Me.cmdFollowDataOutline.Size = New System.Drawing.Size(241, 22)
        Me.cmdFollowDataOutline.Text = "Always centre on current data item"
        '
        'ToolStripSeparator59
        '
        Me.ToolStripSeparator59.Name = "ToolStripSeparator59"
        Me.ToolStripSeparator59.Size = New System.Drawing.Size(238, 6)
        '
        'mnuViewsR
        '
        Me.mnuViewsR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuViewsR.Name = "mnuViewsR"
        ' (Available Views) and (Store View) close the View list after ToolStripSeparator59.
        ' Neither has an image or CheckOnClick, and neither has DropDownItems added here.
        Me.mnuViewsR.Size = New System.Drawing.Size(241, 22)
        Me.mnuViewsR.Text = "(Available Views)"
        '
        'mnuStoreViewR
        '
        Me.mnuStoreViewR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuStoreViewR.Name = "mnuStoreViewR"
        Me.mnuStoreViewR.Size = New System.Drawing.Size(241, 22)
        Me.mnuStoreViewR.Text = "(Store View)"
        '
        'ScreenModeSeparator
        '
        Me.ScreenModeSeparator.Name = "tss1"
        ' Vertical separators on the top strip are 6 wide and as tall as the strip, 34.
        Me.ScreenModeSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdArrows
        '
        Me.cmdArrows.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdToggleGridR, Me.cmdScale, Me.ToolStripSeparator52, Me.cmdToggleStopLine, Me.cmdToggleBends, Me.cmdToggleConnectors, Me.cmdToggleConnectorBends, Me.cmdToggleConnectorView, Me.ToolStripSeparator38, Me.mnuShowKeyR, Me.mnuNorthIndicatorR, Me.mnuFloatingInfoR, Me.ToolStripSeparator56, Me.ToolStripSeparator54, Me.cmdTrafficCones, Me.cmdSignalsCones, Me.cmdSignalsBoxes, Me.cmdFlowCones})
        Me.cmdArrows.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdArrows.Image = CType(resources.GetObject("cmdArrows.Image"), System.Drawing.Image)
        Me.cmdArrows.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdArrows.Name = "cmdArrows"
        Me.cmdArrows.Size = New System.Drawing.Size(42, 31)
        Me.cmdArrows.Text = "Show"
        Me.cmdArrows.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdToggleGridR
        '
        Me.cmdToggleGridR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToggleGridR.Image = CType(resources.GetObject("cmdToggleGridR.Image"), System.Drawing.Image)
        Me.cmdToggleGridR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdToggleGridR.Name = "cmdToggleGridR"
        Me.cmdToggleGridR.Size = New System.Drawing.Size(208, 22)
        Me.cmdToggleGridR.Text = "Grid"
        '
        'cmdScale
        '
        Me.cmdScale.CheckOnClick = True
        ' cmdScale ticks itself: CheckOnClick on the line above makes each click flip Checked
        ' before the Click event is raised, so a handler that reads Checked sees the new value.
        ' Checked is not set, so the item starts unticked.
        Me.cmdScale.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' This image comes from the strongly typed ProjectResources.ResourceAssets class, not the
        ' form's resource file. Renaming the resource there breaks the build at this line, instead
        ' of leaving the item blank at run time as a wrong GetObject key would.
        Me.cmdScale.Image = Global.ProjectResources.ResourceAssets.btn_Scale
        ' White is the transparent colour for this image, so any white areas in btn_Scale are not
        ' drawn.
        Me.cmdScale.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdScale.Name = "cmdScale"
        Me.cmdScale.Size = New System.Drawing.Size(208, 22)
        Me.cmdScale.Text = "Scale"
        '
        'ToolStripSeparator52
        '
        Me.ToolStripSeparator52.Name = "ToolStripSeparator52"
        Me.ToolStripSeparator52.Size = New System.Drawing.Size(205, 6)
        '
        'cmdToggleStopLine
        '
        Me.cmdToggleStopLine.Checked = True
        Me.cmdToggleStopLine.CheckOnClick = True
        ' Checked = True and CheckState.Checked describe the same state. Both are set, and the
        ' item starts ticked.
        Me.cmdToggleStopLine.CheckState = System.Windows.Forms.CheckState.Checked
        ' A worked example: cmdToggleStopLine starts ticked. A first click sets Checked to False
        ' and CheckState to Unchecked and raises CheckedChanged; a second click ticks it again. No
        ' code is needed for the tick itself to follow the clicks.
        Me.cmdToggleStopLine.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToggleStopLine.Image = CType(resources.GetObject("cmdToggleStopLine.Image"), System.Drawing.Image)
        Me.cmdToggleStopLine.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdToggleStopLine.Name = "cmdToggleStopLine"
        Me.cmdToggleStopLine.Size = New System.Drawing.Size(208, 22)
        Me.cmdToggleStopLine.Text = "Stoplines"
        Me.cmdToggleStopLine.ToolTipText = "Stoplines"
        '
        'cmdToggleBends
        '
        Me.cmdToggleBends.Checked = True
        Me.cmdToggleBends.CheckOnClick = True
        Me.cmdToggleBends.CheckState = System.Windows.Forms.CheckState.Checked
        ' Bend handles starts ticked, as do Stoplines, Connectors and Connector bend handles. Of
        ' the Show entries with CheckOnClick, only Scale, Show connectors as straight and the
        ' three entries after Traffic Node Cones start unticked.
        Me.cmdToggleBends.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToggleBends.Image = CType(resources.GetObject("cmdToggleBends.Image"), System.Drawing.Image)
        ' Silver pixels in this image are drawn transparent.
        Me.cmdToggleBends.ImageTransparentColor = System.Drawing.Color.Silver
        Me.cmdToggleBends.Name = "cmdToggleBends"
        Me.cmdToggleBends.Size = New System.Drawing.Size(208, 22)
        Me.cmdToggleBends.Text = "Bend handles"
        '
        'cmdToggleConnectors
        '
        Me.cmdToggleConnectors.Checked = True
        Me.cmdToggleConnectors.CheckOnClick = True
        Me.cmdToggleConnectors.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cmdToggleConnectors.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' ImageTransparentColor takes effect only once an Image is assigned, and no Image is
        ' assigned to this item here. The same holds for Connector bend handles and the
        ' White-keyed cone and box entries below.
        Me.cmdToggleConnectors.ImageTransparentColor = System.Drawing.Color.Silver
        Me.cmdToggleConnectors.Name = "cmdToggleConnectors"
        Me.cmdToggleConnectors.Size = New System.Drawing.Size(208, 22)
        Me.cmdToggleConnectors.Text = "Connectors"
        '
        'cmdToggleConnectorBends
        '
        Me.cmdToggleConnectorBends.Checked = True
        Me.cmdToggleConnectorBends.CheckOnClick = True
        Me.cmdToggleConnectorBends.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cmdToggleConnectorBends.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToggleConnectorBends.ImageTransparentColor = System.Drawing.Color.Silver
        Me.cmdToggleConnectorBends.Name = "cmdToggleConnectorBends"
        Me.cmdToggleConnectorBends.Size = New System.Drawing.Size(208, 22)
        Me.cmdToggleConnectorBends.Text = "Connector bend handles"
        '
        'cmdToggleConnectorView
        '
        Me.cmdToggleConnectorView.CheckOnClick = True
        ' Show connectors as straight starts unticked, unlike the other connector entries:
        ' CheckOnClick is set, but Checked is left at its default of False.
        Me.cmdToggleConnectorView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToggleConnectorView.Name = "cmdToggleConnectorView"
        Me.cmdToggleConnectorView.Size = New System.Drawing.Size(208, 22)
        Me.cmdToggleConnectorView.Text = "Show connectors as straight"
        '
        'ToolStripSeparator38
        '
        Me.ToolStripSeparator38.Name = "ToolStripSeparator38"
        Me.ToolStripSeparator38.Size = New System.Drawing.Size(205, 6)
        '
        'mnuShowKeyR
        '
        Me.mnuShowKeyR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' mnuShowKeyR, mnuNorthIndicatorR and mnuFloatingInfoR have no CheckOnClick, so clicking
        ' them never flips their tick. Any tick they show must be set through Checked.
        Me.mnuShowKeyR.Name = "mnuShowKeyR"
        Me.mnuShowKeyR.Size = New System.Drawing.Size(208, 22)
        Me.mnuShowKeyR.Text = "(key)"
        '
        'mnuNorthIndicatorR
        '
        Me.mnuNorthIndicatorR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuNorthIndicatorR.Name = "mnuNorthIndicatorR"
        Me.mnuNorthIndicatorR.Size = New System.Drawing.Size(208, 22)
        Me.mnuNorthIndicatorR.Text = "(compass)"
        '
        'mnuFloatingInfoR
        '
        Me.mnuFloatingInfoR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuFloatingInfoR.Name = "mnuFloatingInfoR"
        Me.mnuFloatingInfoR.Size = New System.Drawing.Size(208, 22)
        Me.mnuFloatingInfoR.Text = "(floating info)"
        '
        'ToolStripSeparator56
        '
        Me.ToolStripSeparator56.Name = "ToolStripSeparator56"
        Me.ToolStripSeparator56.Size = New System.Drawing.Size(205, 6)
        '
        'ToolStripSeparator54
        '
        Me.ToolStripSeparator54.Name = "ToolStripSeparator54"
        Me.ToolStripSeparator54.Size = New System.Drawing.Size(205, 6)
        '
        'cmdTrafficCones
        '
        Me.cmdTrafficCones.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTrafficCones.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        ' Traffic Node Cones is the only one of the four cone and box entries that starts ticked.
        ' CheckOnClick lets each of the four be ticked or unticked on its own, so several can be
        ' on at once unless code clears the others.
        Me.cmdTrafficCones.Checked = True
        Me.cmdTrafficCones.CheckOnClick = True
        Me.cmdTrafficCones.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cmdTrafficCones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTrafficCones.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdTrafficCones.Name = "cmdTrafficCones"
        Me.cmdTrafficCones.Size = New System.Drawing.Size(208, 22)
        Me.cmdTrafficCones.Text = "Traffic Node Cones"
        '
        'cmdSignalsCones
        '
        Me.cmdSignalsCones.CheckOnClick = True
        Me.cmdSignalsCones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSignalsCones.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdSignalsCones.Name = "cmdSignalsCones"
        Me.cmdSignalsCones.Size = New System.Drawing.Size(208, 22)
        Me.cmdSignalsCones.Text = "Controller Stream Cones"
        '
        'cmdSignalsBoxes
        '
        Me.cmdSignalsBoxes.CheckOnClick = True
        Me.cmdSignalsBoxes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSignalsBoxes.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdSignalsBoxes.Name = "cmdSignalsBoxes"
        Me.cmdSignalsBoxes.Size = New System.Drawing.Size(208, 22)
        Me.cmdSignalsBoxes.Text = "Controller Stream Boxes"
        '
        'cmdFlowCones
        '
        Me.cmdFlowCones.CheckOnClick = True
        Me.cmdFlowCones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFlowCones.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdFlowCones.Name = "cmdFlowCones"
        Me.cmdFlowCones.Size = New System.Drawing.Size(208, 22)
        Me.cmdFlowCones.Text = "Flow Cones"
        '
        'cmdSignalStates
        '
        Me.cmdSignalStates.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdLinkSignalStates, Me.cmdStoplineSignalStates, Me.cmdConnectorSignalStates, Me.ToolStripSeparator45, Me.cmdPhaseSignalStates, Me.cmdControllerSignalStates, Me.ToolStripSeparator58, Me.cmdEffectiveGreens})
        Me.cmdSignalStates.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSignalStates.Image = CType(resources.GetObject("cmdSignalStates.Image"), System.Drawing.Image)
        Me.cmdSignalStates.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSignalStates.Name = "cmdSignalStates"
        Me.cmdSignalStates.Size = New System.Drawing.Size(47, 31)
        Me.cmdSignalStates.Text = "Signals"
        Me.cmdSignalStates.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdLinkSignalStates
        '
        Me.cmdLinkSignalStates.CheckOnClick = True
        ' Each of the first three Signals entries toggles on its own. Signal states can therefore
        ' be chosen for links, stoplines and connectors at the same time. None of the three starts
        ' ticked.
        Me.cmdLinkSignalStates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLinkSignalStates.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdLinkSignalStates.Name = "cmdLinkSignalStates"
        ' 273 is the widest item width among the toolbar drop-downs; the others are 241, 208, 188,
        ' 228 and 221. The longest caption in this list is Show current stage on Controller
        ' Streams. The separators here are 270.
        Me.cmdLinkSignalStates.Size = New System.Drawing.Size(273, 22)
        Me.cmdLinkSignalStates.Text = "Show on links and streams"
        '
        'cmdStoplineSignalStates
        '
        Me.cmdStoplineSignalStates.CheckOnClick = True
        Me.cmdStoplineSignalStates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdStoplineSignalStates.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdStoplineSignalStates.Name = "cmdStoplineSignalStates"
        Me.cmdStoplineSignalStates.Size = New System.Drawing.Size(273, 22)
        Me.cmdStoplineSignalStates.Text = "Show on stoplines"
        '
        'cmdConnectorSignalStates
        '
        Me.cmdConnectorSignalStates.CheckOnClick = True
        Me.cmdConnectorSignalStates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdConnectorSignalStates.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdConnectorSignalStates.Name = "cmdConnectorSignalStates"
        Me.cmdConnectorSignalStates.Size = New System.Drawing.Size(273, 22)
        Me.cmdConnectorSignalStates.Text = "Show on connectors"
        '
        'ToolStripSeparator45
        '
        Me.ToolStripSeparator45.Name = "ToolStripSeparator45"
        Me.ToolStripSeparator45.Size = New System.Drawing.Size(270, 6)
        '
        'cmdPhaseSignalStates
        '
        Me.cmdPhaseSignalStates.CheckOnClick = True
        ' Always show phases is the only Signals entry with an image. Its White key hides white
        ' pixels in that image only.
        Me.cmdPhaseSignalStates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPhaseSignalStates.Image = CType(resources.GetObject("cmdPhaseSignalStates.Image"), System.Drawing.Image)
        Me.cmdPhaseSignalStates.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdPhaseSignalStates.Name = "cmdPhaseSignalStates"
        Me.cmdPhaseSignalStates.Size = New System.Drawing.Size(273, 22)
        Me.cmdPhaseSignalStates.Text = "Always show phases"
        '
        'cmdControllerSignalStates
        '
        Me.cmdControllerSignalStates.CheckOnClick = True
        Me.cmdControllerSignalStates.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdControllerSignalStates.Name = "cmdControllerSignalStates"
        Me.cmdControllerSignalStates.Size = New System.Drawing.Size(273, 22)
        Me.cmdControllerSignalStates.Text = "Show current stage on Controller Streams"
        '
        'ToolStripSeparator58
        '
        Me.ToolStripSeparator58.Name = "ToolStripSeparator58"
        Me.ToolStripSeparator58.Size = New System.Drawing.Size(270, 6)
        '
        'cmdEffectiveGreens
        '
        Me.cmdEffectiveGreens.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Show effective greens has no CheckOnClick, unlike the five Signals entries above it. If
        ' it is made visible, a click raises Click without ticking it.
        Me.cmdEffectiveGreens.ImageTransparentColor = System.Drawing.Color.Silver
        Me.cmdEffectiveGreens.Name = "cmdEffectiveGreens"
        Me.cmdEffectiveGreens.Size = New System.Drawing.Size(273, 22)
        Me.cmdEffectiveGreens.Text = "Show effective greens"
        ' Hidden at start. The item keeps its place in the Signals drop-down and shows only if
        ' Visible is set later.
        Me.cmdEffectiveGreens.Visible = False
        '
        'cmdFading
        '
        Me.cmdFading.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdHighCars, Me.cmdHighBus, Me.cmdHighTram, Me.cmdHighPed, Me.ToolStripSeparator53, Me.cmdHighNone})
        Me.cmdFading.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' ForeColor Black is set only on the Filter button. The other top-strip buttons take the
        ' strip's foreground colour, because an item's ForeColor follows its owner unless set.
        Me.cmdFading.ForeColor = System.Drawing.Color.Black
        Me.cmdFading.Image = CType(resources.GetObject("cmdFading.Image"), System.Drawing.Image)
        Me.cmdFading.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdFading.Name = "cmdFading"
        Me.cmdFading.Size = New System.Drawing.Size(39, 31)
        Me.cmdFading.Text = "Filter"
        Me.cmdFading.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        ' The strip has ShowItemToolTips = False, so this tooltip text is not shown while that
        ' setting stays off.
        Me.cmdFading.ToolTipText = "Highlight"
        '
        'cmdHighCars
        '
        Me.cmdHighCars.CheckOnClick = True
        ' CheckOnClick on each Filter entry flips only that entry, because menu items have no
        ' built-in radio grouping. For example, ticking Bus network only and then Tram network
        ' only leaves both ticked unless code unticks the first.
        Me.cmdHighCars.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHighCars.Name = "cmdHighCars"
        Me.cmdHighCars.Size = New System.Drawing.Size(188, 22)
        Me.cmdHighCars.Text = "Normal network only"
        '
        'cmdHighBus
        '
        Me.cmdHighBus.CheckOnClick = True
        Me.cmdHighBus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHighBus.Name = "cmdHighBus"
        Me.cmdHighBus.Size = New System.Drawing.Size(188, 22)
        Me.cmdHighBus.Text = "Bus network only"
        '
        'cmdHighTram
        '
        Me.cmdHighTram.CheckOnClick = True
        Me.cmdHighTram.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHighTram.Name = "cmdHighTram"
        Me.cmdHighTram.Size = New System.Drawing.Size(188, 22)
        Me.cmdHighTram.Text = "Tram network only"
        '
        'cmdHighPed
        '
        Me.cmdHighPed.CheckOnClick = True
        Me.cmdHighPed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHighPed.Name = "cmdHighPed"
        Me.cmdHighPed.Size = New System.Drawing.Size(188, 22)
        Me.cmdHighPed.Text = "Pedestrian network only"
        '
        'ToolStripSeparator53
        '
        Me.ToolStripSeparator53.Name = "ToolStripSeparator53"
        Me.ToolStripSeparator53.Size = New System.Drawing.Size(185, 6)
        '
        'cmdHighNone
        '
        Me.cmdHighNone.CheckOnClick = True
        ' This Reset has CheckOnClick, so after a click it stays ticked until it is clicked again
        ' or cleared in code. The Reset entries in the Data, 3D and under-cursor lists have no
        ' CheckOnClick and never tick by themselves.
        Me.cmdHighNone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHighNone.Image = Global.ProjectResources.ResourceAssets.pic_redcross
        Me.cmdHighNone.Name = "cmdHighNone"
        Me.cmdHighNone.Size = New System.Drawing.Size(188, 22)
        Me.cmdHighNone.Text = "Reset"
        '
        'cmdTexts
        '
        Me.cmdTexts.AutoToolTip = False
        Me.cmdTexts.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTexts.Image = Global.ProjectResources.ResourceAssets.btn_link_arm_texts
        Me.cmdTexts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdTexts.Name = "cmdTexts"
        Me.cmdTexts.Size = New System.Drawing.Size(40, 31)
        Me.cmdTexts.Text = "Texts"
        Me.cmdTexts.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdBackgroundsR
        '
        Me.cmdBackgroundsR.AutoToolTip = False
        Me.cmdBackgroundsR.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBackgroundsR.Image = CType(resources.GetObject("cmdBackgroundsR.Image"), System.Drawing.Image)
        Me.cmdBackgroundsR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdBackgroundsR.Name = "cmdBackgroundsR"
        Me.cmdBackgroundsR.Size = New System.Drawing.Size(71, 31)
        Me.cmdBackgroundsR.Text = "(background)"
        Me.cmdBackgroundsR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator80
        '
        Me.ToolStripSeparator80.Name = "ToolStripSeparator80"
        Me.ToolStripSeparator80.Size = New System.Drawing.Size(6, 34)
        '
        'cmdDataOverlays
        '
        Me.cmdDataOverlays.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdLocalMatrixDemand, Me.ToolStripSeparator87, Me.cmdFlowOverlays, Me.ToolStripSeparator82, Me.cmdLinkLengthToggle, Me.ToolStripSeparator39, Me.cmdMMQQueuesToggle, Me.ToolStripSeparator40, Me.mnuTRAFFIC, Me.cmdUniformQueuesToggle, Me.cmdCTMCellFlowArrows, Me.cmdCTMCellFlows, Me.cmdCTMCellOccupancy, Me.cmdCTMSources, Me.ToolStripSeparator41, Me.ToolStripSeparator42, Me.cmdNoQueuesEtc, Me.cmdQueuesTransparency, Me.cmdAltCTMQueues})
        Me.cmdDataOverlays.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' pic_summary_results uses White as its transparent colour. That colour must match the
        ' image's background pixels exactly; any other shade is still drawn, so an off-white
        ' background would show as a box around the icon.
        Me.cmdDataOverlays.Image = Global.ProjectResources.ResourceAssets.pic_summary_results
        Me.cmdDataOverlays.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdDataOverlays.Name = "cmdDataOverlays"
        Me.cmdDataOverlays.Size = New System.Drawing.Size(38, 31)
        Me.cmdDataOverlays.Text = "Data"
        Me.cmdDataOverlays.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdLocalMatrixDemand
        '
        Me.cmdLocalMatrixDemand.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Local Matrix demand sits alone above ToolStripSeparator87 at the top of the Data list.
        ' It has no CheckOnClick.
        Me.cmdLocalMatrixDemand.Name = "cmdLocalMatrixDemand"
        Me.cmdLocalMatrixDemand.Size = New System.Drawing.Size(228, 22)
        Me.cmdLocalMatrixDemand.Text = "Local Matrix demand"
        '
        'ToolStripSeparator87
        '
        Me.ToolStripSeparator87.Name = "ToolStripSeparator87"
        Me.ToolStripSeparator87.Size = New System.Drawing.Size(225, 6)
        '
        'cmdFlowOverlays
        '
        Me.cmdFlowOverlays.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFlowOverlays.Name = "cmdFlowOverlays"
        Me.cmdFlowOverlays.Size = New System.Drawing.Size(228, 22)
        Me.cmdFlowOverlays.Text = "Flow overlays..."
        '
        'ToolStripSeparator82
        '
        Me.ToolStripSeparator82.Name = "ToolStripSeparator82"
        Me.ToolStripSeparator82.Size = New System.Drawing.Size(225, 6)
        '
        'cmdLinkLengthToggle
        '
        Me.cmdLinkLengthToggle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' No ImageTransparentColor is set, so it stays at Color.Empty and no pixel of this image
        ' is made transparent. The image is drawn exactly as stored in the resource file.
        Me.cmdLinkLengthToggle.Image = CType(resources.GetObject("cmdLinkLengthToggle.Image"), System.Drawing.Image)
        Me.cmdLinkLengthToggle.Name = "cmdLinkLengthToggle"
        Me.cmdLinkLengthToggle.Size = New System.Drawing.Size(228, 22)
        Me.cmdLinkLengthToggle.Text = "Link/stream Lengths"
        '
        'ToolStripSeparator39
        '
        Me.ToolStripSeparator39.Name = "ToolStripSeparator39"
        Me.ToolStripSeparator39.Size = New System.Drawing.Size(225, 6)
        '
        'cmdMMQQueuesToggle
        '
        Me.cmdMMQQueuesToggle.CheckOnClick = True
        ' Mean Max Queues ticks itself on click. Queues, Flows and Occupancy below do not, so
        ' those three show no tick unless code sets Checked.
        Me.cmdMMQQueuesToggle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMMQQueuesToggle.Image = CType(resources.GetObject("cmdMMQQueuesToggle.Image"), System.Drawing.Image)
        Me.cmdMMQQueuesToggle.Name = "cmdMMQQueuesToggle"
        Me.cmdMMQQueuesToggle.Size = New System.Drawing.Size(228, 22)
        Me.cmdMMQQueuesToggle.Text = "Mean Max Queues"
        '
        'ToolStripSeparator40
        '
        Me.ToolStripSeparator40.Name = "ToolStripSeparator40"
        Me.ToolStripSeparator40.Size = New System.Drawing.Size(225, 6)
        '
        'mnuTRAFFIC
        '
        Me.mnuTRAFFIC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' mnuTRAFFIC is an ordinary entry with no image, no CheckOnClick and no submenu. It sits
        ' between ToolStripSeparator40 and the queue, flow and occupancy entries, and raises Click
        ' like any other entry.
        Me.mnuTRAFFIC.Name = "mnuTRAFFIC"
        Me.mnuTRAFFIC.Size = New System.Drawing.Size(228, 22)
        Me.mnuTRAFFIC.Text = "Traffic (Queues and Occupancy)"
        '
        'cmdUniformQueuesToggle
        '
        Me.cmdUniformQueuesToggle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUniformQueuesToggle.Image = CType(resources.GetObject("cmdUniformQueuesToggle.Image"), System.Drawing.Image)
        Me.cmdUniformQueuesToggle.Name = "cmdUniformQueuesToggle"
        Me.cmdUniformQueuesToggle.Size = New System.Drawing.Size(228, 22)
        ' Queues, Flows and Occupancy each have a resource-file image but no
        ' ImageTransparentColor, so their images are drawn without any colour keyed out.
        Me.cmdUniformQueuesToggle.Text = "Queues"
        '
        'cmdCTMCellFlowArrows
        '
        Me.cmdCTMCellFlowArrows.CheckOnClick = True
        ' Flows (arrow overlay) ticks itself on click. In its group, from Traffic (Queues and
        ' Occupancy) to Flow Sources [CTM Only], the only other entry that does so is Flow
        ' Sources.
        Me.cmdCTMCellFlowArrows.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCTMCellFlowArrows.Name = "cmdCTMCellFlowArrows"
        Me.cmdCTMCellFlowArrows.Size = New System.Drawing.Size(228, 22)
        Me.cmdCTMCellFlowArrows.Text = "Flows (arrow overlay)"
        '
        'cmdCTMCellFlows
        '
        Me.cmdCTMCellFlows.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCTMCellFlows.Image = CType(resources.GetObject("cmdCTMCellFlows.Image"), System.Drawing.Image)
        Me.cmdCTMCellFlows.Name = "cmdCTMCellFlows"
        Me.cmdCTMCellFlows.Size = New System.Drawing.Size(228, 22)
        Me.cmdCTMCellFlows.Text = "Flows"
        '
        'cmdCTMCellOccupancy
        '
        Me.cmdCTMCellOccupancy.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCTMCellOccupancy.Image = CType(resources.GetObject("cmdCTMCellOccupancy.Image"), System.Drawing.Image)
        Me.cmdCTMCellOccupancy.Name = "cmdCTMCellOccupancy"
        Me.cmdCTMCellOccupancy.Size = New System.Drawing.Size(228, 22)
        Me.cmdCTMCellOccupancy.Text = "Occupancy"
        '
        'cmdCTMSources
        '
        Me.cmdCTMSources.CheckOnClick = True
        Me.cmdCTMSources.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCTMSources.Name = "cmdCTMSources"
        Me.cmdCTMSources.Size = New System.Drawing.Size(228, 22)
        ' [CTM Only] is part of the caption text. Nothing here enables, disables or hides this
        ' entry by model type.
        Me.cmdCTMSources.Text = "Flow Sources [CTM Only]"
        '
        'ToolStripSeparator41
        '
        Me.ToolStripSeparator41.Name = "ToolStripSeparator41"
        Me.ToolStripSeparator41.Size = New System.Drawing.Size(225, 6)
        '
        'ToolStripSeparator42
        '
        Me.ToolStripSeparator42.Name = "ToolStripSeparator42"
        Me.ToolStripSeparator42.Size = New System.Drawing.Size(225, 6)
        '
        'cmdNoQueuesEtc
        '
        Me.cmdNoQueuesEtc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' redcross1 is a different ResourceAssets image from the pic_redcross used by the other
        ' Reset entries. Changing one resource does not change the other.
        Me.cmdNoQueuesEtc.Image = Global.ProjectResources.ResourceAssets.redcross1
        Me.cmdNoQueuesEtc.Name = "cmdNoQueuesEtc"
        Me.cmdNoQueuesEtc.Size = New System.Drawing.Size(228, 22)
        Me.cmdNoQueuesEtc.Text = "Reset All"
        '
        'cmdQueuesTransparency
        '
        Me.cmdQueuesTransparency.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdQueuesTransparency.Name = "cmdQueuesTransparency"
        Me.cmdQueuesTransparency.Size = New System.Drawing.Size(228, 22)
        Me.cmdQueuesTransparency.Text = "Transparent Queues"
        ' Hidden at start, along with Alternative CTM Queues below.
        Me.cmdQueuesTransparency.Visible = False
        '
        'cmdAltCTMQueues
        '
        Me.cmdAltCTMQueues.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAltCTMQueues.Name = "cmdAltCTMQueues"
        Me.cmdAltCTMQueues.Size = New System.Drawing.Size(228, 22)
        Me.cmdAltCTMQueues.Text = "Alternative CTM Queues"
        Me.cmdAltCTMQueues.Visible = False
        '
        'cmdAnimation
        '
        Me.cmdAnimation.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnimation.Image = Global.ProjectResources.ResourceAssets.pic_play
        Me.cmdAnimation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAnimation.Name = "cmdAnimation"
        Me.cmdAnimation.Size = New System.Drawing.Size(44, 31)
        Me.cmdAnimation.Text = "Animate"
        Me.cmdAnimation.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'OverlaySeparator
        '
        Me.OverlaySeparator.Name = "tss3"
        ' OverlaySeparator's Name is tss3. ScreenModeSeparator is tss1, ToggleGridSeparator tss5
        ' and OptionsSeparator tss7. Items.Find or Items("OverlaySeparator") on the strip finds
        ' nothing; lookups by key must use these tss names.
        Me.OverlaySeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdToggleMinimalR
        '
        Me.cmdToggleMinimalR.CheckOnClick = True
        ' Because CheckOnClick is True, each click flips Checked, and the ToolStripButton draws
        ' pressed while Checked is True, so (fast) works as an on/off switch. It is the only
        ' top-strip button that does this. It starts released because Checked is not set.
        Me.cmdToggleMinimalR.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdToggleMinimalR.Image = CType(resources.GetObject("cmdToggleMinimalR.Image"), System.Drawing.Image)
        Me.cmdToggleMinimalR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdToggleMinimalR.Name = "cmdToggleMinimalR"
        Me.cmdToggleMinimalR.Size = New System.Drawing.Size(30, 31)
        Me.cmdToggleMinimalR.Text = "(fast)"
        Me.cmdToggleMinimalR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToggleGridSeparator
        '
        Me.ToggleGridSeparator.Name = "tss5"
        Me.ToggleGridSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmd3DCamera
        '
        Me.cmd3DCamera.BackColor = System.Drawing.Color.Transparent
        ' The order of this array sets the 3D drop-down order, including the trailing separator
        ' after Reset.
        Me.cmd3DCamera.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSwitchTo3D, Me.mnuShow3DModelsAppliesIn2DModeAsWell, Me.DMousekeyboardControlsToolStripMenuItem, Me.ToolStripSeparator14, Me.mnuFlythroughs, Me.ToolStripSeparator29, Me.mnuShow3DMMQ, Me.ToolStripSeparator47, Me.mnuShowTrafficBlades, Me.mnuShowCellFlowBlades, Me.mnuShowCellQueueBlades, Me.mnuShowCellOccupancyBlades, Me.ToolStripSeparator4, Me.mnuDisableCellBlades, Me.ToolStripSeparator28})
        Me.cmd3DCamera.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The leading underscore keeps the name a legal identifier, because a Visual Basic
        ' identifier cannot begin with a digit. CType converts the property's value to Image; the
        ' other ResourceAssets images are assigned without a cast.
        Me.cmd3DCamera.Image = CType(Global.ProjectResources.ResourceAssets._3dcube, System.Drawing.Image)
        Me.cmd3DCamera.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd3DCamera.Name = "cmd3DCamera"
        ' At 30 by 31, this button and (fast) are the narrowest captioned buttons on the top
        ' strip. The other captioned buttons start between 38 and 71 wide.
        Me.cmd3DCamera.Size = New System.Drawing.Size(30, 31)
        Me.cmd3DCamera.Text = "3D"
        Me.cmd3DCamera.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'mnuSwitchTo3D
        '
        Me.mnuSwitchTo3D.CheckOnClick = True
        ' The 3D switch is the only bold entry in this drop-down, and it toggles its own tick.
        Me.mnuSwitchTo3D.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuSwitchTo3D.Name = "mnuSwitchTo3D"
        Me.mnuSwitchTo3D.Size = New System.Drawing.Size(221, 22)
        Me.mnuSwitchTo3D.Text = "Display diagram in 3D"
        '
        'mnuShow3DModelsAppliesIn2DModeAsWell
        '
        Me.mnuShow3DModelsAppliesIn2DModeAsWell.CheckOnClick = True
        ' Show 3D models ticks on click and starts unticked. It and the 3D switch above are the
        ' only entries in the 3D list with CheckOnClick.
        Me.mnuShow3DModelsAppliesIn2DModeAsWell.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuShow3DModelsAppliesIn2DModeAsWell.Name = "mnuShow3DModelsAppliesIn2DModeAsWell"
        Me.mnuShow3DModelsAppliesIn2DModeAsWell.Size = New System.Drawing.Size(221, 22)
        Me.mnuShow3DModelsAppliesIn2DModeAsWell.Text = "Show 3D models"
        '
        'DMousekeyboardControlsToolStripMenuItem
        '
        Me.DMousekeyboardControlsToolStripMenuItem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DMousekeyboardControlsToolStripMenuItem.Name = "DMousekeyboardControlsToolStripMenuItem"
        Me.DMousekeyboardControlsToolStripMenuItem.Size = New System.Drawing.Size(221, 22)
        Me.DMousekeyboardControlsToolStripMenuItem.Text = "3D mouse/keyboard controls..."
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(218, 6)
        '
        'mnuFlythroughs
        '
        Me.mnuFlythroughs.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuFlythroughs.Name = "mnuFlythroughs"
        Me.mnuFlythroughs.Size = New System.Drawing.Size(221, 22)
        Me.mnuFlythroughs.Text = "Fly through..."
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        Me.ToolStripSeparator29.Size = New System.Drawing.Size(218, 6)
        '
        'mnuShow3DMMQ
        '
        Me.mnuShow3DMMQ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Show 3D Mean Max Queue has no CheckOnClick, unlike Mean Max Queues in the Data list. Its
        ' tick changes only when code sets Checked.
        Me.mnuShow3DMMQ.Name = "mnuShow3DMMQ"
        Me.mnuShow3DMMQ.Size = New System.Drawing.Size(221, 22)
        Me.mnuShow3DMMQ.Text = "Show 3D Mean Max Queue"
        '
        'ToolStripSeparator47
        '
        Me.ToolStripSeparator47.Name = "ToolStripSeparator47"
        Me.ToolStripSeparator47.Size = New System.Drawing.Size(218, 6)
        '
        'mnuShowTrafficBlades
        '
        Me.mnuShowTrafficBlades.Font = New System.Drawing.Font("Tahoma", 8.25!)
        ' The two-argument Font constructor defaults to Regular style and point units, the same as
        ' the longer form used on the neighbouring items.
        Me.mnuShowTrafficBlades.Name = "mnuShowTrafficBlades"
        Me.mnuShowTrafficBlades.Size = New System.Drawing.Size(221, 22)
        Me.mnuShowTrafficBlades.Text = "Traffic Blades"
        Me.mnuShowTrafficBlades.Text = "Traffic Blades"
        '
        'mnuShowCellFlowBlades
        '
        Me.mnuShowCellFlowBlades.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' The Traffic, Flow, Queue and Occupancy blade entries have no CheckOnClick and start
        ' unticked. ToolStripSeparator4 divides them from the Reset entry below.
        Me.mnuShowCellFlowBlades.Name = "mnuShowCellFlowBlades"
        Me.mnuShowCellFlowBlades.Size = New System.Drawing.Size(221, 22)
        Me.mnuShowCellFlowBlades.Text = "Flow Blades"
        '
        'mnuShowCellQueueBlades
        '
        Me.mnuShowCellQueueBlades.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuShowCellQueueBlades.Name = "mnuShowCellQueueBlades"
        Me.mnuShowCellQueueBlades.Size = New System.Drawing.Size(221, 22)
        Me.mnuShowCellQueueBlades.Text = "Queue Blades [CTM Only]"
        '
        'mnuShowCellOccupancyBlades
        '
        Me.mnuShowCellOccupancyBlades.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuShowCellOccupancyBlades.Name = "mnuShowCellOccupancyBlades"
        Me.mnuShowCellOccupancyBlades.Size = New System.Drawing.Size(221, 22)
        Me.mnuShowCellOccupancyBlades.Text = "Occupancy Blades"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(218, 6)
        '
        'mnuDisableCellBlades
        '
        Me.mnuDisableCellBlades.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuDisableCellBlades.Image = Global.ProjectResources.ResourceAssets.pic_redcross
        Me.mnuDisableCellBlades.Name = "mnuDisableCellBlades"
        Me.mnuDisableCellBlades.Size = New System.Drawing.Size(221, 22)
        Me.mnuDisableCellBlades.Text = "Reset"
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        Me.ToolStripSeparator28.Size = New System.Drawing.Size(218, 6)
        '
        'OptionsSeparator
        '
        Me.OptionsSeparator.Name = "tss7"
        Me.OptionsSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'cmdOptionsR
        '
        Me.cmdOptionsR.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOptionsR.Image = CType(resources.GetObject("cmdOptionsR.Image"), System.Drawing.Image)
        Me.cmdOptionsR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOptionsR.Name = "cmdOptionsR"
        Me.cmdOptionsR.Size = New System.Drawing.Size(44, 31)
        Me.cmdOptionsR.Text = "(options)"
        Me.cmdOptionsR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'mnuTestLinkGeneration
        '
        Me.mnuTestLinkGeneration.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        ' DisplayStyle Image with no Text set makes this a bare icon button. It also starts
        ' hidden.
        Me.mnuTestLinkGeneration.Image = CType(resources.GetObject("mnuTestLinkGeneration.Image"), System.Drawing.Image)
        Me.mnuTestLinkGeneration.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuTestLinkGeneration.Name = "mnuTestLinkGeneration"
        Me.mnuTestLinkGeneration.Size = New System.Drawing.Size(23, 31)
        Me.mnuTestLinkGeneration.Visible = False
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator21.Size = New System.Drawing.Size(283, 6)
        '
        'cmdOverlayR
        '
        Me.cmdOverlayR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        ' Menu order comes from this array, not from the order the items were created or
        ' configured. Level of Service appears here right after Practical Reserve Capacity, ahead
        ' of Mean delay.
        Me.cmdOverlayR.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOverlayTrafficModelBoxes, Me.ToolStripSeparator49, Me.cmdOverlayDOS, Me.cmdOverlayUtilisedStorage, Me.cmdOverlayPRC, Me.cmdOverlayLevelOfService, Me.cmdOverlayMeanDelay, Me.cmdOverlayMeanStops, Me.cmdOverlayJourneySpeed, Me.cmdOverlayOptimisationLevel})
        Me.cmdOverlayR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOverlayR.Image = CType(resources.GetObject("cmdOverlayR.Image"), System.Drawing.Image)
        Me.cmdOverlayR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOverlayR.Name = "cmdOverlayR"
        ' The (overlays) entry is 191 wide, while the entries in its own list are 202. A submenu
        ' is sized for its own items, not for the row that opens it.
        Me.cmdOverlayR.Size = New System.Drawing.Size(191, 22)
        Me.cmdOverlayR.Text = "(overlays)"
        ' DisplayStyle is Text, so the Image and TextImageRelation set on this item only show if
        ' DisplayStyle is changed to include the image.
        Me.cmdOverlayR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdOverlayTrafficModelBoxes
        '
        Me.cmdOverlayTrafficModelBoxes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOverlayTrafficModelBoxes.Name = "cmdOverlayTrafficModelBoxes"
        Me.cmdOverlayTrafficModelBoxes.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayTrafficModelBoxes.Text = "Traffic Model Type"
        '
        'ToolStripSeparator49
        '
        Me.ToolStripSeparator49.Name = "ToolStripSeparator49"
        Me.ToolStripSeparator49.Size = New System.Drawing.Size(199, 6)
        '
        'cmdOverlayDOS
        '
        Me.cmdOverlayDOS.Name = "cmdOverlayDOS"
        ' This entry has no Font line. A ToolStripItem without its own Font takes the font of the
        ' strip or list that owns it. This entry and the overlay entries configured after it
        ' therefore follow that list's font, not a fixed Tahoma 8.25.
        Me.cmdOverlayDOS.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayDOS.Text = "Degree of Saturation"
        '
        'cmdOverlayUtilisedStorage
        '
        Me.cmdOverlayUtilisedStorage.Name = "cmdOverlayUtilisedStorage"
        Me.cmdOverlayUtilisedStorage.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayUtilisedStorage.Text = "Utilised storage"
        '
        'cmdOverlayPRC
        '
        Me.cmdOverlayPRC.Name = "cmdOverlayPRC"
        Me.cmdOverlayPRC.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayPRC.Text = "Practical Reserve Capacity"
        '
        'cmdOverlayMeanDelay
        '
        Me.cmdOverlayMeanDelay.Name = "cmdOverlayMeanDelay"
        Me.cmdOverlayMeanDelay.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayMeanDelay.Text = "Mean delay per vehicle"
        '
        'cmdOverlayMeanStops
        '
        Me.cmdOverlayMeanStops.Name = "cmdOverlayMeanStops"
        Me.cmdOverlayMeanStops.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayMeanStops.Text = "Mean stops per vehicle"
        '
        'cmdOverlayJourneySpeed
        '
        Me.cmdOverlayJourneySpeed.Name = "cmdOverlayJourneySpeed"
        Me.cmdOverlayJourneySpeed.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayJourneySpeed.Text = "Mean journey speed"
        '
        'cmdOverlayOptimisationLevel
        '
        Me.cmdOverlayOptimisationLevel.Name = "cmdOverlayOptimisationLevel"
        Me.cmdOverlayOptimisationLevel.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayOptimisationLevel.Text = "Optimisation Level"
        '
        'cmdOverlayLevelOfService
        '
        Me.cmdOverlayLevelOfService.Name = "cmdOverlayLevelOfService"
        Me.cmdOverlayLevelOfService.Size = New System.Drawing.Size(202, 22)
        Me.cmdOverlayLevelOfService.Text = "Level of Service (LoS)"
        '
        'mnuUnderCursor
        '
        Me.mnuUnderCursor.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdUpstreams, Me.cmdDownstreams, Me.ToolStripSeparator51, Me.cmdNoArrows})
        Me.mnuUnderCursor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuUnderCursor.Name = "mnuUnderCursor"
        Me.mnuUnderCursor.Size = New System.Drawing.Size(191, 22)
        Me.mnuUnderCursor.Text = "Link/stream under cursor"
        '
        'cmdUpstreams
        '
        Me.cmdUpstreams.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdUpstreams.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdUpstreams.Name = "cmdUpstreams"
        Me.cmdUpstreams.Size = New System.Drawing.Size(167, 22)
        Me.cmdUpstreams.Text = "Show upstreams"
        ' This item, Show downstreams and Reset in the same submenu all start hidden. Only the
        ' separator is visible.
        Me.cmdUpstreams.Visible = False
        '
        'cmdDownstreams
        '
        Me.cmdDownstreams.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDownstreams.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdDownstreams.Name = "cmdDownstreams"
        Me.cmdDownstreams.Size = New System.Drawing.Size(167, 22)
        Me.cmdDownstreams.Text = "Show downstreams"
        ' ToolStripItem.Visible reads back False whenever the owning menu is not on screen, even
        ' after it has been set True. Code that tests whether an entry is meant to be shown should
        ' read Available, which returns the value last set.
        Me.cmdDownstreams.Visible = False
        '
        'ToolStripSeparator51
        '
        Me.ToolStripSeparator51.Name = "ToolStripSeparator51"
        Me.ToolStripSeparator51.Size = New System.Drawing.Size(164, 6)
        '
        'cmdNoArrows
        '
        Me.cmdNoArrows.Checked = True
        ' Without CheckOnClick, this tick only changes when code sets Checked. The item also
        ' starts hidden.
        Me.cmdNoArrows.CheckState = System.Windows.Forms.CheckState.Checked
        ' pic_redcross here is the same ResourceAssets image used by the Filter Reset and the 3D
        ' Reset. Changing that resource changes all three.
        Me.cmdNoArrows.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNoArrows.Image = Global.ProjectResources.ResourceAssets.pic_redcross
        Me.cmdNoArrows.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdNoArrows.Name = "cmdNoArrows"
        Me.cmdNoArrows.Size = New System.Drawing.Size(167, 22)
        Me.cmdNoArrows.Text = "Reset"
        Me.cmdNoArrows.Visible = False
        '
        'mnuManageViews
        '
        Me.mnuManageViews.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuManageViews.Name = "mnuManageViews"
        Me.mnuManageViews.Size = New System.Drawing.Size(152, 22)
        Me.mnuManageViews.Text = "(Manage Views)"
        '
        'EwqewewqToolStripMenuItem
        '
        Me.EwqewewqToolStripMenuItem.Name = "EwqewewqToolStripMenuItem"
        Me.EwqewewqToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'EqweToolStripMenuItem
        '
        Me.EqweToolStripMenuItem.Name = "EqweToolStripMenuItem"
        Me.EqweToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'EqweToolStripMenuItem1
        '
        Me.EqweToolStripMenuItem1.Name = "EqweToolStripMenuItem1"
        Me.EqweToolStripMenuItem1.Size = New System.Drawing.Size(32, 19)
        '
        'EqwewToolStripMenuItem
        '
        Me.EqwewToolStripMenuItem.Name = "EqwewToolStripMenuItem"
        Me.EqwewToolStripMenuItem.Size = New System.Drawing.Size(32, 19)
        '
        'EqwewToolStripMenuItem1
        '
        Me.EqwewToolStripMenuItem1.Name = "EqwewToolStripMenuItem1"
        Me.EqwewToolStripMenuItem1.Size = New System.Drawing.Size(32, 19)
        '
        'cmdRotateModeR
        '
        Me.cmdRotateModeR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' cmdRotateModeR is placed in the Tools submenu of ctxDefaultTransyt, not on a toolbar.
        ' Its 209 width matches the other Tools entries.
        Me.cmdRotateModeR.Image = CType(resources.GetObject("cmdRotateModeR.Image"), System.Drawing.Image)
        Me.cmdRotateModeR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdRotateModeR.Name = "cmdRotateModeR"
        Me.cmdRotateModeR.Size = New System.Drawing.Size(209, 22)
        Me.cmdRotateModeR.Text = "(rotate)"
        Me.cmdRotateModeR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'SelectModeSeparator
        '
        Me.SelectModeSeparator.Name = "tss2"
        Me.SelectModeSeparator.Size = New System.Drawing.Size(6, 34)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        ' Docking to the bottom, set just above, makes Panel1's layout place the strip along its
        ' lower edge and stretch it to the panel's width. With Panel1 566 tall and the strip 45,
        ' its top lands at 521, the Location given below.
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        ' The bottom strip follows this array's order: Spacing (cmdExplodeView) comes before Share
        ' Links even though its properties are set further down.
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.cmdAddSignalNode, Me.cmdAddOD, Me.cmdAddArm, Me.cmdAddLink, Me.cmdAddPedLink, Me.cmdAddBottleNode, Me.ToolStripSeparator75, Me.cmdAddJunction, Me.ToolStripSeparator18, Me.cmdAddLabelR, Me.ToolStripSeparator13, Me.ToolStripLabel2, Me.cmdConnectItems, Me.cmdMoveLanes, Me.cmdExplodeView, Me.cmdSharedLinks, Me.ToolStripSeparator44})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 521)
        Me.ToolStrip1.Name = "ToolStrip1"
        ' Tooltips are off on this strip too, so the AutoToolTip False settings on its buttons
        ' change nothing while this stays False.
        Me.ToolStrip1.ShowItemToolTips = False
        Me.ToolStrip1.Size = New System.Drawing.Size(856, 45)
        Me.ToolStrip1.TabIndex = 6
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(85, 42)
        Me.ToolStripLabel1.Text = "Add a new..."
        '
        'cmdAddSignalNode
        '
        Me.cmdAddSignalNode.AutoToolTip = False
        Me.cmdAddSignalNode.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' btn_add_controller_stream comes from ResourceAssets and treats White as transparent.
        ' Most bottom-strip buttons take their images from the resource file, and most of those
        ' treat Magenta as transparent.
        Me.cmdAddSignalNode.Image = Global.ProjectResources.ResourceAssets.btn_add_controller_stream
        Me.cmdAddSignalNode.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdAddSignalNode.Name = "cmdAddSignalNode"
        Me.cmdAddSignalNode.Size = New System.Drawing.Size(49, 42)
        ' ChrW(13) & ChrW(10) is a CR LF line break that puts "Controller" and "Stream" on two
        ' lines under the image. The 49-pixel width and the 42-pixel height depend on that break.
        Me.cmdAddSignalNode.Text = "Controller" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Stream"
        Me.cmdAddSignalNode.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdAddOD
        '
        Me.cmdAddOD.AutoToolTip = False
        ' Local entries come first, then a separator, then the wide-area entries.
        Me.cmdAddOD.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAddODMatrix, Me.cmdAddODLocation, Me.ToolStripSeparator20, Me.cmdAddWideAreaMatrix, Me.cmdAddWideAreaLocation})
        Me.cmdAddOD.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddOD.Image = CType(resources.GetObject("cmdAddOD.Image"), System.Drawing.Image)
        Me.cmdAddOD.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddOD.Name = "cmdAddOD"
        Me.cmdAddOD.Size = New System.Drawing.Size(33, 42)
        Me.cmdAddOD.Text = "OD"
        Me.cmdAddOD.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdAddODMatrix
        '
        Me.cmdAddODMatrix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' New Local Matrix takes its image from ResourceAssets, while New Local Location takes its
        ' image from the resource file. The two icons are therefore kept in different places.
        Me.cmdAddODMatrix.Image = Global.ProjectResources.ResourceAssets.btn_add_local_matrix
        Me.cmdAddODMatrix.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdAddODMatrix.Name = "cmdAddODMatrix"
        Me.cmdAddODMatrix.Size = New System.Drawing.Size(190, 22)
        Me.cmdAddODMatrix.Text = "New Local Matrix"
        '
        'cmdAddODLocation
        '
        Me.cmdAddODLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddODLocation.Image = CType(resources.GetObject("cmdAddODLocation.Image"), System.Drawing.Image)
        Me.cmdAddODLocation.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdAddODLocation.Name = "cmdAddODLocation"
        Me.cmdAddODLocation.Size = New System.Drawing.Size(190, 22)
        Me.cmdAddODLocation.Text = "New Local Location"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(187, 6)
        '
        'cmdAddWideAreaMatrix
        '
        Me.cmdAddWideAreaMatrix.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddWideAreaMatrix.Image = Global.ProjectResources.ResourceAssets.btn_add_widearea_matrix
        Me.cmdAddWideAreaMatrix.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdAddWideAreaMatrix.Name = "cmdAddWideAreaMatrix"
        Me.cmdAddWideAreaMatrix.Size = New System.Drawing.Size(190, 22)
        Me.cmdAddWideAreaMatrix.Text = "New Wide-Area Matrix"
        '
        'cmdAddWideAreaLocation
        '
        Me.cmdAddWideAreaLocation.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddWideAreaLocation.Image = Global.ProjectResources.ResourceAssets.btn_add_widearea_location
        ' New Wide-Area Location treats Magenta as transparent. The other three entries in this
        ' list treat White as transparent.
        Me.cmdAddWideAreaLocation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddWideAreaLocation.Name = "cmdAddWideAreaLocation"
        Me.cmdAddWideAreaLocation.Size = New System.Drawing.Size(190, 22)
        Me.cmdAddWideAreaLocation.Text = "New Wide-Area Location"
        '
        'cmdAddArm
        '
        Me.cmdAddArm.AutoToolTip = False
        ' The same five control types, in the same order and with the same texts, appear under
        ' Link and in both Control Type submenus. Changing one list leaves the other three as they
        ' are.
        Me.cmdAddArm.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAddArmSignal, Me.ToolStripSeparator71, Me.cmdAddArmSignalGiveway, Me.cmdAddArmBottleneckGiveway, Me.cmdAddArmGiveway, Me.ToolStripSeparator72, Me.cmdAddArmBottleneck, Me.cmdAddArmUnrestricted})
        Me.cmdAddArm.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddArm.Image = CType(resources.GetObject("cmdAddArm.Image"), System.Drawing.Image)
        Me.cmdAddArm.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddArm.Name = "cmdAddArm"
        Me.cmdAddArm.Size = New System.Drawing.Size(48, 42)
        ' A line break splits the label over two lines, as on the other two-word buttons. Removing
        ' it widens the button beyond 48 pixels.
        Me.cmdAddArm.Text = "Traffic" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Stream"
        Me.cmdAddArm.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdAddArmSignal
        '
        Me.cmdAddArmSignal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Each control-type entry reads its image from the resource file under a key named after
        ' its own field. The Traffic Stream and Link lists and both Control Type submenus each
        ' hold their own image entries, so replacing one picture means updating every matching
        ' key.
        Me.cmdAddArmSignal.Image = CType(resources.GetObject("cmdAddArmSignal.Image"), System.Drawing.Image)
        Me.cmdAddArmSignal.Name = "cmdAddArmSignal"
        Me.cmdAddArmSignal.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddArmSignal.Text = "Signalised"
        '
        'ToolStripSeparator71
        '
        Me.ToolStripSeparator71.Name = "ToolStripSeparator71"
        Me.ToolStripSeparator71.Size = New System.Drawing.Size(177, 6)
        '
        'cmdAddArmSignalGiveway
        '
        Me.cmdAddArmSignalGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddArmSignalGiveway.Image = CType(resources.GetObject("cmdAddArmSignalGiveway.Image"), System.Drawing.Image)
        Me.cmdAddArmSignalGiveway.Name = "cmdAddArmSignalGiveway"
        Me.cmdAddArmSignalGiveway.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddArmSignalGiveway.Text = "Signalised Giveway"
        '
        'cmdAddArmBottleneckGiveway
        '
        Me.cmdAddArmBottleneckGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddArmBottleneckGiveway.Image = CType(resources.GetObject("cmdAddArmBottleneckGiveway.Image"), System.Drawing.Image)
        Me.cmdAddArmBottleneckGiveway.Name = "cmdAddArmBottleneckGiveway"
        Me.cmdAddArmBottleneckGiveway.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddArmBottleneckGiveway.Text = "Giveway with Sat Flow"
        '
        'cmdAddArmGiveway
        '
        Me.cmdAddArmGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddArmGiveway.Image = CType(resources.GetObject("cmdAddArmGiveway.Image"), System.Drawing.Image)
        Me.cmdAddArmGiveway.Name = "cmdAddArmGiveway"
        Me.cmdAddArmGiveway.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddArmGiveway.Text = "Giveway"
        '
        'ToolStripSeparator72
        '
        Me.ToolStripSeparator72.Name = "ToolStripSeparator72"
        Me.ToolStripSeparator72.Size = New System.Drawing.Size(177, 6)
        '
        'cmdAddArmBottleneck
        '
        Me.cmdAddArmBottleneck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddArmBottleneck.Image = CType(resources.GetObject("cmdAddArmBottleneck.Image"), System.Drawing.Image)
        Me.cmdAddArmBottleneck.Name = "cmdAddArmBottleneck"
        Me.cmdAddArmBottleneck.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddArmBottleneck.Text = "Bottleneck"
        '
        'cmdAddArmUnrestricted
        '
        Me.cmdAddArmUnrestricted.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddArmUnrestricted.Image = CType(resources.GetObject("cmdAddArmUnrestricted.Image"), System.Drawing.Image)
        Me.cmdAddArmUnrestricted.Name = "cmdAddArmUnrestricted"
        Me.cmdAddArmUnrestricted.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddArmUnrestricted.Text = "Unrestricted"
        '
        'cmdAddLink
        '
        Me.cmdAddLink.AutoToolTip = False
        Me.cmdAddLink.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdAddLinkSignal, Me.ToolStripSeparator73, Me.cmdAddLinkSignalGiveway, Me.cmdAddLinkBottleneckGiveway, Me.cmdAddLinkGiveway, Me.ToolStripSeparator74, Me.cmdAddLinkBottleneck, Me.cmdAddLinkUnrestricted})
        Me.cmdAddLink.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLink.Image = CType(resources.GetObject("cmdAddLink.Image"), System.Drawing.Image)
        ' Link is the only bottom-strip button that treats Silver as transparent.
        Me.cmdAddLink.ImageTransparentColor = System.Drawing.Color.Silver
        Me.cmdAddLink.Name = "cmdAddLink"
        Me.cmdAddLink.Size = New System.Drawing.Size(34, 42)
        Me.cmdAddLink.Text = "Link"
        Me.cmdAddLink.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdAddLinkSignal
        '
        Me.cmdAddLinkSignal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLinkSignal.Image = CType(resources.GetObject("cmdAddLinkSignal.Image"), System.Drawing.Image)
        Me.cmdAddLinkSignal.Name = "cmdAddLinkSignal"
        Me.cmdAddLinkSignal.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddLinkSignal.Text = "Signalised"
        '
        'ToolStripSeparator73
        '
        Me.ToolStripSeparator73.Name = "ToolStripSeparator73"
        Me.ToolStripSeparator73.Size = New System.Drawing.Size(177, 6)
        '
        'cmdAddLinkSignalGiveway
        '
        Me.cmdAddLinkSignalGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLinkSignalGiveway.Image = CType(resources.GetObject("cmdAddLinkSignalGiveway.Image"), System.Drawing.Image)
        Me.cmdAddLinkSignalGiveway.Name = "cmdAddLinkSignalGiveway"
        Me.cmdAddLinkSignalGiveway.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddLinkSignalGiveway.Text = "Signalised Giveway"
        '
        'cmdAddLinkBottleneckGiveway
        '
        Me.cmdAddLinkBottleneckGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLinkBottleneckGiveway.Image = CType(resources.GetObject("cmdAddLinkBottleneckGiveway.Image"), System.Drawing.Image)
        Me.cmdAddLinkBottleneckGiveway.Name = "cmdAddLinkBottleneckGiveway"
        Me.cmdAddLinkBottleneckGiveway.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddLinkBottleneckGiveway.Text = "Giveway with Sat Flow"
        '
        'cmdAddLinkGiveway
        '
        Me.cmdAddLinkGiveway.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLinkGiveway.Image = CType(resources.GetObject("cmdAddLinkGiveway.Image"), System.Drawing.Image)
        Me.cmdAddLinkGiveway.Name = "cmdAddLinkGiveway"
        Me.cmdAddLinkGiveway.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddLinkGiveway.Text = "Giveway"
        '
        'ToolStripSeparator74
        '
        Me.ToolStripSeparator74.Name = "ToolStripSeparator74"
        Me.ToolStripSeparator74.Size = New System.Drawing.Size(177, 6)
        '
        'cmdAddLinkBottleneck
        '
        Me.cmdAddLinkBottleneck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLinkBottleneck.Image = CType(resources.GetObject("cmdAddLinkBottleneck.Image"), System.Drawing.Image)
        Me.cmdAddLinkBottleneck.Name = "cmdAddLinkBottleneck"
        Me.cmdAddLinkBottleneck.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddLinkBottleneck.Text = "Bottleneck"
        '
        'cmdAddLinkUnrestricted
        '
        Me.cmdAddLinkUnrestricted.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLinkUnrestricted.Image = CType(resources.GetObject("cmdAddLinkUnrestricted.Image"), System.Drawing.Image)
        Me.cmdAddLinkUnrestricted.Name = "cmdAddLinkUnrestricted"
        Me.cmdAddLinkUnrestricted.Size = New System.Drawing.Size(180, 22)
        Me.cmdAddLinkUnrestricted.Text = "Unrestricted"
        '
        'cmdAddPedLink
        '
        Me.cmdAddPedLink.AutoToolTip = False
        Me.cmdAddPedLink.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddPedLink.Image = CType(resources.GetObject("cmdAddPedLink.Image"), System.Drawing.Image)
        Me.cmdAddPedLink.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddPedLink.Name = "cmdAddPedLink"
        Me.cmdAddPedLink.Size = New System.Drawing.Size(44, 42)
        Me.cmdAddPedLink.Text = "Crossing"
        Me.cmdAddPedLink.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdAddBottleNode
        '
        Me.cmdAddBottleNode.AutoToolTip = False
        Me.cmdAddBottleNode.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddBottleNode.Image = CType(resources.GetObject("cmdAddBottleNode.Image"), System.Drawing.Image)
        Me.cmdAddBottleNode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddBottleNode.Name = "cmdAddBottleNode"
        Me.cmdAddBottleNode.Size = New System.Drawing.Size(35, 42)
        ' A line break stacks "Traffic" over "Node", which keeps the button 35 pixels wide.
        Me.cmdAddBottleNode.Text = "Traffic" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Node"
        Me.cmdAddBottleNode.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator75
        '
        Me.ToolStripSeparator75.Name = "ToolStripSeparator75"
        ' Separators on the bottom strip are 45 tall, matching ToolStrip1's height.
        Me.ToolStripSeparator75.Size = New System.Drawing.Size(6, 45)
        '
        'cmdAddJunction
        '
        Me.cmdAddJunction.AutoToolTip = False
        Me.cmdAddJunction.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddJunction.Image = CType(resources.GetObject("cmdAddJunction.Image"), System.Drawing.Image)
        Me.cmdAddJunction.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddJunction.Name = "cmdAddJunction"
        Me.cmdAddJunction.Size = New System.Drawing.Size(42, 42)
        Me.cmdAddJunction.Text = "Junction"
        Me.cmdAddJunction.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(6, 45)
        '
        'cmdAddLabelR
        '
        Me.cmdAddLabelR.AutoToolTip = False
        Me.cmdAddLabelR.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddLabelR.Image = CType(resources.GetObject("cmdAddLabelR.Image"), System.Drawing.Image)
        Me.cmdAddLabelR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAddLabelR.Name = "cmdAddLabelR"
        ' At 30 wide, Label is the narrowest captioned button on the bottom strip. The others
        ' start between 33 and 59.
        Me.cmdAddLabelR.Size = New System.Drawing.Size(30, 42)
        Me.cmdAddLabelR.Text = "Label"
        Me.cmdAddLabelR.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(6, 45)
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(111, 42)
        ' The leading spaces push the label away from the separator before it. The 111-pixel width
        ' includes them.
        Me.ToolStripLabel2.Text = "      Manipulate..."
        '
        'cmdConnectItems
        '
        Me.cmdConnectItems.AutoToolTip = False
        Me.cmdConnectItems.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Connect and Share Links are the only bottom buttons with resource-file images that treat
        ' White as transparent. The other resource-file images there use Magenta or Silver.
        Me.cmdConnectItems.Image = CType(resources.GetObject("cmdConnectItems.Image"), System.Drawing.Image)
        Me.cmdConnectItems.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdConnectItems.Name = "cmdConnectItems"
        Me.cmdConnectItems.Size = New System.Drawing.Size(43, 42)
        Me.cmdConnectItems.Text = "Connect"
        Me.cmdConnectItems.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdMoveLanes
        '
        Me.cmdMoveLanes.AutoToolTip = False
        Me.cmdMoveLanes.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMoveLanes.Image = Global.ProjectResources.ResourceAssets.btn_move_lanes
        Me.cmdMoveLanes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdMoveLanes.Name = "cmdMoveLanes"
        ' Move Lanes keeps its two words on one line. At 59 it is the widest button on the bottom
        ' strip, while the two-line captions such as Traffic Stream stay near 48.
        Me.cmdMoveLanes.Size = New System.Drawing.Size(59, 42)
        Me.cmdMoveLanes.Text = "Move Lanes"
        Me.cmdMoveLanes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'cmdSharedLinks
        '
        Me.cmdSharedLinks.AutoToolTip = False
        Me.cmdSharedLinks.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSharedLinks.Image = CType(resources.GetObject("cmdSharedLinks.Image"), System.Drawing.Image)
        Me.cmdSharedLinks.ImageTransparentColor = System.Drawing.Color.White
        Me.cmdSharedLinks.Name = "cmdSharedLinks"
        Me.cmdSharedLinks.Size = New System.Drawing.Size(56, 42)
        Me.cmdSharedLinks.Text = "Share Links"
        Me.cmdSharedLinks.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        '
        'ToolStripSeparator44
        '
        Me.ToolStripSeparator44.Name = "ToolStripSeparator44"
        ' ToolStripSeparator44 is the last entry in the bottom strip's array, so it draws a rule
        ' after Share Links with no item after it.
        Me.ToolStripSeparator44.Size = New System.Drawing.Size(6, 45)
        '
        'cmdExplodeView
        '
        Me.cmdExplodeView.AutoToolTip = False
        Me.cmdExplodeView.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExplodeView.Image = CType(resources.GetObject("cmdExplodeView.Image"), System.Drawing.Image)
        ' ImageScaling None draws this image at its own size rather than scaling it to the strip's
        ' image size. That is why this button is 31 tall while its neighbours are 42.
        Me.cmdExplodeView.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.cmdExplodeView.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdExplodeView.Name = "cmdExplodeView"
        Me.cmdExplodeView.Size = New System.Drawing.Size(41, 31)
        Me.cmdExplodeView.Text = "Spacing"
        Me.cmdExplodeView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        ' Enabled is already True by default; this line does not change the starting state.
        Me.cmdExplodeView.Enabled = True
        '
        'cmdAddSignalController
        '
        Me.cmdAddSignalController.Name = "cmdAddSignalController"
        Me.cmdAddSignalController.Size = New System.Drawing.Size(23, 23)
        '
        'ctxNode
        '
        Me.ctxNode.DropShadowEnabled = False
        ' Rows appear as copy, delete, separator, add new, separator, Properties. The two
        ' separators are NodeMenuSeparator and DisplayMenuSeparator, whose runtime Names are tss22
        ' and tss18.
        Me.ctxNode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddCopyNode, Me.mnuDeleteNode, Me.NodeMenuSeparator, Me.mnuAddNewNode, Me.DisplayMenuSeparator, Me.mnuNodeProperties})
        ' DropShadowEnabled False, set above, removes the shadow drawn under the menu. Fourteen of
        ' the eighteen context menus turn it off; ctxTrafficStream, ctxLane, ctxODConnection and
        ' ctxTimingWheel keep the default shadow.
        Me.ctxNode.Name = "ctxNode"
        ' 4 items × 22 + 2 separators × 6 + 4 = 104.
        Me.ctxNode.Size = New System.Drawing.Size(219, 104)
        '
        'mnuAddCopyNode
        '
        Me.mnuAddCopyNode.Name = "mnuAddCopyNode"
        ' Each context menu is one pixel wider than its items: ctxNode is 219 and its items 218,
        ' ctxArmSegment 274 and 273, ctxTimingWheel 177 and 176. The same holds for every menu
        ' that has items.
        Me.mnuAddCopyNode.Size = New System.Drawing.Size(218, 22)
        Me.mnuAddCopyNode.Text = "Add copy of Traffic Node X"
        '
        'mnuDeleteNode
        '
        Me.mnuDeleteNode.Name = "mnuDeleteNode"
        Me.mnuDeleteNode.Size = New System.Drawing.Size(218, 22)
        Me.mnuDeleteNode.Text = "Delete Traffic Node X"
        '
        'NodeMenuSeparator
        '
        Me.NodeMenuSeparator.Name = "tss22"
        Me.NodeMenuSeparator.Size = New System.Drawing.Size(215, 6)
        '
        'mnuAddNewNode
        '
        Me.mnuAddNewNode.Name = "mnuAddNewNode"
        Me.mnuAddNewNode.Size = New System.Drawing.Size(218, 22)
        Me.mnuAddNewNode.Text = "Add new Traffic Node"
        '
        'DisplayMenuSeparator
        '
        Me.DisplayMenuSeparator.Name = "tss18"
        Me.DisplayMenuSeparator.Size = New System.Drawing.Size(215, 6)
        '
        'mnuNodeProperties
        '
        Me.mnuNodeProperties.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNode})
        ' The Properties entry is bold; its submenu has a single Node entry.
        Me.mnuNodeProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuNodeProperties.Name = "mnuNodeProperties"
        Me.mnuNodeProperties.Size = New System.Drawing.Size(218, 22)
        Me.mnuNodeProperties.Text = "Properties"
        '
        'mnuNode
        '
        Me.mnuNode.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuNode.Name = "mnuNode"
        Me.mnuNode.Size = New System.Drawing.Size(99, 22)
        Me.mnuNode.Text = "Node"
        '
        'mnuAddCopySignalController
        '
        Me.mnuAddCopySignalController.Name = "mnuAddCopySignalController"
        ' mnuAddCopySignalController and mnuDeleteSignalController get no Text here, so the first
        ' two rows of ctxSignalController start with empty captions. Each still takes 22 pixels of
        ' the menu's 170-pixel height.
        Me.mnuAddCopySignalController.Size = New System.Drawing.Size(212, 22)
        '
        'mnuDeleteSignalController
        '
        Me.mnuDeleteSignalController.Name = "mnuDeleteSignalController"
        Me.mnuDeleteSignalController.Size = New System.Drawing.Size(212, 22)
        '
        'ctxSignalController
        '
        Me.ctxSignalController.DropShadowEnabled = False
        ' 7 items × 22 + 2 separators × 6 + 4 = 170.
        Me.ctxSignalController.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddCopySignalController, Me.mnuDeleteSignalController, Me.mnuAddNewSignalController, Me.ToolStripSeparator70, Me.mnuShowTimingWheel, Me.ToolStripSeparator81, Me.mnuShowIntergreen, Me.mnuStageSequenceDiagram, Me.mnuShowLinkTimings})
        Me.ctxSignalController.Name = "ctxSignalController"
        Me.ctxSignalController.Size = New System.Drawing.Size(213, 170)
        '
        'mnuAddNewSignalController
        '
        Me.mnuAddNewSignalController.Name = "mnuAddNewSignalController"
        Me.mnuAddNewSignalController.Size = New System.Drawing.Size(212, 22)
        ' Add new Signal Controller is the first row of ctxSignalController with a caption.
        ' ToolStripSeparator70 sits below it, before the timing wheel entry.
        Me.mnuAddNewSignalController.Text = "Add new Signal Controller"
        '
        'ToolStripSeparator70
        '
        Me.ToolStripSeparator70.Name = "ToolStripSeparator70"
        Me.ToolStripSeparator70.Size = New System.Drawing.Size(209, 6)
        '
        'mnuShowTimingWheel
        '
        Me.mnuShowTimingWheel.CheckOnClick = True
        ' Show Timing Wheel ticks itself on click. Hide Timing Wheel in ctxTimingWheel is a
        ' separate item with no connection to this one here, so hiding the wheel from that menu
        ' leaves this tick as it is unless code clears it.
        Me.mnuShowTimingWheel.Name = "mnuShowTimingWheel"
        Me.mnuShowTimingWheel.Size = New System.Drawing.Size(212, 22)
        Me.mnuShowTimingWheel.Text = "Show Timing Wheel"
        '
        'ToolStripSeparator81
        '
        Me.ToolStripSeparator81.Name = "ToolStripSeparator81"
        Me.ToolStripSeparator81.Size = New System.Drawing.Size(209, 6)
        '
        'mnuShowIntergreen
        '
        Me.mnuShowIntergreen.Image = Global.ProjectResources.ResourceAssets.pic_IG
        ' The three diagram entries take ResourceAssets images and set no transparent colour, so
        ' each image is drawn exactly as stored.
        Me.mnuShowIntergreen.Name = "mnuShowIntergreen"
        Me.mnuShowIntergreen.Size = New System.Drawing.Size(212, 22)
        Me.mnuShowIntergreen.Text = "Intergreen Matrix"
        '
        'mnuStageSequenceDiagram
        '
        Me.mnuStageSequenceDiagram.Image = Global.ProjectResources.ResourceAssets.pic_stage_sequence
        Me.mnuStageSequenceDiagram.Name = "mnuStageSequenceDiagram"
        Me.mnuStageSequenceDiagram.Size = New System.Drawing.Size(212, 22)
        Me.mnuStageSequenceDiagram.Text = "Stage Sequence Diagram"
        '
        'mnuShowLinkTimings
        '
        Me.mnuShowLinkTimings.Image = Global.ProjectResources.ResourceAssets.pic_link_timings
        Me.mnuShowLinkTimings.Name = "mnuShowLinkTimings"
        Me.mnuShowLinkTimings.Size = New System.Drawing.Size(212, 22)
        Me.mnuShowLinkTimings.Text = "Phase Timings Diagram"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(231, 6)
        '
        'ctxODMatrix
        '
        Me.ctxODMatrix.DropShadowEnabled = False
        ' 4 items × 22 + 2 separators × 6 + 4 = 104.
        Me.ctxODMatrix.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOdMatrixAddCopyOf, Me.mnuOdMatrixDelete, Me.ToolStripSeparator32, Me.mnuOdMatrixAddNew, Me.ToolStripSeparator33, Me.mnuOdMatrixShowFlowAllocationTool})
        ' Name is set to "ctxSource", which is also the Name of ctxSource and ctxODLocation. A
        ' lookup by Name string cannot tell these three menus apart; the fields can.
        Me.ctxODMatrix.Name = "ctxSource"
        Me.ctxODMatrix.Size = New System.Drawing.Size(189, 104)
        '
        'mnuOdMatrixAddCopyOf
        '
        Me.mnuOdMatrixAddCopyOf.Name = "mnuOdMatrixAddCopyOf"
        Me.mnuOdMatrixAddCopyOf.Size = New System.Drawing.Size(188, 22)
        Me.mnuOdMatrixAddCopyOf.Text = "Add copy of Matrix X"
        '
        'mnuOdMatrixDelete
        '
        Me.mnuOdMatrixDelete.Name = "mnuOdMatrixDelete"
        Me.mnuOdMatrixDelete.Size = New System.Drawing.Size(188, 22)
        Me.mnuOdMatrixDelete.Text = "Delete Matrix X"
        '
        'ToolStripSeparator32
        '
        Me.ToolStripSeparator32.Name = "ToolStripSeparator32"
        Me.ToolStripSeparator32.Size = New System.Drawing.Size(185, 6)
        '
        'mnuOdMatrixAddNew
        '
        Me.mnuOdMatrixAddNew.Name = "mnuOdMatrixAddNew"
        Me.mnuOdMatrixAddNew.Size = New System.Drawing.Size(188, 22)
        Me.mnuOdMatrixAddNew.Text = "Add new Local Matrix"
        '
        'ToolStripSeparator33
        '
        Me.ToolStripSeparator33.Name = "ToolStripSeparator33"
        Me.ToolStripSeparator33.Size = New System.Drawing.Size(185, 6)
        '
        'mnuOdMatrixShowFlowAllocationTool
        '
        Me.mnuOdMatrixShowFlowAllocationTool.Image = Global.ProjectResources.ResourceAssets.ODmatrix
        Me.mnuOdMatrixShowFlowAllocationTool.Name = "mnuOdMatrixShowFlowAllocationTool"
        Me.mnuOdMatrixShowFlowAllocationTool.Size = New System.Drawing.Size(188, 22)
        Me.mnuOdMatrixShowFlowAllocationTool.Text = "OD Flows..."
        '
        'ToolStripSeparator34
        '
        Me.ToolStripSeparator34.Name = "ToolStripSeparator34"
        Me.ToolStripSeparator34.Size = New System.Drawing.Size(185, 6)
        '
        'ctxSource
        '
        Me.ctxSource.DropShadowEnabled = False
        ' 5 items × 22 + 1 separator × 6 + 4 = 120.
        Me.ctxSource.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSegmentDeleteUpstream, Me.ToolStripSeparator61, Me.mnuAddSourceSection, Me.mnuDeleteSourceSection, Me.mnuStraightenSource, Me.mnuRecurveSourceBends})
        Me.ctxSource.Name = "ctxSource"
        Me.ctxSource.Size = New System.Drawing.Size(195, 120)
        '
        'mnuSegmentDeleteUpstream
        '
        Me.mnuSegmentDeleteUpstream.Name = "mnuSegmentDeleteUpstream"
        Me.mnuSegmentDeleteUpstream.Size = New System.Drawing.Size(194, 22)
        Me.mnuSegmentDeleteUpstream.Text = "(Delete connector)"
        '
        'ToolStripSeparator61
        '
        Me.ToolStripSeparator61.Name = "ToolStripSeparator61"
        Me.ToolStripSeparator61.Size = New System.Drawing.Size(191, 6)
        '
        'mnuAddSourceSection
        '
        Me.mnuAddSourceSection.Name = "mnuAddSourceSection"
        Me.mnuAddSourceSection.Size = New System.Drawing.Size(194, 22)
        Me.mnuAddSourceSection.Text = "Add new curve section"
        '
        'mnuDeleteSourceSection
        '
        Me.mnuDeleteSourceSection.Name = "mnuDeleteSourceSection"
        Me.mnuDeleteSourceSection.Size = New System.Drawing.Size(194, 22)
        Me.mnuDeleteSourceSection.Text = "Delete curve section"
        '
        'mnuStraightenSource
        '
        Me.mnuStraightenSource.Name = "mnuStraightenSource"
        Me.mnuStraightenSource.Size = New System.Drawing.Size(194, 22)
        Me.mnuStraightenSource.Text = "Straighten"
        '
        'mnuRecurveSourceBends
        '
        Me.mnuRecurveSourceBends.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuRecurveSourceBends.Name = "mnuRecurveSourceBends"
        Me.mnuRecurveSourceBends.Size = New System.Drawing.Size(194, 22)
        Me.mnuRecurveSourceBends.Text = "Recurve"
        '
        'ToolStripSeparator60
        '
        Me.ToolStripSeparator60.Name = "ToolStripSeparator60"
        Me.ToolStripSeparator60.Size = New System.Drawing.Size(191, 6)
        '
        'ctxLinkNode
        '
        Me.ctxLinkNode.DropShadowEnabled = False
        ' A single entry: 22 + 4 = 26.
        Me.ctxLinkNode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeleteBend})
        Me.ctxLinkNode.Name = "ctxLinkNode"
        Me.ctxLinkNode.Size = New System.Drawing.Size(179, 26)
        '
        'mnuDeleteBend
        '
        Me.mnuDeleteBend.Name = "mnuDeleteBend"
        Me.mnuDeleteBend.Size = New System.Drawing.Size(178, 22)
        Me.mnuDeleteBend.Text = "Delete Bend Handle"
        '
        'ctxLinkSegment
        '
        Me.ctxLinkSegment.DropShadowEnabled = False
        Me.ctxLinkSegment.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddCopyLink, Me.mnuSplitLink, Me.mnuDeleteLink, Me.ToolStripSeparator26, Me.mnuAddNewLink, Me.ToolStripSeparator12, Me.mnuAddLinkBend, Me.mnuDeleteSegment, Me.mnuStraightenLink, Me.ToolStripSeparator22, Me.mnuLeftMovement, Me.mnuStraightMovement, Me.mnuRightMovement, Me.ToolStripSeparator10, Me.mnuLinkControlType, Me.mnuLinkControllingPhases, Me.ToolStripSeparator25, Me.mnuLinkProperties})
        Me.ctxLinkSegment.Name = "ctxLinkSegment"
        ' 13 items × 22 + 5 separators × 6 + 4 = 320.
        Me.ctxLinkSegment.Size = New System.Drawing.Size(185, 320)
        '
        'mnuAddCopyLink
        '
        Me.mnuAddCopyLink.Name = "mnuAddCopyLink"
        Me.mnuAddCopyLink.Size = New System.Drawing.Size(184, 22)
        ' Add copy of Link X, Split Link X and Delete Link X form the first group. The X is
        ' literal caption text as set here.
        Me.mnuAddCopyLink.Text = "Add copy of Link X"
        '
        'mnuSplitLink
        '
        Me.mnuSplitLink.Name = "mnuSplitLink"
        Me.mnuSplitLink.Size = New System.Drawing.Size(184, 22)
        Me.mnuSplitLink.Text = "Split Link X"
        '
        'mnuDeleteLink
        '
        Me.mnuDeleteLink.Name = "mnuDeleteLink"
        Me.mnuDeleteLink.Size = New System.Drawing.Size(184, 22)
        Me.mnuDeleteLink.Text = "Delete Link X"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        Me.ToolStripSeparator26.Size = New System.Drawing.Size(181, 6)
        '
        'mnuAddNewLink
        '
        Me.mnuAddNewLink.Name = "mnuAddNewLink"
        Me.mnuAddNewLink.Size = New System.Drawing.Size(184, 22)
        Me.mnuAddNewLink.Text = "Add new Link"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(181, 6)
        '
        'mnuAddLinkBend
        '
        Me.mnuAddLinkBend.Name = "mnuAddLinkBend"
        Me.mnuAddLinkBend.Size = New System.Drawing.Size(184, 22)
        Me.mnuAddLinkBend.Text = "Add new link section"
        '
        'mnuDeleteSegment
        '
        Me.mnuDeleteSegment.Name = "mnuDeleteSegment"
        Me.mnuDeleteSegment.Size = New System.Drawing.Size(184, 22)
        Me.mnuDeleteSegment.Text = "Delete Link Section"
        '
        'mnuStraightenLink
        '
        Me.mnuStraightenLink.Name = "mnuStraightenLink"
        Me.mnuStraightenLink.Size = New System.Drawing.Size(184, 22)
        Me.mnuStraightenLink.Text = "Straighten Link"
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New System.Drawing.Size(181, 6)
        '
        'mnuLeftMovement
        '
        Me.mnuLeftMovement.Name = "mnuLeftMovement"
        Me.mnuLeftMovement.Size = New System.Drawing.Size(184, 22)
        ' The three User Arrow entries have no CheckOnClick. Choosing one raises Click and leaves
        ' every tick unchanged, so any tick that marks the current arrow has to be set from code.
        Me.mnuLeftMovement.Text = "Left User Arrow"
        '
        'mnuStraightMovement
        '
        Me.mnuStraightMovement.Name = "mnuStraightMovement"
        Me.mnuStraightMovement.Size = New System.Drawing.Size(184, 22)
        Me.mnuStraightMovement.Text = "Straight User Arrow"
        '
        'mnuRightMovement
        '
        Me.mnuRightMovement.Name = "mnuRightMovement"
        Me.mnuRightMovement.Size = New System.Drawing.Size(184, 22)
        Me.mnuRightMovement.Text = "Right User Arrow"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(181, 6)
        '
        'mnuLinkControlType
        '
        Me.mnuLinkControlType.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLinkSignalised, Me.ToolStripSeparator78, Me.mnuLinkSignalisedGiveway, Me.mnuLinkGivewayBottleneck, Me.mnuLinkGiveway, Me.ToolStripSeparator79, Me.mnuLinkBottleneck, Me.mnuLinkUnrestricted})
        ' This control type list matches the one in the arm menu and the two add-new drop-downs.
        Me.mnuLinkControlType.Name = "mnuLinkControlType"
        Me.mnuLinkControlType.Size = New System.Drawing.Size(184, 22)
        Me.mnuLinkControlType.Text = "Control Type"
        '
        'mnuLinkSignalised
        '
        Me.mnuLinkSignalised.Image = CType(resources.GetObject("mnuLinkSignalised.Image"), System.Drawing.Image)
        ' The control-type entries in the context menus set no Font, so they take the menu's
        ' default font. The same entries in the bottom-strip Traffic Stream and Link lists set
        ' Tahoma 8.25 explicitly.
        Me.mnuLinkSignalised.Name = "mnuLinkSignalised"
        Me.mnuLinkSignalised.Size = New System.Drawing.Size(191, 22)
        Me.mnuLinkSignalised.Text = "Signalised"
        '
        'ToolStripSeparator78
        '
        Me.ToolStripSeparator78.Name = "ToolStripSeparator78"
        Me.ToolStripSeparator78.Size = New System.Drawing.Size(188, 6)
        '
        'mnuLinkSignalisedGiveway
        '
        Me.mnuLinkSignalisedGiveway.Image = CType(resources.GetObject("mnuLinkSignalisedGiveway.Image"), System.Drawing.Image)
        Me.mnuLinkSignalisedGiveway.Name = "mnuLinkSignalisedGiveway"
        Me.mnuLinkSignalisedGiveway.Size = New System.Drawing.Size(191, 22)
        Me.mnuLinkSignalisedGiveway.Text = "Signalised Giveway"
        '
        'mnuLinkGivewayBottleneck
        '
        Me.mnuLinkGivewayBottleneck.Image = CType(resources.GetObject("mnuLinkGivewayBottleneck.Image"), System.Drawing.Image)
        Me.mnuLinkGivewayBottleneck.Name = "mnuLinkGivewayBottleneck"
        Me.mnuLinkGivewayBottleneck.Size = New System.Drawing.Size(191, 22)
        Me.mnuLinkGivewayBottleneck.Text = "Giveway with Sat Flow"
        '
        'mnuLinkGiveway
        '
        Me.mnuLinkGiveway.Image = CType(resources.GetObject("mnuLinkGiveway.Image"), System.Drawing.Image)
        Me.mnuLinkGiveway.Name = "mnuLinkGiveway"
        Me.mnuLinkGiveway.Size = New System.Drawing.Size(191, 22)
        Me.mnuLinkGiveway.Text = "Giveway"
        '
        'ToolStripSeparator79
        '
        Me.ToolStripSeparator79.Name = "ToolStripSeparator79"
        Me.ToolStripSeparator79.Size = New System.Drawing.Size(188, 6)
        '
        'mnuLinkBottleneck
        '
        Me.mnuLinkBottleneck.Image = CType(resources.GetObject("mnuLinkBottleneck.Image"), System.Drawing.Image)
        Me.mnuLinkBottleneck.Name = "mnuLinkBottleneck"
        Me.mnuLinkBottleneck.Size = New System.Drawing.Size(191, 22)
        Me.mnuLinkBottleneck.Text = "Bottleneck"
        '
        'mnuLinkUnrestricted
        '
        Me.mnuLinkUnrestricted.Image = CType(resources.GetObject("mnuLinkUnrestricted.Image"), System.Drawing.Image)
        Me.mnuLinkUnrestricted.Name = "mnuLinkUnrestricted"
        Me.mnuLinkUnrestricted.Size = New System.Drawing.Size(191, 22)
        Me.mnuLinkUnrestricted.Text = "Unrestricted"
        '
        'mnuLinkControllingPhases
        '
        Me.mnuLinkControllingPhases.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLinkSegmentSecondPhase})
        ' The submenu holds only one entry, Second Phase, as do the crossing and stream
        ' Controlling Phases submenus.
        Me.mnuLinkControllingPhases.Name = "mnuLinkControllingPhases"
        Me.mnuLinkControllingPhases.Size = New System.Drawing.Size(184, 22)
        Me.mnuLinkControllingPhases.Text = "Controlling Phases"
        '
        'mnuLinkSegmentSecondPhase
        '
        Me.mnuLinkSegmentSecondPhase.Name = "mnuLinkSegmentSecondPhase"
        ' Second Phase exists as three separate items, under the link, traffic stream and crossing
        ' Controlling Phases entries. Ticking or renaming one does not affect the other two.
        Me.mnuLinkSegmentSecondPhase.Size = New System.Drawing.Size(147, 22)
        Me.mnuLinkSegmentSecondPhase.Text = "Second Phase"
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        Me.ToolStripSeparator25.Size = New System.Drawing.Size(181, 6)
        '
        'mnuLinkProperties
        '
        Me.mnuLinkProperties.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLink, Me.mnuModelling, Me.mnuLinkFlows, Me.mnuEntrySource, Me.mnuGiveWayData})
        ' Bold marks the Properties entry, like the other Properties entries in these menus. Its
        ' submenu lists the pages in this array's order.
        Me.mnuLinkProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuLinkProperties.Name = "mnuLinkProperties"
        Me.mnuLinkProperties.Size = New System.Drawing.Size(184, 22)
        Me.mnuLinkProperties.Text = "Properties"
        '
        'mnuLink
        '
        Me.mnuLink.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ' Each Properties submenu entry fixes Regular Tahoma 8.25 for itself. It is therefore not
        ' bold, even though the Properties entry that opens it is.
        Me.mnuLink.Name = "mnuLink"
        Me.mnuLink.Size = New System.Drawing.Size(146, 22)
        Me.mnuLink.Text = "Link"
        '
        'mnuModelling
        '
        Me.mnuModelling.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuModelling.Name = "mnuModelling"
        Me.mnuModelling.Size = New System.Drawing.Size(146, 22)
        Me.mnuModelling.Text = "Modelling"
        '
        'mnuLinkFlows
        '
        Me.mnuLinkFlows.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuLinkFlows.Name = "mnuLinkFlows"
        Me.mnuLinkFlows.Size = New System.Drawing.Size(146, 22)
        Me.mnuLinkFlows.Text = "Link Flows"
        '
        'mnuEntrySource
        '
        Me.mnuEntrySource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuEntrySource.Name = "mnuEntrySource"
        Me.mnuEntrySource.Size = New System.Drawing.Size(146, 22)
        Me.mnuEntrySource.Text = "Entry Source"
        '
        'mnuGiveWayData
        '
        Me.mnuGiveWayData.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuGiveWayData.Name = "mnuGiveWayData"
        Me.mnuGiveWayData.Size = New System.Drawing.Size(146, 22)
        Me.mnuGiveWayData.Text = "Give Way Data"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        Me.ToolStripSeparator24.Size = New System.Drawing.Size(206, 6)
        '
        'mnuPedDoubleHeaded
        '
        Me.mnuPedDoubleHeaded.Name = "mnuPedDoubleHeaded"
        Me.mnuPedDoubleHeaded.Size = New System.Drawing.Size(196, 22)
        Me.mnuPedDoubleHeaded.Text = "Display double-headed"
        '
        'ctxODLocation
        '
        Me.ctxODLocation.DropShadowEnabled = False
        ' 3 items × 22 + 1 separator × 6 + 4 = 76.
        Me.ctxODLocation.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOdLocationAddCopyOf, Me.mnuOdLocationDelete, Me.ToolStripSeparator35, Me.mnuOdLocationAddNew})
        ' This menu shares the Name "ctxSource" with ctxSource and ctxODMatrix.
        Me.ctxODLocation.Name = "ctxSource"
        Me.ctxODLocation.Size = New System.Drawing.Size(219, 76)
        '
        'mnuOdLocationAddCopyOf
        '
        Me.mnuOdLocationAddCopyOf.Name = "mnuOdLocationAddCopyOf"
        Me.mnuOdLocationAddCopyOf.Size = New System.Drawing.Size(218, 22)
        Me.mnuOdLocationAddCopyOf.Text = "Add copy of OD Location X"
        '
        'mnuOdLocationDelete
        '
        Me.mnuOdLocationDelete.Name = "mnuOdLocationDelete"
        Me.mnuOdLocationDelete.Size = New System.Drawing.Size(218, 22)
        Me.mnuOdLocationDelete.Text = "Delete Location X"
        '
        'ToolStripSeparator35
        '
        Me.ToolStripSeparator35.Name = "ToolStripSeparator35"
        Me.ToolStripSeparator35.Size = New System.Drawing.Size(215, 6)
        '
        'mnuOdLocationAddNew
        '
        Me.mnuOdLocationAddNew.Name = "mnuOdLocationAddNew"
        Me.mnuOdLocationAddNew.Size = New System.Drawing.Size(218, 22)
        Me.mnuOdLocationAddNew.Text = "Add new Location"
        '
        'ToolStripSeparator36
        '
        Me.ToolStripSeparator36.Name = "ToolStripSeparator36"
        Me.ToolStripSeparator36.Size = New System.Drawing.Size(215, 6)
        '
        'ctxDefaultTransyt
        '
        Me.ctxDefaultTransyt.DropShadowEnabled = False
        ' 7 items × 22 + 4 separators × 6 + 4 = 182. The hidden delete and collection entries are
        ' included in that count.
        Me.ctxDefaultTransyt.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsTransyt, Me.SeparatorAfterNetworkSpacing, Me.mnuMaximiseR, Me.ToolStripSeparator84, Me.mnuCopyR, Me.mnuExportR, Me.tssDeleteSelection, Me.mnuDeleteSelection, Me.tssStoreCollection, Me.mnuStoreNewCollection, Me.mnuAddToExistingCollection})
        ' The runtime Name "ctxDefault" differs from the field name, so a lookup by Name must use
        ' "ctxDefault".
        Me.ctxDefaultTransyt.Name = "ctxDefault"
        Me.ctxDefaultTransyt.Size = New System.Drawing.Size(209, 182)
        '
        'mnuToolsTransyt
        '
        Me.mnuToolsTransyt.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GoToLinkToolStripMenuItem, Me.GoToTrafficStreamToolStripMenuItem, Me.GoToCrossingToolStripMenuItem, Me.GoToControllerStreamToolStripMenuItem, Me.GoToScaleRulerToolStripMenuItem, Me.SeparatorBeforeAdjustLinkSpacing, Me.mnuAdjustLinkSpacing, Me.mnuAdjustNetworkSpacing, Me.mnuReCurveAllSourceBends, Me.mnuStraightenAllSources, Me.cmdRotateModeR, Me.ToolStripSeparator55, Me.mnuALignNowR, Me.ToolStripSeparator43, Me.mnuAutoArrange})
        ' mnuToolsTransyt is the first row of ctxDefaultTransyt. It opens a 15-entry submenu that
        ' includes three separators; its rows are 209 wide and its separators 206.
        Me.mnuToolsTransyt.Name = "mnuToolsTransyt"
        Me.mnuToolsTransyt.Size = New System.Drawing.Size(208, 22)
        Me.mnuToolsTransyt.Text = "Tools"
        '
        'GoToLinkToolStripMenuItem
        '
        Me.GoToLinkToolStripMenuItem.Name = "GoToLinkToolStripMenuItem"
        Me.GoToLinkToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        ' The four Go to entries ending in an ellipsis and Go to Scale Ruler have no image and no
        ' CheckOnClick, so each raises only Click.
        Me.GoToLinkToolStripMenuItem.Text = "Go to Link..."
        '
        'GoToTrafficStreamToolStripMenuItem
        '
        Me.GoToTrafficStreamToolStripMenuItem.Name = "GoToTrafficStreamToolStripMenuItem"
        Me.GoToTrafficStreamToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.GoToTrafficStreamToolStripMenuItem.Text = "Go to Traffic Stream..."
        '
        'GoToCrossingToolStripMenuItem
        '
        Me.GoToCrossingToolStripMenuItem.Name = "GoToCrossingToolStripMenuItem"
        Me.GoToCrossingToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.GoToCrossingToolStripMenuItem.Text = "Go to Crossing..."
        '
        'GoToControllerStreamToolStripMenuItem
        '
        Me.GoToControllerStreamToolStripMenuItem.Name = "GoToControllerStreamToolStripMenuItem"
        Me.GoToControllerStreamToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.GoToControllerStreamToolStripMenuItem.Text = "Go to Controller Stream..."
        '
        'GoToScaleRulerToolStripMenuItem
        '
        Me.GoToScaleRulerToolStripMenuItem.Name = "GoToScaleRulerToolStripMenuItem"
        Me.GoToScaleRulerToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.GoToScaleRulerToolStripMenuItem.Text = "Go to Scale Ruler"
        '
        'SeparatorBeforeAdjustLinkSpacing
        '
        Me.SeparatorBeforeAdjustLinkSpacing.Name = "tss13"
        ' This separator's Name is tss13. Together with tss10 and tss12 further down, these
        ' separators answer only to their tss names in a lookup by key.
        Me.SeparatorBeforeAdjustLinkSpacing.Size = New System.Drawing.Size(206, 6)
        '
        'mnuAdjustLinkSpacing
        '
        Me.mnuAdjustLinkSpacing.Name = "mnuAdjustLinkSpacing"
        Me.mnuAdjustLinkSpacing.Size = New System.Drawing.Size(209, 22)
        Me.mnuAdjustLinkSpacing.Text = "Adjust link/arm spacing..."
        '
        'mnuAdjustNetworkSpacing
        '
        Me.mnuAdjustNetworkSpacing.Name = "mnuAdjustNetworkSpacing"
        Me.mnuAdjustNetworkSpacing.Size = New System.Drawing.Size(209, 22)
        Me.mnuAdjustNetworkSpacing.Text = "Adjust network spacing..."
        '
        'mnuReCurveAllSourceBends
        '
        Me.mnuReCurveAllSourceBends.Name = "mnuReCurveAllSourceBends"
        Me.mnuReCurveAllSourceBends.Size = New System.Drawing.Size(209, 22)
        Me.mnuReCurveAllSourceBends.Text = "Recurve all connectors"
        '
        'mnuStraightenAllSources
        '
        Me.mnuStraightenAllSources.Name = "mnuStraightenAllSources"
        Me.mnuStraightenAllSources.Size = New System.Drawing.Size(209, 22)
        Me.mnuStraightenAllSources.Text = "Straighten all connectors"
        '
        'ToolStripSeparator55
        '
        Me.ToolStripSeparator55.Name = "ToolStripSeparator55"
        Me.ToolStripSeparator55.Size = New System.Drawing.Size(206, 6)
        '
        'mnuALignNowR
        '
        Me.mnuALignNowR.Name = "mnuALignNowR"
        Me.mnuALignNowR.Size = New System.Drawing.Size(209, 22)
        ' (align now) sits between ToolStripSeparator55 and ToolStripSeparator43 as a group of
        ' one.
        Me.mnuALignNowR.Text = "(align now)"
        '
        'ToolStripSeparator43
        '
        Me.ToolStripSeparator43.Name = "ToolStripSeparator43"
        Me.ToolStripSeparator43.Size = New System.Drawing.Size(206, 6)
        '
        'mnuAutoArrange
        '
        Me.mnuAutoArrange.Name = "mnuAutoArrange"
        Me.mnuAutoArrange.Size = New System.Drawing.Size(209, 22)
        Me.mnuAutoArrange.Text = "Auto-arrange network"
        '
        'SeparatorAfterNetworkSpacing
        '
        Me.SeparatorAfterNetworkSpacing.Name = "tss10"
        ' 205 is 3 less than the 208-pixel rows of ctxDefaultTransyt. Inside the Tools submenu,
        ' where rows are 209, the separators are 206.
        Me.SeparatorAfterNetworkSpacing.Size = New System.Drawing.Size(205, 6)
        '
        'mnuMaximiseR
        '
        Me.mnuMaximiseR.Name = "mnuMaximiseR"
        Me.mnuMaximiseR.Size = New System.Drawing.Size(208, 22)
        Me.mnuMaximiseR.Text = "(maximise)"
        '
        'ToolStripSeparator84
        '
        Me.ToolStripSeparator84.Name = "ToolStripSeparator84"
        Me.ToolStripSeparator84.Size = New System.Drawing.Size(205, 6)
        '
        'mnuCopyR
        '
        Me.mnuCopyR.Name = "mnuCopyR"
        Me.mnuCopyR.Size = New System.Drawing.Size(208, 22)
        ' Copy and Export sit together between ToolStripSeparator84 and tssDeleteSelection, which
        ' starts hidden.
        Me.mnuCopyR.Text = "Copy"
        '
        'mnuExportR
        '
        Me.mnuExportR.Name = "mnuExportR"
        Me.mnuExportR.Size = New System.Drawing.Size(208, 22)
        Me.mnuExportR.Text = "Export"
        '
        'tssDeleteSelection
        '
        Me.tssDeleteSelection.Name = "tssDeleteSelection"
        Me.tssDeleteSelection.Size = New System.Drawing.Size(205, 6)
        ' This separator and the delete and new-collection entries after it start hidden. Add to
        ' existing collection starts visible.
        Me.tssDeleteSelection.Visible = False
        '
        'mnuDeleteSelection
        '
        Me.mnuDeleteSelection.Name = "mnuDeleteSelection"
        ' A worked trace of the eleven entries in ctxDefaultTransyt: four start hidden. The menu
        ' first opens as Tools, a separator, (maximise), a separator, Copy, Export and Add to
        ' existing collection.
        Me.mnuDeleteSelection.Size = New System.Drawing.Size(208, 22)
        Me.mnuDeleteSelection.Text = "Delete selected items"
        Me.mnuDeleteSelection.Visible = False
        '
        'tssStoreCollection
        '
        Me.tssStoreCollection.Name = "tssStoreCollection"
        Me.tssStoreCollection.Size = New System.Drawing.Size(205, 6)
        Me.tssStoreCollection.Visible = False
        '
        'mnuStoreNewCollection
        '
        Me.mnuStoreNewCollection.Name = "mnuStoreNewCollection"
        Me.mnuStoreNewCollection.Size = New System.Drawing.Size(208, 22)
        Me.mnuStoreNewCollection.Text = "Add to new collection"
        Me.mnuStoreNewCollection.Visible = False
        '
        'mnuAddToExistingCollection
        '
        Me.mnuAddToExistingCollection.Name = "mnuAddToExistingCollection"
        Me.mnuAddToExistingCollection.Size = New System.Drawing.Size(208, 22)
        Me.mnuAddToExistingCollection.Text = "Add to existing collection"
        '
        'mnuViewR
        '
        Me.mnuViewR.Name = "mnuViewR"
        Me.mnuViewR.Size = New System.Drawing.Size(185, 22)
        Me.mnuViewR.Text = "Show"
        '
        'SeparatorAfterToolsTransyt
        '
        Me.SeparatorAfterToolsTransyt.Name = "tss12"
        Me.SeparatorAfterToolsTransyt.Size = New System.Drawing.Size(286, 6)
        '
        'ctxArmSegment
        '
        Me.ctxArmSegment.DropShadowEnabled = False
        ' A worked trace: every Arm-tagged row, including both Arm separators, starts hidden. The
        ' menu therefore first opens at Add copy of Traffic Stream X, and ToolStripSeparator17 is
        ' the first separator shown.
        Me.ctxArmSegment.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddCopyArm, Me.mnuDeleteArm, Me.mnuAddNewArm, Me.mnuSplitArm, Me.ToolStripSeparator16, Me.mnuAddArmSection, Me.mnuDeleteArmSection, Me.mnuStraightenArm, Me.ToolStripSeparator46, Me.mnuArmProperties, Me.mnuAddCopyTrafficStream, Me.mnuAddNewTrafficStream, Me.cmdSeparateTrafficStream, Me.mnuDeleteTrafficStream, Me.ToolStripSeparator17, Me.mnuStreamLeftMovement, Me.mnuStreamAheadMovement, Me.mnuStreamRightMovement, Me.mnuStreamAutoSetUserMovements, Me.ToolStripSeparator15, Me.mnuTrafficStreamControlType, Me.mnuTrafficStreamControllingPhases, Me.ToolStripSeparator48, Me.mnuAddCopyLane, Me.mnuAddNewLane, Me.mnuSeparateLane, Me.mnuDeleteLane})
        Me.ctxArmSegment.Name = "ctxArmSegment"
        ' Context menu heights are 4 plus 22 for each item plus 6 for each separator. Here that
        ' gives 22 × 22 + 5 × 6 + 4 = 518. The figure counts the Arm entries that start hidden.
        Me.ctxArmSegment.Size = New System.Drawing.Size(274, 518)
        '
        'mnuAddCopyArm
        '
        Me.mnuAddCopyArm.Name = "mnuAddCopyArm"
        Me.mnuAddCopyArm.Size = New System.Drawing.Size(273, 22)
        ' Every entry tagged "Arm" starts with Visible = False. The "TrafficStream" and "Lane"
        ' entries in the same menu start visible, so the Arm entries only appear once something
        ' sets Visible on them.
        Me.mnuAddCopyArm.Tag = "Arm"
        Me.mnuAddCopyArm.Text = "Add copy of Arm X"
        Me.mnuAddCopyArm.Visible = False
        '
        'mnuDeleteArm
        '
        Me.mnuDeleteArm.Name = "mnuDeleteArm"
        Me.mnuDeleteArm.Size = New System.Drawing.Size(273, 22)
        Me.mnuDeleteArm.Tag = "Arm"
        Me.mnuDeleteArm.Text = "Delete Arm X"
        Me.mnuDeleteArm.Visible = False
        '
        'mnuAddNewArm
        '
        Me.mnuAddNewArm.Name = "mnuAddNewArm"
        Me.mnuAddNewArm.Size = New System.Drawing.Size(273, 22)
        Me.mnuAddNewArm.Tag = "Arm"
        Me.mnuAddNewArm.Text = "Add new Arm"
        Me.mnuAddNewArm.Visible = False
        '
        'mnuSplitArm
        '
        Me.mnuSplitArm.Name = "mnuSplitArm"
        Me.mnuSplitArm.Size = New System.Drawing.Size(273, 22)
        Me.mnuSplitArm.Tag = "Arm"
        Me.mnuSplitArm.Text = "Split Arm X"
        Me.mnuSplitArm.Visible = False
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(270, 6)
        Me.ToolStripSeparator16.Tag = "Arm"
        ' A separator carries a Tag like any other item. ToolStripSeparator16 and
        ' ToolStripSeparator46 therefore belong to the Arm group and start hidden with it.
        Me.ToolStripSeparator16.Visible = False
        '
        'mnuAddArmSection
        '
        Me.mnuAddArmSection.Name = "mnuAddArmSection"
        Me.mnuAddArmSection.Size = New System.Drawing.Size(273, 22)
        Me.mnuAddArmSection.Tag = "Arm"
        Me.mnuAddArmSection.Text = "Add new Arm section"
        Me.mnuAddArmSection.Visible = False
        '
        'mnuDeleteArmSection
        '
        Me.mnuDeleteArmSection.Name = "mnuDeleteArmSection"
        Me.mnuDeleteArmSection.Size = New System.Drawing.Size(273, 22)
        Me.mnuDeleteArmSection.Tag = "Arm"
        Me.mnuDeleteArmSection.Text = "Delete Arm Section"
        Me.mnuDeleteArmSection.Visible = False
        '
        'mnuStraightenArm
        '
        Me.mnuStraightenArm.Name = "mnuStraightenArm"
        Me.mnuStraightenArm.Size = New System.Drawing.Size(273, 22)
        Me.mnuStraightenArm.Tag = "Arm"
        Me.mnuStraightenArm.Text = "Straighten Arm"
        Me.mnuStraightenArm.Visible = False
        '
        'ToolStripSeparator46
        '
        Me.ToolStripSeparator46.Name = "ToolStripSeparator46"
        Me.ToolStripSeparator46.Size = New System.Drawing.Size(270, 6)
        Me.ToolStripSeparator46.Tag = "Arm"
        Me.ToolStripSeparator46.Visible = False
        '
        'mnuArmProperties
        '
        Me.mnuArmProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuArmProperties.Name = "mnuArmProperties"
        Me.mnuArmProperties.Size = New System.Drawing.Size(273, 22)
        Me.mnuArmProperties.Tag = "Arm"
        Me.mnuArmProperties.Text = "Arm Properties"
        Me.mnuArmProperties.Visible = False
        '
        'mnuAddCopyTrafficStream
        '
        Me.mnuAddCopyTrafficStream.Name = "mnuAddCopyTrafficStream"
        Me.mnuAddCopyTrafficStream.Size = New System.Drawing.Size(273, 22)
        Me.mnuAddCopyTrafficStream.Tag = "TrafficStream"
        ' Entries tagged "TrafficStream" start visible. The Tag is a plain String, so any code
        ' matching on it must use this exact spelling and case.
        Me.mnuAddCopyTrafficStream.Text = "Add copy of Traffic Stream X"
        '
        'mnuAddNewTrafficStream
        '
        Me.mnuAddNewTrafficStream.Name = "mnuAddNewTrafficStream"
        Me.mnuAddNewTrafficStream.Size = New System.Drawing.Size(273, 22)
        Me.mnuAddNewTrafficStream.Tag = "TrafficStream"
        Me.mnuAddNewTrafficStream.Text = "Add new Traffic Stream"
        '
        'cmdSeparateTrafficStream
        '
        Me.cmdSeparateTrafficStream.Name = "cmdSeparateTrafficStream"
        Me.cmdSeparateTrafficStream.Size = New System.Drawing.Size(273, 22)
        Me.cmdSeparateTrafficStream.Tag = "TrafficStream"
        Me.cmdSeparateTrafficStream.Text = "Separate Traffic Stream into new Arm"
        '
        'mnuDeleteTrafficStream
        '
        Me.mnuDeleteTrafficStream.Name = "mnuDeleteTrafficStream"
        Me.mnuDeleteTrafficStream.Size = New System.Drawing.Size(273, 22)
        Me.mnuDeleteTrafficStream.Tag = "TrafficStream"
        Me.mnuDeleteTrafficStream.Text = "Delete Traffic Stream X"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(270, 6)
        ' ToolStripSeparator17 carries the TrafficStream tag, although it divides the stream
        ' entries from the Lane-tagged arrow entries below it.
        Me.ToolStripSeparator17.Tag = "TrafficStream"
        '
        'mnuStreamLeftMovement
        '
        Me.mnuStreamLeftMovement.Name = "mnuStreamLeftMovement"
        Me.mnuStreamLeftMovement.Size = New System.Drawing.Size(273, 22)
        ' The arrow entries are tagged "Lane", not "TrafficStream", even though they sit between
        ' stream entries in the menu.
        Me.mnuStreamLeftMovement.Tag = "Lane"
        Me.mnuStreamLeftMovement.Text = "Left Arrow"
        '
        'mnuStreamAheadMovement
        '
        Me.mnuStreamAheadMovement.Name = "mnuStreamAheadMovement"
        Me.mnuStreamAheadMovement.Size = New System.Drawing.Size(273, 22)
        Me.mnuStreamAheadMovement.Tag = "Lane"
        Me.mnuStreamAheadMovement.Text = "Ahead Arrow"
        '
        'mnuStreamRightMovement
        '
        Me.mnuStreamRightMovement.Name = "mnuStreamRightMovement"
        Me.mnuStreamRightMovement.Size = New System.Drawing.Size(273, 22)
        Me.mnuStreamRightMovement.Tag = "Lane"
        Me.mnuStreamRightMovement.Text = "Right Arrow"
        '
        'mnuStreamAutoSetUserMovements
        '
        Me.mnuStreamAutoSetUserMovements.Name = "mnuStreamAutoSetUserMovements"
        Me.mnuStreamAutoSetUserMovements.Size = New System.Drawing.Size(273, 22)
        Me.mnuStreamAutoSetUserMovements.Tag = "Lane"
        ' Auto-set Arrows is the fourth Lane-tagged arrow entry. None of the four has
        ' CheckOnClick.
        Me.mnuStreamAutoSetUserMovements.Text = "Auto-set Arrows"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(270, 6)
        ' ToolStripSeparator15 is tagged TrafficStream and stands between the Lane-tagged arrows
        ' and Control Type.
        Me.ToolStripSeparator15.Tag = "TrafficStream"
        '
        'mnuTrafficStreamControlType
        '
        Me.mnuTrafficStreamControlType.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTrafficStreamSignalised, Me.ToolStripSeparator76, Me.mnuTrafficStreamSignalisedGiveway, Me.mnuTrafficStreamGivewayBottleneck, Me.mnuTrafficStreamGiveway, Me.ToolStripSeparator77, Me.mnuTrafficStreamBottleneck, Me.mnuTrafficStreamUnrestricted})
        ' This control type list matches the link menu's list.
        Me.mnuTrafficStreamControlType.Name = "mnuTrafficStreamControlType"
        Me.mnuTrafficStreamControlType.Size = New System.Drawing.Size(273, 22)
        Me.mnuTrafficStreamControlType.Tag = "TrafficStream"
        Me.mnuTrafficStreamControlType.Text = "Control Type"
        '
        'mnuTrafficStreamSignalised
        '
        Me.mnuTrafficStreamSignalised.Image = CType(resources.GetObject("mnuTrafficStreamSignalised.Image"), System.Drawing.Image)
        Me.mnuTrafficStreamSignalised.Name = "mnuTrafficStreamSignalised"
        Me.mnuTrafficStreamSignalised.Size = New System.Drawing.Size(191, 22)
        Me.mnuTrafficStreamSignalised.Text = "Signalised"
        '
        'ToolStripSeparator76
        '
        Me.ToolStripSeparator76.Name = "ToolStripSeparator76"
        Me.ToolStripSeparator76.Size = New System.Drawing.Size(188, 6)
        '
        'mnuTrafficStreamSignalisedGiveway
        '
        Me.mnuTrafficStreamSignalisedGiveway.Image = CType(resources.GetObject("mnuTrafficStreamSignalisedGiveway.Image"), System.Drawing.Image)
        Me.mnuTrafficStreamSignalisedGiveway.Name = "mnuTrafficStreamSignalisedGiveway"
        Me.mnuTrafficStreamSignalisedGiveway.Size = New System.Drawing.Size(191, 22)
        Me.mnuTrafficStreamSignalisedGiveway.Text = "Signalised Giveway"
        '
        'mnuTrafficStreamGivewayBottleneck
        '
        Me.mnuTrafficStreamGivewayBottleneck.Image = CType(resources.GetObject("mnuTrafficStreamGivewayBottleneck.Image"), System.Drawing.Image)
        Me.mnuTrafficStreamGivewayBottleneck.Name = "mnuTrafficStreamGivewayBottleneck"
        Me.mnuTrafficStreamGivewayBottleneck.Size = New System.Drawing.Size(191, 22)
        Me.mnuTrafficStreamGivewayBottleneck.Text = "Giveway with Sat Flow"
        '
        'mnuTrafficStreamGiveway
        '
        Me.mnuTrafficStreamGiveway.Image = CType(resources.GetObject("mnuTrafficStreamGiveway.Image"), System.Drawing.Image)
        Me.mnuTrafficStreamGiveway.Name = "mnuTrafficStreamGiveway"
        Me.mnuTrafficStreamGiveway.Size = New System.Drawing.Size(191, 22)
        Me.mnuTrafficStreamGiveway.Text = "Giveway"
        '
        'ToolStripSeparator77
        '
        Me.ToolStripSeparator77.Name = "ToolStripSeparator77"
        Me.ToolStripSeparator77.Size = New System.Drawing.Size(188, 6)
        '
        'mnuTrafficStreamBottleneck
        '
        Me.mnuTrafficStreamBottleneck.Image = CType(resources.GetObject("mnuTrafficStreamBottleneck.Image"), System.Drawing.Image)
        Me.mnuTrafficStreamBottleneck.Name = "mnuTrafficStreamBottleneck"
        Me.mnuTrafficStreamBottleneck.Size = New System.Drawing.Size(191, 22)
        Me.mnuTrafficStreamBottleneck.Text = "Bottleneck"
        '
        'mnuTrafficStreamUnrestricted
        '
        Me.mnuTrafficStreamUnrestricted.Image = CType(resources.GetObject("mnuTrafficStreamUnrestricted.Image"), System.Drawing.Image)
        Me.mnuTrafficStreamUnrestricted.Name = "mnuTrafficStreamUnrestricted"
        Me.mnuTrafficStreamUnrestricted.Size = New System.Drawing.Size(191, 22)
        Me.mnuTrafficStreamUnrestricted.Text = "Unrestricted"
        '
        'mnuTrafficStreamControllingPhases
        '
        Me.mnuTrafficStreamControllingPhases.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuArmSegmentSecondPhase})
        Me.mnuTrafficStreamControllingPhases.Name = "mnuTrafficStreamControllingPhases"
        Me.mnuTrafficStreamControllingPhases.Size = New System.Drawing.Size(273, 22)
        Me.mnuTrafficStreamControllingPhases.Tag = "TrafficStream"
        Me.mnuTrafficStreamControllingPhases.Text = "Controlling Phases"
        '
        'mnuArmSegmentSecondPhase
        '
        Me.mnuArmSegmentSecondPhase.Name = "mnuArmSegmentSecondPhase"
        Me.mnuArmSegmentSecondPhase.Size = New System.Drawing.Size(147, 22)
        ' This Second Phase entry has no Tag. Only its parent, mnuTrafficStreamControllingPhases,
        ' is tagged TrafficStream.
        Me.mnuArmSegmentSecondPhase.Text = "Second Phase"
        '
        'ToolStripSeparator48
        '
        Me.ToolStripSeparator48.Name = "ToolStripSeparator48"
        Me.ToolStripSeparator48.Size = New System.Drawing.Size(270, 6)
        ' ToolStripSeparator48 is tagged Lane and heads the four lane entries that close the menu.
        Me.ToolStripSeparator48.Tag = "Lane"
        '
        'mnuAddCopyLane
        '
        Me.mnuAddCopyLane.Name = "mnuAddCopyLane"
        Me.mnuAddCopyLane.Size = New System.Drawing.Size(273, 22)
        Me.mnuAddCopyLane.Tag = "Lane"
        Me.mnuAddCopyLane.Text = "Add copy of Lane X"
        '
        'mnuAddNewLane
        '
        Me.mnuAddNewLane.Name = "mnuAddNewLane"
        Me.mnuAddNewLane.Size = New System.Drawing.Size(273, 22)
        Me.mnuAddNewLane.Tag = "Lane"
        Me.mnuAddNewLane.Text = "Add new Lane"
        '
        'mnuSeparateLane
        '
        Me.mnuSeparateLane.Name = "mnuSeparateLane"
        Me.mnuSeparateLane.Size = New System.Drawing.Size(273, 22)
        Me.mnuSeparateLane.Tag = "Lane"
        Me.mnuSeparateLane.Text = "Separate Lane into new Traffic Stream"
        '
        'mnuDeleteLane
        '
        Me.mnuDeleteLane.Name = "mnuDeleteLane"
        Me.mnuDeleteLane.Size = New System.Drawing.Size(273, 22)
        Me.mnuDeleteLane.Tag = "Lane"
        Me.mnuDeleteLane.Text = "Delete Lane X"
        '
        'StreamControlSeparator
        '
        Me.StreamControlSeparator.Name = "tss999"
        Me.StreamControlSeparator.Size = New System.Drawing.Size(223, 6)
        Me.StreamControlSeparator.Tag = "TrafficStream"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(223, 6)
        Me.ToolStripSeparator11.Tag = "Lane"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New System.Drawing.Size(201, 6)
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(204, 22)
        Me.ToolStripMenuItem10.Text = "Left User Movement"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(204, 22)
        Me.ToolStripMenuItem11.Text = "Straight User Movement"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(204, 22)
        Me.ToolStripMenuItem12.Text = "Right User Movement"
        '
        'ctxTrafficStream
        '
        Me.ctxTrafficStream.Name = "ctxTrafficStream"
        ' ctxTrafficStream gets no items here. Its 4-pixel height follows the same formula with
        ' none: 0 × 22 + 4. It and ctxLane are in neither the SuspendLayout list nor the
        ' ResumeLayout list, so those two lists stay matched.
        Me.ctxTrafficStream.Size = New System.Drawing.Size(61, 4)
        '
        'ctxLane
        '
        Me.ctxLane.Name = "ctxLane"
        Me.ctxLane.Size = New System.Drawing.Size(61, 4)
        '
        'ctxPriorityElement
        '
        Me.ctxPriorityElement.DropShadowEnabled = False
        ' 5 items × 22 + 2 separators × 6 + 4 = 126.
        Me.ctxPriorityElement.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddPriority, Me.mnuAddCopyPriority, Me.mnuDeletePriority, Me.ToolStripSeparator86, Me.mnuPriorityAddToCollection, Me.ToolStripSeparator85, Me.mnuPriorityProperties})
        ' This menu shares the Name "ctxLinkSegment" with ctxLinkSegment and ctxPedCrossing.
        Me.ctxPriorityElement.Name = "ctxLinkSegment"
        Me.ctxPriorityElement.Size = New System.Drawing.Size(272, 126)
        '
        'mnuAddPriority
        '
        Me.mnuAddPriority.Name = "mnuAddPriority"
        Me.mnuAddPriority.Size = New System.Drawing.Size(271, 22)
        ' Add new Priority object comes first in this menu, ahead of copy and delete. The node,
        ' link and matrix menus put the copy entry first.
        Me.mnuAddPriority.Text = "Add new Priority object"
        '
        'mnuAddCopyPriority
        '
        Me.mnuAddCopyPriority.Name = "mnuAddCopyPriority"
        Me.mnuAddCopyPriority.Size = New System.Drawing.Size(271, 22)
        Me.mnuAddCopyPriority.Text = "Copy Priority Element x"
        '
        'mnuDeletePriority
        '
        Me.mnuDeletePriority.Name = "mnuDeletePriority"
        Me.mnuDeletePriority.Size = New System.Drawing.Size(271, 22)
        Me.mnuDeletePriority.Text = "Delete Priority Element x"
        '
        'ToolStripSeparator86
        '
        Me.ToolStripSeparator86.Name = "ToolStripSeparator86"
        Me.ToolStripSeparator86.Size = New System.Drawing.Size(268, 6)
        '
        'mnuPriorityAddToCollection
        '
        Me.mnuPriorityAddToCollection.Name = "mnuPriorityAddToCollection"
        Me.mnuPriorityAddToCollection.Size = New System.Drawing.Size(271, 22)
        Me.mnuPriorityAddToCollection.Text = "Add constituent items to Collection..."
        '
        'ToolStripSeparator85
        '
        Me.ToolStripSeparator85.Name = "ToolStripSeparator85"
        Me.ToolStripSeparator85.Size = New System.Drawing.Size(268, 6)
        '
        'mnuPriorityProperties
        '
        Me.mnuPriorityProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        ' The two-argument Font constructor with Bold gives the same point unit as the longer form
        ' used on the other Properties entries.
        Me.mnuPriorityProperties.Name = "mnuPriorityProperties"
        Me.mnuPriorityProperties.Size = New System.Drawing.Size(271, 22)
        Me.mnuPriorityProperties.Text = "Properties"
        '
        'ctxSourceBend
        '
        Me.ctxSourceBend.DropShadowEnabled = False
        ' 4 items × 22 + 4 = 92.
        Me.ctxSourceBend.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBendDeleteUpstream, Me.mnuRecurveSourceBends2, Me.mnuSourceProperties, Me.mnuDeleteSourceBend})
        Me.ctxSourceBend.Name = "ctxSourceBend"
        Me.ctxSourceBend.Size = New System.Drawing.Size(191, 92)
        '
        'mnuBendDeleteUpstream
        '
        Me.mnuBendDeleteUpstream.Name = "mnuBendDeleteUpstream"
        Me.mnuBendDeleteUpstream.Size = New System.Drawing.Size(190, 22)
        Me.mnuBendDeleteUpstream.Text = "Delete Upstream X"
        '
        'mnuRecurveSourceBends2
        '
        Me.mnuRecurveSourceBends2.Name = "mnuRecurveSourceBends2"
        Me.mnuRecurveSourceBends2.Size = New System.Drawing.Size(190, 22)
        ' Recurve Source Bends is a second recurve item, separate from mnuRecurveSourceBends in
        ' ctxSource, whose caption is just Recurve.
        Me.mnuRecurveSourceBends2.Text = "Recurve Source Bends"
        '
        'mnuSourceProperties
        '
        Me.mnuSourceProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuSourceProperties.Name = "mnuSourceProperties"
        Me.mnuSourceProperties.Size = New System.Drawing.Size(190, 22)
        ' The Properties row of ctxSourceBend is bold, but it is third of four, above Delete Bend
        ' Handle, and not last.
        Me.mnuSourceProperties.Text = "Properties"
        '
        'mnuDeleteSourceBend
        '
        Me.mnuDeleteSourceBend.Name = "mnuDeleteSourceBend"
        Me.mnuDeleteSourceBend.Size = New System.Drawing.Size(190, 22)
        ' This Delete Bend Handle is a different item from the ones in ctxLinkNode and
        ' ctxPedCrossingNode, although all three share the caption.
        Me.mnuDeleteSourceBend.Text = "Delete Bend Handle"
        '
        'ctxODConnection
        '
        Me.ctxODConnection.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxODConnectionRemove})
        ' The drop shadow is left at its default here.
        Me.ctxODConnection.Name = "ctxODConnection"
        ' A single row gives 22 + 4 = 26, the same height as ctxLinkNode and
        ' ctxPedCrossingConnector.
        Me.ctxODConnection.Size = New System.Drawing.Size(250, 26)
        '
        'ctxODConnectionRemove
        '
        Me.ctxODConnectionRemove.Name = "ctxODConnectionRemove"
        Me.ctxODConnectionRemove.Size = New System.Drawing.Size(249, 22)
        ' This text holds two composite-format slots, {0} and {1}. Passing it to String.Format
        ' with fewer than two arguments throws FormatException, and showing it unformatted
        ' displays the braces as they are.
        Me.ctxODConnectionRemove.Text = "Remove {0} from OD Location {1}"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Image = CType(resources.GetObject("ToolStripMenuItem1.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem1.Text = "T-Junction"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Image = CType(resources.GetObject("ToolStripMenuItem2.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem2.Text = "Stagger"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Image = CType(resources.GetObject("ToolStripMenuItem3.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem3.Text = "Crossroads"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Image = CType(resources.GetObject("ToolStripMenuItem5.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem5.Text = "3 Arm Roundabout"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Image = CType(resources.GetObject("ToolStripMenuItem6.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem6.Text = "4 Arm Roundabout"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Image = CType(resources.GetObject("ToolStripMenuItem7.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem7.Text = "5 Arm Roundabout"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Image = CType(resources.GetObject("ToolStripMenuItem8.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(164, 22)
        Me.ToolStripMenuItem8.Text = "6 Arm Roundabout"
        '
        'ctxPedCrossing
        '
        Me.ctxPedCrossing.DropShadowEnabled = False
        ' 8 items × 22 + 4 separators × 6 + 4 = 204.
        Me.ctxPedCrossing.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopyPedCrossing, Me.mnuDeletePedCrossing, Me.ToolStripSeparator62, Me.mnuAddnewPedCrossing, Me.ToolStripSeparator63, Me.mnuAddNewPedCrossingSegment, Me.mnuDeletePedCrossingSegment, Me.mnuStraightedPedCrossing, Me.ToolStripSeparator64, Me.mnuPedCrossingPhase, Me.ToolStripSeparator65, Me.mnuPedCrossingProperties})
        ' This menu shares the Name "ctxLinkSegment" with ctxLinkSegment and ctxPriorityElement.
        Me.ctxPedCrossing.Name = "ctxLinkSegment"
        Me.ctxPedCrossing.Size = New System.Drawing.Size(271, 204)
        '
        'mnuCopyPedCrossing
        '
        Me.mnuCopyPedCrossing.Name = "mnuCopyPedCrossing"
        Me.mnuCopyPedCrossing.Size = New System.Drawing.Size(270, 22)
        Me.mnuCopyPedCrossing.Text = "Add copy of Pedestrian Crossing X"
        '
        'mnuDeletePedCrossing
        '
        Me.mnuDeletePedCrossing.Name = "mnuDeletePedCrossing"
        Me.mnuDeletePedCrossing.Size = New System.Drawing.Size(270, 22)
        Me.mnuDeletePedCrossing.Text = "Delete Pedestrian Crossing X"
        '
        'ToolStripSeparator62
        '
        Me.ToolStripSeparator62.Name = "ToolStripSeparator62"
        Me.ToolStripSeparator62.Size = New System.Drawing.Size(267, 6)
        '
        'mnuAddnewPedCrossing
        '
        Me.mnuAddnewPedCrossing.Name = "mnuAddnewPedCrossing"
        Me.mnuAddnewPedCrossing.Size = New System.Drawing.Size(270, 22)
        Me.mnuAddnewPedCrossing.Text = "Add new Pedestrian Crossing"
        '
        'ToolStripSeparator63
        '
        Me.ToolStripSeparator63.Name = "ToolStripSeparator63"
        Me.ToolStripSeparator63.Size = New System.Drawing.Size(267, 6)
        '
        'mnuAddNewPedCrossingSegment
        '
        Me.mnuAddNewPedCrossingSegment.Name = "mnuAddNewPedCrossingSegment"
        Me.mnuAddNewPedCrossingSegment.Size = New System.Drawing.Size(270, 22)
        Me.mnuAddNewPedCrossingSegment.Text = "Add new Pedestrian Crossing Section"
        '
        'mnuDeletePedCrossingSegment
        '
        Me.mnuDeletePedCrossingSegment.Name = "mnuDeletePedCrossingSegment"
        Me.mnuDeletePedCrossingSegment.Size = New System.Drawing.Size(270, 22)
        Me.mnuDeletePedCrossingSegment.Text = "Delete Pedestrian Crossing Section"
        '
        'mnuStraightedPedCrossing
        '
        Me.mnuStraightedPedCrossing.Name = "mnuStraightedPedCrossing"
        Me.mnuStraightedPedCrossing.Size = New System.Drawing.Size(270, 22)
        Me.mnuStraightedPedCrossing.Text = "Straighten Pedestrian Crossing"
        '
        'ToolStripSeparator64
        '
        Me.ToolStripSeparator64.Name = "ToolStripSeparator64"
        Me.ToolStripSeparator64.Size = New System.Drawing.Size(267, 6)
        '
        'mnuPedCrossingPhase
        '
        Me.mnuPedCrossingPhase.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPedCrossingSecondPhase})
        Me.mnuPedCrossingPhase.Name = "mnuPedCrossingPhase"
        Me.mnuPedCrossingPhase.Size = New System.Drawing.Size(270, 22)
        ' This Controlling Phases entry opens the one-entry Second Phase submenu, 147 wide like
        ' the link and stream versions.
        Me.mnuPedCrossingPhase.Text = "Controlling Phases"
        '
        'mnuPedCrossingSecondPhase
        '
        Me.mnuPedCrossingSecondPhase.Name = "mnuPedCrossingSecondPhase"
        Me.mnuPedCrossingSecondPhase.Size = New System.Drawing.Size(147, 22)
        Me.mnuPedCrossingSecondPhase.Text = "Second Phase"
        '
        'ToolStripSeparator65
        '
        Me.ToolStripSeparator65.Name = "ToolStripSeparator65"
        Me.ToolStripSeparator65.Size = New System.Drawing.Size(267, 6)
        '
        'mnuPedCrossingProperties
        '
        Me.mnuPedCrossingProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuPedCrossingProperties.Name = "mnuPedCrossingProperties"
        Me.mnuPedCrossingProperties.Size = New System.Drawing.Size(270, 22)
        Me.mnuPedCrossingProperties.Text = "Properties"
        '
        'ctxPedCrossingNode
        '
        Me.ctxPedCrossingNode.DropShadowEnabled = False
        ' 9 items × 22 + 4 separators × 6 + 4 = 226, counting the entries that start hidden.
        Me.ctxPedCrossingNode.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeletePedCrossingBendHandle, Me.ToolStripSeparator66, Me.mnuPedCrossingPavement, Me.mnuPedCrossingIsland, Me.ToolStripSeparator67, Me.mnuPedCrossingLookLeft, Me.mnuPedCrossingLookRight, Me.mnuPedCrossingLookLeftAndRight, Me.ToolStripSeparator68, Me.mnuPedCrossingViewCFP, Me.mnuPedCrossingViewQueue, Me.ToolStripSeparator69, Me.mnuPedCrossingSideProperties})
        ' This menu shares the Name "ctxLinkNode" with ctxLinkNode and ctxPedCrossingConnector.
        Me.ctxPedCrossingNode.Name = "ctxLinkNode"
        Me.ctxPedCrossingNode.Size = New System.Drawing.Size(235, 226)
        '
        'mnuDeletePedCrossingBendHandle
        '
        Me.mnuDeletePedCrossingBendHandle.Name = "mnuDeletePedCrossingBendHandle"
        Me.mnuDeletePedCrossingBendHandle.Size = New System.Drawing.Size(234, 22)
        Me.mnuDeletePedCrossingBendHandle.Text = "Delete Bend Handle"
        '
        'ToolStripSeparator66
        '
        Me.ToolStripSeparator66.Name = "ToolStripSeparator66"
        Me.ToolStripSeparator66.Size = New System.Drawing.Size(231, 6)
        '
        'mnuPedCrossingPavement
        '
        Me.mnuPedCrossingPavement.Name = "mnuPedCrossingPavement"
        Me.mnuPedCrossingPavement.Size = New System.Drawing.Size(234, 22)
        ' Pavement and Island have no CheckOnClick and are not grouped, so neither shows a tick
        ' unless code sets one.
        Me.mnuPedCrossingPavement.Text = "Pavement"
        '
        'mnuPedCrossingIsland
        '
        Me.mnuPedCrossingIsland.Name = "mnuPedCrossingIsland"
        Me.mnuPedCrossingIsland.Size = New System.Drawing.Size(234, 22)
        Me.mnuPedCrossingIsland.Text = "Island"
        '
        'ToolStripSeparator67
        '
        Me.ToolStripSeparator67.Name = "ToolStripSeparator67"
        Me.ToolStripSeparator67.Size = New System.Drawing.Size(231, 6)
        '
        'mnuPedCrossingLookLeft
        '
        Me.mnuPedCrossingLookLeft.Name = "mnuPedCrossingLookLeft"
        Me.mnuPedCrossingLookLeft.Size = New System.Drawing.Size(234, 22)
        ' Look Left, Look Right and Look Left and Right are three separate items with no
        ' CheckOnClick. Choosing one does not clear a tick on another.
        Me.mnuPedCrossingLookLeft.Text = "Look Left"
        '
        'mnuPedCrossingLookRight
        '
        Me.mnuPedCrossingLookRight.Name = "mnuPedCrossingLookRight"
        Me.mnuPedCrossingLookRight.Size = New System.Drawing.Size(234, 22)
        Me.mnuPedCrossingLookRight.Text = "Look Right"
        '
        'mnuPedCrossingLookLeftAndRight
        '
        Me.mnuPedCrossingLookLeftAndRight.Name = "mnuPedCrossingLookLeftAndRight"
        Me.mnuPedCrossingLookLeftAndRight.Size = New System.Drawing.Size(234, 22)
        Me.mnuPedCrossingLookLeftAndRight.Text = "Look Left and Right"
        '
        'ToolStripSeparator68
        '
        Me.ToolStripSeparator68.Name = "ToolStripSeparator68"
        Me.ToolStripSeparator68.Size = New System.Drawing.Size(231, 6)
        ' This separator starts hidden together with the two graph entries it introduces.
        Me.ToolStripSeparator68.Visible = False
        '
        'mnuPedCrossingViewCFP
        '
        Me.mnuPedCrossingViewCFP.Name = "mnuPedCrossingViewCFP"
        Me.mnuPedCrossingViewCFP.Size = New System.Drawing.Size(234, 22)
        Me.mnuPedCrossingViewCFP.Text = "View Cyclic Flow Profile Graph"
        Me.mnuPedCrossingViewCFP.Visible = False
        '
        'mnuPedCrossingViewQueue
        '
        Me.mnuPedCrossingViewQueue.Name = "mnuPedCrossingViewQueue"
        Me.mnuPedCrossingViewQueue.Size = New System.Drawing.Size(234, 22)
        Me.mnuPedCrossingViewQueue.Text = "View Queue Graph"
        Me.mnuPedCrossingViewQueue.Visible = False
        '
        'ToolStripSeparator69
        '
        Me.ToolStripSeparator69.Name = "ToolStripSeparator69"
        ' A worked trace with ToolStripSeparator68 and the two graph entries hidden: after Look
        ' Left and Right, the menu shows only this separator and then Properties, so one rule sits
        ' before Properties, not two.
        Me.ToolStripSeparator69.Size = New System.Drawing.Size(231, 6)
        '
        'mnuPedCrossingSideProperties
        '
        Me.mnuPedCrossingSideProperties.Name = "mnuPedCrossingSideProperties"
        Me.mnuPedCrossingSideProperties.Size = New System.Drawing.Size(234, 22)
        ' This Properties entry has no Font line. Unlike the bold Properties entries in the other
        ' menus, it is drawn in the menu's normal font.
        Me.mnuPedCrossingSideProperties.Text = "Properties"
        '
        'ctxPedCrossingConnector
        '
        Me.ctxPedCrossingConnector.DropShadowEnabled = False
        Me.ctxPedCrossingConnector.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDeletePedCrossingConnector})
        ' This menu shares the Name "ctxLinkNode" with ctxLinkNode and ctxPedCrossingNode.
        Me.ctxPedCrossingConnector.Name = "ctxLinkNode"
        Me.ctxPedCrossingConnector.Size = New System.Drawing.Size(270, 26)
        '
        'mnuDeletePedCrossingConnector
        '
        Me.mnuDeletePedCrossingConnector.Name = "mnuDeletePedCrossingConnector"
        Me.mnuDeletePedCrossingConnector.Size = New System.Drawing.Size(269, 22)
        Me.mnuDeletePedCrossingConnector.Text = "Delete pedestrian crossing connector"
        '
        'ctxTimingWheel
        '
        Me.ctxTimingWheel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHideTimingWheel, Me.mnuRepairTimingTimingWheel})
        ' 2 items × 22 + 4 = 48. This menu keeps the default drop shadow, unlike the menus that
        ' set DropShadowEnabled False.
        Me.ctxTimingWheel.Name = "ctxTimingWheel"
        Me.ctxTimingWheel.Size = New System.Drawing.Size(177, 48)
        '
        'mnuHideTimingWheel
        '
        Me.mnuHideTimingWheel.Name = "mnuHideTimingWheel"
        Me.mnuHideTimingWheel.Size = New System.Drawing.Size(176, 22)
        ' Hide Timing Wheel and Repair Timing are the two rows of ctxTimingWheel. Neither has
        ' CheckOnClick, so each raises only Click.
        Me.mnuHideTimingWheel.Text = "Hide Timing Wheel"
        '
        'mnuRepairTimingTimingWheel
        '
        Me.mnuRepairTimingTimingWheel.Name = "mnuRepairTimingTimingWheel"
        Me.mnuRepairTimingTimingWheel.Size = New System.Drawing.Size(176, 22)
        Me.mnuRepairTimingTimingWheel.Text = "Repair Timing"
        '
        'frmNetcon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        ' With AutoScaleMode.Font, every pixel size in this method was set for a font measuring 6
        ' by 13 and is rescaled in proportion to the real font. For example, a font measuring 7 by
        ' 15 widens the 856-pixel client area to about 999 (856 × 7 / 6) and makes it about 678
        ' tall (588 × 15 / 13).
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ' The client area is 588 tall, while Panel1 takes 566 of it.
        Me.ClientSize = New System.Drawing.Size(856, 588)
        ' A form's Margin is spacing for a layout container. A top-level window is placed by its
        ' Location, so the 7 here does not move it.
        Me.Margin = New System.Windows.Forms.Padding(7)
        ' The window cannot be resized below 260 by 246.
        Me.MinimumSize = New System.Drawing.Size(260, 246)
        ' The resource lookups depend on the type passed to ComponentResourceManager at the top
        ' and on the literal keys, not on this Name string. Renaming the string leaves every
        ' GetObject call working.
        Me.Name = "frmNetcon"
        Me.Text = "Network Diagram"
        ' Moves Panel1 to the front of the form's own controls.
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        ' ResumeLayout(False) lifts the suspension without laying out at once. The PerformLayout
        ' that follows for Panel1 and the two toolbars then does a single pass with all sizes
        ' final. The context menus get no forced pass here.
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tspTRANSYT1.ResumeLayout(False)
        ' The top strip's layout pass runs before the bottom strip's, and both run after Panel1's
        ' own pass. Each strip is therefore laid out with Panel1 already arranged.
        Me.tspTRANSYT1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ctxNode.ResumeLayout(False)
        Me.ctxSignalController.ResumeLayout(False)
        Me.ctxODMatrix.ResumeLayout(False)
        Me.ctxSource.ResumeLayout(False)
        Me.ctxLinkNode.ResumeLayout(False)
        Me.ctxLinkSegment.ResumeLayout(False)
        Me.ctxODLocation.ResumeLayout(False)
        Me.ctxDefaultTransyt.ResumeLayout(False)
        Me.ctxArmSegment.ResumeLayout(False)
        Me.ctxPriorityElement.ResumeLayout(False)
        Me.ctxSourceBend.ResumeLayout(False)
        Me.ctxODConnection.ResumeLayout(False)
        Me.ctxPedCrossing.ResumeLayout(False)
        Me.ctxPedCrossingNode.ResumeLayout(False)
        Me.ctxPedCrossingConnector.ResumeLayout(False)
        Me.ctxTimingWheel.ResumeLayout(False)
        ' The form's own ResumeLayout comes last, after every child's. Me.SuspendLayout was
        ' likewise the last suspend call at the start.
        Me.ResumeLayout(False)
        ' A single layout pass for the form, run once everything above is in place.
        Me.PerformLayout()

    End Sub
End Class
End Namespace
