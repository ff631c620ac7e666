' Builds and owns the view objects that draw a traffic network as a world overlay: one per link,
' arm, matrix, traffic node, controller stream, priority junction and 3D model in the network
' passed to the constructor. The constructor fills ID-keyed dictionaries from the network's
' collections and then wires cross-references in ordered passes, all streams or links finishing
' one pass before the next starts. ComputeLayout, DrawOverlay and UpdateOverlay walk these
' collections in fixed orders. ClearReferences disposes the view objects and sets most collections
' to Nothing, after which the collection properties and most Find methods throw.
Imports TRANSYTNetcon.Netcon.ViewDataNS

Namespace App.Views

    Public Class NetworkViewModel
        Inherits DiagramRendering.WorldOverlay

#Region "Declarations"

        ''' <summary>
        ''' Holds the view passed to the constructor; NetconData returns it, and ClearReferences
        ''' sets it back to Nothing.
        ''' </summary>
        Private _Parent As TransytNetconView = Nothing
        ''' <summary>
        ''' Each dictionary is keyed by the diagram item's ID and filled with Add, so two items of
        ''' one kind sharing an ID throw ArgumentException and abort construction.
        ''' </summary>
        Private _controllerStreams As New Dictionary(Of String, ControllerStreamView)
        Private _trafficNodes As New Dictionary(Of String, TrafficNodeDisplay)
        Private _links As New Dictionary(Of String, ViewObjectLink)
        Private _arms As New Dictionary(Of String, ViewObjectArm)
        Private _junctions As New Dictionary(Of String, PriorityTJunction)
        Private _roundabouts As New Dictionary(Of String, PriorityRoundabout)
        Private _crossroads As New Dictionary(Of String, PriorityCrossroad)
        Private _localMatrices As New Dictionary(Of String, ViewObjectLocalMatrix)
        Private _WAMatrices As New Dictionary(Of String, MatrixViewObject)
        ''' <summary>
        ''' Built in the constructor from the network's pedestrians rather than keyed here; lookups
        ''' go through its own ID and stage-number methods.
        ''' </summary>
        Private _pedestrians As PedestrianCollection
        Private _models3D As New List(Of DiagramRendering.ModelView)
        ''' <summary>
        ''' File names of 3D models whose view construction threw; ClearReferences disposes the
        ''' models but leaves this list in place.
        ''' </summary>
        Private _failed3dModels As New List(Of String)

#End Region 'Declarations

