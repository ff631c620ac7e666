' Provides the TRANSYT network diagram view on top of NetconDataBase. The constructor creates the
' editor, fade, highlight, rotation and explode handlers plus the overlay settings and colour
' scheme, and the render-list overrides hand those handlers to the base view. FindXDataNodeItem
' maps diagram elements back to data model objects, ResolveSelectionTarget widens a model
' selection, and CreateMovableItem turns a movable element into a MoveRequest on its model
' position. Path highlighting resolves stream, link and crossing names through ViewWorldTransyt
' and collects the connector views between them. BuildKeyItems builds the screen or print key from
' the overlay choice in _graphicsOptions, the bands in _cellOverlayColours and the animator's
' current time, and OnDataReloaded re-resolves upstream connections and rebuilds the colour
' scheme.
Imports Core
Imports App.Utilities
Imports InteractionEvents
Imports DiagramRendering
Imports Modes.Rotation
Imports TransytNetconInput
Imports App.TransytHelpers
Imports App.NetconUpdates
Imports App.Interaction
Imports FlowOverlay
Imports DataEditorFields
Imports App.Common
Imports BendContracts
Imports TransytResults
Imports DiagramNodes
Imports TransytDiagram
Imports Rendering
Imports SimulationSettings
Imports Framework.GenericClasses.Geometry
Imports FrameworkNetcon.Netcon.ViewDataNS
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTNetcon.Netcon
Imports TRANSYTNetcon.Netcon.ViewDataNS

