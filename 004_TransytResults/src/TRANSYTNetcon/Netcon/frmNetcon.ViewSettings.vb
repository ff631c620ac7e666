' Holds the diagram's display settings and a mouse handler that spreads the diagram apart.
' ViewSettings starts from fixed defaults and then wraps entries from a DiagramSettings in
' BoolSetting and adapter objects; its Dispose calls PushValue on those wrappers.
' ExplodeViewHandler registers an "EXPLODE_VIEW" button mode when it is built. While that mode is
' current, a drag runs in three steps: OnDragStart records the position, each OnMove rescales
' world positions and rebuilds the world, and OnDrop returns to the default mode.
Imports App.DataLeafBinding
Imports App.Interaction
Imports App.Modes
Imports App.Utilities
Imports App.Views
Imports ArrowStyling
Imports AuditTrail
Imports DiagramNodes
Imports DiagramRendering
Imports Framework.DataFileNS.EventLogging
Imports Framework.GenericClasses.Geometry
Imports TransytDiagram
Imports TransytResults

Namespace TRANSYTNetcon.Netcon

Partial Public Class frmNetcon
    Inherits App.Interaction.FrmNetcon

End Class

End Namespace

Namespace FlowOverlay
''' <summary>
''' Display settings for one diagram. Plain fields hold local defaults, and the ReadOnly wrappers
''' bind to entries owned by the DiagramSettings passed to the constructor.
''' </summary>
Public Class ViewSettings
    Inherits App.Interaction.ViewSettings

