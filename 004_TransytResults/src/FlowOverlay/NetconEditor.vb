' Turns picks, drops and key presses on the network diagram into edits of the TRANSYT data model.
' The edits create links, arms, crossings, nodes, controllers, matrices, locations and labels, and
' connect, share or regroup them. The constructor builds one ButtonMode per tool, bound to a
' frmNetcon button, and registers each with the view's mode manager; every handler compares the
' current mode's EnumName to choose an action. A button dropped on the diagram arrives in
' OnDataDrop and creates its item at once, while picks made in an active mode arrive in
' OnDragLeave. Multi-click drawings share segmentState and segmentPoints; the two-click tools
' share connectState, selectedItem and dragStartPoint; OnActivated draws previews from that state.
Imports Framework.GenericClasses.Geometry
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTNetcon.Netcon
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Localisation
Imports OpenGL
Imports Core
Imports DiagramRendering
Imports App.Views
Imports App.Modes
Imports App.Common
Imports App.Base
Imports App.TransytHelpers
Imports App.Graphics
Imports App.Utilities
Imports Utilities
Imports DataFileRules
Imports AppGlobals
Imports AuditTrail
Imports TransytResults
Imports TransytDiagram
Imports Positioning
Imports ArrowStyling

Namespace FlowOverlay

    Partial Public Class NetconEditor
        Inherits InteractionBase

        ''' <summary>
        ''' The view this editor works on. NetconData and NetconDataTransyt both return it, so every
        ''' handler reads the data file, mode manager, octree and grid through it. Dispose sets it
        ''' to Nothing, after which any handler that reads through it throws a
        ''' NullReferenceException.
        ''' </summary>
        Private transytNetconData As TransytNetconView = Nothing
        ''' <summary>
        ''' State of a multi-click drawing in the segment modes. It becomes Dragging when
        ''' CollectSegmentPoint records the first point. It returns to Idle when the item is
        ''' created, when the ID prompt is cancelled, on a right pick that cancels the drawing, and
        ''' on each UpdateMode event. OnActivated draws the preview polyline only while it is not
        ''' Idle.
        ''' </summary>
        Private segmentState As DragState = DragState.Idle
        ''' <summary>
        ''' State of the two-click tools (connect items, share links, move lanes). Idle means the
        ''' next pick chooses the origin; Dragging means an origin is held in selectedItem and the
        ''' next pick chooses the target. Most connect helpers set it back to Idle themselves, and
        ''' OnActivated draws the dashed arrow while it is above Idle.
        ''' </summary>
        Private connectState As DragState = DragState.Idle
        ''' <summary>
        ''' World point of the pick that chose the origin of a two-click tool; OnActivated draws the
        ''' arrow from here to cursorPoint.
        ''' </summary>
        Private dragStartPoint As New Vector3D(0, 0, 0)
        ''' <summary>
        ''' Latest pointer position, recorded by OnMove. It closes the preview polyline, places the
        ''' floating node and controller templates, and ends the arrow of the two-click tools.
        ''' </summary>
        Private cursorPoint As New Vector3D(0, 0, 0)
        ''' <summary>
        ''' Points picked so far in the current drawing, in click order. The first point of a new
        ''' drawing clears the list, and SetBendsFromSegmentPoints turns it into one bend per point.
        ''' Example: with bend points allowed, three left picks give three entries, and a right pick
        ''' then makes a three-bend line.
        ''' </summary>
        Private segmentPoints As New List(Of Vector3D)

        ''' <summary>
        ''' Netcon Modes
        ''' </summary>
        Private WithEvents netconModes As ModeManager

#Region "Netcon Modes"
        ' modes for adding items
        Private m_ADD_LINK_SIGNAL As ButtonMode
        ''' <summary>
        ''' Together with the signal link mode above, the point-level link modes. They are matched
        ''' only in OnDataDrop, where dropping one of their buttons creates a fixed two-bend link at
        ''' the drop point with that mode's flags.
        ''' </summary>
        Private m_ADD_LINK_BOTTLENECK As ButtonMode
        Private m_ADD_LINK_SIGNAL_GIVEWAY As ButtonMode
        Private m_ADD_LINK_BOTTLENECK_GIVEWAY As ButtonMode
        Private m_ADD_LINK_GIVEWAY As ButtonMode
        Private m_ADD_LINK_UNRESTRICTED As ButtonMode

        ''' <summary>
        ''' Point-level arm modes, also matched only in OnDataDrop; their flags end on the new arm's
        ''' traffic streams through SetArmStreamControl.
        ''' </summary>
        Private m_ADD_ARM_SIGNAL As ButtonMode
        Private m_ADD_ARM_BOTTLENECK As ButtonMode
        Private m_ADD_ARM_BOTTLENECK_GIVEWAY As ButtonMode
        Private m_ADD_ARM_SIGNAL_GIVEWAY As ButtonMode
        Private m_ADD_ARM_GIVEWAY As ButtonMode
        Private m_ADD_ARM_UNRESTRICTED As ButtonMode

        ''' <summary>
        ''' Segment-level link modes share the button of the matching point-level mode but carry
        ''' Level.Segment. OnDragLeave matches them and feeds each pick to create_link. Their
        ''' EnumNames begin with ADD_SEGMENT_LINK, which is the prefix OnActivated tests to draw the
        ''' preview.
        ''' </summary>
        Private m_ADD_SEGMENT_LINK_SIGNAL As ButtonMode
        Private m_ADD_SEGMENT_LINK_BOTTLENECK As ButtonMode
        Private m_ADD_SEGMENT_LINK_SIGNAL_GIVEWAY As ButtonMode
        Private m_ADD_SEGMENT_LINK_BOTTLENECK_GIVEWAY As ButtonMode
        Private m_ADD_SEGMENT_LINK_GIVEWAY As ButtonMode
        Private m_ADD_SEGMENT_LINK_UNRESTRICTED As ButtonMode

        ''' <summary>
        ''' Segment-level arm modes, matched in OnDragLeave and fed to the segment overload of
        ''' create_Arm. The ADD_SEGMENT_ARM prefix of their names turns on the preview polyline in
        ''' OnActivated.
        ''' </summary>
        Private m_ADD_SEGMENT_ARM_SIGNAL As ButtonMode
        Private m_ADD_SEGMENT_ARM_BOTTLENECK As ButtonMode
        Private m_ADD_SEGMENT_ARM_BOTTLENECK_GIVEWAY As ButtonMode
        Private m_ADD_SEGMENT_ARM_SIGNAL_GIVEWAY As ButtonMode
        Private m_ADD_SEGMENT_ARM_GIVEWAY As ButtonMode
        Private m_ADD_SEGMENT_ARM_UNRESTRICTED As ButtonMode

        ''' <summary>
        ''' Pedestrian crossing modes. The segment mode's EnumName also starts with
        ''' ADD_SEGMENT_LINK, so a crossing drawn pick by pick gets the same preview polyline as a
        ''' link.
        ''' </summary>
        Private m_ADD_LINK_SIGNAL_PED As ButtonMode
        Private m_ADD_SEGMENT_LINK_SIGNAL_PED As ButtonMode

        ''' <summary>
        ''' The point mode places a controller stream on drop, and the floating mode places one on a
        ''' left pick. The floating mode's ADD_FLOAT_SIGNAL_CONTROLLER name makes OnActivated draw
        ''' the controller template under the pointer.
        ''' </summary>
        Private m_ADD_SIGNAL_CONTROLLER As ButtonMode
        Private m_ADD_FLOAT_SIGNAL_CONTROLLER As ButtonMode

        ''' <summary>
        ''' Traffic node modes, paired the same way. The floating mode's name begins with
        ''' ADD_FLOAT_NODE, which makes OnActivated draw the signalled node template at the pointer.
        ''' </summary>
        Private m_ADD_NODE_BOTTLENECK As ButtonMode
        Private m_ADD_FLOAT_NODE_BOTTLENECK As ButtonMode

        ''' <summary>
        ''' Two-click tools run through connectState and selectedItem: the first left pick chooses
        ''' an origin and the second chooses a target.
        ''' </summary>
        Private m_CONNECT_ITEMS As ButtonMode
        Private m_SHARE As ButtonMode

        ''' <summary>
        ''' Also a two-click tool: the first pick holds a lane, and the second drops it onto a lane,
        ''' onto a stream or onto empty space.
        ''' </summary>
        Private m_MOVE_LANES As ButtonMode

        Private m_EXPLODE_VIEW As ButtonMode

        ''' <summary>
        ''' A left pick places a label. The EnumName is ADD_FLOAT_LABEL, which matches none of the
        ''' prefixes OnActivated tests, so no preview is drawn.
        ''' </summary>
        Private m_ADD_LABEL As ButtonMode

        ''' <summary>
        ''' Local OD matrix modes: a drop or a left pick places a matrix at the pick point.
        ''' </summary>
        Private m_ADD_ODMATRIX As ButtonMode
        Private m_ADD_FLOAT_ODMATRIX As ButtonMode

        ''' <summary>
        ''' Local location modes: the new location joins whichever local OD matrix is drawn nearest
        ''' the pick.
        ''' </summary>
        Private m_ADD_ODLOCATION As ButtonMode
        Private m_ADD_FLOAT_ODLOCATION As ButtonMode

        ''' <summary>
        ''' Wide-area matrix modes, paired as the OD matrix modes are.
        ''' </summary>
        Private m_ADD_WIDEAREAMATRIX As ButtonMode
        Private m_ADD_FLOAT_WIDEAREAMATRIX As ButtonMode

        ''' <summary>
        ''' Wide-area location modes: the new location joins whichever wide-area matrix is drawn
        ''' nearest the pick.
        ''' </summary>
        Private m_ADD_WIDEAREA_LOCATION As ButtonMode
        Private m_ADD_FLOAT_WIDEAREA_LOCATION As ButtonMode

        ''' <summary>
        ''' Template modes. Both end in create_template: the drag mode from OnDataDrop, the other
        ''' from a left pick.
        ''' </summary>
        Private m_ADD_DRAG_TEMPLATE As ButtonMode
        Private m_ADD_TEMPLATE As ButtonMode