#Region "Properties"
        ''' <summary>
        ''' Always returns Nothing; the owning view is reached through NetconData instead.
        ''' </summary>
        Public Overrides ReadOnly Property Parent() As DiagramRendering.DiagramElement
            Get
                Return Nothing
            End Get
        End Property


        ''' <summary>
        ''' Returns the stored view typed as the base data class; ComputeLayout and DrawOverlay cast
        ''' it back to TransytNetconView to read graphics options.
        ''' </summary>
        Protected Overrides ReadOnly Property NetconData As DiagramRendering.NetconDataBase
            Get
                Return _Parent
            End Get
        End Property

        ''' <summary>
        ''' The base class's _diagramObject, which the constructor reads every network collection
        ''' from.
        ''' </summary>
        Public ReadOnly Property WorldTransyt As TransytDiagram.TransytNetwork
            Get
                Return _diagramObject
            End Get
        End Property

        ''' <summary>
        ''' These properties return the dictionaries' live Values views, so they reflect later
        ''' changes, and they throw once ClearReferences has set the dictionaries to Nothing.
        ''' </summary>
        Public ReadOnly Property ControllerStreams As ICollection(Of ControllerStreamView)
            Get
                Return _controllerStreams.Values
            End Get
        End Property

        Public ReadOnly Property TrafficNodes As ICollection(Of TrafficNodeDisplay)
            Get
                Return _trafficNodes.Values
            End Get
        End Property
        Public ReadOnly Property Links As ICollection(Of ViewObjectLink)
            Get
                Return _links.Values
            End Get
        End Property

        Public ReadOnly Property OdMatrices As ICollection(Of ViewObjectLocalMatrix)
            Get
                Return _localMatrices.Values
            End Get
        End Property

        Public ReadOnly Property AssignmentMatrices As ICollection(Of MatrixViewObject)
            Get
                Return _WAMatrices.Values
            End Get
        End Property


        Public ReadOnly Property Arms As ICollection(Of ViewObjectArm)
            Get
                Return _arms.Values
            End Get
        End Property

        Public ReadOnly Property PriorityTJunctions As ICollection(Of PriorityTJunction)
            Get
                Return _junctions.Values
            End Get
        End Property

        Public ReadOnly Property PriorityRoundabouts As ICollection(Of PriorityRoundabout)
            Get
                Return _roundabouts.Values
            End Get
        End Property

        Public ReadOnly Property PriorityCrossroads As ICollection(Of PriorityCrossroad)
            Get
                Return _crossroads.Values
            End Get
        End Property

        Public ReadOnly Property Pedestrians As PedestrianCollection
            Get
                Return _pedestrians
            End Get
        End Property

        ''' <summary>
        ''' Returns the list itself rather than a read-only view, so callers can add or remove
        ''' models.
        ''' </summary>
        Public ReadOnly Property Models As ICollection(Of DiagramRendering.ModelView)
            Get
                Return _models3D
            End Get
        End Property

        ''' <summary>
        ''' Filled only by the constructor's 3D model loop; empty when every model loaded.
        ''' </summary>
        Public ReadOnly Property Failed3DModels As List(Of String)
            Get
                Return _failed3dModels
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Returns Nothing for an unknown ID; a Nothing ID throws from ContainsKey instead.
        ''' </summary>
        Public Function FindArm(ByVal armIDIn As String) As ViewObjectArm
            If _arms.ContainsKey(armIDIn) Then
                Return _arms.Item(armIDIn)
            Else
                Return Nothing
            End If
        End Function

        Public Function FindLink(ByVal linkIdIn As String) As ViewObjectLink
            If _links.ContainsKey(linkIdIn) Then
                Return _links.Item(linkIdIn)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Splits the combined ID into its arm and stream parts, then looks up the arm here and the
        ''' stream on that arm; Nothing is returned if either lookup fails.
        ''' </summary>
        Public Function FindTrafficStream(ByVal trafficStreamIdIn As String) As ViewObjectTrafficStream
            Dim streamid As New App.TransytHelpers.ArmTrafficStreamId(trafficStreamIdIn)
            Dim myArm As ViewObjectArm = FindArm(streamid.Arm)
            If myArm Is Nothing Then
                Return Nothing
            End If
            Dim myTrafficStream As ViewObjectTrafficStream = myArm.FindTrafficStream(streamid.TrafficStream)
            If myTrafficStream Is Nothing Then
                Return Nothing
            Else
                Return myTrafficStream
            End If
        End Function


        Public Function FindTrafficNode(ByVal idIn As String) As TrafficNodeDisplay
            If _trafficNodes.ContainsKey(idIn) Then
                Return _trafficNodes.Item(idIn)
            Else
                Return Nothing
            End If
        End Function

        Public Function FindOdMatrix(ByVal idIn As String) As ViewObjectLocalMatrix
            If _localMatrices.ContainsKey(idIn) Then
                Return _localMatrices.Item(idIn)
            Else
                Return Nothing
            End If
        End Function

        Public Function FindControllerStream(ByVal idIn As String) As ControllerStreamView
            If _controllerStreams.ContainsKey(idIn) Then
                Return _controllerStreams.Item(idIn)
            Else
                Return Nothing
            End If
        End Function

        Public Function FindAssignmentMatrix(ByVal idIn As String) As MatrixViewObject
            If _WAMatrices.ContainsKey(idIn) Then
                Return _WAMatrices.Item(idIn)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Both pedestrian lookups delegate to the pedestrian collection, so they fail once
        ''' ClearReferences has set it to Nothing.
        ''' </summary>
        Public Function FindPedestrianGroup(ByVal idIn As String) As PedestrianCrossingView
            Return _pedestrians.PedestrianPriorityCrossingFromID(idIn)
        End Function

        Public Function PedestrianAt(ByVal stageNo As Integer) As PedestrianCrossingConnectorView
            Return _pedestrians.PedestrianCrossingFromStageNo(stageNo)
        End Function

        ''' <summary>
        ''' Unlike FindArm and the other checked lookups, the three priority-junction Find methods
        ''' index directly, so an unknown ID throws KeyNotFoundException rather than returning
        ''' Nothing.
        ''' </summary>
        Public Function FindPriorityRoundabout(ByVal prId As String) As PriorityRoundabout
            Return _roundabouts.Item(prId)

        End Function

        Public Function FindPriorityCrossroad(ByVal idIn As String) As PriorityCrossroad
            Return _crossroads.Item(idIn)
        End Function

        Public Function FindPriorityTJunction(ByVal idIn As String) As PriorityTJunction
            Return _junctions.Item(idIn)
        End Function

        ''' <summary>
        ''' Creates a view object for each network item, then links them up; each view object gets
        ''' both the netcon view and this overlay.
        ''' </summary>
        Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal worldIn As TransytDiagram.TransytNetwork)
            MyBase.New(netconDataIn, worldIn)

            ' Stored before any child is built so NetconData already returns the view while
            ' children are being created.
            _Parent = netconDataIn

            ' Links and arms are placed in their dictionaries before the pedestrian collection is
            ' created.
            For Each objLink As TransytDiagram.DiagramLink In WorldTransyt.Links
                _links.Add(objLink.ID, New ViewObjectLink(netconDataIn, Me, objLink))
            Next
            For Each objArm As TransytDiagram.ArmDiagramItem In WorldTransyt.Arms
                _arms.Add(objArm.ID, New ViewObjectArm(netconDataIn, Me, objArm))
            Next

            _pedestrians = New PedestrianCollection(netconDataIn, Me, worldIn.pedestrians)


            For Each odMatrix As TransytDiagram.OdMatrixNode In WorldTransyt.LocalMatrices
                _localMatrices.Add(odMatrix.ID, New ViewObjectLocalMatrix(netconDataIn, Me, odMatrix))
            Next

            For Each WAMatrix As TransytDiagram.AssignmentMatrixNode In WorldTransyt.WideAreaMatrices
                _WAMatrices.Add(WAMatrix.ID, New MatrixViewObject(netconDataIn, Me, WAMatrix))
            Next

            For Each objNode As TransytDiagram.TrafficNodeDiagram In WorldTransyt.TrafficNodes
                _trafficNodes.Add(objNode.ID, New TrafficNodeDisplay(netconDataIn, Me, objNode))
            Next
            For Each objControllerStream As TransytDiagram.SignalControllerNode In WorldTransyt.ControllerStreams
                _controllerStreams.Add(objControllerStream.ID, New ControllerStreamView(netconDataIn, Me, objControllerStream))
            Next

            For Each jn As TransytDiagram.TJunctionNode In WorldTransyt.PriorityJunctions
                _junctions.Add(jn.ID, New PriorityTJunction(netconDataIn, Me, jn))
            Next
            For Each rb As TransytDiagram.RoundaboutNode In WorldTransyt.PriorityRoundabouts
                _roundabouts.Add(rb.ID, New PriorityRoundabout(netconDataIn, Me, rb))
            Next
            For Each cr As TransytDiagram.CrossRoadNode In WorldTransyt.PriorityCrossroads
                _crossroads.Add(cr.ID, New PriorityCrossroad(netconDataIn, Me, cr))
            Next

            ' create cross references between view links etc.

            _pedestrians.SetUpLinkReferences()

            ' set upstream and down stream node references for traffic streams
            For Each kvp As KeyValuePair(Of String, ViewObjectArm) In _arms
                ' First stream pass: every stream of every arm gets RefreshSignalLinks(0), and
                ' each arm's stream icons are set once its streams are done.
                Dim arm As ViewObjectArm = kvp.Value
                For Each stream As ViewObjectTrafficStream In arm.TrafficStreams
                    stream.RefreshSignalLinks(0)
                Next
                arm.SetTrafficstreamIcons(0)
            Next

            ' Second pass runs only after pass 0 has finished for all arms, so
            ' RefreshSignalLinks(1) on any stream sees every stream already at pass 0.
            For Each kvp As KeyValuePair(Of String, ViewObjectArm) In _arms
                Dim arm As ViewObjectArm = kvp.Value
                For Each stream As ViewObjectTrafficStream In arm.TrafficStreams
                    stream.RefreshSignalLinks(1)
                Next
            Next

            ' Third pass, after both signal-link passes, updates every upstream connection
            ' recorded on each stream.
            For Each kvp As KeyValuePair(Of String, ViewObjectArm) In _arms
                Dim arm As ViewObjectArm = kvp.Value
                For Each stream As ViewObjectTrafficStream In arm.TrafficStreams
                    For Each connectedStream As ViewObjectConnectedStream In stream.Upstreams.Values
                        connectedStream.UpdateUpstreamConnection()
                    Next
                Next
            Next

            ' set upstream and down stream viewlinks for links
            For Each kvp As KeyValuePair(Of String, ViewObjectLink) In _links
                ' Links follow the same shape as streams: SetUpstreamViewLink(0) on all links,
                ' then (1) on all links, then UpdateUpstreamSource on each connected upstream
                ' link.
                kvp.Value.SetUpstreamViewLink(0)
            Next
            For Each kvp As KeyValuePair(Of String, ViewObjectLink) In _links
                kvp.Value.SetUpstreamViewLink(1)
            Next
            For Each kvp As KeyValuePair(Of String, ViewObjectLink) In _links
                For Each uStreamOfLink As ViewObjectConnectedLink In kvp.Value.UpstreamLinks
                    uStreamOfLink.UpdateUpstreamSource()
                Next
            Next

            _failed3dModels.Clear()
            For Each xmlmodel3d As DiagramNodes.LineNode In WorldTransyt.models

                ' Any exception while building one model is caught; that model is left out, its
                ' file name is recorded, and the remaining models still load.
                Try
                    _models3D.Add(New DiagramRendering.ModelView(netconDataIn, Me, xmlmodel3d))
                Catch
                    _failed3dModels.Add(xmlmodel3d.XDataNodeItemModel3D.Filename.Value)
                End Try

            Next
        End Sub