#Region "Fields"
    Public Enum DisplayModeKind
        Option0 = 0
        Option1 = 1
        Option2 = 2
        Option3 = 3
        Option4 = 4
    End Enum

    Public Enum LinkDisplayModeKind

        Option0 = 0
        Option1 = 1
        Option2 = 2
        Option3 = 3
    End Enum
    Public Enum ArrowStyleKind
        Option0 = 0
        Option1 = 1
        Option2 = 2
        Option3 = 3
        Option4 = 4
    End Enum

    ''' <summary>
    ''' Field initialisers run before the constructor body, so any field that ResetDefaults also
    ''' sets ends up with the ResetDefaults value.
    ''' </summary>
    Public DisplayMode As DisplayModeKind = DisplayModeKind.Option4

    Public LinkDisplayMode As LinkDisplayModeKind = LinkDisplayModeKind.Option3
    Public ShowOverlays As Boolean = False

    Public ShowLegend As Boolean = False

    Public ReadOnly DemandArrows As BoolSetting

    Public ReadOnly LinkLengthLabels As BoolSetting
    Public ReadOnly LinkLengthBoxes As BoolSetting
    Public ReadOnly LinkMmq3D As BoolSetting
    Public ReadOnly LinkMmq2D As BoolSetting
    Public ReadOnly LinkUniformQ3D As BoolSetting
    Public ReadOnly LinkQueueBinding As BoolSetting
    Public ReadOnly TransparentQueues As BoolSetting
    Public ReadOnly CtmCellBoxes2D As DataLeafAdapter
    Public ReadOnly CtmCellBoxes3D As DataLeafAdapter
    Public ReadOnly CtmFlowArrows As BoolSetting
    Public ReadOnly CtmSources As BoolSetting
    Public ShowNodes As Boolean = True
    Public ShowLinks As Boolean = True
    Public ReadOnly NodeTrafficCones As BoolSetting
    Public ReadOnly NodeSignalsCones As BoolSetting
    Public ReadOnly NodeSignalsBoxes As BoolSetting
    Public MinimumLineWidth As Double = 0.0
    ''' <summary>
    ''' ResetDefaults runs in the constructor and sets this to 0.4, so the 0.0 here never survives
    ''' construction.
    ''' </summary>
    Public LineWidthScale As Double = 0.0
    Public ShowGrid As Boolean = True
    ''' <summary>
    ''' ResetDefaults does not touch this field, so it stays 6.0; ResetDefaults sets the inherited
    ''' ArrowScale to 2.0 instead.
    ''' </summary>
    Public ArrowScale2 As Double = 6.0
    Public BackgroundColor As Colour = New Colour(192.0, 192.0, 192.0)
    Public SpacingFactor As Double = 0.5
    Public AlwaysStraightConnectors As BoolSetting
    Public ReadOnly ConnectorVisibility As BoolSetting
    Public ReadOnly ConnectorFlowCones As BoolSetting
    ''' <summary>
    ''' This and HighQueueThreshold get no initialiser here; ResetDefaults sets them to 0.6 and
    ''' 0.65.
    ''' </summary>
    Public LowQueueThreshold As Double
    Public HighQueueThreshold As Double
    Public ShowQueues As Boolean = True
    Public LineThickness As Double = 3.0
    ''' <summary>
    ''' Set to (0, 0, 128) by ResetDefaults; without that call it would stay at the Colour default.
    ''' </summary>
    Public HighlightColor As Colour
    Public ShowBendHandles As Boolean = True
    Public ReadOnly LinkBendHandles As BoolSetting
    Public ReadOnly LinkSegmentSignals As BoolSetting
    Public ReadOnly ConnectorSignals As BoolSetting
    Public ReadOnly ConnectorBendHandles As BoolSetting
    Public ReadOnly NodeCurrentStages As BoolSetting
    Public ReadOnly LinkStoplineSignals As BoolSetting
    Public ReadOnly LinkStoplines As BoolSetting
    Public ReadOnly PhaseSignals As BoolSetting
    Public ReadOnly OverlayBoxBinding As OtherDataLeafAdapter
    Public ReadOnly Show3DModels As BoolSetting
    Public ReadOnly ScaleBackgroundWithDrawing As BoolSetting
    Public ArrowStyle As ArrowStyleKind

    ''' <summary>
    ''' ResetDefaults replaces this with a new DisplayOptions, so every ViewSettings gets its own
    ''' instance.
    ''' </summary>
    Public Options As DisplayOptions

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The base constructor must run first, because ResetDefaults writes inherited members such as
    ''' ShowFlowLabels, LineWidth and ArrowScale. The ReadOnly wrappers can only be assigned here.
    ''' </summary>
    Public Sub New(ByVal xsettingsIn As DiagramSettings)
        MyBase.New(xsettingsIn)
        ResetDefaults()

        ' Local shortcuts to the node, link and overlay groups inside xsettingsIn; the wrappers
        ' below are built from entries in these groups.
        Dim nodeSettings As NodeItem = xsettingsIn.Nodes
        Dim linkSettings As LinkSettings = xsettingsIn.Links

        Dim overlaySettings As OverlayBoxSet = xsettingsIn.OverlayBoxes
        NodeTrafficCones = New BoolSetting(nodeSettings.NodeTrafficCone)
        NodeSignalsCones = New BoolSetting(nodeSettings.NodeSignalsCone)
        NodeSignalsBoxes = New BoolSetting(nodeSettings.NodeSignalsBox)
        ConnectorFlowCones = New BoolSetting(linkSettings.ConnectorFlowCone)
        LinkSegmentSignals = New BoolSetting(linkSettings.LinkSegmentSignals)
        LinkStoplineSignals = New BoolSetting(linkSettings.LinkStoplineSignals)
        LinkStoplines = New BoolSetting(linkSettings.LinkStoplines)
        PhaseSignals = New BoolSetting(linkSettings.PhaseSignals)
        ConnectorSignals = New BoolSetting(linkSettings.ConnectorSignals)
        NodeCurrentStages = New BoolSetting(nodeSettings.NodeCurrentStage)
        LinkLengthLabels = New BoolSetting(linkSettings.LinkLengths)
        DemandArrows = New BoolSetting(xsettingsIn.Locations.ShowDemandArrows)
        LinkLengthBoxes = New BoolSetting(linkSettings.LinkLengths)
        LinkMmq2D = New BoolSetting(linkSettings.LinkMMQ2D)
        LinkMmq3D = New BoolSetting(linkSettings.LinkMMQ3D)
        LinkUniformQ3D = New BoolSetting(linkSettings.LinkUniformQ3D)
        CtmFlowArrows = New BoolSetting(linkSettings.LinkCTMFlowArrows)
        CtmSources = New BoolSetting(linkSettings.LinkCTMSources)
        TransparentQueues = New BoolSetting(linkSettings.LinkTransparentQueues)
        AlwaysStraightConnectors = New BoolSetting(xsettingsIn.AlwaysStraightConnectorView)
        ConnectorVisibility = New BoolSetting(linkSettings.Connector)
        LinkBendHandles = New BoolSetting(linkSettings.LinkBendHandles)
        ConnectorBendHandles = New BoolSetting(linkSettings.ConnectorBendHandles)
        ' The cell-box entries are wrapped in DataLeafAdapter, and the overlay box in
        ' OtherDataLeafAdapter, instead of BoolSetting.
        CtmCellBoxes2D = New DataLeafAdapter(linkSettings.LinkCTMCellBoxes2D)
        CtmCellBoxes3D = New DataLeafAdapter(linkSettings.LinkCTMCellBoxes3D)
        OverlayBoxBinding = New OtherDataLeafAdapter(overlaySettings.OverlayBox)
        Show3DModels = New BoolSetting(xsettingsIn.Show3DModels)
        ScaleBackgroundWithDrawing = New BoolSetting(xsettingsIn.ScaleBackgroundWithDrawing)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Puts the plain fields and a few inherited members back to fixed starting values and attaches
    ''' a new DisplayOptions. It does not touch the ReadOnly wrappers.
    ''' </summary>
    Private Sub ResetDefaults()
        ShowNodes = True
        ShowLinks = True
        Me.MinimumLineWidth = 0.0
        Me.LineWidthScale = 0.4
        Me.ShowGrid = True
        Me.ShowFlowLabels = True
        Me.LineWidth = 1.0
        Me.ArrowScale = 2.0
        Me.LowQueueThreshold = 0.6
        Me.HighQueueThreshold = 0.65
        Me.ShowQueues = True
        Me.LineThickness = 3.0
        Me.HighlightColor = New Colour(0.0, 0.0, 128.0)
        Me.BackgroundColor = New Colour(192.0, 192.0, 192.0)
        Me.SpacingFactor = 0.5
        Me.ArrowStyle = ArrowStyleKind.Option0
        Me.Options = New DisplayOptions()
    End Sub

    ''' <summary>
    ''' Calls PushValue on the setting wrappers, including the inherited GridSetting and
    ''' CompassSetting, in a fixed sequence.
    ''' </summary>
    Public Overrides Sub Dispose()
        NodeTrafficCones.PushValue()
        NodeSignalsCones.PushValue()
        NodeSignalsBoxes.PushValue()
        ConnectorFlowCones.PushValue()
        LinkSegmentSignals.PushValue()
        LinkStoplineSignals.PushValue()
        LinkStoplines.PushValue()
        PhaseSignals.PushValue()
        ConnectorSignals.PushValue()
        NodeCurrentStages.PushValue()
        Me.LinkLengthLabels.PushValue()
        DemandArrows.PushValue()
        LinkMmq2D.PushValue()
        LinkMmq3D.PushValue()
        LinkUniformQ3D.PushValue()
        CtmFlowArrows.PushValue()
        CtmSources.PushValue()
        TransparentQueues.PushValue()
        GridSetting.PushValue()
        CompassSetting.PushValue()
        AlwaysStraightConnectors.PushValue()
        ConnectorVisibility.PushValue()
        LinkBendHandles.PushValue()
        ConnectorBendHandles.PushValue()
        Show3DModels.PushValue()
    End Sub

#End Region

End Class

''' <summary>
''' Extra display choices carried by ViewSettings.Options. The enums start at Option0, Option2 and
''' Option0. The three text fields stay Nothing and IsVisible stays False until a caller sets them.
''' </summary>
Public Class DisplayOptions
    Public Enum ViewModeKind
        Option0 = 0
        Option1 = 1
    End Enum
    Public Enum ColorSchemeKind
        Option0 = 0
        Option1 = 1
        Option2 = 2
    End Enum
    Public Enum LabelModeKind
        Option0 = 0
        Option1 = 1
    End Enum
    Public ViewMode As ViewModeKind = ViewModeKind.Option0
    Public ColorScheme As ColorSchemeKind = ColorSchemeKind.Option2
    Public LabelMode As LabelModeKind = LabelModeKind.Option0

    Public PrimaryText As String
    Public SecondaryText As String
    Public TertiaryText As String
    Public IsVisible As Boolean
End Class
End Namespace

Namespace Modes.Rotation
''' <summary>
''' Interaction mode that rescales the diagram's world positions in response to a mouse drag, active
''' only while the "EXPLODE_VIEW" mode is current.
''' </summary>
Public Class ExplodeViewHandler
    Inherits InteractionBase
#Region "Private enums"
    ''' <summary>
    ''' Guards the drag sequence: a drag can start only from Idle, and moves and drops act only
    ''' while Dragging.
    ''' </summary>
    Private Enum DragPhase
        Idle = 0
        Dragging = 1
    End Enum

#End Region

#Region "Fields"
    ''' <summary>
    ''' Both NetconData and NetconDataTransyt return this reference, and Detach sets it to Nothing.
    ''' </summary>
    Private netconView As TransytNetconView = Nothing
    Private dragPhaseValue As DragPhase = DragPhase.Idle
    Private dragStart As Vector3D = New Vector3D(0.0, 0.0, 0.0)
    Private dragCurrent As Vector3D = New Vector3D(0.0, 0.0, 0.0)
    Private explodeMode As ButtonMode
