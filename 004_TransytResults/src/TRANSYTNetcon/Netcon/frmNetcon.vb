' Declares the fields of a network view form that extends Global.App.Interaction.FrmNetcon: menu
' items, separators, one context menu strip and one toolbar button, all Friend WithEvents, plus
' three private references to other forms. No logic runs here. Each field stays Nothing until
' something assigns it, and because the controls are WithEvents, that assignment is what connects
' any Handles-clause event handlers to them.
Namespace TRANSYTNetcon.Netcon
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning a new item to one of these WithEvents fields moves the Handles-clause handlers
    ''' from the old item to the new one. Assigning Nothing leaves them connected to nothing, so
    ''' clicks on the old item are no longer handled.
    ''' </summary>
    Friend WithEvents mnuShowKeyR As ToolStripMenuItem
    Friend WithEvents mnuFloatingInfoR As ToolStripMenuItem
    ''' <summary>
    ''' Separators have no behaviour of their own. They are fields only so that code can reach them,
    ''' for example to hide them together with nearby menu items. Their numbered names do not follow
    ''' the order they appear in.
    ''' </summary>
    Friend WithEvents ToolStripSeparator56 As ToolStripSeparator
    Friend WithEvents mnuALignNowR As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator57 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator58 As ToolStripSeparator
    Friend WithEvents DMousekeyboardControlsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator60 As ToolStripSeparator
    Friend WithEvents mnuTRAFFIC As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator61 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator
    Friend WithEvents mnuFlythroughs As ToolStripMenuItem
    Friend WithEvents cmdFollowDataOutline As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator59 As ToolStripSeparator
    Friend WithEvents mnuShowTimingWheel As ToolStripMenuItem
    ''' <summary>
    ''' Despite the cmd prefix these overlay commands are ToolStripMenuItem fields, so they sit in a
    ''' menu rather than on a toolbar.
    ''' </summary>
    Friend WithEvents cmdOverlayDOS As ToolStripMenuItem
    Friend WithEvents cmdOverlayPRC As ToolStripMenuItem
    Friend WithEvents cmdOverlayMeanDelay As ToolStripMenuItem
    Friend WithEvents cmdOverlayMeanStops As ToolStripMenuItem
    Friend WithEvents cmdOverlayJourneySpeed As ToolStripMenuItem
    Friend WithEvents cmdOverlayUtilisedStorage As ToolStripMenuItem
    Friend WithEvents cmdOverlayOptimisationLevel As ToolStripMenuItem
    Friend WithEvents cmdOverlayLevelOfService As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator49 As ToolStripSeparator
    Friend WithEvents mnuShowTrafficBlades As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator63 As ToolStripSeparator
    Friend WithEvents mnuPedCrossingPhase As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator66 As ToolStripSeparator
    Friend WithEvents mnuPedCrossingPavement As ToolStripMenuItem
    Friend WithEvents mnuPedCrossingIsland As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator67 As ToolStripSeparator
    Friend WithEvents mnuPedCrossingLookLeft As ToolStripMenuItem
    Friend WithEvents mnuPedCrossingLookRight As ToolStripMenuItem
    Friend WithEvents mnuPedCrossingLookLeftAndRight As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator68 As ToolStripSeparator
    Friend WithEvents mnuPedCrossingViewCFP As ToolStripMenuItem
    Friend WithEvents mnuPedCrossingViewQueue As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator69 As ToolStripSeparator
    Friend WithEvents mnuPedCrossingSideProperties As ToolStripMenuItem
    ''' <summary>
    ''' ctxTimingWheel is the only ContextMenuStrip field declared here. Which items belong to it is
    ''' not fixed by these declarations.
    ''' </summary>
    Friend WithEvents ctxTimingWheel As ContextMenuStrip
    Friend WithEvents mnuHideTimingWheel As ToolStripMenuItem
    Friend WithEvents mnuRepairTimingTimingWheel As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator70 As ToolStripSeparator
    ''' <summary>
    ''' Unlike the numbered separators, these two have descriptive names, so code can refer to them
    ''' by role rather than by number.
    ''' </summary>
    Friend WithEvents tssDeleteSelection As ToolStripSeparator
    Friend WithEvents tssStoreCollection As ToolStripSeparator
    ''' <summary>
    ''' Each of the three SecondPhase entries is its own field, so each can have its own handler and
    ''' its own enabled or visible state.
    ''' </summary>
    Friend WithEvents mnuPedCrossingSecondPhase As ToolStripMenuItem
    Friend WithEvents mnuArmSegmentSecondPhase As ToolStripMenuItem
    Friend WithEvents mnuLinkSegmentSecondPhase As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator20 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator71 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator72 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator73 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator74 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator75 As ToolStripSeparator
    ''' <summary>
    ''' The stream and link variants match one for one: signalised, signalised giveway, giveway
    ''' bottleneck, giveway, bottleneck and unrestricted each appear once under mnuTrafficStream and
    ''' once under mnuLink. mnuStreamAutoSetUserMovements has no link counterpart. A change to one
    ''' set usually needs the same change in the other.
    ''' </summary>
    Friend WithEvents mnuTrafficStreamSignalised As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator76 As ToolStripSeparator
    Friend WithEvents mnuTrafficStreamSignalisedGiveway As ToolStripMenuItem
    Friend WithEvents mnuTrafficStreamGivewayBottleneck As ToolStripMenuItem
    Friend WithEvents mnuTrafficStreamGiveway As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator77 As ToolStripSeparator
    Friend WithEvents mnuTrafficStreamBottleneck As ToolStripMenuItem
    Friend WithEvents mnuTrafficStreamUnrestricted As ToolStripMenuItem
    Friend WithEvents mnuLinkSignalised As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator78 As ToolStripSeparator
    Friend WithEvents mnuLinkSignalisedGiveway As ToolStripMenuItem
    Friend WithEvents mnuLinkGivewayBottleneck As ToolStripMenuItem
    Friend WithEvents mnuLinkGiveway As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator79 As ToolStripSeparator
    Friend WithEvents mnuLinkBottleneck As ToolStripMenuItem
    Friend WithEvents mnuLinkUnrestricted As ToolStripMenuItem
    Friend WithEvents mnuStreamAutoSetUserMovements As ToolStripMenuItem
    ''' <summary>
    ''' cmdAnimation is the only ToolStripButton here, so it belongs on a tool strip rather than
    ''' inside a menu.
    ''' </summary>
    Friend WithEvents cmdAnimation As ToolStripButton
    Friend WithEvents ToolStripSeparator80 As ToolStripSeparator
    Friend WithEvents mnuAddToExistingCollection As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator81 As ToolStripSeparator
    Friend WithEvents cmdFlowOverlays As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator82 As ToolStripSeparator
    Friend WithEvents mnuHideToolbarsR As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator83 As ToolStripSeparator
    Friend WithEvents mnuMaximiseR As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator84 As ToolStripSeparator
    Friend WithEvents mnuPriorityAddToCollection As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator86 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator85 As ToolStripSeparator
    Friend WithEvents cmdLocalMatrixDemand As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator87 As ToolStripSeparator

    ''' <summary>
    ''' These form references are Private and not WithEvents, so no Handles clause connects to their
    ''' events. They are Nothing until assigned, so code that uses them must create the form or
    ''' check for Nothing first.
    ''' </summary>
    Private _netconOptionsForm As frmNetconOptions
    Private _netconFlythroughsForm As Global.FlowOverlay.frmNetconFlythroughs
    Private _flowOptionsForm As Global.FlowOverlay.frmFlowOptions
End Class
End Namespace