#End Region

        ''' <summary>
        ''' True once the pointer has moved since the last drag start. CollectSegmentPoint reads it
        ''' so that a middle click counts as a point only when the pointer stayed still.
        ''' </summary>
        Private isMoving As Boolean
        ''' <summary>
        ''' Origin held between the two picks of a two-click tool. It is already passed through
        ''' find_object_of_root_type_trafficstream, so a pick on a segment or bend is held as the
        ''' view object that lookup finds for it.
        ''' </summary>
        Private selectedItem As DiagramElement = Nothing

        ''' <summary>
        ''' Base-typed access to the same view, used wherever only NetconDataBase members are
        ''' needed.
        ''' </summary>
        Protected Overrides ReadOnly Property NetconData As NetconDataBase
            Get
                Return transytNetconData
            End Get
        End Property

        ''' <summary>
        ''' The same object typed as TransytNetconView, giving access to the TRANSYT data file,
        ''' diagram data, world grid, templates and owner form.
        ''' </summary>
        Protected ReadOnly Property NetconDataTransyt As TransytNetconView
            Get
                Return transytNetconData
            End Get
        End Property

        ''' <summary>
        ''' Registers the two template modes. Like the other AddNetconModes methods it passes the
        ''' field values, so it must run after the constructor has built those ButtonMode objects;
        ''' called earlier, it would pass Nothing.
        ''' </summary>
        Private Sub AddNetconMotorway()
            NetconData.NetconModes.RegisterMode(m_ADD_DRAG_TEMPLATE)
            NetconData.NetconModes.RegisterMode(m_ADD_TEMPLATE)
        End Sub

        ''' <summary>
        ''' Registers every link, crossing and arm mode, both point and segment, with the mode
        ''' manager whose CurrentMode the handlers compare against.
        ''' </summary>
        Private Sub AddNetconModesLink()
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_SIGNAL)
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_BOTTLENECK)
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_SIGNAL_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_BOTTLENECK_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_SIGNAL_PED)
            NetconData.NetconModes.RegisterMode(m_ADD_LINK_UNRESTRICTED)

            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_SIGNAL)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_BOTTLENECK)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_SIGNAL_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_BOTTLENECK_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_SIGNAL_PED)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_LINK_UNRESTRICTED)

            NetconData.NetconModes.RegisterMode(m_ADD_ARM_SIGNAL)
            NetconData.NetconModes.RegisterMode(m_ADD_ARM_BOTTLENECK)
            NetconData.NetconModes.RegisterMode(m_ADD_ARM_BOTTLENECK_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_ARM_SIGNAL_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_ARM_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_ARM_UNRESTRICTED)

            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_ARM_SIGNAL)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_ARM_BOTTLENECK)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_ARM_BOTTLENECK_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_ARM_SIGNAL_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_ARM_GIVEWAY)
            NetconData.NetconModes.RegisterMode(m_ADD_SEGMENT_ARM_UNRESTRICTED)
        End Sub

        ''' <summary>
        ''' Registers the traffic node and controller stream modes, both point and floating.
        ''' </summary>
        Private Sub AddNetconModesNode()
            NetconData.NetconModes.RegisterMode(m_ADD_SIGNAL_CONTROLLER)
            NetconData.NetconModes.RegisterMode(m_ADD_FLOAT_SIGNAL_CONTROLLER)
            NetconData.NetconModes.RegisterMode(m_ADD_NODE_BOTTLENECK)
            NetconData.NetconModes.RegisterMode(m_ADD_FLOAT_NODE_BOTTLENECK)
        End Sub

        ''' <summary>
        ''' Registers the two-click tools together with the label, move-lanes and explode-view
        ''' modes.
        ''' </summary>
        Private Sub AddNetconModesTools()
            NetconData.NetconModes.RegisterMode(m_CONNECT_ITEMS)
            NetconData.NetconModes.RegisterMode(m_SHARE)
            NetconData.NetconModes.RegisterMode(m_ADD_LABEL)
            NetconData.NetconModes.RegisterMode(m_MOVE_LANES)
            NetconData.NetconModes.RegisterMode(m_EXPLODE_VIEW)
        End Sub

        ''' <summary>
        ''' Registers the OD and wide-area matrix and location modes, both point and floating.
        ''' </summary>
        Private Sub AddNetconModesStrategicOD()
            NetconData.NetconModes.RegisterMode(m_ADD_ODMATRIX)
            NetconData.NetconModes.RegisterMode(m_ADD_FLOAT_ODMATRIX)
            NetconData.NetconModes.RegisterMode(m_ADD_ODLOCATION)
            NetconData.NetconModes.RegisterMode(m_ADD_FLOAT_ODLOCATION)
            NetconData.NetconModes.RegisterMode(m_ADD_WIDEAREAMATRIX)
            NetconData.NetconModes.RegisterMode(m_ADD_FLOAT_WIDEAREAMATRIX)
            NetconData.NetconModes.RegisterMode(m_ADD_WIDEAREA_LOCATION)
            NetconData.NetconModes.RegisterMode(m_ADD_FLOAT_WIDEAREA_LOCATION)
        End Sub

        ''' <summary>
        ''' Each UpdateMode event abandons a half-drawn line and a half-made connection.
        ''' segmentPoints and selectedItem keep their old contents, but the next first pick clears
        ''' or overwrites them, and nothing is previewed while both states are Idle.
        ''' </summary>
        Private Sub netconModes_UpdateMode(ByVal previousMode As ButtonMode, ByVal newMode As ButtonMode) Handles netconModes.UpdateMode
            segmentState = DragState.Idle
            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Wires the editor to one view. Each ButtonMode is built from its EnumName, a one-item
        ''' list naming the frmNetcon button that triggers it, and a Level: Point2 for drop modes,
        ''' Segment for pick modes. The owner form must be a frmNetcon, or the DirectCast throws
        ''' InvalidCastException. netconModes is assigned before registration so that the UpdateMode
        ''' handler is hooked.
        ''' </summary>
        Public Sub New(ByVal netconDataIn As TransytNetconView)
            transytNetconData = netconDataIn

            ' EnumName strings are what every handler compares, and OnActivated matches some of
            ' them by prefix. Changing a string therefore changes behaviour even when the field
            ' name stays the same.
            m_ADD_LINK_SIGNAL = New ButtonMode("ADD_LINK_SIGNAL", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkSignal.Name}), Level.Point2)
            m_ADD_LINK_BOTTLENECK = New ButtonMode("ADD_LINK_BOTTLENECK", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkBottleneck.Name}), Level.Point2)
            m_ADD_LINK_SIGNAL_GIVEWAY = New ButtonMode("ADD_LINK_SIGNAL_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkSignalGiveway.Name}), Level.Point2)
            m_ADD_LINK_BOTTLENECK_GIVEWAY = New ButtonMode("ADD_LINK_BOTTLENECK_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkBottleneckGiveway.Name}), Level.Point2)
            m_ADD_LINK_GIVEWAY = New ButtonMode("ADD_LINK_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkGiveway.Name}), Level.Point2)
            m_ADD_LINK_UNRESTRICTED = New ButtonMode("ADD_LINK_UNRESTRICTED", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkUnrestricted.Name}), Level.Point2)

            m_ADD_ARM_SIGNAL = New ButtonMode("ADD_ARM_SIGNAL", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmSignal.Name}), Level.Point2)
            m_ADD_ARM_BOTTLENECK = New ButtonMode("ADD_ARM_BOTTLENECK", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmBottleneck.Name}), Level.Point2)
            m_ADD_ARM_BOTTLENECK_GIVEWAY = New ButtonMode("ADD_ARM_BOTTLENECK_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmBottleneckGiveway.Name}), Level.Point2)
            m_ADD_ARM_SIGNAL_GIVEWAY = New ButtonMode("ADD_ARM_SIGNAL_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmSignalGiveway.Name}), Level.Point2)
            m_ADD_ARM_GIVEWAY = New ButtonMode("ADD_ARM_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmGiveway.Name}), Level.Point2)
            m_ADD_ARM_UNRESTRICTED = New ButtonMode("ADD_ARM_UNRESTRICTED", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmUnrestricted.Name}), Level.Point2)

            ' Segment modes reuse the point mode's button name; the two are told apart only by
            ' their EnumName and Level.
            m_ADD_SEGMENT_LINK_SIGNAL = New ButtonMode("ADD_SEGMENT_LINK_SIGNAL", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkSignal.Name}), Level.Segment)
            m_ADD_SEGMENT_LINK_BOTTLENECK = New ButtonMode("ADD_SEGMENT_LINK_BOTTLENECK", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkBottleneck.Name}), Level.Segment)
            m_ADD_SEGMENT_LINK_SIGNAL_GIVEWAY = New ButtonMode("ADD_SEGMENT_LINK_SIGNAL_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkSignalGiveway.Name}), Level.Segment)
            m_ADD_SEGMENT_LINK_BOTTLENECK_GIVEWAY = New ButtonMode("ADD_SEGMENT_LINK_BOTTLENECK_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkBottleneckGiveway.Name}), Level.Segment)
            m_ADD_SEGMENT_LINK_GIVEWAY = New ButtonMode("ADD_SEGMENT_LINK_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkGiveway.Name}), Level.Segment)
            m_ADD_SEGMENT_LINK_UNRESTRICTED = New ButtonMode("ADD_SEGMENT_LINK_UNRESTRICTED", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLinkUnrestricted.Name}), Level.Segment)

            m_ADD_SEGMENT_ARM_SIGNAL = New ButtonMode("ADD_SEGMENT_ARM_SIGNAL", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmSignal.Name}), Level.Segment)
            m_ADD_SEGMENT_ARM_BOTTLENECK = New ButtonMode("ADD_SEGMENT_ARM_BOTTLENECK", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmBottleneck.Name}), Level.Segment)
            m_ADD_SEGMENT_ARM_BOTTLENECK_GIVEWAY = New ButtonMode("ADD_SEGMENT_ARM_BOTTLENECK_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmBottleneckGiveway.Name}), Level.Segment)
            m_ADD_SEGMENT_ARM_SIGNAL_GIVEWAY = New ButtonMode("ADD_SEGMENT_ARM_SIGNAL_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmSignalGiveway.Name}), Level.Segment)
            m_ADD_SEGMENT_ARM_GIVEWAY = New ButtonMode("ADD_SEGMENT_ARM_GIVEWAY", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmGiveway.Name}), Level.Segment)
            m_ADD_SEGMENT_ARM_UNRESTRICTED = New ButtonMode("ADD_SEGMENT_ARM_UNRESTRICTED", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddArmUnrestricted.Name}), Level.Segment)

            m_ADD_LINK_SIGNAL_PED = New ButtonMode("ADD_LINK_SIGNAL_PED", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddPedLink.Name}), Level.Point2)
            m_ADD_SEGMENT_LINK_SIGNAL_PED = New ButtonMode("ADD_SEGMENT_LINK_SIGNAL_PED", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddPedLink.Name}), Level.Segment)

            m_ADD_SIGNAL_CONTROLLER = New ButtonMode("ADD_SIGNAL_CONTROLLER", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddSignalNode.Name}), Level.Point2)
            m_ADD_FLOAT_SIGNAL_CONTROLLER = New ButtonMode("ADD_FLOAT_SIGNAL_CONTROLLER", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddSignalNode.Name}), Level.Segment)

            m_ADD_NODE_BOTTLENECK = New ButtonMode("ADD_NODE_BOTTLENECK", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddBottleNode.Name}), Level.Point2)
            m_ADD_FLOAT_NODE_BOTTLENECK = New ButtonMode("ADD_FLOAT_NODE_BOTTLENECK", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddBottleNode.Name}), Level.Segment)

            m_CONNECT_ITEMS = New ButtonMode("CONNECT_ITEMS", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdConnectItems.Name}), Level.Segment)
            m_SHARE = New ButtonMode("SHARE_LINKS", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdSharedLinks.Name}), Level.Segment)

            m_MOVE_LANES = New ButtonMode("MOVE_LANES", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdMoveLanes.Name}), Level.Segment)

            m_EXPLODE_VIEW = New ButtonMode("EXPLODE VIEW", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdExplodeView.Name}), Level.Segment)

            m_ADD_LABEL = New ButtonMode("ADD_FLOAT_LABEL", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddLabel.Name}), Level.Segment)

            m_ADD_ODMATRIX = New ButtonMode("ADD_ODMATRIX", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddODMatrix.Name}), Level.Point2)
            m_ADD_FLOAT_ODMATRIX = New ButtonMode("ADD_FLOAT_ODMATRIX", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddODMatrix.Name}), Level.Segment)

            m_ADD_ODLOCATION = New ButtonMode("ADD_ODLOCATION", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddODLocation.Name}), Level.Point2)
            m_ADD_FLOAT_ODLOCATION = New ButtonMode("ADD_FLOAT_ODLOCATION", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddODLocation.Name}), Level.Segment)

            m_ADD_WIDEAREAMATRIX = New ButtonMode("ADD_WIDEAREAMATRIX", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddWideAreaMatrix.Name}), Level.Point2)
            m_ADD_FLOAT_WIDEAREAMATRIX = New ButtonMode("ADD_FLOAT_WIDEAREAMATRIX", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddWideAreaMatrix.Name}), Level.Segment)

            m_ADD_WIDEAREA_LOCATION = New ButtonMode("ADD_WIDEAREA_LOCATION", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddWideAreaLocation.Name}), Level.Point2)
            m_ADD_FLOAT_WIDEAREA_LOCATION = New ButtonMode("ADD_FLOAT_WIDEAREA_LOCATION", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddWideAreaLocation.Name}), Level.Segment)

            m_ADD_DRAG_TEMPLATE = New ButtonMode("ADD_DRAG_TEMPLATE", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddJunction.Name}), Level.Point2)
            m_ADD_TEMPLATE = New ButtonMode("ADD_TEMPLATE", New List(Of String)({DirectCast(transytNetconData.OwnerForm, frmNetcon).cmdAddJunction.Name}), Level.Segment)

            ' Netcon modes
            netconModes = netconDataIn.NetconModes
            ' netconModes and NetconData.NetconModes are the same manager, so these calls register
            ' the modes with the manager whose UpdateMode event this class handles.
            AddNetconModesLink()
            AddNetconModesNode()
            AddNetconModesTools()
            AddNetconModesStrategicOD()
            AddNetconMotorway()
        End Sub

        ''' <summary>
        ''' Base cleanup runs first, then the references are dropped. Setting the WithEvents field
        ''' to Nothing unhooks the UpdateMode handler, so later mode changes no longer reset the
        ''' drag states.
        ''' </summary>
        Public Overrides Sub Dispose()
            MyBase.Dispose()

            netconModes = Nothing
            transytNetconData = Nothing
        End Sub

        ''' <summary>
        ''' Starts each press with isMoving False. OnMove sets it True, so a press and release with
        ''' no movement leaves it False for CollectSegmentPoint.
        ''' </summary>
        Public Overrides Sub OnDragStart(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            isMoving = False
        End Sub

        ''' <summary>
        ''' Runs on every pointer move. It records cursorPoint for the previews and, in the three
        ''' two-click tool modes, updates the cursor to show whether the item under the pointer is a
        ''' valid origin or target.
        ''' </summary>
        Public Overrides Sub OnMove(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            isMoving = True

            ' Store the endpoint
            cursorPoint = currentPick.IntersectPoint

            ' Each tool has its own cursor routine. EnumNames differ, so only the routine for the
            ' current mode runs.
            If NetconData.NetconModes.CurrentMode.EnumName = m_CONNECT_ITEMS.EnumName Then
                UpdateConnectCursor(startPick, currentPick)
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_SHARE.EnumName Then
                UpdateShareCursor(startPick, currentPick)
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_MOVE_LANES.EnumName Then
                UpdateMoveLanesCursor(startPick, currentPick)
            End If
        End Sub

        ''' <summary>
        ''' Dispatches a completed pick by the current mode. Segment modes receive every pick
        ''' whatever the button, because CollectSegmentPoint decides per button whether to add a
        ''' point or finish the drawing. linkClicked records only that a segment mode is current,
        ''' not that anything was made; it steers the right-pick handling at the end.
        ''' </summary>
        Public Overrides Sub OnDragLeave(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim linkClicked = False

            ' tell the network structure to add a new link with params
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_SIGNAL.EnumName Then
                ' The flags are passed in the order isSignalControlled, hasRestrictedFlow,
                ' isGiveWay, isPedestrian. Example: a signal link passes True, True, False, False;
                ' a give-way-only link passes False, False, True, False.
                create_link(startPick, currentPick, True, True, False, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_BOTTLENECK.EnumName Then
                create_link(startPick, currentPick, False, True, False, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_SIGNAL_GIVEWAY.EnumName Then
                create_link(startPick, currentPick, True, True, True, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_BOTTLENECK_GIVEWAY.EnumName Then
                create_link(startPick, currentPick, False, True, True, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_GIVEWAY.EnumName Then
                create_link(startPick, currentPick, False, False, True, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_SIGNAL_PED.EnumName Then
                create_link_ped(startPick, currentPick)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_LINK_UNRESTRICTED.EnumName Then
                create_link(startPick, currentPick, False, False, False, False)
                linkClicked = True
            End If

            ' tell the network structure to add a new arm with params
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_ARM_SIGNAL.EnumName Then
                ' Arm segment modes pass the same three control flags without the pedestrian one.
                ' The flags end on the arm's traffic streams, not on the arm.
                create_Arm(startPick, currentPick, True, True, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_ARM_BOTTLENECK.EnumName Then
                create_Arm(startPick, currentPick, False, True, False)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_ARM_SIGNAL_GIVEWAY.EnumName Then
                create_Arm(startPick, currentPick, True, True, True)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_ARM_BOTTLENECK_GIVEWAY.EnumName Then
                create_Arm(startPick, currentPick, False, True, True)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_ARM_GIVEWAY.EnumName Then
                create_Arm(startPick, currentPick, False, False, True)
                linkClicked = True
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_SEGMENT_ARM_UNRESTRICTED.EnumName Then
                create_Arm(startPick, currentPick, False, False, False)
                linkClicked = True
            End If

            ' Single-pick modes act only on the left button, so a right pick in these modes goes
            ' straight to the right-pick handling below.
            If currentPick.Button = MouseButtons.Left Then
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_FLOAT_SIGNAL_CONTROLLER.EnumName Then
                    create_signalcontroller(currentPick.IntersectPoint)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_FLOAT_NODE_BOTTLENECK.EnumName Then
                    create_bottleneck(currentPick.IntersectPoint, NodeKind.Signalised)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_CONNECT_ITEMS.EnumName Then
                    ConnectItems(startPick, currentPick)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_SHARE.EnumName Then
                    ShareLinks(startPick, currentPick)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_MOVE_LANES.EnumName Then
                    MoveLanes(startPick, currentPick)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_LABEL.EnumName Then
                    create_label(currentPick.IntersectPoint)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_FLOAT_ODMATRIX.EnumName Then
                    create_odmatrix(currentPick.IntersectPoint)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_FLOAT_ODLOCATION.EnumName Then
                    create_odlocation(currentPick.IntersectPoint)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_FLOAT_WIDEAREAMATRIX.EnumName Then
                    create_wideareamatrix(currentPick.IntersectPoint)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_FLOAT_WIDEAREA_LOCATION.EnumName Then
                    create_widearealocation(currentPick.IntersectPoint)
                End If
                If NetconData.NetconModes.CurrentMode.EnumName = m_ADD_TEMPLATE.EnumName Then
                    create_template(currentPick.IntersectPoint)
                End If
            End If

            ' And binds tighter than Or, so this reads Not linkClicked Or (linkClicked And both
            ' states Idle). Outside segment modes, a right pick always returns to the default
            ' mode, even mid-connection. In a segment mode it does so only when no drawing is
            ' open; otherwise it just resets both states, cancelling the drawing. Example with
            ' bend points allowed: after three left picks a right pick completes the line,
            ' create_link resets segmentState, and the default mode follows. After one left pick,
            ' the right pick completes nothing and only cancels.
            If Not linkClicked Or linkClicked And segmentState = DragState.Idle And connectState = DragState.Idle Then
                If currentPick.Button = MouseButtons.Right Then
                    NetconData.NetconModes.ApplyDefaultMode()
                End If
            Else
                If currentPick.Button = MouseButtons.Right Then
                    segmentState = DragState.Idle
                    connectState = DragState.Idle
                End If
            End If
        End Sub

        ''' <summary>
        ''' Create the dropped item once a mode button has been dragged onto the network
        ''' </summary>
        Public Overrides Sub OnDataDrop(ByVal dataObj As IDataObject, ByVal startPick As PickInput, ByVal currentPick As PickInput)
            'Store which control is being dragged
            'This is used to work out which mode to run
            Dim currentMouseMode As ButtonMode = Nothing

            ' Only a ButtonMode payload selects a mode. Any other payload leaves currentMouseMode
            ' Nothing, every test below fails, and only the switch to the default mode happens.
            If dataObj.GetDataPresent(GetType(ButtonMode)) Then
                currentMouseMode = CType(dataObj.GetData(GetType(ButtonMode)), ButtonMode)
            End If

            ' EnumNames are distinct, so at most one of these tests matches a dropped mode. Flags
            ' follow create_link's order: isSignalControlled, hasRestrictedFlow, isGiveWay; a
            ' signal give-way link is True, True, True. Dropped items are created whatever mouse
            ' button was used.
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_SIGNAL.EnumName Then create_link(currentPick.IntersectPoint, True, True, False)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_BOTTLENECK.EnumName Then create_link(currentPick.IntersectPoint, False, True, False)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_SIGNAL_GIVEWAY.EnumName Then create_link(currentPick.IntersectPoint, True, True, True)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_BOTTLENECK_GIVEWAY.EnumName Then create_link(currentPick.IntersectPoint, False, True, True)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_GIVEWAY.EnumName Then create_link(currentPick.IntersectPoint, False, False, True)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_SIGNAL_PED.EnumName Then create_link_ped(currentPick.IntersectPoint)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_LINK_UNRESTRICTED.EnumName Then create_link(currentPick.IntersectPoint, False, False, False)

            ' Dropped arms use the same flag order, and the flags are handed to the new arm's
            ' traffic streams.
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ARM_SIGNAL.EnumName Then create_Arm(currentPick.IntersectPoint, True, True, False)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ARM_BOTTLENECK.EnumName Then create_Arm(currentPick.IntersectPoint, False, True, False)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ARM_BOTTLENECK_GIVEWAY.EnumName Then create_Arm(currentPick.IntersectPoint, False, True, True)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ARM_SIGNAL_GIVEWAY.EnumName Then create_Arm(currentPick.IntersectPoint, True, True, True)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ARM_GIVEWAY.EnumName Then create_Arm(currentPick.IntersectPoint, False, False, True)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ARM_UNRESTRICTED.EnumName Then create_Arm(currentPick.IntersectPoint, False, False, False)

            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_SIGNAL_CONTROLLER.EnumName Then create_signalcontroller(currentPick.IntersectPoint)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_NODE_BOTTLENECK.EnumName Then create_bottleneck(currentPick.IntersectPoint, NodeKind.Signalised)

            ' Dropped matrices and locations use the same creators as their floating modes, so a
            ' dropped location also joins the nearest existing matrix.
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ODMATRIX.EnumName Then create_odmatrix(currentPick.IntersectPoint)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_ODLOCATION.EnumName Then create_odlocation(currentPick.IntersectPoint)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_WIDEAREAMATRIX.EnumName Then create_wideareamatrix(currentPick.IntersectPoint)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_WIDEAREA_LOCATION.EnumName Then create_widearealocation(currentPick.IntersectPoint)
            If currentMouseMode IsNot Nothing AndAlso currentMouseMode.EnumName = m_ADD_DRAG_TEMPLATE.EnumName Then create_template(currentPick.IntersectPoint)

            'Set the base mode
            NetconData.NetconModes.ApplyDefaultMode()
        End Sub

        ''' <summary>
        ''' In the demo build, shows the demo message and leaves the mode as it is. Otherwise it
        ''' hands the data file, the drop point and the camera position to the view's OnObjectMoved
        ''' delegate and returns to the default mode. What the template becomes is decided by the
        ''' handler that delegate holds.
        ''' </summary>
        Private Sub create_template(ByVal pLoc As Vector3D)
            'Check if action is allowable
            If AppHost.ElvitroApplication.Demo Then
                DemoMode.ShowDemoMessage()
            Else
                NetconDataTransyt.OnObjectMoved.Invoke(NetconData.DataFile, pLoc, NetconDataTransyt.Camera.Position)
                NetconData.NetconModes.ApplyDefaultMode()
            End If
        End Sub

#Region "Netcon Add methods"

        ''' <summary>
        ''' Places a label as a horizontal pair of end points around the pick. The limit check comes
        ''' first, so a full label list stops before anything is created. The text prompt comes
        ''' after positioning, and only a non-empty answer attaches the label.
        ''' </summary>
        Private Sub create_label(ByVal pLoc As Vector3D)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim labels = NetconDataTransyt.DataFileTransyt.TransytData.Netcon.Labels
            Dim schema = labels.Labels.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, labels, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of labels has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Label"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim newLabel = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of NetconLabelItem)(labels)
            Dim xA = New PositionVector(newLabel.A, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            Dim xB = New PositionVector(newLabel.B, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            ' The half-width grows with camera height. Example: camera z of 300 gives an offset of
            ' 30 and a 60-unit label; camera z of 50 gives 5, which is raised to the floor of 10,
            ' so a label is never narrower than 20 units before snapping.
            Dim offset = NetconData.Camera.Position.z / 10
            offset = Math.Max(offset, 10)
            xA.RawValue = pLoc - New Vector3D(offset, 0, 0)
            xA.SnapAndCommit()
            xB.RawValue = pLoc + New Vector3D(offset, 0, 0)
            xB.SnapAndCommit()
            ' InputBox returns an empty string when cancelled, so cancelling and entering no text
            ' both leave the label unattached.
            Dim result = InputBox(Translator.Translate("Enter Label Text:"), Translator.Translate("New Label Text"), Translator.Translate("Label"))
            If result.Length <> 0 Then
                newLabel.Description.Value = result
                DataModelUtilities.UtilDataModelModification.AttachNode(Of NetconLabelItem)(NetconData.DataFile, newLabel, False, True, False, True)
            End If
        End Sub

        ''' <summary>
        ''' Places a dropped link as a straight 20-unit line along x, centred on the drop point. The
        ''' new link's default bend list must hold at least two bends; with fewer,
        ''' ElementAtOrDefault returns Nothing and reading Position throws.
        ''' </summary>
        Private Sub create_link(ByVal pLoc As Vector3D, ByVal isSignalControlled As Boolean, ByVal hasRestrictedFlow As Boolean, ByVal isGiveWay As Boolean)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim links = NetconDataTransyt.DataFileTransyt.TransytData.Network.Links
            Dim schema = links.Links.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, links, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of links has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Link"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim newLink = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of Link)(links)
            Dim linkBends = newLink.Netcon.Bends
            Dim bend1 As IBend = DirectCast(linkBends, IBendCollection).Bend.ElementAtOrDefault(0)
            Dim bend2 As IBend = DirectCast(linkBends, IBendCollection).Bend.ElementAtOrDefault(1)

            Dim xA = New PositionVector(bend1.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            Dim xB = New PositionVector(bend2.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            ' Example: a drop at (100, 50, 0) gives raw ends at (90, 50, 0) and (110, 50, 0). Each
            ' end is then snapped and committed through its PositionVector using the world grid.
            xA.RawValue = pLoc - New Vector3D(10, 0, 0)
            xA.SnapAndCommit()
            xB.RawValue = pLoc + New Vector3D(10, 0, 0)
            xB.SnapAndCommit()

            ' The flags are set before the ID prompt and the attach, so the link is complete when
            ' AttachNode adds it to the file.
            newLink.IsSignalControlled.Value = isSignalControlled
            newLink.HasRestrictedFlow.Value = hasRestrictedFlow
            newLink.IsGiveWay.Value = isGiveWay

            ' With node labels shown, the user must name the item. A cancelled prompt returns
            ' Nothing and the method leaves without attaching, so the file is unchanged. The
            ' fourth AttachNode argument is the inverse of this same setting.
            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(links, schema)
                If newUniqueID Is Nothing Then Exit Sub
                newLink.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of Link)(NetconData.DataFile, newLink, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Places a controller stream at the snapped drop or pick point. It follows the same steps
        ''' as the other point creators: limit check, create the node, position it, optionally
        ''' prompt for an ID, then attach.
        ''' </summary>
        Private Sub create_signalcontroller(ByVal pLoc1 As Vector3D)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim controllerStreams = NetconDataTransyt.DataFileTransyt.TransytData.Network.ControllerStreams
            Dim schema = controllerStreams.ControllerStreams.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, controllerStreams, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of Controller Streams has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Controller Stream"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim signalcontroller = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of ControllerStream)(controllerStreams)

            Dim xSignalcontroller As New PositionVector(signalcontroller.Netcon.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xSignalcontroller.RawValue = pLoc1
            xSignalcontroller.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(controllerStreams, schema)
                If newUniqueID Is Nothing Then Exit Sub
                signalcontroller.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of ControllerStream)(NetconData.DataFile, signalcontroller, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Creates a dropped arm as a fixed 20-unit line along x, centred on the drop point, with
        ''' both ends snapped to the grid. A new arm comes with one traffic stream, which takes the
        ''' control settings of the mode.
        ''' </summary>
        Private Sub create_Arm(ByVal pLoc As Vector3D, ByVal isSignalControlled As Boolean, ByVal hasRestrictedFlow As Boolean, ByVal isGiveWay As Boolean)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim arms = NetconDataTransyt.DataFileTransyt.TransytData.Network.Arms
            Dim schema = arms.Arms.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, arms, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of arms has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Arm"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim newArm = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of Arm)(arms)
            Dim armBends = newArm.Netcon.Bends
            ' Same precondition as the dropped link: the new arm's bend list must already hold
            ' bends 0 and 1.
            Dim bend1 As IBend = DirectCast(armBends, IBendCollection).Bend.ElementAtOrDefault(0)
            Dim bend2 As IBend = DirectCast(armBends, IBendCollection).Bend.ElementAtOrDefault(1)

            Dim xA = New PositionVector(bend1.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            Dim xB = New PositionVector(bend2.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xA.RawValue = pLoc - New Vector3D(10, 0, 0)
            xA.SnapAndCommit()
            xB.RawValue = pLoc + New Vector3D(10, 0, 0)
            xB.SnapAndCommit()

            ' Called after the arm's ends are placed and before the ID prompt and attach, so the
            ' streams carry the mode's settings when the arm is attached.
            SetArmStreamControl(newArm, isSignalControlled, hasRestrictedFlow, isGiveWay)

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(arms, schema)
                If newUniqueID Is Nothing Then Exit Sub
                DirectCast(newArm, IUniquelyIdentified).UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of Arm)(NetconData.DataFile, newArm, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Runs on each click while an arm segment mode is active, collecting points as create_link
        ''' does, and creates the arm with one bend per picked point once the drawing is finished.
        ''' </summary>
        Private Sub create_Arm(ByVal startPick As PickInput,
                               ByVal currentPick As PickInput,
                               ByVal isSignalControlled As Boolean,
                               ByVal hasRestrictedFlow As Boolean,
                               ByVal isGiveWay As Boolean)
            ' The limit check below runs on every pick, including picks that only add a point.
            ' When the file is already full, the first pick of a drawing shows the message and
            ' returns to the default mode.
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim arms = NetconDataTransyt.DataFileTransyt.TransytData.Network.Arms
            Dim schema = arms.Arms.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, arms, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of arms has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Arm"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            ' Only the pick that CollectSegmentPoint reports as finishing the drawing creates the
            ' arm; earlier picks just add points.
            If CollectSegmentPoint(currentPick) Then
                Dim newArm = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of Arm)(arms)
                Dim armBends = newArm.Netcon.Bends
                ' Passes both the bends node and its typed list, so the arm's default bends are
                ' replaced by one bend per picked point.
                SetBendsFromSegmentPoints(armBends, armBends.Bends)

                SetArmStreamControl(newArm, isSignalControlled, hasRestrictedFlow, isGiveWay)

                If GlobalSettings.ShowNodeLabels Then
                    'Generate a unique name
                    Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(arms, schema)
                    ' Cancelling the ID prompt also ends the drawing, so the next pick starts a
                    ' new drawing instead of adding to the abandoned points.
                    If newUniqueID Is Nothing Then
                        segmentState = DragState.Idle
                        Exit Sub
                    End If
                    DirectCast(newArm, IUniquelyIdentified).UniqueID.Value = newUniqueID
                End If

                DataModelUtilities.UtilDataModelModification.AttachNode(Of Arm)(NetconData.DataFile, newArm, False, Not GlobalSettings.ShowNodeLabels, False, True)
                ' NotifyChanged runs only after the attach, so anything it informs already finds
                ' the arm in the file.
                NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)

                ' Resetting here ends the drawing, so the next left pick begins a new point list.
                segmentState = DragState.Idle
            End If
        End Sub

        ''' <summary>
        ''' The control settings of an arm mode apply to the arm's traffic streams.
        ''' </summary>
        Private Shared Sub SetArmStreamControl(ByVal newArm As Arm, ByVal isSignalControlled As Boolean, ByVal hasRestrictedFlow As Boolean, ByVal isGiveWay As Boolean)
            ' Every stream currently under the arm gets the same three flags. An arm with no
            ' streams is left unchanged.
            For Each stream As TrafficStream In newArm.TrafficStreams.TrafficStreams
                stream.IsSignalControlled.Value = isSignalControlled
                stream.HasRestrictedFlow.Value = hasRestrictedFlow
                stream.IsGiveWay.Value = isGiveWay
            Next
        End Sub

        ''' <summary>
        ''' Adds a traffic node at the drop point. How a node is controlled is not stored: it is
        ''' judged from the links and streams that enter it, so the kind asked for needs no setting.
        ''' </summary>
        Private Sub create_bottleneck(ByVal pLoc As Vector3D, ByVal kind As NodeKind)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim trafficNodes = NetconDataTransyt.DataFileTransyt.TransytData.Network.TrafficNodes
            Dim schema = trafficNodes.TrafficNodes.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, trafficNodes, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of traffic nodes has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Traffic Node"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim trafficNode = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TrafficNode)(trafficNodes)

            Dim xTrafficNode As New PositionVector(trafficNode.Netcon.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xTrafficNode.RawValue = pLoc
            xTrafficNode.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(trafficNodes, schema)
                If newUniqueID Is Nothing Then Exit Sub
                trafficNode.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of TrafficNode)(NetconData.DataFile, trafficNode, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Adds a local OD matrix shown at the drop point.
        ''' </summary>
        Private Sub create_odmatrix(ByVal pLoc As Vector3D)
            ' Follows the same steps as the other point creators: limit check, create the matrix,
            ' snap its position to the pick, optionally prompt for an ID, then attach.
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim odMatrices = NetconDataTransyt.DataFileTransyt.TransytData.Network.ODMatrices
            Dim schema = odMatrices.ODMatrixs.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, odMatrices, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of OD matrices has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create OD Matrix"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim odMatrix = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of ODMatrix)(odMatrices)

            Dim xOdMatrix As New PositionVector(odMatrix.Netcon.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xOdMatrix.RawValue = pLoc
            xOdMatrix.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(odMatrices, schema)
                If newUniqueID Is Nothing Then Exit Sub
                DirectCast(odMatrix, IUniquelyIdentified).UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of ODMatrix)(NetconData.DataFile, odMatrix, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Adds a wide-area (assignment) matrix shown at the drop point.
        ''' </summary>
        Private Sub create_wideareamatrix(ByVal pLoc As Vector3D)
            ' The same steps as create_odmatrix, applied to the assignment matrix collection.
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim assignmentMatrices = NetconDataTransyt.DataFileTransyt.TransytData.Network.AssignmentMatrices
            Dim schema = assignmentMatrices.AssignmentMatrixs.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, assignmentMatrices, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of wide-area matrices has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Wide-Area Matrix"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim assignmentMatrix = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of AssignmentMatrix)(assignmentMatrices)

            Dim xAssignmentMatrix As New PositionVector(assignmentMatrix.Netcon.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xAssignmentMatrix.RawValue = pLoc
            xAssignmentMatrix.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(assignmentMatrices, schema)
                If newUniqueID Is Nothing Then Exit Sub
                assignmentMatrix.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of AssignmentMatrix)(NetconData.DataFile, assignmentMatrix, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Adds a location at the drop point to the local OD matrix drawn nearest to it. With no
        ''' local matrix in the file the user is told and nothing is created.
        ''' </summary>
        Private Sub create_odlocation(ByVal pLoc As Vector3D)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim nearestMatrix As ODMatrix = Nothing
            Dim nearestDistance As Double = Double.MaxValue
            For Each odMatrix As ODMatrix In dataFile.TransytData.Network.ODMatrices.ODMatrixs
                Dim distance As Double = (odMatrix.Netcon.Position.Value - pLoc).Length()
                If distance < nearestDistance Then
                    nearestDistance = distance
                    nearestMatrix = odMatrix
                End If
            Next
            If nearestMatrix Is Nothing Then
                MsgBox(Translator.Translate("Please add a local OD matrix first"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Location"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            ' The limit is checked against the chosen matrix's own locations, so a full matrix
            ' blocks a pick near it even when another matrix has room.
            Dim locations = nearestMatrix.Locations
            Dim schema = locations.Locations.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, locations, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of locations has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Location"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim location = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of ODMatrixLocationsLocation)(locations)

            Dim xLocation As New PositionVector(location.Netcon.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xLocation.RawValue = pLoc
            xLocation.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(locations, schema)
                If newUniqueID Is Nothing Then Exit Sub
                location.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of ODMatrixLocationsLocation)(NetconData.DataFile, location, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Adds a location at the drop point to the wide-area matrix drawn nearest to it. With no
        ''' wide-area matrix in the file the user is told and nothing is created.
        ''' </summary>
        Private Sub create_widearealocation(ByVal pLoc As Vector3D)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            ' Same nearest-matrix rule over the wide-area matrices. An empty collection leaves
            ' nearestMatrix Nothing, and the method stops with a message.
            Dim nearestMatrix As AssignmentMatrix = Nothing
            Dim nearestDistance As Double = Double.MaxValue
            For Each assignmentMatrix As AssignmentMatrix In dataFile.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
                Dim distance As Double = (assignmentMatrix.Netcon.Position.Value - pLoc).Length()
                If distance < nearestDistance Then
                    nearestDistance = distance
                    nearestMatrix = assignmentMatrix
                End If
            Next
            If nearestMatrix Is Nothing Then
                MsgBox(Translator.Translate("Please add a wide-area matrix first"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Location"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            ' The limit is checked per chosen wide-area matrix, as for local locations.
            Dim locations = nearestMatrix.Locations
            Dim schema = locations.Locations.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, locations, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of locations has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Location"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim location = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of AssignmentMatrixLocationsLocation)(locations)

            Dim xLocation As New PositionVector(location.Netcon.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            xLocation.RawValue = pLoc
            xLocation.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(locations, schema)
                If newUniqueID Is Nothing Then Exit Sub
                location.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of AssignmentMatrixLocationsLocation)(NetconData.DataFile, location, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Shows whether the move-lanes tool can act here. Over empty space with no lane held, it
        ''' shows the mode's cursor. With a lane held, it shows No if that lane's stream has fewer
        ''' than two lanes and Cross otherwise. Over an item, it shows Cross only if the item is a
        ''' segment, bend, lane or stream view from which FindLaneObject finds a lane.
        ''' </summary>
        Private Sub UpdateMoveLanesCursor(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, currentPick)
            If hit Is Nothing Then
                If connectState = DragState.Idle Then
                    NetconData.OpenGLView.OpenGLSurface.Cursor = NetconData.NetconModes.CurrentMode.Cursor
                    Return
                End If
                If connectState = DragState.Dragging Then
                    ' This lane-count test matches the check MoveLanes makes before separating a
                    ' lane on a drop over empty space.
                    If TypeOf selectedItem Is NetconLineSegment Or TypeOf selectedItem Is DiagramRendering.NetconBend Or TypeOf selectedItem Is LaneDiagramObject Then
                        If LaneDiagramObject.FindLaneObject(selectedItem).ParentTrafficstream.lanes.Count < 2 Then
                            NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                            Return
                        End If
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                        Return
                    End If
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                    Return
                End If
            Else
                If connectState = DragState.Idle Then
                    ' Over an item, the result is the same whether or not a lane is held: Cross
                    ' only where FindLaneObject finds a lane.
                    If TypeOf hit Is NetconLineSegment Or TypeOf hit Is DiagramRendering.NetconBend Or TypeOf hit Is LaneDiagramObject Or TypeOf hit Is ViewObjectTrafficStream Then
                        If LaneDiagramObject.FindLaneObject(hit) IsNot Nothing Then
                            NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                            Return
                        End If
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                        Return
                    End If
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                    Return
                End If
                If TypeOf hit Is NetconLineSegment Or TypeOf hit Is DiagramRendering.NetconBend Or TypeOf hit Is LaneDiagramObject Or TypeOf hit Is ViewObjectTrafficStream Then
                    If LaneDiagramObject.FindLaneObject(hit) IsNot Nothing Then
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                        Return
                    End If
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                    Return
                End If
                If hit Is Nothing Then
                    Stop
                    Return
                End If
                NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
            End If
        End Sub

        ''' <summary>
        ''' Cross marks a segment or bend that belongs to neither an arm nor a lane. Anything else
        ''' under the pointer shows No, and empty space shows the mode's cursor. The same test is
        ''' made before and after the first link is chosen.
        ''' </summary>
        Private Sub UpdateShareCursor(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, currentPick)
            If hit Is Nothing Then
                NetconData.OpenGLView.OpenGLSurface.Cursor = NetconData.NetconModes.CurrentMode.Cursor
                Return
            End If
            If connectState = DragState.Idle Then
                If TypeOf hit Is NetconLineSegment Or TypeOf hit Is DiagramRendering.NetconBend Then
                    If ViewObjectArm.FindFromObject(hit) IsNot Nothing Then
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                        Return
                    End If
                    If LaneDiagramObject.FindLaneObject(hit) IsNot Nothing Then
                        NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                        Return
                    End If
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                    Return
                End If
                NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                Return
            End If
            If TypeOf hit Is NetconLineSegment Or TypeOf hit Is DiagramRendering.NetconBend Then
                If ViewObjectArm.FindFromObject(hit) IsNot Nothing Then
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                    Return
                End If
                If LaneDiagramObject.FindLaneObject(hit) IsNot Nothing Then
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                    Return
                End If
                NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                Return
            End If
            NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
        End Sub

        ''' <summary>
        ''' First pick: only an item from which a lane can be found starts the tool; the normalised
        ''' item is held and the start point recorded. Second pick over empty space: a held lane is
        ''' separated from its stream through the form's SeparateLane. Second pick over a lane or
        ''' stream: the lane is moved by MoveLane or move_lane_within_stream, as the comment below
        ''' explains.
        ''' </summary>
        Private Sub MoveLanes(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, currentPick)

            If connectState = DragState.Idle Then
                If hit IsNot Nothing AndAlso TypeOf hit Is DiagramElement AndAlso LaneDiagramObject.FindLaneObject(hit) IsNot Nothing Then
                    Dim element = DirectCast(hit, DiagramElement)
                    selectedItem = find_object_of_root_type_trafficstream(element)
                    connectState = DragState.Dragging
                    dragStartPoint = currentPick.IntersectPoint
                End If

            ElseIf connectState = DragState.Dragging Then
                If hit Is Nothing Then
                    If TypeOf selectedItem Is LaneDiagramObject Then
                        If DirectCast(selectedItem, LaneDiagramObject).ParentTrafficstream.lanes.Count < 2 Then
                            ' A stream's only lane is not separated. Exit Sub keeps connectState
                            ' at Dragging with the lane still held, so the next pick is treated as
                            ' another drop.
                            Exit Sub
                        End If
                        DirectCast(NetconDataTransyt.OwnerForm, frmNetcon).SeparateLane(DirectCast(selectedItem, LaneDiagramObject))
                    ElseIf TypeOf selectedItem Is ViewObjectTrafficStream Then
                    End If
                Else
                    ' A hit that is not a DiagramElement cancels the hold. selectedItem stays set,
                    ' but the next first pick replaces it.
                    If Not TypeOf hit Is DiagramElement Then
                        connectState = DragState.Idle
                        Return
                    End If
                    Dim element = DirectCast(hit, DiagramElement)
                    Dim target = find_object_of_root_type_trafficstream(element)
                    If TypeOf selectedItem Is LaneDiagramObject Then
                        If TypeOf target Is LaneDiagramObject Then
                            Dim targetStream = ViewObjectTrafficStream.FindFromObject(target)
                            ' If the target stream already holds the selected lane, the lane is
                            ' moved to the target lane's place in that stream. Otherwise the lane
                            ' is passed to move_lane_within_stream with the target's stream.
                            If targetStream.Trafficstream.lanes.Contains(DirectCast(selectedItem, LaneDiagramObject).lane) Then
                                targetStream.Trafficstream.MoveLane(DirectCast(selectedItem, LaneDiagramObject).lane, DirectCast(target, LaneDiagramObject).lane)
                            Else
                                move_lane_within_stream(DirectCast(selectedItem, LaneDiagramObject), targetStream)
                            End If
                        ElseIf TypeOf target Is ViewObjectTrafficStream Then
                            Dim targetStream2 = ViewObjectTrafficStream.FindFromObject(target)
                            move_lane_within_stream(DirectCast(selectedItem, LaneDiagramObject), targetStream2)
                        End If
                    ElseIf TypeOf selectedItem Is ViewObjectTrafficStream Then
                        ViewObjectTrafficStream.FindFromObject(target)
                    End If
                End If
                ' Reached after every drop that gets this far, whether or not a lane moved, so
                ' each such drop ends the hold.
                selectedItem = Nothing
                connectState = DragState.Idle
            End If
        End Sub

        ''' <summary>
        ''' Moves the lane into another stream: a copy of it is added to the target stream's lanes
        ''' and the lane is removed from its own stream, which keeps its other lanes. A stream's
        ''' only lane stays where it is, as in MoveLanes.
        ''' </summary>
        Private Sub move_lane_within_stream(ByVal laneObject As LaneDiagramObject, ByVal targetStream As ViewObjectTrafficStream)
            If laneObject.ParentTrafficstream.lanes.Count < 2 Then
                Exit Sub
            End If
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim xLane As TrafficStreamLanesLane = laneObject.lane.xDataNodeItemLane
            Dim targetLanes As LaneCollection = targetStream.Trafficstream.xDataNodeItemTrafficstream.Lanes
            ' A full target lane list stops the move with no message, leaving both streams
            ' unchanged.
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, targetLanes, xLane.Schema) Then
                Exit Sub
            End If
            ' The resolved node is added to the target before the original is removed. An
            ' exception during the add therefore leaves the lane in its old stream.
            Dim movedLane As IModelObject = DataModelUtilities.UtilDataModelGenericModification.ResolveNode(xLane, targetLanes)
            DataModelUtilities.UtilDataModelGenericModification.AddNode(dataFile, movedLane, False, True, True, True, xLane)
            DataModelUtilities.UtilDataModelModification.RemoveNode(Of TrafficStreamLanesLane)(dataFile, xLane, False)
            NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        End Sub

        ''' <summary>
        ''' Appends a bracketed counter until the name, with angle brackets removed, is not in
        ''' existingNames. While searching, the counter is kept as "(&lt;n&gt;)" so the replace step
        ''' finds only the counter and not other digits in the name. Example: "L1" with existing
        ''' "L1" and "L1(1)" becomes "L1(&lt;1&gt;)", which clashes as "L1(1)", then becomes
        ''' "L1(&lt;2&gt;)" and returns "L1(2)". With no clash, the name comes back unchanged apart
        ''' from any angle brackets it held.
        ''' </summary>
        Protected Function MakeUniqueName(ByVal originalName As String, ByVal existingNames As IEnumerable(Of String)) As String
            Dim copyUniqueID = originalName
            Dim counter As Integer = -1
            While existingNames.Contains(copyUniqueID.Replace("<", "").Replace(">", ""))
                counter = counter + 1
                If counter = 0 Then
                    copyUniqueID = copyUniqueID & "(<1>)"
                Else
                    copyUniqueID = copyUniqueID.Replace(String.Format("(<{0}>)", counter.ToString), String.Format("(<{0}>)", (counter + 1).ToString))
                End If
            End While
            Return copyUniqueID.Replace("<", "").Replace(">", "")
        End Function

        ''' <summary>
        ''' The first left pick must resolve to a link; it is held and the state moves to Dragging,
        ''' and any other first pick does nothing. The second pick must be another link ending at
        ''' the same traffic node. The second link and all existing minors of either link are then
        ''' marked as minors of the first link.
        ''' </summary>
        Private Sub ShareLinks(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, currentPick)

            If hit IsNot Nothing AndAlso TypeOf hit Is DiagramElement Then
                Dim viewObject2 = DirectCast(hit, DiagramElement)
                If connectState = DragState.Idle Then
                    selectedItem = find_object_of_root_type_trafficstream(viewObject2)
                    ' A link that already has a MajorLink is a minor in another group, so it
                    ' cannot lead a new group. When it is refused, the state stays Idle and the
                    ' next pick starts again.
                    If TypeOf selectedItem Is ViewObjectLink Then
                        'First Link must be a Major Link
                        If DirectCast(selectedItem, ViewObjectLink).MajorLink IsNot Nothing Then
                            MsgBox(Translator.Translate("First Link must be a Major Link or not shared"), MsgBoxStyle.Critical)
                            Exit Sub
                        End If

                        connectState = DragState.Dragging
                        dragStartPoint = currentPick.IntersectPoint
                        Return
                    End If

                ElseIf connectState = DragState.Dragging Then
                    Dim target = find_object_of_root_type_trafficstream(viewObject2)

                    If Not TypeOf target Is ViewObjectLink Then
                        MsgBox(Translator.Translate("Error Sharing Links, two links must be selected."), MsgBoxStyle.Exclamation)
                        connectState = DragState.Idle
                        Return
                    End If

                    Dim firstLink = DirectCast(selectedItem, ViewObjectLink)
                    Dim secondLink = DirectCast(target, ViewObjectLink)

                    ' Sharing a link with itself is refused, and the state returns to Idle so the
                    ' next pick starts over.
                    If firstLink.Equals(secondLink) Then
                        MsgBox(Translator.Translate("Error Sharing Links, cannot share links with themselves"), MsgBoxStyle.Exclamation)
                        connectState = DragState.Idle
                        Exit Sub
                    End If
                    ' Both values start as the same text, so two links with no end traffic node
                    ' compare equal and may be shared.
                    Dim trafficnode1 = "Nothing"
                    Dim trafficnode2 = "Nothing"
                    If firstLink.EndTrafficNode IsNot Nothing Then
                        trafficnode1 = firstLink.EndTrafficNode.TrafficNode.ID
                    End If

                    If secondLink.EndTrafficNode IsNot Nothing Then
                        trafficnode2 = secondLink.EndTrafficNode.TrafficNode.ID
                    End If

                    'Check that links have the same trafficnode
                    If trafficnode1 <> trafficnode2 Then
                        MsgBox(Translator.Translate("Error Sharing Links, cannot share links with different traffic nodes."), MsgBoxStyle.Exclamation)
                        connectState = DragState.Idle
                        Exit Sub
                    End If

                    'Force Major link to be the netcon selection
                    If firstLink.MajorLink IsNot Nothing Then
                        firstLink = firstLink.MajorLink
                    End If
                    ' The list holds every link that will become a minor: the second link, its
                    ' existing minors, and the existing minors of the first link. The first link
                    ' itself is not counted.
                    Dim listLinks = New List(Of ViewObjectLink)
                    listLinks.Add(secondLink)
                    For Each item In NetconDataTransyt.ViewWorldTransyt.Links
                        If item.MajorLink IsNot Nothing AndAlso item.MajorLink.link.ID = secondLink.link.ID Then
                            listLinks.Add(item)
                        ElseIf item.MajorLink IsNot Nothing AndAlso item.MajorLink.link.ID = firstLink.link.ID Then
                            listLinks.Add(item)
                        End If
                    Next

                    ' Seven or more minors are refused, so a group holds at most six minors plus
                    ' its major. Example: sharing a major that has four minors with an unshared
                    ' link gives 1 + 4 = 5 entries and is allowed; with six minors the list
                    ' reaches 7 and is refused.
                    If listLinks.Count >= 7 Then
                        MsgBox(Translator.Translate("Sorry, the maximum number of shared links has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to share link"))
                        NetconData.NetconModes.ApplyDefaultMode()
                        Exit Sub
                    End If
                    ' The log entry is written once, before any link is changed.
                    EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Netcon - Share Links"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

                    ' Each listed link is pointed at the first link's ID, so the minors of the
                    ' second link move into the first link's group along with it.
                    For Each sharedLink In listLinks
                        Dim linkXDataNode = sharedLink.link.xDataNodeItemLink

                        linkXDataNode.IsMinorShared.Value = True
                        linkXDataNode.MajorLink.Value = firstLink.link.ID
                    Next

                    ' A single refresh is raised after every listed link has been changed.
                    NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

                    connectState = DragState.Idle
                End If
            End If
        End Sub

        ''' <summary>
        ''' Records a click of a drawn line (link, arm, crossing) in segmentPoints and tells whether
        ''' it finishes the drawing with at least two points.
        ''' </summary>
        Private Function CollectSegmentPoint(ByVal currentPick As PickInput) As Boolean
            ' With bend points disallowed, a right pick never adds a point or finishes the
            ' drawing; it only asks the diagram to redraw. OnDragLeave then cancels an open
            ' drawing, or returns to the default mode if no drawing is open.
            If GlobalSettings.settings.NoBendPointsForNewlyCreatedItems AndAlso currentPick.Button = MouseButtons.Right Then
                NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
                Return False
            End If

            ' And binds tighter than Or, so a left click always records a point. A middle click
            ' records one only when the pointer did not move since the press and
            ' NoBendPointsForNewlyCreatedItems is on. Right clicks never add a point, so a line
            ' finished by a right click ends at the last recorded point.
            If currentPick.Button = MouseButtons.Left Or currentPick.Button = MouseButtons.Middle And Not isMoving And GlobalSettings.settings.NoBendPointsForNewlyCreatedItems Then
                ' The first point of a new drawing clears any points left behind by an earlier
                ' abandoned drawing.
                If segmentState = DragState.Idle Then
                    segmentPoints.Clear()
                    segmentPoints.Add(currentPick.IntersectPoint)
                    segmentState = DragState.Dragging
                ElseIf segmentState = DragState.Dragging Then
                    segmentPoints.Add(currentPick.IntersectPoint)
                End If
            End If

            ' Read as (NoBend And Left) Or (Not NoBend And Right). With the setting on, a left
            ' click completes the line once two points exist, which gives a straight two-point
            ' line. With it off, left clicks keep adding bends and a right click completes the
            ' polyline. With fewer than two points the drawing stays open and nothing is created.
            Return (GlobalSettings.settings.NoBendPointsForNewlyCreatedItems And currentPick.Button = MouseButtons.Left Or Not GlobalSettings.settings.NoBendPointsForNewlyCreatedItems And currentPick.Button = MouseButtons.Right) AndAlso
                segmentState = DragState.Dragging And segmentPoints.Count > 1
        End Function

        ''' <summary>
        ''' The default bends are cleared so the new item has exactly one bend per picked point,
        ''' indexed 0..n-1 in click order. Example: three clicks give bends 0, 1 and 2.
        ''' </summary>
        Private Sub SetBendsFromSegmentPoints(Of TBend As BendContracts.IIndexedBend)(ByVal bendsNode As Core.IModelObject, ByVal bends As Core.ISortableList(Of TBend))
            bends.Clear()

            Dim i = 0
            For Each vBend In segmentPoints
                Dim bend = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TBend)(bendsNode)
                bend.Index.Value = i
                bends.Add(bend)
                ' Each picked point is snapped through a PositionVector on the world grid, the
                ' same way the fixed-size creators place their ends.
                Dim xPos = New PositionVector(bend.Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
                xPos.RawValue = vBend
                xPos.SnapAndCommit()
                i += 1
            Next
        End Sub

        ''' <summary>
        ''' Runs on each click while a segment mode is active. It collects points in segmentPoints
        ''' and creates the link once CollectSegmentPoint finishes the drawing.
        ''' </summary>
        Private Sub create_link(ByVal startPick As PickInput,
                                ByVal currentPick As PickInput,
                                ByVal isSignalControlled As Boolean,
                                ByVal hasRestrictedFlow As Boolean,
                                ByVal isGiveWay As Boolean,
                                ByVal isPedestrian As Boolean)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim links = NetconDataTransyt.DataFileTransyt.TransytData.Network.Links
            Dim schema = links.Links.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, links, schema) Then
                ' As in the segment overload of create_Arm, this limit test runs on every pick of
                ' the drawing, not only on the finishing pick.
                MsgBox(Translator.Translate("Sorry, the maximum number of links has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Link"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            If CollectSegmentPoint(currentPick) Then
                Dim newLink = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of Link)(links)
                Dim linkBends = newLink.Netcon.Bends
                SetBendsFromSegmentPoints(linkBends, linkBends.Bends)
                newLink.IsSignalControlled.Value = isSignalControlled
                newLink.HasRestrictedFlow.Value = hasRestrictedFlow
                ' Only the pedestrian flag is conditional. Other links keep whatever TrafficType a
                ' new Link node starts with.
                If isPedestrian Then newLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian
                newLink.IsGiveWay.Value = isGiveWay

                If GlobalSettings.ShowNodeLabels Then
                    'Generate a unique name
                    Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(links, schema)
                    ' Cancelling the ID prompt ends the drawing, so the next pick starts a fresh
                    ' point list.
                    If newUniqueID Is Nothing Then
                        segmentState = DragState.Idle
                        Exit Sub
                    End If
                    newLink.UniqueID.Value = newUniqueID
                End If

                DataModelUtilities.UtilDataModelModification.AttachNode(Of Link)(NetconData.DataFile, newLink, False, Not GlobalSettings.ShowNodeLabels, False, True)
                NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)

                segmentState = DragState.Idle
            End If
        End Sub

        ''' <summary>
        ''' Creates a dropped pedestrian crossing as a fixed 20-unit line along x, centred on the drop
        ''' point, as a dropped link is. A new crossing comes with its two sides.
        ''' </summary>
        Private Sub create_link_ped(ByVal pLoc As Vector3D)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim crossings = NetconDataTransyt.DataFileTransyt.TransytData.Network.PedestrianCrossings
            Dim schema = crossings.PedestrianCrossings.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, crossings, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of pedestrian crossings has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Pedestrian Crossing"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim newCrossing = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of PedestrianCrossing)(crossings)
            Dim crossingBends = newCrossing.Netcon.Bends
            ' Bends(0) and Bends(1) are indexed directly, so the new crossing must already hold
            ' two bends.
            Dim xA = New PositionVector(crossingBends.Bends(0).Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            Dim xB = New PositionVector(crossingBends.Bends(1).Position, NetconDataTransyt.DiagramDataTransyt.World.Grid)
            ' The same 20-unit span as a dropped link: 10 units either side of the drop point,
            ' then snapped.
            xA.RawValue = pLoc - New Vector3D(10, 0, 0)
            xA.SnapAndCommit()
            xB.RawValue = pLoc + New Vector3D(10, 0, 0)
            xB.SnapAndCommit()

            If GlobalSettings.ShowNodeLabels Then
                'Generate a unique name
                Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(crossings, schema)
                If newUniqueID Is Nothing Then Exit Sub
                newCrossing.UniqueID.Value = newUniqueID
            End If

            DataModelUtilities.UtilDataModelModification.AttachNode(Of PedestrianCrossing)(NetconData.DataFile, newCrossing, False, Not GlobalSettings.ShowNodeLabels, False, True)
        End Sub

        ''' <summary>
        ''' Runs on each click while the crossing segment mode is active, collecting points as
        ''' create_link does, and creates the pedestrian crossing with one bend per picked point
        ''' once the drawing is finished. A new crossing comes with its two sides.
        ''' </summary>
        Private Sub create_link_ped(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim crossings = NetconDataTransyt.DataFileTransyt.TransytData.Network.PedestrianCrossings
            Dim schema = crossings.PedestrianCrossings.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, crossings, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of pedestrian crossings has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to create Pedestrian Crossing"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            If CollectSegmentPoint(currentPick) Then
                Dim newCrossing = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of PedestrianCrossing)(crossings)
                Dim crossingBends = newCrossing.Netcon.Bends
                ' The same bend replacement as for links and arms. Crossings take no control
                ' flags.
                SetBendsFromSegmentPoints(crossingBends, crossingBends.Bends)

                If GlobalSettings.ShowNodeLabels Then
                    'Generate a unique name
                    Dim newUniqueID = DataModelUtilities.UtilDataModelId.PromptForNewId(crossings, schema)
                    If newUniqueID Is Nothing Then
                        segmentState = DragState.Idle
                        Exit Sub
                    End If
                    newCrossing.UniqueID.Value = newUniqueID
                End If

                DataModelUtilities.UtilDataModelModification.AttachNode(Of PedestrianCrossing)(NetconData.DataFile, newCrossing, False, Not GlobalSettings.ShowNodeLabels, False, True)
                NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)

                segmentState = DragState.Idle
            End If
        End Sub

        ''' <summary>
        ''' Before an origin is held, Cross marks any item type that can take part in a connection.
        ''' Once an origin is held, the cursor comes from CanConnect, which runs the same connect_*
        ''' dispatch as the real connection with doConnect False, so the cursor predicts what the
        ''' second pick will do. Over empty space or a non-element, the mode's cursor shows.
        ''' </summary>
        Private Sub UpdateConnectCursor(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, currentPick)

            If hit Is Nothing OrElse Not TypeOf hit Is DiagramElement Then
                NetconData.OpenGLView.OpenGLSurface.Cursor = NetconData.NetconModes.CurrentMode.Cursor
                Return
            End If

            Dim target = find_object_of_root_type_trafficstream(DirectCast(hit, DiagramElement))

            If connectState = DragState.Idle Then
                If TypeOf target Is ViewObjectLink Or TypeOf target Is TrafficNodeDisplay Or TypeOf target Is ControllerStreamView Or TypeOf target Is ViewObjectLocalLocation Or TypeOf target Is LocationViewObject Or TypeOf target Is ViewObjectConnectedLink Or TypeOf target Is ViewObjectConnectedStream Or TypeOf target Is LaneDiagramObject Or TypeOf target Is ViewObjectTrafficStream Or TypeOf target Is App.Views.PedestrianCrossingView Then
                    NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                    Return
                End If
                NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
                Return
            End If
            If CanConnect(selectedItem, target) Then
                NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.Cross
                Return
            End If
            NetconData.OpenGLView.OpenGLSurface.Cursor = Cursors.No
        End Sub

        ''' <summary>
        ''' Shared by the cursor preview and the action. With doConnect False it only reports
        ''' whether a stream origin can connect to the target; with True it also makes the
        ''' connection, and any exception from the connect call becomes False. A target type not
        ''' listed gives False. ConnectItems ignores the returned value; UpdateConnectCursor relies
        ''' on it.
        ''' </summary>
        Private Function connect_stream(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If Not TypeOf origin Is ViewObjectTrafficStream Then
                ' Callers pass a stream view, or a lane's Parent. Any other origin throws
                ' ArgumentException.
                Throw New ArgumentException("Function connect_stream was passed an invalid origin viewobject; connect logic cannot proceed.")
            End If

            ' Stream to link or stream adds the origin as a source of the target; stream to lane
            ' connects to the lane's stream. Stream to local location makes the stream an exit of
            ' that location. Stream to node or controller writes that node's or controller's ID
            ' through connect_node or connect_signal_controller.
            If TypeOf target Is ViewObjectLink Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectTrafficStream), DirectCast(target, ViewObjectLink))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectTrafficStream Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectTrafficStream), DirectCast(target, ViewObjectTrafficStream))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is LaneDiagramObject Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectTrafficStream), DirectCast(target, LaneDiagramObject).ParentTrafficstream)
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectLocalLocation Then
                If doConnect Then
                    Try
                        connect_exit(DirectCast(target, ViewObjectLocalLocation), DirectCast(origin, ViewObjectTrafficStream))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is TrafficNodeDisplay Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectTrafficStream), DirectCast(target, TrafficNodeDisplay))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ControllerStreamView Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectTrafficStream), DirectCast(target, ControllerStreamView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectConnectedLink Then
                If doConnect Then
                    Try
                        ' Over an existing connection into a link, the connection's own source is
                        ' reused and re-pointed to this stream instead of a new source being
                        ' added.
                        connect(DirectCast(target, ViewObjectConnectedLink).ParentLink,
                                SourceKind.ArmSource,
                                "",
                                DirectCast(origin, ViewObjectTrafficStream).Trafficstream.ParentArm.ID,
                                DirectCast(origin, ViewObjectTrafficStream).Trafficstream.ID,
                                DirectCast(target, ViewObjectConnectedLink))
                    Catch
                        Return False
                    End Try
                End If
                ' A connection target is valid only when its current source is a stream: no source
                ' link and an upstream stream present. Example: a connection fed by a link gives
                ' False; one fed by a traffic stream gives True.
                Return DirectCast(target, ViewObjectConnectedLink).Link Is Nothing And DirectCast(target, ViewObjectConnectedLink).UpstreamTrafficStream IsNot Nothing
            ElseIf TypeOf target Is ViewObjectConnectedStream Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectConnectedStream).ParentTrafficstream,
                                SourceKind.ArmSource,
                                "",
                                DirectCast(origin, ViewObjectTrafficStream).Trafficstream.ParentArm.ID,
                                DirectCast(origin, ViewObjectTrafficStream).Trafficstream.ID,
                                DirectCast(target, ViewObjectConnectedStream))
                    Catch
                        Return False
                    End Try
                End If
                Return DirectCast(target, ViewObjectConnectedStream).Link Is Nothing And DirectCast(target, ViewObjectConnectedStream).UpstreamTrafficStream IsNot Nothing
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The link-origin counterpart of connect_stream, with the same doConnect contract. A link
        ''' dragged to a local location becomes an exit of that location.
        ''' </summary>
        Private Function connect_link(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If Not TypeOf origin Is ViewObjectLink Then
                Throw New ArgumentException("Function connect_link was passed an invalid origin viewobject; connect logic cannot proceed.")
            End If

            If TypeOf target Is ViewObjectLink Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectLink), DirectCast(target, ViewObjectLink))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectTrafficStream Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectLink), DirectCast(target, ViewObjectTrafficStream))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is LaneDiagramObject Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectLink), DirectCast(target, LaneDiagramObject).ParentTrafficstream)
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectLocalLocation Then
                If doConnect Then
                    Try
                        connect_exit(DirectCast(target, ViewObjectLocalLocation), DirectCast(origin, ViewObjectLink))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is TrafficNodeDisplay Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectLink), DirectCast(target, TrafficNodeDisplay))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ControllerStreamView Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, ViewObjectLink), DirectCast(target, ControllerStreamView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectConnectedLink Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectConnectedLink).ParentLink,
                                SourceKind.LinkSource,
                                DirectCast(origin, ViewObjectLink).link.ID,
                                "",
                                "",
                                DirectCast(target, ViewObjectConnectedLink))
                    Catch
                        Return False
                    End Try
                End If
                ' The mirror rule: a link origin may re-point an existing connection only when
                ' that connection's current source is a link.
                Return DirectCast(target, ViewObjectConnectedLink).Link IsNot Nothing And DirectCast(target, ViewObjectConnectedLink).UpstreamTrafficStream Is Nothing
            ElseIf TypeOf target Is ViewObjectConnectedStream Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectConnectedStream).ParentTrafficstream,
                                SourceKind.LinkSource,
                                DirectCast(origin, ViewObjectLink).link.ID,
                                "",
                                "",
                                DirectCast(target, ViewObjectConnectedStream))
                    Catch
                        Return False
                    End Try
                End If
                Return DirectCast(target, ViewObjectConnectedStream).Link IsNot Nothing And DirectCast(target, ViewObjectConnectedStream).UpstreamTrafficStream Is Nothing
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' A crossing connects to another crossing (a connector between their nearest ends), to a
        ''' local location (as entry and exit at once), to a traffic node or to a controller stream.
        ''' Any other target gives False.
        ''' </summary>
        Private Function connect_pedcrossing(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If Not TypeOf origin Is App.Views.PedestrianCrossingView Then
                Throw New ArgumentException("Function connect_pedcrossing was passed an invalid origin viewobject; connect logic cannot proceed.")
            End If

            If TypeOf target Is App.Views.PedestrianCrossingView Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, App.Views.PedestrianCrossingView), DirectCast(target, App.Views.PedestrianCrossingView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectLocalLocation Then
                If doConnect Then
                    Try
                        connect_exit(DirectCast(target, ViewObjectLocalLocation), DirectCast(origin, App.Views.PedestrianCrossingView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is TrafficNodeDisplay Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, App.Views.PedestrianCrossingView), DirectCast(target, TrafficNodeDisplay))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ControllerStreamView Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, App.Views.PedestrianCrossingView), DirectCast(target, ControllerStreamView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Joins the two closest ends of two crossings. Each end is "1" for the start bend or "2"
        ''' for the end bend; the pair with the strictly smallest distance wins, and ties keep "1"
        ''' and "1". Example: crossing A runs from (0,0) to (10,0) and B from (12,0) to (22,0). The
        ''' distances are 12, 2, 22 and 12, so A's end 2 meets B's end 1, giving "A:2" and "B:1".
        ''' </summary>
        Private Sub connect(ByVal crossing1 As App.Views.PedestrianCrossingView, ByVal crossing2 As App.Views.PedestrianCrossingView)
            If crossing2.Equals(crossing1) Then
                MsgBox(Translator.Translate("Error connecting links: cannot connect pedestrian crossings to themselves.  Please try again."), MsgBoxStyle.Exclamation)
                connectState = DragState.Idle
                Return
            End If
            Dim len_start1_start2 = (crossing1.Crossing.Line.StartBend.Position.Value - crossing2.Crossing.Line.StartBend.Position.Value).Length()
            Dim len_end1_start2 = (crossing1.Crossing.Line.EndBend.Position.Value - crossing2.Crossing.Line.StartBend.Position.Value).Length()
            Dim len_start1_end2 = (crossing1.Crossing.Line.StartBend.Position.Value - crossing2.Crossing.Line.EndBend.Position.Value).Length()
            Dim len_end1_end2 = (crossing1.Crossing.Line.EndBend.Position.Value - crossing2.Crossing.Line.EndBend.Position.Value).Length()
            Dim end1 = "1"
            Dim end2 = "1"
            If len_start1_start2 < len_end1_start2 And len_start1_start2 < len_start1_end2 And len_start1_start2 < len_end1_end2 Then
                end1 = "1"
                end2 = "1"
            End If
            If len_end1_start2 < len_start1_start2 And len_end1_start2 < len_start1_end2 And len_end1_start2 < len_end1_end2 Then
                end1 = "2"
                end2 = "1"
            End If
            If len_start1_end2 < len_start1_start2 And len_start1_end2 < len_end1_start2 And len_start1_end2 < len_end1_end2 Then
                end1 = "1"
                end2 = "2"
            End If
            If len_end1_end2 < len_start1_start2 And len_end1_end2 < len_end1_start2 And len_end1_end2 < len_start1_end2 Then
                end1 = "2"
                end2 = "2"
            End If
            Dim ped1 = String.Format("{0}:{1}", crossing1.Crossing.ID, end1)
            Dim ped2 = String.Format("{0}:{1}", crossing2.Crossing.ID, end2)
            ' Matches either order, so the pair A:2 and B:1 is found whether it was stored A first
            ' or B first.
            For Each connector As PedestrianCrossingConnector In NetconDataTransyt.DataFileTransyt.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors
                Dim value As String = connector.PedestrianCrossing1.Value
                Dim value2 As String = connector.PedestrianCrossing2.Value
                If value = ped1 And value2 = ped2 Or value = ped2 And value2 = ped1 Then
                    MsgBox(Translator.Translate("Error connecting pedestrian crossing: Crossings are already connected!"), MsgBoxStyle.Exclamation)
                    connectState = DragState.Idle
                    Return
                End If
            Next
            create_pedestriancrossingconnectors(ped1, ped2)
            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Adds one connector node holding the two crossing ends: the first end goes in
        ''' PedestrianCrossing2 and the second in PedestrianCrossing1. The either-order test in
        ''' connect recognises the pair stored this way. A full connector list shows a message and
        ''' returns to the default mode.
        ''' </summary>
        Private Sub create_pedestriancrossingconnectors(ByVal crossingEnd1 As String, ByVal crossingEnd2 As String)
            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim connectors = NetconDataTransyt.DataFileTransyt.TransytData.Network.PedestrianCrossingConnectors
            Dim schema = connectors.PedestrianCrossingConnectors.Schema

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, connectors, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of pedestrian crossing connectors has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to add pedestrian crossing connector"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Dim pedestrianlink = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of PedestrianCrossingConnector)(connectors)

            pedestrianlink.PedestrianCrossing1.Value = crossingEnd2
            pedestrianlink.PedestrianCrossing2.Value = crossingEnd1
            DataModelUtilities.UtilDataModelModification.AttachNode(Of PedestrianCrossingConnector)(dataFile, pedestrianlink, False, True, False, True)
            NetconDataTransyt.DataFileTransyt.RaiseRefresh(True, Me)
        End Sub

        ''' <summary>
        ''' A local location origin makes the target an entry of that location. Crossings become
        ''' entry and exit at once; links, lanes (through their stream) and streams become entries
        ''' only. A wide-area location target is bound to this local location. Dragging the other
        ''' way, from the item to the location, makes links and streams exits instead.
        ''' </summary>
        Private Function connect_location(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If TypeOf target Is App.Views.PedestrianCrossingView Then
                If doConnect Then
                    Try
                        connect_entry(DirectCast(target, App.Views.PedestrianCrossingView), DirectCast(origin, ViewObjectLocalLocation))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectLink Then
                If doConnect Then
                    Try
                        connect_entry(DirectCast(target, ViewObjectLink), DirectCast(origin, ViewObjectLocalLocation))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is LaneDiagramObject Then
                If doConnect Then
                    Try
                        connect_entry(DirectCast(target, LaneDiagramObject).ParentTrafficstream, DirectCast(origin, ViewObjectLocalLocation))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectTrafficStream Then
                If doConnect Then
                    Try
                        connect_entry(DirectCast(target, ViewObjectTrafficStream), DirectCast(origin, ViewObjectLocalLocation))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is LocationViewObject Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, LocationViewObject), DirectCast(origin, ViewObjectLocalLocation))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Here the controller is the origin and the item is the target, so the arguments are
        ''' swapped before calling the item-first connect overloads. A controller can therefore be
        ''' dragged to a link, stream or crossing as well as from one.
        ''' </summary>
        Private Function connect_controller(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If TypeOf target Is ViewObjectLink Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectLink), DirectCast(origin, ControllerStreamView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectTrafficStream Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectTrafficStream), DirectCast(origin, ControllerStreamView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is App.Views.PedestrianCrossingView Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, App.Views.PedestrianCrossingView), DirectCast(origin, ControllerStreamView))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The same argument swap for a traffic node origin, so a node can be dragged to a link,
        ''' stream or crossing as well as from one.
        ''' </summary>
        Private Function connect_trafficnode(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If TypeOf target Is ViewObjectLink Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectLink), DirectCast(origin, TrafficNodeDisplay))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is ViewObjectTrafficStream Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, ViewObjectTrafficStream), DirectCast(origin, TrafficNodeDisplay))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            ElseIf TypeOf target Is App.Views.PedestrianCrossingView Then
                If doConnect Then
                    Try
                        connect(DirectCast(target, App.Views.PedestrianCrossingView), DirectCast(origin, TrafficNodeDisplay))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Query-only dispatch on the origin's type, covering the same origin types as the branches
        ''' of ConnectItems. Connections into links or streams are never valid origins; they can
        ''' only be targets.
        ''' </summary>
        Private Function CanConnect(ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If TypeOf origin Is ViewObjectLink Then
                Return connect_link(False, origin, target)
            ElseIf TypeOf origin Is ViewObjectTrafficStream Then
                Return connect_stream(False, origin, target)
            ElseIf TypeOf origin Is App.Views.PedestrianCrossingView Then
                Return connect_pedcrossing(False, origin, target)
            ElseIf TypeOf origin Is LaneDiagramObject Then
                ' A lane origin is handled as its parent stream, so a lane is never connected on
                ' its own.
                Return connect_stream(False, DirectCast(origin, LaneDiagramObject).Parent, target)
            ElseIf TypeOf origin Is TrafficNodeDisplay Then
                Return connect_trafficnode(False, origin, target)
            ElseIf TypeOf origin Is ControllerStreamView Then
                Return connect_controller(False, origin, target)
            ElseIf TypeOf origin Is ViewObjectLocalLocation Then
                Return connect_location(False, origin, target)
            ElseIf TypeOf origin Is LocationViewObject Then
                Return connect_widearealocation(False, origin, target)
            ElseIf TypeOf origin Is ViewObjectConnectedLink Then
                Return False
            ElseIf TypeOf origin Is ViewObjectConnectedStream Then
                Return False
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' First left pick: the normalised item is held as the origin and the state moves to
        ''' Dragging; a pick that normalises to Nothing leaves the tool idle. Second pick: the
        ''' target is normalised and the origin's connect_* function runs with doConnect True. A
        ''' non-element or empty pick is ignored at either stage.
        ''' </summary>
        Private Sub ConnectItems(ByVal startPick As PickInput, ByVal currentPick As PickInput)
            Dim hit = SpatialQueries.FindNearestHit(NetconData.Octree, currentPick)

            If hit IsNot Nothing AndAlso TypeOf hit Is DiagramElement Then
                Dim element = DirectCast(hit, DiagramElement)
                Select Case connectState
                    Case DragState.Dragging
                        Dim origin = selectedItem
                        Dim target = find_object_of_root_type_trafficstream(element)
                        ' An unresolvable target keeps the origin held, so the user can pick
                        ' again.
                        If target Is Nothing Then
                            Exit Sub
                        End If
                        If TypeOf origin Is ViewObjectLink Then
                            connect_link(True, origin, target)
                        ElseIf TypeOf origin Is LaneDiagramObject Then
                            connect_stream(True, DirectCast(origin, LaneDiagramObject).Parent, target)
                        ElseIf TypeOf origin Is ViewObjectTrafficStream Then
                            connect_stream(True, origin, target)
                        ElseIf TypeOf origin Is ViewObjectLocalLocation Then
                            connect_location(True, origin, target)
                        ElseIf TypeOf origin Is LocationViewObject Then
                            connect_widearealocation(True, origin, target)
                        ElseIf TypeOf origin Is ControllerStreamView Then
                            connect_controller(True, origin, target)
                        ElseIf TypeOf origin Is TrafficNodeDisplay Then
                            connect_trafficnode(True, origin, target)
                        ElseIf TypeOf origin Is App.Views.PedestrianCrossingView Then
                            connect_pedcrossing(True, origin, target)
                        End If

                        ' The state is reset whatever the outcome, so a refused or failed
                        ' connection still ends the drag.
                        connectState = DragState.Idle
                    Case DragState.Idle
                        selectedItem = find_object_of_root_type_trafficstream(element)
                        If selectedItem Is Nothing Then
                            Exit Sub
                        End If
                        dragStartPoint = currentPick.IntersectPoint
                        connectState = DragState.Dragging
                    Case Else
                        Throw New NotImplementedException("Unrecognised ViewObject type, either the item is not connectable or an improper cast has occured.")
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Resolves a picked element to the view object a tool works on. Elements that are already
        ''' nodes, locations, controllers, connection views or crossing views are returned as they
        ''' are. For anything else the first lookup that finds something wins, in the order
        ''' connection, link, lane, stream, crossing; so an element that both the lane and stream
        ''' lookups can resolve gives the lane. Nothing is returned when no lookup matches.
        ''' </summary>
        Private Function find_object_of_root_type_trafficstream(ByVal element As DiagramElement) As DiagramElement
            If TypeOf element Is TrafficNodeDisplay Then
                Return element
            End If
            If TypeOf element Is ViewObjectLocalLocation Then
                Return element
            End If
            If TypeOf element Is LocationViewObject Then
                Return element
            End If
            If TypeOf element Is ControllerStreamView Then
                Return element
            End If
            If TypeOf element Is ViewObjectConnectedStream Then
                Return element
            End If
            If TypeOf element Is ViewObjectConnectedLink Then
                Return element
            End If
            If TypeOf element Is App.Views.PedestrianCrossingView Then
                Return element
            End If
            Dim viewObjectConnection = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectConnection.FindConnection(element)
            If viewObjectConnection IsNot Nothing Then
                Return viewObjectConnection
            End If
            Dim viewObjectConnection2 = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectConnection.FindConnection(element)
            If viewObjectConnection2 IsNot Nothing Then
                Return viewObjectConnection2
            End If
            Dim viewObjectLink = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(element)
            If viewObjectLink IsNot Nothing Then
                Return viewObjectLink
            End If
            Dim laneObject = LaneDiagramObject.FindLaneObject(element)
            If laneObject IsNot Nothing Then
                Return laneObject
            End If
            Dim viewObjectTrafficStream = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectTrafficStream.FindFromObject(element)
            If viewObjectTrafficStream IsNot Nothing Then
                Return viewObjectTrafficStream
            End If
            Dim viewObjectConnection3 = TRANSYTNetcon.Netcon.ViewDataNS.ViewObjectConnection.FindConnection(element)
            If viewObjectConnection3 IsNot Nothing Then
                Return viewObjectConnection3
            End If
            Dim crossingView = App.Views.PedestrianCrossingView.FromLineObject(element)
            If crossingView IsNot Nothing Then
                Return crossingView
            End If
            Return Nothing
        End Function

#Region "Add Connections"
        ''' <summary>
        ''' Connecting the same two links a second time passes the existing connection to
        ''' UtilDataModelGenericModification.RemoveNode and stops, so no duplicate source is added.
        ''' </summary>
        Private Sub connect(ByVal origLink As ViewObjectLink, ByVal destLink As ViewObjectLink)
            If destLink.Equals(origLink) Then
                MsgBox(Translator.Translate("Error connecting links: cannot connect links to themselves.  Please try again."), MsgBoxStyle.Exclamation)
                connectState = DragState.Idle
                Exit Sub
            End If

            For Each upstream In destLink.UpstreamLinks
                If upstream.Link IsNot Nothing AndAlso upstream.Link.link.Equals(origLink.link) Then
                    DataModelUtilities.UtilDataModelGenericModification.RemoveNode(NetconDataTransyt.DataFileTransyt, upstream.Connection.XDataNodeItem, False)
                    connectState = DragState.Idle
                    Exit Sub
                End If
            Next

            ' A new link-to-link connection. Passing Nothing for origNet makes the general
            ' overload create a new source rather than re-point an existing one.
            connect(destLink, SourceKind.LinkSource, origLink.link.ID, "", "", Nothing)
            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Unlike the link-to-link case, repeating a stream-to-link connection is refused with a
        ''' message instead of removing the existing connection.
        ''' </summary>
        Private Sub connect(ByVal origStream As ViewObjectTrafficStream, ByVal destLink As ViewObjectLink)
            For Each upstream In destLink.UpstreamLinks
                If upstream.UpstreamTrafficStream IsNot Nothing AndAlso upstream.UpstreamTrafficStream.Trafficstream.Equals(origStream.Trafficstream) Then
                    MsgBox(Translator.Translate("Error connecting : already connected"), MsgBoxStyle.Exclamation)
                    connectState = DragState.Idle
                    Exit Sub
                End If
            Next

            connect(destLink, SourceKind.ArmSource, "", origStream.Trafficstream.ParentArm.ID, origStream.Trafficstream.ID, Nothing)
            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Connect destlink with originating link or traffic stream
        ''' </summary>
        Private Sub connect(ByVal destLink As ViewObjectLink,
                            ByVal relativeType As SourceKind,
                            ByVal linkID As String,
                            ByVal relativeArmID As String,
                            ByVal relativeTrafficstreamID As String,
                            Optional ByVal origNet As ViewObjectConnectedLink = Nothing)
            'Check if a connection to self
            If origNet IsNot Nothing AndAlso linkID = destLink.link.ID Then
                ' This self test applies only when re-pointing an existing connection; for a new
                ' link-to-link connection, the calling overload has already refused a link
                ' connected to itself.
                MsgBox(Translator.Translate("Error connecting links: cannot connect links to themselves.  Please try again."), MsgBoxStyle.Exclamation)
                connectState = DragState.Idle
                Exit Sub
            End If

            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim sources = destLink.link.xDataNodeItemLink.Sources
            Dim schema = sources.Sources.Schema
            Dim isConnected As Boolean = False

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, sources, schema) Then
                ' The limit test above runs even when an existing source is reused, although reuse
                ' adds no node.
                MsgBox(Translator.Translate("Sorry, the maximum number of sources has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to add source"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            ' The log entry is written before the model changes and names the source and
            ' destination IDs.
            Select Case relativeType
                Case SourceKind.ArmSource
                    EventLogHelper.LogEvent(NetconData.DataFile, String.Format(Translator.Translate("Connecting Arm {0} Traffic Stream {1} to Link {2}"), relativeArmID, relativeTrafficstreamID, destLink.link.ID), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
                Case SourceKind.LinkSource
                    EventLogHelper.LogEvent(NetconData.DataFile, String.Format(Translator.Translate("Connecting Link {0} to Link {1}"), linkID, destLink.link.ID), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            End Select

            'Get a new (or the connected) source
            Dim source As LinkSourcesSource
            ' Without origNet, a fresh source node is created. With it, the connection's own
            ' source node is edited in place, and isConnected skips the attach.
            If origNet Is Nothing Then
                source = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of LinkSourcesSource)(sources)
            Else
                source = origNet.ConnectedLink.xDataNodeItemSource
                isConnected = True
            End If

            Dim startPoint = New Vector3D(0, 0, 0)
            Dim startDirection = New Vector3D(0, 0, 0)

            'Set the values of the new source
            Select Case relativeType
                ' A stream source stores its ArmTrafficStreamId text in SourceTrafficStream and
                ' blanks SourceLink; a link source does the reverse. Exactly one of the two fields
                ' is ever filled.
                Case SourceKind.ArmSource
                    Dim relativeTrafficstream = New ArmTrafficStreamId(relativeArmID, relativeTrafficstreamID)
                    source.SourceType.Value = SourceTypeProperty.SourceTypeKind.TrafficStream
                    source.SourceLink.Value = ""
                    source.SourceTrafficStream.Value = relativeTrafficstream.ToString
                    startPoint = destLink.ParentWorld.FindTrafficStream(relativeTrafficstream.ToString).Trafficstream.Line.EndBend.Position
                    startDirection = destLink.ParentWorld.FindTrafficStream(relativeTrafficstream.ToString).Trafficstream.Line.EndBend.StartSegment.VectorDirection
                Case SourceKind.LinkSource
                    source.SourceType.Value = SourceTypeProperty.SourceTypeKind.Link
                    source.SourceLink.Value = linkID
                    source.SourceTrafficStream.Value = ""
                    startPoint = destLink.ParentWorld.FindLink(linkID).link.line.EndBend.Position.Value
                    startDirection = destLink.ParentWorld.FindLink(linkID).link.line.EndBend.StartSegment.VectorDirection
            End Select

            'Create a new curve for the connection
            Dim endPoint = destLink.link.line.StartBend.Position.Value
            Dim endDirection = destLink.link.line.StartBend.EndSegment.VectorDirection
            Dim curve = New BezierCurve(startPoint, startDirection, endPoint, endDirection, BezierCurve.BezierControlType.Automatic)

            'Update the datamodel
            If Not isConnected Then
                ' Only a new source is attached; a reused source is already part of the file.
                DataModelUtilities.UtilDataModelModification.AttachNode(Of LinkSourcesSource)(NetconData.DataFile, source, True, True, False, True)
            End If

            'Update the netcon
            SourceConnector.ResetBendsDense(source.Netcon, NetconDataTransyt.DataFileTransyt)

            ' The refresh comes last, after the source and its connector bends have been updated.
            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
        End Sub

        ''' <summary>
        ''' As with links, connecting the same pair of streams twice passes the existing connection
        ''' to RemoveNode instead of adding a source.
        ''' </summary>
        Private Sub connect(ByVal origStream As ViewObjectTrafficStream, ByVal destStream As ViewObjectTrafficStream)
            If destStream.Equals(origStream) Then
                MsgBox(Translator.Translate("Error connecting traffic streams: cannot connect traffic streams to themselves.  Please try again."), MsgBoxStyle.Exclamation)
                connectState = DragState.Idle
                Exit Sub
            End If

            For Each upstream In destStream.Upstreams.Values
                If upstream.UpstreamTrafficStream IsNot Nothing AndAlso upstream.UpstreamTrafficStream.Trafficstream.Equals(origStream.Trafficstream) Then
                    DataModelUtilities.UtilDataModelGenericModification.RemoveNode(NetconDataTransyt.DataFileTransyt, upstream.Connection.XDataNodeItem, False)
                    connectState = DragState.Idle
                    Exit Sub
                End If
            Next

            connect(destStream, SourceKind.ArmSource, "", origStream.Trafficstream.ParentArm.ID, origStream.Trafficstream.ID, Nothing)
            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Repeating a link-to-stream connection is refused with a message, just as stream-to-link
        ''' is.
        ''' </summary>
        Private Sub connect(ByVal origLink As ViewObjectLink, ByVal destStream As ViewObjectTrafficStream)
            For Each connectedLink In destStream.Upstreams.Values
                If connectedLink.Link IsNot Nothing AndAlso connectedLink.Link.link.Equals(origLink.link) Then
                    MsgBox(Translator.Translate("Error connecting Link to Traffic Stream: Link already connected to Traffic Stream."), MsgBoxStyle.Exclamation)
                    connectState = DragState.Idle
                    Exit Sub
                End If
            Next

            connect(destStream, SourceKind.LinkSource, origLink.link.ID, "", "", Nothing)
            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Connect a link or traffic stream to a traffic stream
        ''' </summary>
        Private Sub connect(ByVal destStream As ViewObjectTrafficStream,
                            ByVal relativeType As SourceKind,
                            ByVal linkID As String,
                            ByVal relativeArmID As String,
                            ByVal relativeTrafficstreamID As String,
                            Optional ByVal origNet As ViewObjectConnectedStream = Nothing)
            'Check if a connection to self
            If origNet IsNot Nothing Then
                ' Compares the text IDs of the source stream and the destination stream, both
                ' built with ArmTrafficStreamId. As in the link overload, this check applies only
                ' when re-pointing an existing connection.
                Dim relativeId = New ArmTrafficStreamId(relativeArmID, relativeTrafficstreamID)
                Dim destTrafficstream = New ArmTrafficStreamId(destStream.ParentArm.Arm.ID, destStream.Trafficstream.ID)
                If relativeId.ToString() = destTrafficstream.ToString() Then
                    MsgBox(Translator.Translate("Error connecting traffic streams: cannot connect traffic streams to themselves.  Please try again."), MsgBoxStyle.Exclamation)
                    connectState = DragState.Idle
                    Exit Sub
                End If
            End If

            Dim dataFile = NetconDataTransyt.DataFileTransyt
            Dim sources = destStream.Trafficstream.xDataNodeItemTrafficstream.Sources
            Dim schema = sources.Sources.Schema
            Dim isConnected As Boolean = False

            'Check if action is allowable
            If Not RuleRegistry.AddRemoveRules.CanAddToNode(dataFile, sources, schema) Then
                MsgBox(Translator.Translate("Sorry, the maximum number of sources has been reached"), MsgBoxStyle.Exclamation, Translator.Translate("Unable to add source"))
                NetconData.NetconModes.ApplyDefaultMode()
                Exit Sub
            End If

            Select Case relativeType
                Case SourceKind.ArmSource
                    EventLogHelper.LogEvent(NetconData.DataFile, String.Format(Translator.Translate("Connecting Arm {0} Traffic Stream {1} to Arm {2} Traffic Stream {3}"), relativeArmID, relativeTrafficstreamID, destStream.ParentArm.Arm.ID, destStream.Trafficstream.ID), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
                Case SourceKind.LinkSource
                    EventLogHelper.LogEvent(NetconData.DataFile, String.Format(Translator.Translate("Connecting Link {0} to Arm {1} Traffic Stream {2}"), linkID, destStream.ParentArm.Arm.ID, destStream.Trafficstream.ID), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
            End Select

            'Get a new (or the connected) source
            Dim source As TrafficStreamSourcesSource
            ' Either a new source or an in-place edit of the connection's own source, as in the
            ' link overload.
            If origNet Is Nothing Then
                source = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TrafficStreamSourcesSource)(sources)
            Else
                source = origNet.ConnectedTrafficstream.xDataNodeItemSource
                isConnected = True
            End If

            'Set the values of the source
            Select Case relativeType
                ' The same rule as for links: exactly one of SourceLink and SourceTrafficStream is
                ' filled.
                Case SourceKind.ArmSource
                    Dim relativeTrafficstream = New ArmTrafficStreamId(relativeArmID, relativeTrafficstreamID)
                    source.SourceType.Value = SourceTypeNode.SourceKind.TrafficStream
                    source.SourceLink.Value = ""
                    source.SourceTrafficStream.Value = relativeTrafficstream.ToString
                Case SourceKind.LinkSource
                    source.SourceType.Value = SourceTypeNode.SourceKind.Link
                    source.SourceLink.Value = linkID
                    source.SourceTrafficStream.Value = ""
            End Select

            'Update the datamodel
            If Not isConnected Then
                DataModelUtilities.UtilDataModelModification.AttachNode(Of TrafficStreamSourcesSource)(NetconData.DataFile, source, True, True, False, True)
            End If

            'Update the netcon
            SourceConnector.ResetBendsDense(source.Netcon, NetconDataTransyt.DataFileTransyt)

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
        End Sub

#End Region
#End Region

#Region "Node Connection methods"

        ''' <summary>
        ''' Uses the crossing end nearer the location; equal distances keep end 1. Example: a
        ''' crossing from (0,0) to (10,0) with the location at (8,3) puts the start about 8.5 away
        ''' and the end about 3.6 away, so end 2 is used and the stored strings begin with "ID:2".
        ''' </summary>
        Private Sub connect_entry(ByVal crossing As App.Views.PedestrianCrossingView, ByVal localLocation As ViewObjectLocalLocation)
            Dim action As String = String.Format(Translator.Translate("Netcon - Connect Pedestrian Crossing {0} to Entry Location {1}-{2}"), crossing.Crossing.ID, localLocation.ParentLocalMatrix.Matrix.ID, localLocation.Location.ID)
            Dim len_start = (crossing.Crossing.Line.StartBend.Position.Value - localLocation.Location.Position.Value).Length()
            Dim len_end = (crossing.Crossing.Line.EndBend.Position.Value - localLocation.Location.Position.Value).Length()
            Dim crossingEnd = "1"

            If len_end < len_start Then
                crossingEnd = "2"
            End If

            Dim connectTo As String = String.Format("{0}:{1}", crossing.Crossing.ID, crossingEnd)

            connect_entry_and_exit(localLocation, action, connectTo)
        End Sub

        ''' <summary>
        ''' A link is recorded in the entries by its plain ID.
        ''' </summary>
        Private Sub connect_entry(ByVal link As ViewObjectLink, ByVal localLocation As ViewObjectLocalLocation)
            Dim action As String = String.Format(Translator.Translate("Netcon - Connect Link {0} to Entry Location {1}-{2}"), link.link.ID, localLocation.Location.ParentLocalMatrix.ID, localLocation.Location.ID)

            Dim connectTo As String = link.link.ID
            connect_entries(connectTo, localLocation, action)
        End Sub

        Private Sub connect_entry(ByVal stream As ViewObjectTrafficStream, ByVal localLocation As ViewObjectLocalLocation)
            Dim action As String = String.Format(Translator.Translate("Netcon - Connect Arm {0} Traffic Stream {1} to Entry Location {2}-{3}"), stream.Trafficstream.ParentArm.ID, stream.Trafficstream.ID, localLocation.Location.ParentLocalMatrix.ID, localLocation.Location.ID)

            ' A stream is recorded by the ID that BuildFeederId makes from its arm and stream.
            ' connect_exit uses the same call, so a stream's entries and exits carry the same
            ' text.
            Dim connectTo As String = ArmTrafficStreamId.BuildFeederId(stream.ParentArm.Arm.ID, stream.Trafficstream.ID, False)

            connect_entries(connectTo, localLocation, action)
        End Sub

        ''' <summary>
        ''' Adds the item to the entries of the local location and removes it from the entries
        ''' of every other location of the same matrix, so that it isn't connected to multiple
        ''' local locations at the same time.
        ''' </summary>
        Private Sub connect_entries(ByVal connectTo As String, ByVal localLocation As ViewObjectLocalLocation, ByVal action As String)
            EventLogHelper.LogEvent(NetconData.DataFile, action, "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            For Each locationView In localLocation.ParentLocalMatrix.locations.Values
                Dim entries = locationView.Location.XDataNodeItemLocation.Entries.ValueCsv

                ' On the chosen location the item is also taken out of the exits, so it is never
                ' both an entry and an exit there. On every other location of the matrix it is
                ' taken out of the entries only, and their exits are left alone. Example: if link
                ' 7 is an exit of location 2, making it an entry of location 1 leaves that exit in
                ' place.
                If locationView.Equals(localLocation) Then
                    If Not entries.Contains(connectTo) Then
                        entries.Add(connectTo)
                    End If
                    Dim exits = locationView.Location.XDataNodeItemLocation.Exits.ValueCsv
                    exits.Remove(connectTo)

                    locationView.Location.XDataNodeItemLocation.Exits.ValueCsv = exits
                Else
                    'Remove from other entries
                    entries.Remove(connectTo)
                End If
                ' Every location's entries are written back, whether or not they changed.
                locationView.Location.XDataNodeItemLocation.Entries.ValueCsv = entries
            Next
            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

            connectState = DragState.Idle
        End Sub

        Private Sub connect_exit(ByVal localLocation As ViewObjectLocalLocation, ByVal crossing As App.Views.PedestrianCrossingView)
            Dim str_action As String = String.Format(Translator.Translate("Netcon - Connect Pedestrian Crossing {0} to Exit Location {1}-{2}"), crossing.Crossing.ID, localLocation.Location.ParentLocalMatrix.ID, localLocation.Location.ID)

            Dim len_start = (crossing.Crossing.Line.StartBend.Position.Value - localLocation.Location.Position.Value).Length()
            Dim len_end = (crossing.Crossing.Line.EndBend.Position.Value - localLocation.Location.Position.Value).Length()
            Dim crossingEnd = "1"

            ' Same nearer-end rule as connect_entry. Both drag directions between a crossing and a
            ' local location end in connect_entry_and_exit, so for crossings the direction makes
            ' no difference.
            If len_end < len_start Then
                crossingEnd = "2"
            End If

            Dim connectTo = String.Format("{0}:{1}", crossing.Crossing.ID, crossingEnd)

            connect_entry_and_exit(localLocation, str_action, connectTo)
        End Sub

        ''' <summary>
        ''' Stream and link exits go through connect_others, which mirrors connect_entries with
        ''' entries and exits swapped.
        ''' </summary>
        Private Sub connect_exit(ByVal localLocation As ViewObjectLocalLocation, ByVal stream As ViewObjectTrafficStream)
            Dim str_action As String = String.Format(Translator.Translate("Netcon - Connect Arm {0} Traffic Stream {1} to Exit Location {2}-{3}"), stream.Trafficstream.ParentArm.ID, stream.Trafficstream.ID, localLocation.Location.ParentLocalMatrix.ID, localLocation.Location.ID)
            Dim connectTo = ArmTrafficStreamId.BuildFeederId(stream.ParentArm.Arm.ID, stream.Trafficstream.ID, False)

            connect_others(localLocation, str_action, connectTo)
        End Sub

        ''' <summary>
        ''' The link is recorded in the exits by its plain ID, matching how connect_entry records
        ''' it.
        ''' </summary>
        Private Sub connect_exit(ByVal localLocation As ViewObjectLocalLocation, ByVal link As ViewObjectLink)
            Dim str_action As String = String.Format(Translator.Translate("Netcon - Connect Link {0} to Exit Location {1}-{2}"), link.link.ID, localLocation.Location.ParentLocalMatrix.ID, localLocation.Location.ID)
            Dim connectTo = link.link.ID
            connect_others(localLocation, str_action, connectTo)
        End Sub

        ''' <summary>
        ''' Both drag directions between a local location and a wide-area location end in the
        ''' overload that takes the wide-area location first, so both directions store the same
        ''' binding.
        ''' </summary>
        Private Sub connect(ByVal localLocation As ViewObjectLocalLocation, ByVal wal As LocationViewObject)
            Dim action = String.Format(Translator.Translate("Netcon - Connect Local Location {0}-{1} to Wide-Area Location {2}-{3}"), localLocation.Location.ParentLocalMatrix.ID, localLocation.Location.ID, wal.location.ParentAssignmentMatrix.ID, wal.location.ID)
            connect(wal, localLocation)
        End Sub

        ''' <summary>
        ''' The exits counterpart of connect_entries. The item is added once to the chosen
        ''' location's exits, removed from its entries, and removed from the exits of every other
        ''' location of the matrix.
        ''' </summary>
        Private Sub connect_others(ByVal localLocation As ViewObjectLocalLocation, ByVal str_action As String, ByVal str_connect_to As String)
            EventLogHelper.LogEvent(NetconData.DataFile, str_action, "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            For Each locationView In localLocation.ParentLocalMatrix.locations.Values
                Dim exits = locationView.Location.XDataNodeItemLocation.Exits.ValueCsv

                If locationView.Equals(localLocation) Then
                    If Not exits.Contains(str_connect_to) Then
                        exits.Add(str_connect_to)
                    End If
                    Dim entry = locationView.Location.XDataNodeItemLocation.Entries.ValueCsv
                    entry.Remove(str_connect_to)

                    locationView.Location.XDataNodeItemLocation.Entries.ValueCsv = entry
                Else
                    'Remove from other exits
                    exits.Remove(str_connect_to)
                End If
                locationView.Location.XDataNodeItemLocation.Exits.ValueCsv = exits
            Next

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Crossing ends are written to entries with an E suffix and to exits with an X suffix,
        ''' always as a pair. Each pass calls Remove once for each string, and the loop repeats
        ''' until a pass changes neither count, so repeated copies are cleared whether Remove takes
        ''' one copy or all. Example: if Remove takes one copy, two copies of an entry need three
        ''' passes. Only the chosen location then gets the pair back, once.
        ''' </summary>
        Private Sub connect_entry_and_exit(ByVal localLocation As ViewObjectLocalLocation, ByVal action As String, ByVal connectTo As String)
            EventLogHelper.LogEvent(NetconData.DataFile, action, "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            For Each locationView In localLocation.ParentLocalMatrix.locations.Values
                Dim entry = locationView.Location.XDataNodeItemLocation.Entries.ValueCsv
                Dim exits = locationView.Location.XDataNodeItemLocation.Exits.ValueCsv
                Dim num As Integer = -1
                Do
                    num = entry.Count + exits.Count

                    'remove all location strings so that it isn't connected twice
                    entry.Remove(connectTo & "E")
                    exits.Remove(connectTo & "X")
                Loop While num <> entry.Count + exits.Count
                If locationView.Equals(localLocation) Then
                    entry.Add(connectTo & "E")
                    exits.Add(connectTo & "X")
                End If

                locationView.Location.XDataNodeItemLocation.Entries.ValueCsv = entry
                locationView.Location.XDataNodeItemLocation.Exits.ValueCsv = exits
            Next

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

            connectState = DragState.Idle
        End Sub

        ''' <summary>
        ''' Binds the wide-area location to one local location by writing that location's matrix ID
        ''' and location ID. A previous binding is overwritten, so each wide-area location points at
        ''' no more than one local location.
        ''' </summary>
        Private Sub connect(ByVal wal As LocationViewObject, ByVal localLocation As ViewObjectLocalLocation)
            Dim oDMatrixID As String = localLocation.Location.ParentLocalMatrix.ID
            Dim oDLocationID As String = localLocation.Location.ID

            'Update the datamodel
            wal.location.xDataNodeItemAssignmentMatrixLocation.ODMatrixID.Value = oDMatrixID
            wal.location.xDataNodeItemAssignmentMatrixLocation.ODLocationID.Value = oDLocationID

            'Update the control
            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
        End Sub

        ''' <summary>
        ''' A wide-area location can connect only to a local location; every other target gives
        ''' False.
        ''' </summary>
        Private Function connect_widearealocation(ByVal doConnect As Boolean, ByVal origin As DiagramElement, ByVal target As DiagramElement) As Boolean
            If TypeOf target Is ViewObjectLocalLocation Then
                If doConnect Then
                    Try
                        connect(DirectCast(origin, LocationViewObject), DirectCast(target, ViewObjectLocalLocation))
                    Catch
                        Return False
                    End Try
                End If
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Links, streams and crossings all pass their model node to connect_node, which chooses
        ''' the field to write from the node's type.
        ''' </summary>
        Private Sub connect(ByVal link As ViewObjectLink, ByVal node As TrafficNodeDisplay)
            connect_node(link.link.XDataNodeItem, node.TrafficNode.ID, String.Format(Translator.Translate("Netcon - Connect Link {0} to Traffic Node {1}"), link.link.ID, node.TrafficNode.ID))
        End Sub

        Private Sub connect(ByVal stream As ViewObjectTrafficStream, ByVal node As TrafficNodeDisplay)
            connect_node(stream.Trafficstream.XDataNodeItem, node.TrafficNode.ID, String.Format(Translator.Translate("Netcon - Connect Arm {0} to Traffic Node {1}"), stream.ParentArm.Arm.ID, node.TrafficNode.ID))
        End Sub

        Private Sub connect(ByVal crossing As App.Views.PedestrianCrossingView, ByVal node As TrafficNodeDisplay)
            connect_node(crossing.Crossing.XDataNodeItem, node.TrafficNode.ID, String.Format(Translator.Translate("Netcon - Connect Ped Crossing {0} to Traffic Node {1}"), crossing.Crossing.ID, node.TrafficNode.ID))
        End Sub

        Private Sub connect_node(ByVal item As IModelObject, ByVal trafficNodeID As String, ByVal action As String)
            EventLogHelper.LogEvent(NetconData.DataFile, action, "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            ' A stream's node ID is written two levels up the model tree, not on the stream
            ' itself, and the stream overload's log message names the arm to match. A type outside
            ' these branches throws NotImplementedException, which the connect_* callers catch and
            ' report as False.
            If TypeOf item Is Link Then
                DirectCast(item, Link).TrafficNode.Value = trafficNodeID
            ElseIf TypeOf item Is Arm Then
                DirectCast(item, Arm).TrafficNode.Value = trafficNodeID
            ElseIf TypeOf item Is TrafficStream Then
                DirectCast(item, TrafficStream).Parent.Parent.TrafficNode.Value = trafficNodeID
            ElseIf TypeOf item Is PedestrianCrossing Then
                DirectCast(item, PedestrianCrossing).TrafficNode.Value = trafficNodeID
            Else
                Throw New NotImplementedException("Unable to connect this to a node.")
            End If

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

            connectState = DragState.Idle
        End Sub
#End Region

#Region "Add Signal Controller Connection"
        ''' <summary>
        ''' Links, streams and crossings pass their model node and the controller stream's ID to
        ''' connect_signal_controller.
        ''' </summary>
        Private Sub connect(ByVal link As ViewObjectLink, ByVal controller As ControllerStreamView)
            connect_signal_controller(link.link.XDataNodeItem, controller.SignalController.ID, String.Format(Translator.Translate("Netcon - Connect Link {0} to Signal Controller {1}"), link.link.ID, controller.SignalController.ID))
        End Sub

        Private Sub connect(ByVal stream As ViewObjectTrafficStream, ByVal controller As ControllerStreamView)
            connect_signal_controller(stream.Trafficstream.XDataNodeItem, controller.SignalController.ID, String.Format(Translator.Translate("Netcon - Connect Arm {0} Traffic Stream {1} to Signal Controller {2}"), stream.ParentArm.Arm.ID, stream.Trafficstream.ID, controller.SignalController.ID))
        End Sub

        Private Sub connect(ByVal crossing As App.Views.PedestrianCrossingView, ByVal controller As ControllerStreamView)
            connect_signal_controller(crossing.Crossing.XDataNodeItem, controller.SignalController.ID, String.Format(Translator.Translate("Netcon - Connect Ped Crossing {0} to Signal Controller {1}"), crossing.Crossing.ID, controller.SignalController.ID))
        End Sub

        Private Sub connect_signal_controller(ByVal item As IModelObject, ByVal controllerID As String, ByVal action As String)
            EventLogHelper.LogEvent(NetconData.DataFile, action, "", Framework.DataFileNS.EventLogging.EnumEventType.None)

            ' Connecting a link or stream to a controller also marks it signal controlled; a
            ' crossing only records the controller. Example: a give-way link connected to
            ' controller C2 gets ControllerStream "C2" and IsSignalControlled True, and its
            ' IsGiveWay is left unchanged.
            If TypeOf item Is Link Then
                DirectCast(item, Link).Signals.ControllerStream.Value = controllerID
                DirectCast(item, Link).IsSignalControlled.Value = True
            ElseIf TypeOf item Is TrafficStream Then
                DirectCast(item, TrafficStream).Signals.ControllerStream.Value = controllerID
                DirectCast(item, TrafficStream).IsSignalControlled.Value = True
            ElseIf TypeOf item Is PedestrianCrossing Then
                DirectCast(item, PedestrianCrossing).Signals.ControllerStream.Value = controllerID
            Else
                Throw New NotImplementedException("Unable to connect this to a controller.")
            End If

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

            connectState = DragState.Idle
        End Sub
#End Region

        ''' <summary>
        ''' Draws the editor's transient feedback with OpenGL immediate mode from the shared state.
        ''' It draws the open polyline in segment modes, a template under the pointer in floating
        ''' node and controller modes, and a dashed arrow in the two-click tools. Mode names are
        ''' matched by prefix for the first four cases and exactly for the tools, so changing an
        ''' EnumName can drop its preview.
        ''' </summary>
        Protected Overrides Sub OnActivated()
            Dim c As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
            ' This prefix also covers ADD_SEGMENT_LINK_SIGNAL_PED, so crossings drawn pick by pick
            ' get this preview too. The strip runs through every collected point and ends at the
            ' pointer, showing the next segment before it is picked.
            If NetconData.NetconModes.CurrentMode.EnumName.StartsWith("ADD_SEGMENT_LINK") Then
                If segmentState <> DragState.Idle Then
                    c.ApplyGlColorWithAlpha(1)
                    GL.GLBegin(GL.gl_LINE_STRIP)
                    For Each Pos3D As Vector3D In segmentPoints
                        GL.GLVertex3d(Pos3D.x, Pos3D.y, Pos3D.z)
                    Next
                    GL.GLVertex3d(cursorPoint.x, cursorPoint.y, cursorPoint.z)
                    GL.GLEnd()
                End If
            End If
            If NetconData.NetconModes.CurrentMode.EnumName.StartsWith("ADD_SEGMENT_ARM") Then
                If segmentState <> DragState.Idle Then
                    c.ApplyGlColorWithAlpha(1)
                    GL.GLBegin(GL.gl_LINE_STRIP)
                    For Each Pos3D As Vector3D In segmentPoints
                        GL.GLVertex3d(Pos3D.x, Pos3D.y, Pos3D.z)
                    Next
                    GL.GLVertex3d(cursorPoint.x, cursorPoint.y, cursorPoint.z)
                    GL.GLEnd()
                End If
            End If
            ' The node template is drawn in a fixed light grey. The push and pop keep the
            ' translation to the pointer from affecting later drawing.
            If NetconData.NetconModes.CurrentMode.EnumName.StartsWith("ADD_FLOAT_NODE") Then
                GL.GLColor3d(0.8, 0.8, 0.8)
                GL.GLPushMatrix()

                GL.GLTranslated(cursorPoint.x, cursorPoint.y, cursorPoint.z)
                NetconDataTransyt.TemplatesTransyt.NodeSignalledDisplayList.Call()
                GL.GLPopMatrix()
            End If
            ' The same translation pattern, drawn in the foreground colour.
            If NetconData.NetconModes.CurrentMode.EnumName.StartsWith("ADD_FLOAT_SIGNAL_CONTROLLER") Then
                c.ApplyGlColorWithAlpha(1)
                GL.GLPushMatrix()

                GL.GLTranslated(cursorPoint.x, cursorPoint.y, cursorPoint.z)
                NetconDataTransyt.TemplatesTransyt.ControllerStreamDisplayList.Call()
                GL.GLPopMatrix()
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_CONNECT_ITEMS.EnumName Then
                ' The comparison with > Idle relies on Idle being 0 and the other states being
                ' larger.
                If connectState > DragState.Idle Then
                    drawarrow(dragStartPoint, cursorPoint, c)
                End If
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_SHARE.EnumName Then
                If connectState > DragState.Idle Then
                    drawarrow(dragStartPoint, cursorPoint, c)
                End If
            End If
            If NetconData.NetconModes.CurrentMode.EnumName = m_MOVE_LANES.EnumName Then
                If connectState > DragState.Idle Then
                    drawarrow(dragStartPoint, cursorPoint, c)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws the arrow as one line strip, with steps of a twentieth of the distance from
        ''' fromPoint towards toPoint. The loop runs for increments 0, 2, ..., 20, eleven passes,
        ''' each giving one vertex at full alpha and the next at alpha 0.05. Example: from (0,0,0)
        ''' to (20,0,0) the step is (1,0,0), and the vertices fall at x = 0, 1, 2, 3 and onward,
        ''' alternating opaque and faint. A zero-length arrow puts every vertex on one point.
        ''' </summary>
        Private Sub drawarrow(ByVal fromPoint As Vector3D, ByVal toPoint As Vector3D, ByVal colour As Colour)
            Const Segments As Integer = 20
            Dim shape As Vector3D
            shape = (toPoint - fromPoint) / Segments
            GL.GLBegin(GL.gl_LINE_STRIP)
            Dim increment As Integer = 0
            Do
                Dim dashStart As Vector3D = fromPoint + shape * (increment + 0)
                Dim dashEnd As Vector3D = fromPoint + shape * (increment + 1)
                colour.ApplyGlColorWithAlpha(1)
                GL.GLVertex3d(dashStart.x, dashStart.y, dashStart.z)
                colour.ApplyGlColorWithAlpha(0.05)
                GL.GLVertex3d(dashEnd.x, dashEnd.y, dashEnd.z)
                increment += 2
            Loop While increment <= Segments
            GL.GLEnd()
        End Sub

        ''' <summary>
        ''' Escape is the only key handled; it switches to the default mode.
        ''' </summary>
        Public Overrides Sub OnKeyDown(ByVal keyEventArgs As KeyEventArgs)
            If keyEventArgs.KeyCode = Keys.Escape Then
                NetconData.NetconModes.ApplyDefaultMode()
            End If
        End Sub

        ''' <summary>
        ''' The numeric values matter because OnActivated tests connectState &gt; Idle.
        ''' </summary>
        Private Enum DragState
            Idle = 0
            Dragging = 1
            Pending = 2
        End Enum

        ''' <summary>
        ''' Chooses which ID arguments the general connect overloads read: LinkSource uses linkID,
        ''' and ArmSource uses the arm and stream IDs.
        ''' </summary>
        Private Enum SourceKind
            LinkSource = 0
            ArmSource = 1
        End Enum

    End Class

End Namespace