#End Region

#Region "New/dispose"
    ''' <summary>
    ''' Returns the same object as NetconDataTransyt, typed as the base NetconDataBase that the
    ''' inherited interaction code expects.
    ''' </summary>
    Protected Overrides ReadOnly Property NetconData As NetconDataBase
        Get
            Return Me.netconView
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return Me.netconView
        End Get
    End Property

    ''' <summary>
    ''' Builds the mode from the name of the owner form's cmdExplodeView button at Segment level and
    ''' registers it. The view passed in needs a non-null OwnerForm.
    ''' </summary>
    Public Sub New(ByVal netconDataIn As TransytNetconView)
        netconView = netconDataIn
        Me.explodeMode = New ButtonMode("EXPLODE_VIEW", New List(Of String)(New String() {Me.netconView.OwnerForm.cmdExplodeView.Name}), App.Modes.Level.Segment, Nothing)
        netconDataIn.NetconModes.RegisterMode(Me.explodeMode)
    End Sub

    ''' <summary>
    ''' Disposes the base first and then drops the view reference. After this the mouse handlers
    ''' would dereference Nothing, so the handler should not receive input once detached.
    ''' </summary>
    Public Sub Detach()
        MyBase.Dispose()
        Me.netconView = Nothing
    End Sub
#End Region