#Region "Methods"
        ''' <summary>
        ''' Calls the base first, then disposes each group and sets its field to Nothing. Each
        ''' property is read before its field is cleared, so a second call throws on the first
        ''' group. Group order is traffic nodes, controllers, priority junctions, links,
        ''' pedestrians, matrices, arms, then models.
        ''' </summary>
        Protected Overrides Sub ClearReferences()
            MyBase.ClearReferences()
            _Parent = Nothing
            For Each vo As TrafficNodeDisplay In TrafficNodes
                vo.Dispose()
            Next
            _trafficNodes = Nothing
            For Each vo As ControllerStreamView In ControllerStreams
                vo.Dispose()
            Next
            _controllerStreams = Nothing

            For Each vo As PriorityTJunction In _junctions.Values
                vo.Dispose()
            Next
            _junctions = Nothing
            For Each vo As PriorityRoundabout In _roundabouts.Values
                vo.Dispose()
            Next
            _roundabouts = Nothing
            For Each vo As PriorityCrossroad In _crossroads.Values
                vo.Dispose()
            Next
            _crossroads = Nothing

            For Each vo As ViewObjectLink In Links
                vo.Dispose()
            Next
            _links = Nothing
            _pedestrians.Dispose()
            _pedestrians = Nothing

            For Each vo As ViewObjectLocalMatrix In OdMatrices
                vo.Dispose()
            Next
            _localMatrices = Nothing

            For Each vo As MatrixViewObject In AssignmentMatrices
                vo.Dispose()
            Next
            _WAMatrices = Nothing

            For Each vo As ViewObjectArm In Arms
                vo.Dispose()
            Next
            _arms = Nothing

            For Each vo As DiagramRendering.ModelView In Models
                vo.Dispose()
            Next
            _models3D = Nothing
        End Sub

        ''' <summary>
        ''' Empty override, so this overlay computes no collision bounds of its own.
        ''' </summary>
        Protected Overrides Sub UpdateCollisionBounds()
        End Sub

        ''' <summary>
        ''' Resets controller colours, then picks a highlighter from the display mode. Option1 gets
        ''' the bus highlighter, Option2 pedestrian, Option3 tram, and the zero value of the enum
        ''' normal. Option4 matches no case and is handled by the check below. Any other value
        ''' leaves the fade state as it was.
        ''' </summary>
        Protected Overrides Sub ComputeLayout()
            UpdateSignalControllers()
            Select Case CType(NetconData, TransytNetconView).GraphicsOptionsTransyt.DisplayMode
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option1
                    CType(NetconData, TransytNetconView).FadeManager.ApplyHighlighter(TRANSYTNetcon.Netcon.Highlighting.FadeManager.FadableColours.OriginalColour, New TRANSYTNetcon.Netcon.Highlighting.BusHighlighter)
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option2
                    CType(NetconData, TransytNetconView).FadeManager.ApplyHighlighter(TRANSYTNetcon.Netcon.Highlighting.FadeManager.FadableColours.OriginalColour, New TRANSYTNetcon.Netcon.Highlighting.PedestrianHightlighter)
                Case FlowOverlay.ViewSettings.DisplayModeKind.Option3
                    CType(NetconData, TransytNetconView).FadeManager.ApplyHighlighter(TRANSYTNetcon.Netcon.Highlighting.FadeManager.FadableColours.OriginalColour, New TRANSYTNetcon.Netcon.Highlighting.TramHighlighter)
                ' Matches the enum's zero value, whatever member that is, and applies the normal
                ' highlighter.
                Case CType(0, FlowOverlay.ViewSettings.DisplayModeKind)
                    CType(NetconData, TransytNetconView).FadeManager.ApplyHighlighter(TRANSYTNetcon.Netcon.Highlighting.FadeManager.FadableColours.OriginalColour, New TRANSYTNetcon.Netcon.Highlighting.NormalHighlighter)
            End Select
            ' Option4 clears the original-colour fade instead of applying a highlighter.
            If CType(NetconData, TransytNetconView).GraphicsOptionsTransyt.DisplayMode = FlowOverlay.ViewSettings.DisplayModeKind.Option4 Then
                CType(NetconData, TransytNetconView).FadeManager.ClearFade(TRANSYTNetcon.Netcon.Highlighting.FadeManager.FadableColours.OriginalColour)
            End If
        End Sub

        ''' <summary>
        ''' Resets every controller's colours to their defaults by clearing its faded state (1).
        ''' Called at the start of ComputeLayout and also available to outside callers.
        ''' </summary>
        Public Sub UpdateSignalControllers()
            For Each vo As ControllerStreamView In ControllerStreams
                vo.ClearState(1)
            Next
        End Sub

        ''' <summary>
        ''' Draws in a fixed order. Nodes come first, then arms with their lanes, streams and
        ''' flares. After every stream has rendered, stream overlays are drawn, then matrices,
        ''' links, stop lines, pedestrians, controllers and priority junctions. Stream signal
        ''' states, link overlays, pedestrian post-refresh, the scale and 3D models follow last.
        ''' </summary>
        Protected Overrides Sub DrawOverlay()
            For Each vo As TrafficNodeDisplay In TrafficNodes
                vo.Render()
            Next
            For Each vo As ViewObjectArm In Arms
                vo.Render()
                'get the Traffic stream
                For Each stream As ViewObjectTrafficStream In vo.TrafficStreams
                    'refresh lanes
                    For Each lane As LaneDiagramObject In stream.lanes
                        lane.Render()
                    Next
                    stream.Render()
                    ' Lane lines are updated only after their stream has rendered in the same
                    ' iteration.
                    For Each lane As LaneDiagramObject In stream.lanes
                        lane.UpdateLine()
                    Next
                    For Each flare As TrafficStreamFlareView In stream.flares
                        flare.Render()
                    Next
                Next
            Next

            ' A separate loop, so each stream's overlays are drawn after every arm and stream in
            ' the network has rendered.
            For Each vo As ViewObjectArm In Arms
                For Each vots As ViewObjectTrafficStream In vo.TrafficStreams
                    vots.DrawOverlays()
                Next
            Next

            For Each vo As MatrixViewObject In AssignmentMatrices
                vo.Render()
            Next
            For Each vo As ViewObjectLocalMatrix In OdMatrices
                vo.Render()
            Next
            For Each vo As ViewObjectLink In Links
                vo.Render()
            Next

            For Each vo As ViewObjectLink In Links
                ' A stop line is drawn only when the link has one and has no major link.
                If vo.stopline IsNot Nothing And vo.MajorLink Is Nothing Then
                    vo.stopline.Render()
                End If
            Next

            _pedestrians.Render()
            For Each vo As ControllerStreamView In ControllerStreams
                vo.Render()
            Next
            For Each vo As PriorityTJunction In PriorityTJunctions
                vo.Render()
            Next
            For Each vo As PriorityRoundabout In PriorityRoundabouts
                vo.Render()
            Next
            For Each vo As PriorityCrossroad In PriorityCrossroads
                vo.Render()
            Next

            ' Signal states are updated after controllers and priority junctions have rendered.
            For Each vo As ViewObjectArm In Me.Arms
                For Each vots As ViewObjectTrafficStream In vo.TrafficStreams
                    vots.UpdateSignalState()
                Next
            Next

            'This next code does must be done after all flares in both links and streams
            'have been refreshed as the fixed absolute angles between adjacent
            'flares is measured relative to their absolute Angles
            For Each vo As ViewObjectLink In Links
                vo.DrawOverlays()
            Next

            ' Runs after link overlays, letting the pedestrian views use the refreshed objects.
            _pedestrians.AfterObjectRefresh()

            ' The scale is drawn only when the scale setting's Value is True.
            If CType(NetconData, TransytNetconView).GraphicsOptionsTransyt.ScaleSetting.Value = True Then
                Me.Scale.Render()
            End If

            For Each vo As DiagramRendering.ModelView In Models
                vo.Render()
            Next

        End Sub

        ''' <summary>
        ''' Rebuilds graphics for controllers, traffic nodes, links with their stop lines, and arms
        ''' with their lanes and streams, then pedestrians and models. Matrices and priority
        ''' junction views are not included in this pass.
        ''' </summary>
        Protected Overrides Sub UpdateOverlay()
            For Each vo As ControllerStreamView In ControllerStreams
                vo.ReconstructGraphics()
            Next
            For Each vo As TrafficNodeDisplay In TrafficNodes
                vo.ReconstructGraphics()
            Next
            For Each vo As ViewObjectLink In Links
                vo.ReconstructGraphics()
                ' Uses the same stop-line condition as DrawOverlay, so only the stop lines that
                ' are drawn get rebuilt.
                If vo.stopline IsNot Nothing And vo.MajorLink Is Nothing Then
                    vo.stopline.ReconstructGraphics()
                End If
            Next
            For Each vo As ViewObjectArm In Arms
                vo.ReconstructGraphics()
                For Each vots As ViewObjectTrafficStream In vo.TrafficStreams
                    ' Each stream's lanes are rebuilt before the stream itself.
                    For Each lane As LaneDiagramObject In vots.lanes
                        lane.ReconstructGraphics()
                    Next
                    vots.ReconstructGraphics()
                Next
            Next
            _pedestrians.ReconstructGraphics()
            ' Reads the same list that Models returns.
            For Each vo As DiagramRendering.ModelView In _models3D
                vo.ReconstructGraphics()
            Next
        End Sub
#End Region 'Methods

    End Class

End Namespace