Namespace App.Views
Public Class TransytNetconView
    Inherits NetconDataBase

    ''' <summary>
    ''' Public delegate fields rather than events: assigning one replaces any handler stored earlier
    ''' instead of adding to it, and each holds Nothing until a caller assigns it.
    ''' </summary>
    Public OnObjectMoved As Action(Of Framework.DataFileNS.DataFile, Vector3D, Vector3D)
    Public OnSelectionChanged As Action
    Public OnRedrawRequested As Action
    Public OnModeChanged As Action
    Public OnViewLoaded As Action
    Public OnViewClosed As Action
    Public StatusText As String

    Private _rotationMode As RotateSelectionMode
    Private _explodeMode As ExplodeViewHandler
    Private _downstreamsHighlighter As NetconInteractionHandler
    Private _netconModifier As NetconEditor
    Private _fadeManager As TRANSYTNetcon.Netcon.Highlighting.FadeManager
    ''' <summary>
    ''' Created empty in the constructor and handed out through SelectedPaths as the same list
    ''' object, so callers that add or remove names through the IList change this view's state
    ''' directly.
    ''' </summary>
    Private _selectedPaths As List(Of String)
    ''' <summary>
    ''' A single settings object serves both GraphicsOptions and GraphicsOptionsTransyt, so overlay
    ''' and key settings read through either property always agree.
    ''' </summary>
    Private _graphicsOptions As FlowOverlay.ViewSettings
    ''' <summary>
    ''' Replaced with a new scheme on every OnDataReloaded, so a reference taken earlier from
    ''' CellOverlayColours stops being the scheme that GetOverlayKeyItems reads.
    ''' </summary>
    Private _cellOverlayColours As OverlayColourScheme

    Public ReadOnly Property CellOverlayColours As OverlayColourScheme
        Get
            Return Me._cellOverlayColours
        End Get
    End Property

    Public ReadOnly Property RotationMode As RotateSelectionMode
        Get
            Return Me._rotationMode
        End Get
    End Property

    Public ReadOnly Property ExplodeMode As ExplodeViewHandler
        Get
            Return Me._explodeMode
        End Get
    End Property

    Public ReadOnly Property DownstreamsHighlighter As NetconInteractionHandler
        Get
            Return Me._downstreamsHighlighter
        End Get
    End Property

    Public ReadOnly Property NetconModifier As NetconEditor
        Get
            Return Me._netconModifier
        End Get
    End Property

    Public ReadOnly Property FadeManager As TRANSYTNetcon.Netcon.Highlighting.FadeManager
        Get
            Return Me._fadeManager
        End Get
    End Property


    ''' <summary>
    ''' Starts from the base list and appends the templates followed by the five interaction
    ''' handlers. Entries therefore follow the base entries in exactly this order, and each getter
    ''' call adds them again to whatever list the base returns.
    ''' </summary>
    Public Overrides ReadOnly Property GetRenderSpecial As List(Of InteractionBase)
        Get

            Dim List As List(Of InteractionBase) = MyBase.GetRenderSpecial
            List.Add(Me.TemplatesTransyt)
            List.Add(Me.RotationMode)
            List.Add(Me.ExplodeMode)
            List.Add(Me.DownstreamsHighlighter)
            List.Add(Me.HoverModeTT)
            List.Add(Me.NetconModifier)

            Return List

        End Get
    End Property
    ''' <summary>
    ''' Inserting at index 0 puts the TRANSYT templates ahead of every world entry supplied by the
    ''' base, whereas GetRenderSpecial appends them at the end.
    ''' </summary>
    Public Overrides ReadOnly Property GetRenderWorld As List(Of InteractionBase)
        Get
            Dim List As List(Of InteractionBase) = MyBase.GetRenderWorld
            List.Insert(0, Me.TemplatesTransyt)

            Return List
        End Get
    End Property
    Public ReadOnly Property TemplatesTransyt As NetconDisplayLists
        Get
            ' Returns the base Templates member, which CreateTemplates fills with a
            ' NetconDisplayLists instance.
            Return Me.Templates
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base settings type but returns the same FlowOverlay settings object as
    ''' GraphicsOptionsTransyt.
    ''' </summary>
    Public Overrides ReadOnly Property GraphicsOptions As App.Interaction.ViewSettings
        Get
            Return Me._graphicsOptions
        End Get
    End Property

    Public ReadOnly Property GraphicsOptionsTransyt As FlowOverlay.ViewSettings
        Get
            Return Me._graphicsOptions
        End Get
    End Property


    Public ReadOnly Property GraphicsOptionsFileTransyt As DrawingStyleSettings
        Get
            ' Drawing style comes from the diagram data of the file, not from _graphicsOptions,
            ' which is built from the Netcon settings.
            Return Me.DiagramDataTransyt.GraphicsOptionsFileTransyt
        End Get
    End Property

    Public ReadOnly Property DiagramDataTransyt As TransytDiagramData
        Get
            Return Me.DiagramDataInternal
        End Get
    End Property


    Public ReadOnly Property ViewWorldTransyt As NetworkViewModel
        Get
            Return Me.ViewWorld
        End Get
    End Property

    Public ReadOnly Property DataFileTransyt As Global.TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return Me.DataFile
        End Get
    End Property

    Public ReadOnly Property SelectedPaths As IList(Of String)
        Get
            Return Me._selectedPaths
        End Get
    End Property


    Public Sub New(ByVal frmNetconIn As TRANSYTNetcon.Netcon.frmNetcon, ByVal dataFileIn As Global.TRANSYT.DataFileNS.DataFileTransyt, ByVal OpenGLControlIn As OpenGLControl)
        ' Thirteen view element types are passed to the base constructor, matching the array
        ' bounds 0 To 12. Adding or removing a type here means changing those bounds along with
        ' the list.
        MyBase.New(dataFileIn, dataFileIn.DiagramData, frmNetconIn, OpenGLControlIn, New List(Of System.Type)(New System.Type(0 To 12) {GetType(BackgroundControlPoint), GetType(BackgroundOverlay), GetType(ControllerStreamView), GetType(LocationViewObject), GetType(ViewObjectLocalLocation), GetType(ViewObjectTrafficStream), GetType(StoplineView), GetType(ViewObjectConnectedStream), GetType(ViewObjectConnectedLink), GetType(DiagramRendering.NetconBend), GetType(NetconLineSegment), GetType(TrafficNodeDisplay), GetType(TimingWheelView)}))

        Me._selectedPaths = New List(Of String)

        ' Each handler below receives this view. The handlers are constructed before
        ' _graphicsOptions and _cellOverlayColours are assigned, so both fields are still Nothing
        ' while these constructors run.
        Me._netconModifier = New NetconEditor(Me)

        Me._fadeManager = New TRANSYTNetcon.Netcon.Highlighting.FadeManager(Me)


        Me._downstreamsHighlighter = New NetconInteractionHandler(Me)
        Me._rotationMode = New RotateSelectionMode(Me)
        Me._explodeMode = New ExplodeViewHandler(Me)
        ' Reads the Netcon settings through DataFileTransyt, which returns the base DataFile, so
        ' this has to come after MyBase.New has received the data file.
        Me._graphicsOptions = New FlowOverlay.ViewSettings(Me.DataFileTransyt.TransytData.Netcon.Settings)
        ' Created last, after the graphics options exist. OnDataReloaded rebuilds it the same way.
        Me._cellOverlayColours = New OverlayColourScheme(Me)



    End Sub

    ''' <summary>
    ''' The base is disposed first. Of the fields, only the editor and the graphics options are
    ''' disposed here; the rotation, fade and highlight handlers are just set to Nothing, so their
    ''' properties return Nothing after this runs.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        Me._netconModifier.Dispose()
        Me._netconModifier = Nothing
        Me._rotationMode = Nothing
        Me._fadeManager = Nothing
        Me._downstreamsHighlighter = Nothing
        Me._graphicsOptions.Dispose()
        Me._graphicsOptions = Nothing
    End Sub

    Public Overrides Function CreateTemplates() As BendArrowRenderer
        ' Factory used to fill the base Templates. TemplatesTransyt later reads that value back as
        ' NetconDisplayLists, so the two must stay the same type.
        Return New NetconDisplayLists(Me)
    End Function

    Public Overrides Function CreateViewWorld(ByVal ContainerNetconIn As DiagramContext) As WorldOverlay
        ' The container is cast directly to TransytDiagramData, so passing any other
        ' DiagramContext throws InvalidCastException instead of returning Nothing.
        Return New NetworkViewModel(Me, DirectCast(ContainerNetconIn, TransytDiagramData).WorldTransyt)
    End Function


    ''' <summary>
    ''' Collects the items of the directional path and passes each one MessageColour through
    ''' SetSelectionColour. The items from FindViewElements always come first. If the start object is not found, or
    ''' selectedObject matches no case, only those items are returned.
    ''' </summary>
    Private Function GetDirectionalPathItems(ByVal InterfaceIn As IModelObject, ByVal selectedObject As ControllingTypeSetting.ControllingType, ByVal fromString As [String], ByVal toString As [String], ByVal DirectionType As FirstVehicleDirectionSetting.FirstVehicleDirection) As List(Of DiagramElement)

        Dim Lists As New List(Of DiagramElement)
        ' Opaque red in the GDI colour space (R 250, G 50, B 50, alpha 255), applied to every item
        ' collected on the path.
        Dim MessageColour As New Colour(250, 50, 50, 255, Colour.ColourSpace.Gdi)

        Lists.AddRange(Me.FindViewElements(InterfaceIn.Parent))

        Select Case selectedObject
            Case ControllingTypeSetting.ControllingType.TrafficStream
                ' The TrafficStream case looks up its start by fromString, while the LinkShare
                ' case below uses toString.
                Dim startTrafficStream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(fromString)
                If startTrafficStream Is Nothing Then Exit Select
                startTrafficStream.SetSelectionColour(MessageColour)

                Lists.Add(startTrafficStream)

                Select Case DirectionType
                    Case FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction
                        ' OutOfJunction walks the stream's upstream connector views; the
                        ' junction-entry directions walk its downstream connectors instead,
                        ' through GetTrafficStreamDownstreamItems.
                        For Each Item As DiagramElement In startTrafficStream.Upstreams.Values
                            Item.SetSelectionColour(MessageColour)
                            Lists.Add(Item)
                        Next
                    Case FirstVehicleDirectionSetting.FirstVehicleDirection.IntoJunction, FirstVehicleDirectionSetting.FirstVehicleDirection.IsolatedCrossing
                        For Each Item As DiagramElement In Me.GetTrafficStreamDownstreamItems(startTrafficStream)
                            Item.SetSelectionColour(MessageColour)
                            Lists.Add(Item)
                        Next
                    Case Else
                        ' Thrown only after SetSelectionColour has already been called on the start item and
                        ' it has been added to the list.
                        Throw New NotImplementedException("Unknown Item")
                End Select

            Case ControllingTypeSetting.ControllingType.LinkShare
                ' Every link sharing the start link's stopline is coloured and added, each with
                ' its own upstream or downstream items. Nothing is de-duplicated, so an item
                ' reachable from two of those links appears twice in the result.
                Dim startLink As ViewObjectLink = Me.ViewWorldTransyt.FindLink(toString)
                If startLink Is Nothing Then Exit Select
                If startLink.stopline Is Nothing Then Exit Select

                For Each stoplinelink As ViewObjectLink In startLink.stopline.links
                    stoplinelink.SetSelectionColour(MessageColour)
                    Lists.Add(stoplinelink)

                    Select Case DirectionType
                        Case FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction
                            For Each Item As DiagramElement In stoplinelink.UpstreamLinks
                                Item.SetSelectionColour(MessageColour)
                                Lists.Add(Item)
                            Next
                        Case FirstVehicleDirectionSetting.FirstVehicleDirection.IntoJunction, FirstVehicleDirectionSetting.FirstVehicleDirection.IsolatedCrossing
                            For Each Item As DiagramElement In Me.GetLinkDownstreamItems(stoplinelink)
                                Item.SetSelectionColour(MessageColour)
                                Lists.Add(Item)
                            Next
                        Case Else
                            ' Thrown only after SetSelectionColour has been called on the links handled so
                            ' far.
                            Throw New NotImplementedException("Unknown Item")
                    End Select

                Next

        End Select

        Return Lists

    End Function


    ''' <summary>
    ''' Collects the items for a controlling kind, each passed MessageColour through SetSelectionColour. The
    ''' FindViewElements items always come first. A start object that is not found leaves only those items.
    ''' </summary>
    Private Function GetControllingPathItems(ByVal InterfaceIn As IModelObject, ByVal selectedObject As ControllingTypeNode.ControllingKind, ByVal fromString As [String], ByVal toString As [String], ByVal PedestrianCrossing As String, ByVal ControlLink As String) As List(Of DiagramElement)

        Dim Lists As New List(Of DiagramElement)
        Dim MessageColour As New Colour(250, 50, 50, 255, Colour.ColourSpace.Gdi)

        Lists.AddRange(Me.FindViewElements(InterfaceIn.Parent))


        Dim NewColor3 As New Colour(0, 160, 0, 255, Colour.ColourSpace.Gdi)

        Select Case selectedObject
            Case ControllingTypeNode.ControllingKind.Link
                ' The Link and LinkShare kinds look up their start by ControlLink and ignore
                ' fromString and toString.
                Dim firstLink As ViewObjectLink = Me.ViewWorldTransyt.FindLink(ControlLink)
                If firstLink Is Nothing = False Then
                    firstLink.SetSelectionColour(MessageColour)
                    Lists.Add(firstLink)

                    For Each Item As DiagramElement In Me.GetLinkDownstreamItems(firstLink)
                        Item.SetSelectionColour(MessageColour)
                        Lists.Add(Item)
                    Next
                End If


            Case ControllingTypeNode.ControllingKind.LinkShare
                Dim firstLink As ViewObjectLink = Me.ViewWorldTransyt.FindLink(ControlLink)
                If firstLink Is Nothing = False Then
                    If firstLink.stopline Is Nothing = False Then

                        ' Walks every link on the stopline, including firstLink itself, adding
                        ' each one before its downstream connector views.
                        For Each stoplinelink As ViewObjectLink In firstLink.stopline.links
                            stoplinelink.SetSelectionColour(MessageColour)
                            Lists.Add(stoplinelink)

                            For Each Item As DiagramElement In Me.GetLinkDownstreamItems(stoplinelink)
                                Item.SetSelectionColour(MessageColour)
                                Lists.Add(Item)
                            Next

                        Next

                    End If

                End If

            Case ControllingTypeNode.ControllingKind.TrafficStream
                ' The TrafficStream kind looks up its start stream by the PedestrianCrossing
                ' argument, not by fromString.
                Dim startTrafficStream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(PedestrianCrossing)
                If startTrafficStream Is Nothing = False Then
                    startTrafficStream.SetSelectionColour(MessageColour)

                    Lists.Add(startTrafficStream)

                    For Each Item As DiagramElement In Me.GetTrafficStreamDownstreamItems(startTrafficStream)
                        Item.SetSelectionColour(MessageColour)
                        Lists.Add(Item)
                    Next


                End If

            Case ControllingTypeNode.ControllingKind.TrafficStreamMovement
                Dim startTrafficStream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(fromString)
                Dim EndTrafficStream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(toString)
                ' Both streams must resolve. The end stream itself is never added; only the
                ' connector views feeding it that come from the start stream are added, so a
                ' movement between two unconnected streams yields just the start stream.
                If startTrafficStream Is Nothing = False And EndTrafficStream Is Nothing = False Then
                    startTrafficStream.SetSelectionColour(MessageColour)
                    Lists.Add(startTrafficStream)

                    For Each Item As ViewObjectConnectedStream In EndTrafficStream.Upstreams.Values
                        If startTrafficStream.Equals(Item.UpstreamTrafficStream) Then
                            Item.SetSelectionColour(MessageColour)
                            Lists.Add(Item)
                        End If
                    Next

                End If


        End Select

        Return Lists

    End Function


    ''' <summary>
    ''' For each model downstream connector of the link, the downstream link or stream view is found
    ''' by IdDownstream, and from it only the upstream connector view whose model connector equals
    ''' this connector is kept. The result holds connector views only, never the downstream objects
    ''' themselves.
    ''' </summary>
    Private Function GetLinkDownstreamItems(ByVal viewLink As ViewObjectLink) As List(Of DiagramElement)

        Dim Links As New List(Of DiagramElement)

        For Each downstream As SourceConnector In viewLink.link.DownstreamConnections

            If TypeOf (downstream) Is LinkSourceConnector Then

                ' No null check follows, so every IdDownstream has to resolve to a view; an
                ' unresolved id raises NullReferenceException on the next line.
                Dim viewLinkDownstream As ViewObjectLink = Me.ViewWorldTransyt.FindLink(DirectCast(downstream, LinkSourceConnector).IdDownstream)

                For Each ViewConnectedLink As ViewObjectConnectedLink In viewLinkDownstream.UpstreamLinks
                    If ViewConnectedLink.ConnectedLink.Equals(downstream) = True Then Links.Add(ViewConnectedLink)
                Next

            End If


            If TypeOf (downstream) Is TrafficStreamSourceConnector Then
                Dim viewTSDownstream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(DirectCast(downstream, TrafficStreamSourceConnector).IdDownstream)

                For Each viewUpstream As ViewObjectConnectedStream In viewTSDownstream.Upstreams.Values
                    If viewUpstream.ConnectedTrafficstream.Equals(downstream) = True Then
                        Links.Add(viewUpstream)
                    End If
                Next

            End If

        Next

        Return Links

    End Function

    ''' <summary>
    ''' Same matching as GetLinkDownstreamItems, but it starts from the traffic stream's own
    ''' DownstreamConnections.
    ''' </summary>
    Private Function GetTrafficStreamDownstreamItems(ByVal viewTrafficStream As ViewObjectTrafficStream) As List(Of DiagramElement)

        Dim Links As New List(Of DiagramElement)

        For Each downstream As SourceConnector In viewTrafficStream.Trafficstream.DownstreamConnections

            If TypeOf (downstream) Is LinkSourceConnector Then

                Dim viewLinkDownstream As ViewObjectLink = Me.ViewWorldTransyt.FindLink(DirectCast(downstream, LinkSourceConnector).IdDownstream)

                For Each ViewConnectedLink As ViewObjectConnectedLink In viewLinkDownstream.UpstreamLinks
                    If ViewConnectedLink.ConnectedLink.Equals(downstream) = True Then Links.Add(ViewConnectedLink)
                Next

            End If


            If TypeOf (downstream) Is TrafficStreamSourceConnector Then
                Dim viewTSDownstream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(DirectCast(downstream, TrafficStreamSourceConnector).IdDownstream)

                For Each viewUpstream As ViewObjectConnectedStream In viewTSDownstream.Upstreams.Values
                    If viewUpstream.ConnectedTrafficstream.Equals(downstream) = True Then
                        Links.Add(viewUpstream)
                    End If
                Next

            End If

        Next

        Return Links

    End Function

    ''' <summary>
    ''' Walks the names in order and resolves each one as a traffic stream, a pedestrian crossing
    ''' or, by default, a link. Each resolved object is added once, then the connector joining it to
    ''' the previous resolved object is added after it. For a link name followed by a stream name,
    ''' the result is the link, the stream, then the stream's upstream connector whose Link is that
    ''' link. Unresolved names are skipped without clearing previousObject, so the next resolved
    ''' name joins to the last resolved one.
    ''' </summary>
    Public Function CollectPathItems(ByVal namePaths As List(Of String), ByVal selectPedestrianCrossing As Boolean) As List(Of DiagramElement)


        Dim result As New List(Of DiagramElement)
        Dim previousObject As DiagramElement = Nothing

        For Each namePath As String In namePaths

            ' Stream names are tested first, so a name carrying both separators is treated as a
            ' traffic stream.
            If ArmTrafficStreamId.HasSeparator(namePath) = True Then

                Dim viewTrafficstream As ViewObjectTrafficStream = Me.ViewWorldTransyt.FindTrafficStream(namePath)

                If viewTrafficstream Is Nothing = False Then
                    If result.Contains(viewTrafficstream) = False Then
                        result.Add(viewTrafficstream)
                    End If

                    If previousObject Is Nothing = False Then
                        ' Connectors are matched against the previous object both as upstream
                        ' stream and as link, so a path can step from either kind onto a stream.
                        For Each Item As ViewObjectConnectedStream In viewTrafficstream.Upstreams.Values

                            If previousObject.Equals(Item.UpstreamTrafficStream) = True Then
                                If result.Contains(Item) = False Then result.Add(Item)
                            End If

                            If previousObject.Equals(Item.Link) = True Then
                                If result.Contains(Item) = False Then result.Add(Item)
                            End If


                        Next

                    End If
                    previousObject = viewTrafficstream
                End If


            ElseIf PedestrianSideId.HasSeparator(namePath) = True Then


                Dim IDCrossing As String = namePath
                ' One trailing E or X is dropped before the crossing id is parsed, so both
                ' variants resolve to the same crossing, which Contains then keeps from being
                ' added twice.
                If namePath.EndsWith("E") = True Or namePath.EndsWith("X") = True Then
                    IDCrossing = namePath.Substring(0, namePath.Length - 1)
                End If

                Dim sideId As New PedestrianSideId(IDCrossing)

                Dim viewPedcrossing As PedestrianCrossingView = Me.ViewWorldTransyt.FindPedestrianGroup(sideId.PedestrianId)

                If viewPedcrossing Is Nothing = False Then
                    If result.Contains(viewPedcrossing) = False Then result.Add(viewPedcrossing)

                    If previousObject Is Nothing = False Then

                        ' A connector counts only when both ends are set and it joins this
                        ' crossing and the previous object, in either orientation.
                        For Each pedconnector As PedestrianCrossingConnectorView In Me.ViewWorldTransyt.Pedestrians.PedestrianConnectors
                            If (pedconnector.CrossingA Is Nothing = False And pedconnector.CrossingB Is Nothing = False) Then
                                If pedconnector.CrossingA.Equals(viewPedcrossing) = True And pedconnector.CrossingB.Equals(previousObject) = True Then
                                    If result.Contains(pedconnector) = False Then result.Add(pedconnector)
                                ElseIf pedconnector.CrossingB.Equals(viewPedcrossing) = True And pedconnector.CrossingA.Equals(previousObject) = True Then
                                    If result.Contains(pedconnector) = False Then result.Add(pedconnector)
                                End If
                            End If
                        Next

                    End If

                    previousObject = viewPedcrossing
                End If

            Else
                Dim Link As ViewObjectLink = Me.ViewWorldTransyt.FindLink(namePath)

                If Link Is Nothing = False Then
                    If result.Contains(Link) = False Then result.Add(Link)

                    If previousObject Is Nothing = False Then

                        ' Same joining rule as for streams: the upstream connector view whose
                        ' upstream stream or link equals the previous object is added.
                        For Each ViewConnectedLinks As ViewObjectConnectedLink In Link.UpstreamLinks

                            If previousObject.Equals(ViewConnectedLinks.UpstreamTrafficStream) = True Then
                                If result.Contains(ViewConnectedLinks) = False Then result.Add(ViewConnectedLinks)
                            End If


                            If previousObject.Equals(ViewConnectedLinks.Link) = True Then
                                If result.Contains(ViewConnectedLinks) = False Then result.Add(ViewConnectedLinks)
                            End If

                        Next


                    End If


                    previousObject = Link
                End If


            End If
        Next

        Return result

    End Function


    Public Overrides Function FindXDataNodeItem(ByVal Item As DiagramElement) As IModelObject

        ' The order of branches matters. A bend on a crossing's bending line must be caught here
        ' before the general NetconBend branch, which only climbs to the parent. Such a bend maps
        ' to side 0 when it has no StartSegment, and to side 1 otherwise.
        If TypeOf (Item) Is DiagramRendering.NetconBend AndAlso TypeOf (Item.Parent) Is BendingLine AndAlso TypeOf (Item.Parent.Parent) Is PedestrianCrossingView Then

            Dim crossing As PedestrianCrossing = DirectCast(Item.Parent.Parent, PedestrianCrossingView).Crossing.XDataNodeItemPedestrianCrossing

            If DirectCast(Item, DiagramRendering.NetconBend).StartSegment Is Nothing Then
                Return crossing.Sides(0)
            Else
                Return crossing.Sides(1)
            End If

        ElseIf TypeOf (Item) Is DiagramRendering.NetconBend Then
            ' Bends, line segments, bending lines and control points carry no model object of
            ' their own, so these branches recurse up the Parent chain until a typed view matches.
            Return Me.FindXDataNodeItem(DirectCast(Item, DiagramRendering.NetconBend).Parent)
        ElseIf TypeOf (Item) Is NetconLineSegment Then
            Return FindXDataNodeItem(DirectCast(Item, NetconLineSegment).Parent)
        ElseIf TypeOf (Item) Is BendingLine Then
            Return FindXDataNodeItem(DirectCast(Item, BendingLine).Parent)
        ElseIf TypeOf (Item) Is ControlPointNode Then
            Return FindXDataNodeItem(DirectCast(Item, ControlPointNode).Parent)
        ElseIf TypeOf (Item) Is TrafficNodeDisplay Then
            Return DirectCast(Item, TrafficNodeDisplay).TrafficNode.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectLink Then
            Return DirectCast(Item, ViewObjectLink).link.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectConnectedLink Then
            Return DirectCast(Item, ViewObjectConnectedLink).ConnectedLink.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectConnectedStream Then
            Return DirectCast(Item, ViewObjectConnectedStream).ConnectedTrafficstream.XDataNodeItem
        ElseIf TypeOf (Item) Is NetconLabel Then
            Return DirectCast(Item, NetconLabel).Label.XDataNodeItem
        ElseIf TypeOf (Item) Is UniformFlowSourceView Then
            Return DirectCast(Item, UniformFlowSourceView).UniformFlowSource.XDataNodeItem
        ElseIf TypeOf (Item) Is StoplineView Then
            ' A stopline maps to the model item of its first link, so the other links on the
            ' stopline can't be reached through it.
            Return DirectCast(Item, StoplineView).stopline.FirstLink.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectLocalMatrix Then
            Return DirectCast(Item, ViewObjectLocalMatrix).Matrix.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectLocalLocation Then
            Return DirectCast(Item, ViewObjectLocalLocation).Location.XDataNodeItem
        ElseIf TypeOf (Item) Is MatrixViewObject Then
            Return DirectCast(Item, MatrixViewObject).matrix.XDataNodeItem
        ElseIf TypeOf (Item) Is LocationViewObject Then
            Return DirectCast(Item, LocationViewObject).location.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectArm Then
            Return DirectCast(Item, ViewObjectArm).Arm.XDataNodeItem
        ElseIf TypeOf (Item) Is ControllerStreamView Then
            Return DirectCast(Item, ControllerStreamView).SignalController.XDataNodeItem
        ElseIf TypeOf (Item) Is ViewObjectTrafficStream Then
            Return DirectCast(Item, ViewObjectTrafficStream).Trafficstream.XDataNodeItem
        ElseIf TypeOf (Item) Is LaneDiagramObject Then
            Return DirectCast(Item, LaneDiagramObject).lane.XDataNodeItem
        ElseIf TypeOf (Item) Is PriorityElementView Then
            Return DirectCast(Item, PriorityElementView).PriorityElement.XDataNodeItem
        ElseIf TypeOf (Item) Is ConnectionViewBase Then
            ' For a connection view, the parent of its diagram object is returned rather than the
            ' object itself.
            Return DirectCast(Item, ConnectionViewBase).DiagramObject.Parent.XDataNodeItem
        ElseIf TypeOf (Item) Is ModelView Then
            Return Item.DiagramObject.XDataNodeItem
        ElseIf TypeOf (Item) Is PedestrianCrossingView Then
            Return Item.DiagramObject.XDataNodeItem
        ElseIf TypeOf (Item) Is PedestrianCrossingConnectorView Then
            Return Item.DiagramObject.XDataNodeItem
        ElseIf TypeOf (Item) Is TimingWheelView Then
            Return DirectCast(Item, TimingWheelView).timingwheel.xControllerstream
        ElseIf TypeOf (Item) Is TrafficStreamFlareView Then
            Return DirectCast(Item, TrafficStreamFlareView).QuickFlare.xDataFlare
        Else
            ' Any unrecognised element gives Nothing, so callers have to allow for no model
            ' object.
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Builds the colour swatch entries (size 13) for the overlay chosen in the graphics options.
    ''' The traffic model overlay lists four fixed translated swatches; every banded overlay lists
    ''' its range bands from CellOverlayColours, in order. Error, flow consistency and value
    ''' comparison overlays add no swatches here.
    ''' </summary>
    Public Function GetOverlayKeyItems() As List(Of KeyItem)


        Dim m_KeyItems As New List(Of KeyItem)


        Dim TrafficModelColour As OverlayBoxOption.OverlayBoxType = Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value

        Select Case TrafficModelColour

            Case OverlayBoxOption.OverlayBoxType.TrafficModel

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("PDM"), 13, Me.GraphicsOptions.TrafficModelColourPDM))
                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("CTM"), 13, Me.GraphicsOptions.TrafficModelColourCTM))
                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Flare (CTM)"), 13, Me.GraphicsOptions.TrafficModelColourCTMFlare))
                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Flare (CPDM)"), 13, Me.GraphicsOptions.TrafficModelColourCPDMFlare))

            Case OverlayBoxOption.OverlayBoxType.Dos

                For Each Item As RangeBand In Me.CellOverlayColours.DoSColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.Prc

                For Each Item As RangeBand In Me.CellOverlayColours.PracticalReservedCapacityColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.MeanDelay

                For Each Item As RangeBand In Me.CellOverlayColours.MeanDayPerVehicleColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.MeanStops

                For Each Item As RangeBand In Me.CellOverlayColours.MeanStopsPerVehicleColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.JourneySpeed

                For Each Item As RangeBand In Me.CellOverlayColours.MeanJourneySpeedColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.UtilisedStorage

                For Each Item As RangeBand In Me.CellOverlayColours.UtilisedStorageColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.OptimisationLevel

                For Each Item As RangeBand In Me.CellOverlayColours.OptimisationLevelColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

            Case OverlayBoxOption.OverlayBoxType.LevelOfService

                For Each Item As RangeBand In Me.CellOverlayColours.LevelOfServiceColours
                    m_KeyItems.Add(New KeyItem(Item.Text, 13, Item.Colour))
                Next

        End Select

        Return m_KeyItems

    End Function

    ''' <summary>
    ''' Key order: when the key setting is on, come the swatches, then one size-11 title per overlay
    ''' and display mode. Background notes follow regardless of the key setting, then a spacer.
    ''' After that come either the print block or the time lines, and finally on-screen 3D model
    ''' load failures.
    ''' </summary>
    Public Overrides Function BuildKeyItems() As List(Of KeyItem)


        Dim m_KeyItems As New List(Of KeyItem)

        Dim sizes As Double = 11

        If Me.GraphicsOptions.KeySetting.Value = True Then


            m_KeyItems.AddRange(Me.GetOverlayKeyItems())


            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ErrorOverlay Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Errors and warnings overlay"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.FlowConsistency Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Flow consistency overlay"), sizes))

            End If


            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ValueComparison Then

                Dim overlayType As String = ""

                ' The value comparison label is taken from the first link and then overwritten
                ' from the first traffic stream of the first arm whenever one exists. With neither
                ' present, the title ends in an empty string.
                Dim firstLink As Link = Me.DataFileTransyt.TransytData.Network.Links.Links.FirstOrDefault
                Dim firstArm As Arm = Me.DataFileTransyt.TransytData.Network.Arms.Arms.FirstOrDefault
                Dim firstTS As TrafficStream = Nothing

                If firstArm Is Nothing = False Then
                    firstTS = firstArm.TrafficStreams.TrafficStreams.FirstOrDefault
                End If

                If firstLink Is Nothing = False Then overlayType = FlowLabelFactory.GetDisplayValueForPath(Me.DataFile, firstLink, Me.GraphicsOptions.FlowVariable)
                If firstTS Is Nothing = False Then overlayType = FlowLabelFactory.GetDisplayValueForPath(Me.DataFile, firstTS, Me.GraphicsOptions.FlowVariable)

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Value comparison overlay: ") & overlayType, sizes))

            End If


            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.Dos Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Degree of Saturation"), sizes))

            End If


            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.UtilisedStorage Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Utilised Storage"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.Prc Then


                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Practical Reserve Capacity"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.MeanDelay Then


                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Mean delay per PCU"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.MeanStops Then


                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Mean stops per PCU"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.JourneySpeed Then


                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Mean Journey Speed"), sizes))

            End If


            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.OptimisationLevel Then


                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Optimisation Level"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.LevelOfService Then
                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Colour overlay: Level of service"), sizes))
            End If


            ' Each display mode adds at most one line; the checks run in the order Option0,
            ' Option1, Option3, Option2, so bus comes before tram before pedestrian.
            If Me.GraphicsOptionsTransyt.DisplayMode = FlowOverlay.ViewSettings.DisplayModeKind.Option0 Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Normal Network Highlighted"), sizes))

            End If


            If Me.GraphicsOptionsTransyt.DisplayMode = FlowOverlay.ViewSettings.DisplayModeKind.Option1 Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Bus Network Highlighted"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.DisplayMode = FlowOverlay.ViewSettings.DisplayModeKind.Option3 Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Tram Network Highlighted"), sizes))

            End If

            If Me.GraphicsOptionsTransyt.DisplayMode = FlowOverlay.ViewSettings.DisplayModeKind.Option2 Then

                m_KeyItems.Add(New KeyItem(Localisation.Translator.Translate("Pedestrian Network Highlighted"), sizes))

            End If


        End If


        If Me.GraphicsOptionsTransyt.OptShowBackground = BackgroundStyle.BackgroundStyleValue.BackgroundOnly Then

            m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Showing background only")), sizes))

        End If


        If Me.GraphicsOptionsTransyt.OptShowBackground = BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then

            m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Showing overlays only")), sizes))

        End If


        ' The 5-size spacer is added only when some line precedes it, so an empty key stays empty
        ' up to the time or print lines.
        If m_KeyItems.Count > 0 Then
            m_KeyItems.Add(New KeyItem(" ", 5))
        End If

        ' When printing, the file title leads this block and the product line closes it; time,
        ' time segment and data set lines are added only with the key setting on. On screen, the
        ' time lines are added even when the key is switched off.
        If Me.OpenGLView.OpenGLSurface.PrintMode = True Then


            m_KeyItems.Add(New KeyItem(Me.DataFileTransyt.TransytData.FileDescription.Title.Value))

            If Me.GraphicsOptions.KeySetting.Value = True Then

                m_KeyItems.AddRange(Me.GetTimeKeyItems())


                ' The time segment line is shown only when there is more than one segment.
                If Me.DataFile.TimeSegmentManager.NumberOfTimeSegments > 1 Then m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Timesegment: {0}"), Me.DataFile.TimeSegmentManager.FormatTimeSegment(Me.DataFile.TimeSegmentManager.CurrentTimeSegment, False))))

                ' With several analysis and demand sets, both headings share one line as analysis
                ' then demand. Otherwise each heading appears only if its own manager holds more
                ' than one set.
                If Me.DataFile.DemandSetManager.GetDataSets().Count() > 1 And Me.DataFile.AnalysisSetManager.GetDataSets().Count() > 1 Then
                    m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("{0}, {1}"), PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.DataFile, Me.DataFile.AnalysisSetManager.CurrentDataSet).Heading, PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.DataFile, Me.DataFile.DemandSetManager.CurrentDataSet).Heading)))
                Else
                    If Me.DataFile.AnalysisSetManager.GetDataSets().Count() > 1 Then m_KeyItems.Add(New KeyItem(PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.DataFile, Me.DataFile.AnalysisSetManager.CurrentDataSet).Heading))
                    If Me.DataFile.DemandSetManager.GetDataSets().Count() > 1 Then m_KeyItems.Add(New KeyItem(PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.DataFile, Me.DataFile.DemandSetManager.CurrentDataSet).Heading))
                End If


            End If

            m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Diagram produced using {0}"), AppHost.ElvitroApplication.ApplicationDisplayName)))

        Else

            m_KeyItems.AddRange(Me.GetTimeKeyItems())

        End If


        ' Failed 3D model paths are flagged in red at the top of the screen, never in print.
        If Me.GraphicsOptionsTransyt.Show3DModels.Value = True AndAlso Me.OpenGLView.OpenGLSurface.PrintMode = False Then

            For Each bitmapInfo As String In Me.ViewWorldTransyt.Failed3DModels

                Dim newItem As New KeyItem(Localisation.Translator.Translate("Can't load 3D model - check paths: ") & bitmapInfo, 11)
                newItem.ForeColour = New Colour(Color.Red)
                newItem.TopOfScreen = True
                m_KeyItems.Add(newItem)

            Next

        End If

        Return m_KeyItems

    End Function

    ''' <summary>
    ''' Under entry lane simulation, the clock is the demand set start plus seconds into the
    ''' modelled period, so 08:00:00 plus 90 s shows 08:01:30. Otherwise the key shows the position
    ''' in the network cycle.
    ''' </summary>
    Private Function GetTimeKeyItems() As List(Of KeyItem)

        Dim m_KeyItems As New List(Of KeyItem)

        If DataFileTransyt.UseEntryLaneSimulation() Then
            Dim ZeroDate As Date = DataFileTransyt.DemandSetManager.CurrentDataSet.StartTime.Value
            Dim TimeInDisplayMode As Date = ZeroDate.AddSeconds(Me.DataFileTransyt.AnimatorTRANSYT.CurrentTimeInModelledPeriod.second)
            m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Simulation time: {0:HH:mm:ss}"), TimeInDisplayMode)))
        Else
            Dim NetworkCycleTime As Integer = Me.DataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value
            ' Total steps per cycle are cycle time times resolution, so a 90 s cycle at resolution
            ' 2 shows a denominator of 180.
            Dim CyctimeSteps As Integer = NetworkCycleTime * Me.DataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.Resolution.Value
            m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Cycletime {0}s / {1}s"), Math.Round(Me.DataFileTransyt.AnimatorTRANSYT.CurrentTimeSignals(NetworkCycleTime).second, 0), NetworkCycleTime)))
            m_KeyItems.Add(New KeyItem(String.Format(Localisation.Translator.Translate("Timesteps {0} / {1}"), Me.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(NetworkCycleTime), CyctimeSteps)))
        End If


        Return m_KeyItems

    End Function

    ''' <summary>
    ''' Only bends, traffic nodes, controllers, local and plain locations and matrices, and timing
    ''' wheels can be moved. Each one is paired with its model position. Any other element throws
    ''' ArgumentException, so callers must filter the selection before calling.
    ''' </summary>
    Public Shared Function CreateMovableItem(ByVal viewObject As DiagramElement, ByVal BasePosition As Vector3D, ByVal positions As Grade) As MoveRequest


        If TypeOf (viewObject) Is DiagramRendering.NetconBend Then

            Return New MoveRequest(DirectCast(viewObject, DiagramRendering.NetconBend).Bend.Position, viewObject, BasePosition, positions)

        ElseIf TypeOf (viewObject) Is TrafficNodeDisplay Then

            Return New MoveRequest(DirectCast(viewObject, TrafficNodeDisplay).TrafficNode.Position, viewObject, BasePosition, positions)

        ElseIf TypeOf (viewObject) Is ControllerStreamView Then

            Return New MoveRequest(DirectCast(viewObject, ControllerStreamView).SignalController.Position, viewObject, BasePosition, positions)
        ElseIf TypeOf (viewObject) Is ViewObjectLocalLocation Then

            Return New MoveRequest(DirectCast(viewObject, ViewObjectLocalLocation).Location.Position, viewObject, BasePosition, positions)
        ElseIf TypeOf (viewObject) Is ViewObjectLocalMatrix Then
            Return New MoveRequest(DirectCast(viewObject, ViewObjectLocalMatrix).Matrix.Position, viewObject, BasePosition, positions)
        ElseIf TypeOf (viewObject) Is LocationViewObject Then
            Return New MoveRequest(DirectCast(viewObject, LocationViewObject).location.position, viewObject, BasePosition, positions)
        ElseIf TypeOf (viewObject) Is MatrixViewObject Then
            Return New MoveRequest(DirectCast(viewObject, MatrixViewObject).matrix.position, viewObject, BasePosition, positions)
        ElseIf TypeOf (viewObject) Is TimingWheelView Then
            Return New MoveRequest(DirectCast(viewObject, TimingWheelView).timingwheel.position, viewObject, BasePosition, positions)
        Else
            Throw New ArgumentException("Unknown Item - Not sure how to move this !")
        End If

    End Function


    Public Overrides Sub OnDataReloaded(ByVal CreateSystem As [Boolean], ByVal objData As Object)
        ' Re-resolves the world's upstream connections first, then swaps in a fresh colour scheme
        ' built from this view.
        Me.ViewWorldTransyt.WorldTransyt.ResolveUpstreamConnections()
        Me._cellOverlayColours = New OverlayColourScheme(Me)
    End Sub


    ''' <summary>
    ''' Widens a selection when the narrower object has no siblings. A lane that is the only lane of
    ''' its stream selects the stream's grandparent when that holds the only stream, otherwise the
    ''' stream. For example, a sole lane in one of three streams selects that stream.
    ''' </summary>
    Public Overrides Function ResolveSelectionTarget(ByVal InterfaceIn As IModelObject) As IModelObject

        If TypeOf (InterfaceIn) Is TrafficStreamLanesLane Then
            ' The lane's grandparent is cast directly to TrafficStream, so any other parent chain
            ' throws InvalidCastException.
            Dim Ts As TrafficStream = DirectCast(InterfaceIn.Parent.Parent, TrafficStream)

            If Ts.Lanes.Lanes.Count = 1 Then
                If Ts.Parent.Parent.TrafficStreams.TrafficStreams.Count = 1 Then
                    Return Ts.Parent.Parent
                Else
                    Return Ts
                End If

            End If


        End If

        If TypeOf (InterfaceIn) Is TrafficStream Then
            Dim Ts As TrafficStream = DirectCast(InterfaceIn, TrafficStream)

            ' A stream that is alone in its parent collection selects the parent's parent instead.
            If Ts.Parent.TrafficStreams.Count = 1 Then
                Return Ts.Parent.Parent
            End If

        End If

        Return InterfaceIn

    End Function


End Class

End Namespace