#Region "Mouse functions"
    ''' <summary>
    ''' Leave, end and over events do nothing; the drag is handled entirely through OnDragStart,
    ''' OnMove and OnDrop.
    ''' </summary>
    Public Overrides Sub OnDragLeave(ByVal preview As PickInput, ByVal current As PickInput)
    End Sub

    Public Overrides Sub OnDragEnd(ByVal preview As PickInput, ByVal current As PickInput)
    End Sub

    Public Overrides Sub OnDragOver(ByVal preview As PickInput, ByVal current As PickInput)
    End Sub

    Public Overrides Sub OnDragStart(ByVal preview As PickInput, ByVal current As PickInput)
        ' A drag starts only when the current mode's EnumName matches this handler's mode and no
        ' drag is already running.
        If Me.NetconData.NetconModes.CurrentMode.EnumName = Me.explodeMode.EnumName AndAlso Me.dragPhaseValue = DragPhase.Idle Then
            Me.dragStart = current.ScreenPosition
            Me.dragCurrent = current.ScreenPosition
            Me.dragPhaseValue = DragPhase.Dragging
            EventLogHelper.LogEvent(Me.NetconData.DataFile, String.Format("Change diagran spacing"), "", EnumEventType.None)
        End If
    End Sub

    Public Overrides Sub OnMove(ByVal preview As PickInput, ByVal current As PickInput)
        If Me.NetconData.NetconModes.CurrentMode.EnumName = Me.explodeMode.EnumName AndAlso Me.dragPhaseValue = DragPhase.Dragging Then
            Me.dragCurrent = current.ScreenPosition
            ' The factor is exp(((preview.y - current.y) - (preview.x - current.x)) / 100),
            ' computed from this event's preview and current positions. It is always positive, and
            ' equals 1 with no movement. Example: if current.y is 50 below preview.y and x is
            ' unchanged, the factor is exp(0.5) ≈ 1.65. If current.x is 100 above preview.x,
            ' (preview.x - current.x) is -100, giving exp(1) ≈ 2.72.
            Dim sliderval As Double = Math.Exp(CType(((preview.ScreenPosition.y - current.ScreenPosition.y) - (preview.ScreenPosition.x - current.ScreenPosition.x)) / 100.0, Double))
            ' Read from the graphics options file on every move, so a change to that option takes
            ' effect mid-drag.
            Dim setintensities As Boolean = Me.NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ScaleBackgroundWithDrawing2.Value
            GeometryScaler.ScaleWorldPositions(Me.NetconDataTransyt.DiagramDataTransyt, sliderval, setintensities)
            ' The world is rebuilt after scaling so the view reflects the moved positions.
            Me.NetconData.DiagramDataInternal.World.Rebuild()
        End If
    End Sub

    Public Overrides Sub OnDrop(ByVal preview As PickInput, ByVal current As PickInput)
        If Me.NetconData.NetconModes.CurrentMode.EnumName = Me.explodeMode.EnumName AndAlso Me.dragPhaseValue = DragPhase.Dragging Then
            ' The phase goes back to Idle before the mode changes, so a later start is not blocked
            ' by a stale Dragging state.
            Me.dragPhaseValue = DragPhase.Idle
            Dim spacing As Double = Math.Exp(CType(((preview.ScreenPosition.y - current.ScreenPosition.y) - (preview.ScreenPosition.x - current.ScreenPosition.x)) / 100.0, Double))
            ' After this the explode mode is no longer current, so further drags do nothing until
            ' that mode is selected again.
            Me.NetconData.NetconModes.ApplyDefaultMode()
        End If
    End Sub
#End Region

#Region "Other functions"
    ''' <summary>
    ''' Walks up the Parent chain by recursion and returns the first SignalControllerNode, which may
    ''' be viewObject itself. It returns Nothing once it passes the root, and the recursion depth
    ''' equals the node's number of ancestors.
    ''' </summary>
    Private Function FindSignalController(ByVal viewObject As DiagramNode) As SignalControllerNode
        If viewObject Is Nothing Then
            Return Nothing
        End If
        If TypeOf viewObject Is SignalControllerNode Then
            Return CType(viewObject, SignalControllerNode)
        End If
        Return Me.FindSignalController(viewObject.Parent)
    End Function

    Protected Overrides Sub OnActivated()
        Dim enumName As String = Me.NetconData.NetconModes.CurrentMode.EnumName
        Dim modeName As String = Me.explodeMode.EnumName
        Dim flag As Boolean = enumName = modeName
    End Sub
#End Region

End Class
End Namespace
