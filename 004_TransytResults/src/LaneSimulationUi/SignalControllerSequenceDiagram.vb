' Draws the stage sequence diagram for one signal controller from TRANSYT network data by filling
' in the hooks of the base stage sequence diagram. LoadElementsAndPhases collects the links,
' traffic streams and pedestrian crossings that belong to the controller plan's
' SignalControllerId, and returns their distinct phase names. BuildDiagramItems and
' DrawSignalElements then read those three shared lists, so both depend on LoadElementsAndPhases
' having run first. The geometry helpers turn network bend positions into SegmentBounds. The
' conflict helpers follow each give-way conflict to its controlling link or traffic stream and
' test that element's plan phases against the stage being drawn.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.IO
Imports Framework.DataFileNS
Imports TransytSignals.Model
Imports FrameworkGui.Controls.StageSequenceDiagram
Imports Framework.Utilities
Imports Framework.GenericClasses.Geometry

Namespace LaneSimulationUi
    Partial Friend Class SignalControllerSequenceDiagram
        Inherits FrameworkGui.Controls.StageSequenceDiagram.StageSequenceDiagram

        ''' <summary>
        ''' The elements under this controller, in the order the network lookups return them. They
        ''' are replaced with fresh lists on each LoadElementsAndPhases call and stay Nothing until
        ''' the first call, so the draw and build loops below need that call to have happened.
        ''' </summary>
        Private links As List(Of TRANSYTDataModel.TRANSYTData.Link)
        Private trafficStreams As List(Of TRANSYTDataModel.TRANSYTData.TrafficStream)
        Private pedestrianCrossings As List(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)

#Region " Construction and Disposal "

        '''<summary>
        ''' Initializes a new instance of the <see cref="SignalControllerSequenceDiagram"></see> 
        ''' control.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#End Region ' Construction and Disposal

#Region " Code to handle the DataFiles "
        ''' <summary>
        ''' Casts the base class's current data file to the TRANSYT type. DirectCast throws if some
        ''' other data file type is current, and gives Nothing if none is set.
        ''' </summary>
        Public ReadOnly Property dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
            Get
                Return DirectCast(Me.CurrentDataFile, TRANSYT.DataFileNS.DataFileTransyt)
            End Get
        End Property

        ''' <summary>
        ''' Treats the diagram as stopped whenever the TRANSYT animator is not active. It reads
        ''' through dataFileTransyt, so it needs a current data file.
        ''' </summary>
        Protected Overrides ReadOnly Property IsAnimatorStopped As Boolean
            Get
                Return Not Me.dataFileTransyt.AnimatorTRANSYT.Active
            End Get
        End Property

        Public Overrides Sub ApplyDataFile(ByVal dataFile As Framework.DataFileNS.DataFile)
            ' The base handling runs first and the display settings are set afterwards. Every
            ' newly applied data file therefore rereads the colours and arrow style from the
            ' global settings.
            MyBase.ApplyDataFile(dataFile)
            Me.PrimaryLinkColor = AppGlobals.GlobalSettings.DefaultColorOne.GetColor
            Me.SecondaryLinkColor = AppGlobals.GlobalSettings.DefaultColorThree.GetColor
            Me.ConnectorArrowType = AppGlobals.GlobalSettings.LinkArrowStyle
            Me.EmptySelectionMessage = "There is no Controller Stream selected."
        End Sub

#End Region

        ''' <summary>
        ''' Paints the elements in a fixed order: links, then traffic streams, then pedestrian
        ''' crossings. Anything drawn later lands on top where shapes overlap. stage can be Nothing;
        ''' DrawLinkData then draws minor shared links thin and reports no give-way conflict.
        ''' </summary>
        Protected Overrides Sub DrawSignalElements(ByVal _graphics As System.Drawing.Graphics, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D)

            For Each Link As TRANSYTDataModel.TRANSYTData.Link In Me.links
                DrawLinkData(_graphics, stage, Link, ptTopLeft, ptBottomRight)
            Next Link

            For Each TrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In Me.trafficStreams
                DrawTrafficStreamData(_graphics, stage, TrafficStream, ptTopLeft, ptBottomRight)
            Next TrafficStream

            For Each PedestrianLink As TRANSYTDataModel.TRANSYTData.PedestrianCrossing In Me.pedestrianCrossings
                DrawPedestrianLinkData(_graphics, stage, PedestrianLink, ptTopLeft, ptBottomRight)
            Next PedestrianLink

        End Sub

        ''' <summary>
        ''' Builds the bounds list from unit corners: (1,1,1) as top-left and (0,0,0) as
        ''' bottom-right, not the on-screen rectangle. Crossings come first and can add several
        ''' segments each, then links, then traffic streams. A downstream element reached from
        ''' several upstream elements has its first-bend bounds added once per connection, and
        ''' duplicates are not removed.
        ''' </summary>
        Protected Overrides Function BuildDiagramItems() As List(Of SegmentBounds)
            Dim list As New List(Of SegmentBounds)

            For Each PedestrianLink As TRANSYTDataModel.TRANSYTData.PedestrianCrossing In Me.pedestrianCrossings
                list.AddRange(Me.GetPedestrianCrossingBoundaries(PedestrianLink, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
            Next PedestrianLink

            For Each Link As TRANSYTDataModel.TRANSYTData.Link In Me.links
                list.Add(Me.GetLinkBoundaries(Link, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
                ' Each downstream connection adds the first-bend bounds of the element it leads
                ' into, not the connector path itself. Downstream objects that are neither a Link
                ' nor a TrafficStream add nothing.
                For Each LinkSource As Core.IConnectable In Link.Downstreams
                    ' When connectors are not depicted, only the element's own bounds are added
                    ' and every downstream connection is skipped.
                    If Me.ConnectorDepiction <> Framework.Utilities.App_Options.enumStageSequenceDepictionOfConnectors.None Then
                        If TypeOf LinkSource.Downstream Is TRANSYTDataModel.TRANSYTData.Link Then
                            Dim DownstreamLink As TRANSYTDataModel.TRANSYTData.Link = CType(LinkSource.Downstream, TRANSYTDataModel.TRANSYTData.Link)
                            list.Add(Me.GetLinkFirstBendBoundaries(DownstreamLink, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
                        ElseIf TypeOf LinkSource.Downstream Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
                            Dim DownstreamTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(LinkSource.Downstream, TRANSYTDataModel.TRANSYTData.TrafficStream)
                            list.Add(Me.GetTrafficStreamFirstBendBoundaries(DownstreamTrafficStream, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
                        End If
                    End If
                Next LinkSource
            Next Link

            For Each TrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In Me.trafficStreams
                ' Traffic streams follow the same pattern as links: their own end bounds, then,
                ' when connectors are shown, the first-bend bounds of each downstream Link or
                ' TrafficStream.
                list.Add(Me.GetTrafficStreamBoundaries(TrafficStream, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
                For Each TrafficStreamSource As Core.IConnectable In TrafficStream.Downstreams
                    If Me.ConnectorDepiction <> Framework.Utilities.App_Options.enumStageSequenceDepictionOfConnectors.None Then
                        If TypeOf TrafficStreamSource.Downstream Is TRANSYTDataModel.TRANSYTData.Link Then
                            Dim DownstreamLink As TRANSYTDataModel.TRANSYTData.Link = CType(TrafficStreamSource.Downstream, TRANSYTDataModel.TRANSYTData.Link)
                            list.Add(Me.GetLinkFirstBendBoundaries(DownstreamLink, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
                        ElseIf TypeOf TrafficStreamSource.Downstream Is TRANSYTDataModel.TRANSYTData.TrafficStream Then
                            Dim DownstreamTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(TrafficStreamSource.Downstream, TRANSYTDataModel.TRANSYTData.TrafficStream)
                            list.Add(Me.GetTrafficStreamFirstBendBoundaries(DownstreamTrafficStream, (New Vector3D(1, 1, 1)), (New Vector3D(0, 0, 0))))
                        End If

                    End If
                Next TrafficStreamSource
            Next TrafficStream

            Return list
        End Function

        Protected Overrides Sub HandleSelection(ByVal selection As String)

        End Sub

        Protected Overrides Sub ResetDiagram()

        End Sub

        Protected Overrides Function GetPhaseLabel(ByVal phase As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Fills the three element lists and returns each distinct primary phase value in
        ''' first-seen order, across links, then streams, then crossings. Example: links with phases
        ''' A, B, A and one stream with C give {A, B, C}. Phase2 values are not collected here,
        ''' although PhasesOnLink and the other lookups do use them.
        ''' </summary>
        Protected Overrides Function LoadElementsAndPhases() As List(Of String)
            Dim Stages As New List(Of String)

            Me.links = New List(Of TRANSYTDataModel.TRANSYTData.Link)
            ' Only elements tied to the current controller plan's SignalControllerId are loaded.
            ' Elements of other controllers never reach the draw or build steps.
            For Each Link As TRANSYTDataModel.TRANSYTData.Link In Me.dataFileTransyt.TransytData.Network.GetLinksFromControllerStreamID(Me.ControllerPlan.SignalControllerId)
                Me.links.Add(Link)
                Dim LinkPhase As String = Link.Signals.Phase.Value
                ' Contains keeps each phase name once, so an element sharing a phase with an
                ' earlier one adds nothing to the list.
                If Not Stages.Contains(LinkPhase) Then Stages.Add(LinkPhase)
            Next Link

            Me.trafficStreams = New List(Of TRANSYTDataModel.TRANSYTData.TrafficStream)
            For Each TrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream In Me.dataFileTransyt.TransytData.Network.GetTrafficStreams(Me.ControllerPlan.SignalControllerId)
                Me.trafficStreams.Add(TrafficStream)
                Dim LinkPhase As String = TrafficStream.Signals.Phase.Value
                If Not Stages.Contains(LinkPhase) Then Stages.Add(LinkPhase)
            Next TrafficStream

            Me.pedestrianCrossings = New List(Of TRANSYTDataModel.TRANSYTData.PedestrianCrossing)
            For Each PedestrianCrossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing In Me.dataFileTransyt.TransytData.Network.GetPedestrianCrossings(Me.ControllerPlan.SignalControllerId)
                Me.pedestrianCrossings.Add(PedestrianCrossing)
                Dim LinkPhase As String = PedestrianCrossing.Signals.Phase.Value
                If Not Stages.Contains(LinkPhase) Then Stages.Add(LinkPhase)
            Next PedestrianCrossing

            Return Stages

        End Function


#Region "Draw Transyt Elements"

#Region "Draw Entry Points for Dragging"

        Private Sub DrawLinkEntryPointsForDragging(ByVal _graphics As System.Drawing.Graphics, ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D)
            ' Uses the same quarter-length first-bend geometry that connectors attach to, so the
            ' indicator rectangles sit where a dragged connection would join the link.
            Dim linkBoundaries = Me.GetLinkFirstBendBoundaries(link, ptBottomRight, ptTopLeft)
            Me.DrawIndicatorRectangles(_graphics, linkBoundaries, ptTopLeft, ptBottomRight)
        End Sub

        Private Sub DrawTrafficStreamEntryPointsForDragging(ByVal _graphics As System.Drawing.Graphics, ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D)

            Dim TrafficStreamBoundaries = Me.GetTrafficStreamFirstBendBoundaries(stream, ptBottomRight, ptTopLeft)
            Me.DrawIndicatorRectangles(_graphics, TrafficStreamBoundaries, ptTopLeft, ptBottomRight)
        End Sub
#End Region

#Region "Method Drawing Links"
        Private Sub DrawLinkData(ByVal _graphics As System.Drawing.Graphics, ByVal stage As TransytSignals.Model.GuiResultantStage, ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D)
            ' Looks up the link's phases (primary, then Phase2 when enabled) that exist in the
            ' current plan. The label and the conflict colouring both work from this list.
            Dim linkPhases As ICollection(Of SignalModel.PlanPhase) = Me.PhasesOnLink(link)
            Dim linkBoundaries As SegmentBounds = Me.GetLinkBoundaries(link, ptBottomRight, ptTopLeft)

            ' "?" remains the label when none of the link's phases is found in the plan. Otherwise
            ' the loop clears it on the first phase and joins the ids with commas. Example: phases
            ' A and B give "A, B", and the label becomes "Link 12, A, B" for a link whose UniqueID
            ' is 12.
            Dim LinkPhase As String = "?"
            For j = 0 To linkPhases.Count - 1
                If j = 0 Then
                    LinkPhase = ""
                Else
                    LinkPhase += ", "
                End If
                ' ElementAtOrDefault is the LINQ extension, which is needed because an ICollection
                ' has no indexer.
                LinkPhase += linkPhases.ElementAtOrDefault(j).Id
            Next

            Dim LinkText As String = ""

            ' Minor shared links get a separate translatable format, so the "(Minor)" marker can
            ' be translated along with the rest of the label.
            If link.IsMinorShared.Value = True Then
                LinkText = String.Format(Localisation.Translator.Translate("Link {0} (Minor), {1}"), link.UniqueID.Value, LinkPhase)
            Else
                LinkText = String.Format(Localisation.Translator.Translate("Link {0}, {1}"), link.UniqueID.Value, LinkPhase)
            End If

            Dim HasLeftUserMovement = link.Netcon.LeftUserMovement.Value
            Dim HasAheadUserMovement = link.Netcon.AheadUserMovementShouldShow
            Dim HasRightUserMovement = link.Netcon.RightUserMovement.Value
            ' Lane numbers are taken into account for every traffic type except pedestrian.
            Dim ConsiderLaneNo = link.TrafficType.Value <> TransytResults.LinkTrafficTypeSetting.TrafficType.Pedestrian
            ' A minor shared link is drawn thin when minor links are set to hidden, or when there
            ' is no stage to draw against. A link that is not minor shared is never thin.
            Dim DrawAsThin = link.IsMinorShared.Value And (Me.MinorLinksDisplay = Framework.Utilities.App_Options.enumStageSequenceMinorLinks.Hidden Or stage Is Nothing)

            ' A single flag covers the whole link. The dictionary below gives each downstream
            ' connection the same value, so all connectors leaving a conflicting link are marked
            ' alike.
            Dim isLinkPartOfGiveWayConflict = Me.DoesLinkHaveConflict(link, stage)

            Dim linkSourceHaveConflict As New Dictionary(Of Core.IConnectable, Boolean)
            For Each ls As Core.IConnectable In link.Downstreams
                ' Dictionary.Add throws on a duplicate key, so each connection object may appear
                ' in link.Downstreams only once.
                linkSourceHaveConflict.Add(ls, isLinkPartOfGiveWayConflict)
            Next


            ' The link's own Downstreams are passed together with the per-connection conflict
            ' flags, so the base draws the link's connectors in the same call.
            Me.DrawLink(_graphics, stage, linkPhases, isLinkPartOfGiveWayConflict, linkBoundaries, ptTopLeft, ptBottomRight, LinkText, HasLeftUserMovement, HasAheadUserMovement, HasRightUserMovement, False, False, True, ConsiderLaneNo, DrawAsThin, link.UniqueID.Value, True, link.Downstreams, linkSourceHaveConflict, "")
        End Sub

        ''' <summary>
        ''' The result is False when there is no stage or the link is not give-way. Otherwise each
        ''' conflict is resolved to its controlling element through the network lookup on
        ''' link.Parent.Parent. Only controlling elements that are signal controlled count. The
        ''' first one whose plan phases conflict with the stage returns True. A controlling element
        ''' that cannot be found is skipped rather than treated as an error.
        ''' </summary>
        Private Function DoesLinkHaveConflict(ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal stage As TransytSignals.Model.GuiResultantStage) As Boolean
            If stage Is Nothing Then Return False
            If link.IsGiveWay.Value = True Then

                For Each GiveWayDataConflict As TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict In link.GiveWayData.Conflicts
                    Select Case GiveWayDataConflict.ControllingType.Value
                        ' Link and LinkShare conflicts both name their controlling link through
                        ' ControllingLink, so they share one lookup.
                        Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                            Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link = link.Parent.Parent.FindLink(GiveWayDataConflict.ControllingLink.Value)
                            If Not controllingLink Is Nothing AndAlso controllingLink.IsSignalControlled.Value = True Then
                                If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnLink(controllingLink)) = True Then Return True
                            End If
                        Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                            Dim controllingTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = link.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(GiveWayDataConflict.ControllingTrafficStream.Value))
                            If Not controllingTrafficStream Is Nothing AndAlso controllingTrafficStream.IsSignalControlled.Value = True Then
                                If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnTrafficStream(controllingTrafficStream)) = True Then Return True
                            End If
                        ' A movement-level control is checked against the stream the movement
                        ' comes from (ControllingFromTrafficStream), using that whole stream's
                        ' phases.
                        Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                            Dim controllingTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = link.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(GiveWayDataConflict.ControllingFromTrafficStream.Value))
                            If Not controllingTrafficStream Is Nothing AndAlso controllingTrafficStream.IsSignalControlled.Value = True Then
                                If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnTrafficStream(controllingTrafficStream)) = True Then Return True
                            End If
                        Case Else
                            ' Any controlling kind not handled above is an error here and stops
                            ' the check with an exception, instead of being taken as no conflict.
                            Throw New Exception("Unknown Item")
                    End Select
                Next
            End If

            Return False

        End Function
#End Region

#Region "Method Drawing Traffic Streams"
        ''' <summary>
        ''' Works like DoesLinkHaveConflict, but the conflicts are stored either per movement or for
        ''' all traffic, chosen by OpposedTraffic. The network is reached four Parent levels up from
        ''' the stream. When targetStream is given, only movements whose destination matches its
        ''' DisplayID are examined. If nothing returns True, the function reaches its end, and
        ''' Visual Basic then returns the Boolean default, False.
        ''' </summary>
        Private Overloads Function DoesTrafficStreamHaveConflict(ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal stage As TransytSignals.Model.GuiResultantStage, Optional ByVal targetStream As TRANSYTDataModel.TRANSYTData.TrafficStream = Nothing) As Boolean
            If stage Is Nothing Then Return False
            If stream.IsGiveWay.Value = True Then
                Select Case stream.GiveWayData.OpposedTraffic.Value
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement
                        For Each movement As TRANSYTDataModel.TRANSYTData.Movement In stream.GiveWayData.Movements
                            ' The match is a string comparison between the target's DisplayID text
                            ' and the movement's DestinationTrafficStream value. With no target,
                            ' every movement is examined.
                            If Not targetStream Is Nothing AndAlso targetStream.DisplayID.ToString <> movement.DestinationTrafficStream.Value Then Continue For


                            For Each MovementConflict As TRANSYTDataModel.TRANSYTData.MovementConflict In movement.Conflicts
                                Select Case MovementConflict.ControllingType.Value
                                    Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                                        Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link = stream.Parent.Parent.Parent.Parent.FindLink(MovementConflict.ControllingLink.Value)
                                        If Not controllingLink Is Nothing AndAlso controllingLink.IsSignalControlled.Value = True Then
                                            If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnLink(controllingLink)) = True Then Return True
                                        End If
                                    Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                                        Dim controllingTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = stream.Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(MovementConflict.ControllingTrafficStream.Value))
                                        If Not controllingTrafficStream Is Nothing AndAlso controllingTrafficStream.IsSignalControlled.Value = True Then
                                            If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnTrafficStream(controllingTrafficStream)) = True Then Return True
                                        End If
                                    Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                                        Dim controllingTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = stream.Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(MovementConflict.ControllingFromTrafficStream.Value))
                                        If Not controllingTrafficStream Is Nothing AndAlso controllingTrafficStream.IsSignalControlled.Value = True Then
                                            If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnTrafficStream(controllingTrafficStream)) = True Then Return True
                                        End If
                                    Case Else
                                        Throw New Exception("Unknown Item")
                                End Select
                            Next
                        Next
                    ' In all-traffic mode one shared conflict list applies whatever the
                    ' destination, so targetStream has no effect on this branch.
                    Case TRANSYTDataModel.TRANSYTData.MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                        For Each AllMovementsConflict As TRANSYTDataModel.TRANSYTData.AllMovementsConflict In stream.GiveWayData.AllMovements.Conflicts
                            Select Case AllMovementsConflict.ControllingType.Value
                                Case TransytResults.ControllingTypeNode.ControllingKind.Link, TransytResults.ControllingTypeNode.ControllingKind.LinkShare
                                    Dim controllingLink As TRANSYTDataModel.TRANSYTData.Link = stream.Parent.Parent.Parent.Parent.FindLink(AllMovementsConflict.ControllingLink.Value)
                                    If Not controllingLink Is Nothing AndAlso controllingLink.IsSignalControlled.Value = True Then
                                        If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnLink(controllingLink)) = True Then Return True
                                    End If
                                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStream
                                    Dim controllingTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = stream.Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(AllMovementsConflict.ControllingTrafficStream.Value))
                                    If Not controllingTrafficStream Is Nothing AndAlso controllingTrafficStream.IsSignalControlled.Value = True Then
                                        If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnTrafficStream(controllingTrafficStream)) = True Then Return True
                                    End If
                                Case TransytResults.ControllingTypeNode.ControllingKind.TrafficStreamMovement
                                    Dim controllingTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = stream.Parent.Parent.Parent.Parent.FindTrafficStream(New App.TransytHelpers.ArmTrafficStreamId(AllMovementsConflict.ControllingFromTrafficStream.Value))
                                    If Not controllingTrafficStream Is Nothing AndAlso controllingTrafficStream.IsSignalControlled.Value = True Then
                                        If Me.DoControllingSignalsHaveConflict(stage, Me.PhasesOnTrafficStream(controllingTrafficStream)) = True Then Return True
                                    End If
                                Case Else
                                    Throw New Exception("Unknown Item")
                            End Select
                        Next
                End Select
            End If
        End Function

#End Region

#Region "Pedestrian Links"
        ''' <summary>
        ''' Returns one curved segment for each bend after the first, so three bends give two
        ''' segments. The first bend only sets the start point: it is moved 10 units along the
        ''' crossing toward the second bend, which needs at least two bends to exist. Each later
        ''' segment runs from the previous end to the current bend. The last bend is pulled 10 units
        ''' back toward the previous point. Example: bends at (0,0,0) and (100,0,0) give one segment
        ''' from (10,0,0) to (90,0,0).
        ''' </summary>
        Private Overloads Function GetPedestrianCrossingBoundaries(ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As List(Of SegmentBounds)
            Dim retval As New List(Of SegmentBounds)
            Dim pointInBoundaries As Framework.GenericClasses.Geometry.Vector3D = Nothing
            For Each bend As TRANSYTDataModel.TRANSYTData.PedestrianCrossingNetconBendsBend In crossing.Netcon.Bends.Bends
                If pointInBoundaries Is Nothing Then
                    Dim oldDirection As Vector3D = bend.Position.Value - crossing.Netcon.Bends.Bends.Item(1).Position.Value
                    oldDirection = oldDirection.Normalized()
                    pointInBoundaries = bend.Position.Value - oldDirection * 10


                Else
                    Dim unitVector As Vector3D = (bend.Position.Value - pointInBoundaries).Normalized()
                    Dim bendBoundaryPoint As New Vector3D(bend.Position.Value)
                    ' Is compares references, so only the actual last bend object is pulled back,
                    ' even when another bend has the same position.
                    If bend Is crossing.Netcon.Bends.Bends.Last() Then bendBoundaryPoint = bendBoundaryPoint - unitVector * 10

                    ' The control point is the segment midpoint pushed sideways by the cross
                    ' product with (0,0,7). This bows the curve off the straight line between the
                    ' two ends.
                    Dim controlPoint As Vector3D = (bendBoundaryPoint + pointInBoundaries) / 2 + unitVector.Cross(New Vector3D(0, 0, 7))

                    ' The end point is passed twice: once as the segment end and once in the last
                    ' position.
                    retval.Add(New SegmentBounds(pointInBoundaries, bendBoundaryPoint, controlPoint, bendBoundaryPoint, ptTopLeft, ptBottomRight))

                    ' The next segment starts where this one ended, including the pulled-back end,
                    ' so the segments form one unbroken chain.
                    pointInBoundaries = bendBoundaryPoint
                End If

            Next
            Return retval
        End Function


#End Region

#Region " Drawing Links "


        ''' <summary>
        ''' Builds the stop-end bounds of a link from its last two bends. The direction points from
        ''' the last bend back upstream, and three points are laid along it at
        ''' DoubleMovementBarLength, DoubleLaneOffset and DoubleLanetypeMinSize from the end.
        ''' Example: last bend (100,0,0), previous bend (0,0,0) and a bar length of 20 give a second
        ''' point of (80,0,0). The link needs at least two bends, or the Count - 2 index fails.
        ''' </summary>
        Private Function GetLinkBoundaries(ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As SegmentBounds
            Dim endPointInBoundaries As Framework.GenericClasses.Geometry.Vector3D = link.Netcon.Bends.Bends.Item(link.Netcon.Bends.Bends.Count - 1).Position.Value

            Dim oldDirection As Vector3D = link.Netcon.Bends.Bends.Item(link.Netcon.Bends.Bends.Count - 2).Position.Value - endPointInBoundaries
            oldDirection = oldDirection.Normalized()
            Dim pointInBoundaries = endPointInBoundaries + oldDirection * Me.DoubleMovementBarLength

            Dim controlPoint As Vector3D = endPointInBoundaries + oldDirection * Me.DoubleLaneOffset
            Dim barrierPoint As Vector3D = endPointInBoundaries + oldDirection * Me.DoubleLanetypeMinSize

            Dim linkLastBendBounds As SegmentBounds = New SegmentBounds(endPointInBoundaries, pointInBoundaries, controlPoint, barrierPoint, ptTopLeft, ptBottomRight)
            Return linkLastBendBounds

        End Function

        ''' <summary>
        ''' Uses the bends of stream.Parent.Parent, because the stream has no bends of its own. The
        ''' end of that line is shifted sideways by the stream's offset width, computed with the 0.5
        ''' factor. The points then follow the same order and distances as GetLinkBoundaries,
        ''' starting 10 units upstream of the shifted end.
        ''' </summary>
        Private Function GetTrafficStreamBoundaries(ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As SegmentBounds
            Dim point2 As Framework.GenericClasses.Geometry.Vector3D = stream.Parent.Parent.Netcon.Bends.Bends.Item(stream.Parent.Parent.Netcon.Bends.Bends.Count - 1).Position.Value
            Dim point1 As Framework.GenericClasses.Geometry.Vector3D = stream.Parent.Parent.Netcon.Bends.Bends.Item(stream.Parent.Parent.Netcon.Bends.Bends.Count - 2).Position.Value
            Dim direction As Framework.GenericClasses.Geometry.Vector3D = point2 - point1
            Dim unitVector As Framework.GenericClasses.Geometry.Vector3D = direction.Normalized()
            Dim c As Framework.GenericClasses.Geometry.Vector3D = unitVector.Cross(New Vector3D(0, 0, 1))

            Dim w As Double = TRANSYTDataModel.Utilities.TrafficstreamGeometry.ComputeOffsetWidth(Me.dataFileTransyt.TransytData, stream, 0.5)
            Dim pointAlongCentreLine As Framework.GenericClasses.Geometry.Vector3D = point2 + c * w
            ' Both points are shifted by the same c * w, so this is simply the unit direction from
            ' the last bend back toward the one before it, that is, upstream along the parent
            ' line.
            Dim unitBoundaryAcross As Framework.GenericClasses.Geometry.Vector3D = (point1 + c * w - pointAlongCentreLine).Normalized()
            pointAlongCentreLine = pointAlongCentreLine + unitBoundaryAcross * 10

            Dim controlPoint As Vector3D = pointAlongCentreLine + unitBoundaryAcross * Me.DoubleMovementBarLength
            Dim oldDirection As Framework.GenericClasses.Geometry.Vector3D = pointAlongCentreLine + unitBoundaryAcross * Me.DoubleLaneOffset
            Dim startBoundaryCentre As Framework.GenericClasses.Geometry.Vector3D = pointAlongCentreLine + unitBoundaryAcross * Me.DoubleLanetypeMinSize
            Dim trafficStreamFirstBendBounds As SegmentBounds = New SegmentBounds(pointAlongCentreLine, controlPoint, oldDirection, startBoundaryCentre, ptTopLeft, ptBottomRight)
            Return trafficStreamFirstBendBounds
        End Function


        ''' <summary>
        ''' Mirrors GetLinkBoundaries at the upstream end of the link, pointing downstream from the
        ''' first bend, with every distance scaled to a quarter. Example: a bar length of 20 puts
        ''' the second point 5 units in from the first bend. Connectors and drag indicators attach
        ''' to these bounds.
        ''' </summary>
        Private Function GetLinkFirstBendBoundaries(ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As SegmentBounds
            Dim startBoundaryCentre As Framework.GenericClasses.Geometry.Vector3D = link.Netcon.Bends.Bends.Item(0).Position.Value
            Dim oldDirection As Framework.GenericClasses.Geometry.Vector3D = (link.Netcon.Bends.Bends.Item(1).Position.Value - startBoundaryCentre).Normalized()
            Dim controlPoint = startBoundaryCentre + oldDirection * Me.DoubleMovementBarLength * 0.25
            Dim oldDirection2 = startBoundaryCentre + oldDirection * Me.DoubleLaneOffset * 0.25
            Dim pointAlongCentreLine = startBoundaryCentre + oldDirection * Me.DoubleLanetypeMinSize * 0.25
            Dim linkFirstBendBounds As SegmentBounds = New SegmentBounds(startBoundaryCentre, controlPoint, oldDirection2, pointAlongCentreLine, ptTopLeft, ptBottomRight)
            Return linkFirstBendBounds
        End Function

        ''' <summary>
        ''' Shifts the parent line's first bend sideways by the stream's offset width. It then
        ''' places a single point a quarter of DoubleLanetypeMinSize downstream, and uses that point
        ''' for all three remaining positions of the bounds.
        ''' </summary>
        Private Function GetTrafficStreamFirstBendBoundaries(ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As SegmentBounds
            Dim startBoundaryCentre As Framework.GenericClasses.Geometry.Vector3D = stream.Parent.Parent.Netcon.Bends.Bends.Item(0).Position.Value
            Dim direction1 As Framework.GenericClasses.Geometry.Vector3D = stream.Parent.Parent.Netcon.Bends.Bends.Item(1).Position.Value
            Dim direction As Framework.GenericClasses.Geometry.Vector3D = (direction1 - startBoundaryCentre).Normalized()
            Dim c As Framework.GenericClasses.Geometry.Vector3D = direction.Cross(New Vector3D(0, 0, 1))

            Dim w As Double = TRANSYTDataModel.Utilities.TrafficstreamGeometry.ComputeOffsetWidth(Me.dataFileTransyt.TransytData, stream, 0.5)
            Dim pointAlongCentreLine As Framework.GenericClasses.Geometry.Vector3D = startBoundaryCentre + c * w
            Dim pointOfStartOfBarrier As Framework.GenericClasses.Geometry.Vector3D = pointAlongCentreLine + direction * Me.DoubleLanetypeMinSize * 0.25

            Dim trafficStreamFirstBendBounds As SegmentBounds = New SegmentBounds(pointAlongCentreLine, pointOfStartOfBarrier, pointOfStartOfBarrier, pointOfStartOfBarrier, ptTopLeft, ptBottomRight)
            Return trafficStreamFirstBendBounds
        End Function

#End Region

        ''' <summary>
        ''' A connector's geometry is the first-bend bounds of the element it leads into. A
        ''' downstream object that is neither a Link nor a TrafficStream gives Nothing.
        ''' </summary>
        Protected Overrides Function CreateConnectorGeometry(ByVal LinkSource As Core.IConnectable, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As SegmentBounds

            Dim LinkSourceLinkBoundaries As SegmentBounds = Nothing

            If TypeOf LinkSource.Downstream Is TRANSYTDataModel.TRANSYTData.Link Then

                Dim downLink As TRANSYTDataModel.TRANSYTData.Link = CType(LinkSource.Downstream, TRANSYTDataModel.TRANSYTData.Link)

                LinkSourceLinkBoundaries = Me.GetLinkFirstBendBoundaries(downLink, ptTopLeft, ptBottomRight)

            ElseIf TypeOf LinkSource.Downstream Is TRANSYTDataModel.TRANSYTData.TrafficStream Then

                Dim downstreamTrafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = CType(LinkSource.Downstream, TRANSYTDataModel.TRANSYTData.TrafficStream)
                LinkSourceLinkBoundaries = Me.GetTrafficStreamFirstBendBoundaries(downstreamTrafficStream, ptTopLeft, ptBottomRight)
            End If

            Return LinkSourceLinkBoundaries
        End Function

        Protected Overrides Function BuildSourceGeometry(ByVal Source As Core.IConnectable, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As List(Of SegmentBounds)

            Dim t As Type = Source.GetType()
            ' Compares exact runtime types, so a subclass of either source type does not match and
            ' falls through to the exception.
            If t = GetType(TRANSYTDataModel.TRANSYTData.LinkSourcesSource) Then
                Return Me.GetLinkLinkSourceBoundaries(CType(Source, TRANSYTDataModel.TRANSYTData.LinkSourcesSource), ptTopLeft, ptBottomRight)
            ElseIf t = GetType(TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource) Then
                Return Me.GetTrafficStreamSourceBoundaries(CType(Source, TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource), ptTopLeft, ptBottomRight)
            Else
                Throw New Exception("Argh")
            End If

        End Function

#Region " Draw Links "
        ''' <summary>
        ''' Produces one straight segment for each consecutive pair of bends, ending at the later
        ''' bend, so fewer than two bends give an empty list. The start point depends on the
        ''' endpoint types. When the upstream and downstream objects differ in type, the start is
        ''' the previous bend shifted by one unit across the segment. When they match, the start is
        ''' the unshifted previous bend.
        ''' </summary>
        Private Function GetLinkLinkSourceBoundaries(ByVal linkSource As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As List(Of SegmentBounds)

            Dim retval As New List(Of SegmentBounds)

            Dim pointOnOutsideOfBoundaries As Framework.GenericClasses.Geometry.Vector3D = Nothing
            For Each bend As TRANSYTDataModel.TRANSYTData.LinkSourcesSourceNetconBendsBend In linkSource.Netcon.Bends.Bends
                If Not pointOnOutsideOfBoundaries Is Nothing Then

                    Dim pointOnInsideOfBoundaries As Framework.GenericClasses.Geometry.Vector3D = pointOnOutsideOfBoundaries
                    Dim pointOnOutsideOfBoundaries2 As Framework.GenericClasses.Geometry.Vector3D = bend.Position.Value
                    Dim unitBoundaryAcross As Framework.GenericClasses.Geometry.Vector3D = (pointOnOutsideOfBoundaries2 - pointOnInsideOfBoundaries).Normalized().Cross(New Vector3D(0, 0, 1))

                    Dim nextPointInsideBoundaries As Framework.GenericClasses.Geometry.Vector3D = pointOnInsideOfBoundaries + unitBoundaryAcross
                    Dim nextPointOutsideBoundaries As Framework.GenericClasses.Geometry.Vector3D = pointOnOutsideOfBoundaries2 + unitBoundaryAcross
                    ' The comparison is on runtime types, so a link-to-link source takes the
                    ' unshifted branch and a link-to-stream source takes the shifted one.
                    If linkSource.UpstreamObj.GetType() <> linkSource.DownstreamObj.GetType() Then
                        retval.Add(New SegmentBounds(nextPointInsideBoundaries, bend.Position.Value, bend.Position.Value, bend.Position.Value, ptTopLeft, ptBottomRight))
                    Else
                        retval.Add(New SegmentBounds(pointOnInsideOfBoundaries, bend.Position.Value, bend.Position.Value, bend.Position.Value, ptTopLeft, ptBottomRight))
                    End If

                End If
                ' Every bend, including the first, becomes the start of the next segment. The
                ' first bend therefore only seeds the loop.
                pointOnOutsideOfBoundaries = bend.Position.Value
            Next bend

            Return retval
        End Function
#End Region

#Region " Draw TrafficStreamSources"
        ''' <summary>
        ''' Follows the same pair-of-bends walk as GetLinkLinkSourceBoundaries, but the branches are
        ''' reversed. Matching endpoint types use the shifted start and a shifted final point.
        ''' Differing types start at the unshifted previous bend.
        ''' </summary>
        Private Function GetTrafficStreamSourceBoundaries(ByVal streamSource As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource, ByVal ptTopLeft As Framework.GenericClasses.Geometry.Vector3D, ByVal ptBottomRight As Framework.GenericClasses.Geometry.Vector3D) As List(Of SegmentBounds)

            Dim retval As New List(Of SegmentBounds)

            Dim pointOnOutsideOfBoundaries As Framework.GenericClasses.Geometry.Vector3D = Nothing
            For Each bend As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSourceNetconBendsBend In streamSource.Netcon.Bends.Bends
                If Not pointOnOutsideOfBoundaries Is Nothing Then

                    Dim pointOnInsideOfBoundaries As Framework.GenericClasses.Geometry.Vector3D = pointOnOutsideOfBoundaries
                    Dim pointOnOutsideOfBoundaries2 As Framework.GenericClasses.Geometry.Vector3D = bend.Position.Value
                    Dim lineUnitAcrossDirection As Framework.GenericClasses.Geometry.Vector3D = (pointOnOutsideOfBoundaries2 - pointOnInsideOfBoundaries).Normalized().Cross(New Vector3D(0, 0, 0))

                    Dim nextPointInsideBoundaries As Framework.GenericClasses.Geometry.Vector3D = pointOnInsideOfBoundaries + lineUnitAcrossDirection
                    Dim nextPointOutsideBoundaries As Framework.GenericClasses.Geometry.Vector3D = pointOnOutsideOfBoundaries2 + lineUnitAcrossDirection

                    If streamSource.UpstreamObj.GetType() = streamSource.DownstreamObj.GetType() Then
                        retval.Add(New SegmentBounds(nextPointInsideBoundaries, bend.Position.Value, bend.Position.Value, nextPointOutsideBoundaries, ptTopLeft, ptBottomRight))

                    Else
                        retval.Add(New SegmentBounds(pointOnOutsideOfBoundaries, bend.Position.Value, bend.Position.Value, bend.Position.Value + lineUnitAcrossDirection, ptTopLeft, ptBottomRight))
                    End If

                End If
                pointOnOutsideOfBoundaries = bend.Position.Value
            Next bend

            Return retval
        End Function

#End Region

#End Region

#Region "Phase Lookup Methods"
        ''' <summary>
        ''' Returns up to two plan phases for the link: the primary phase first, then Phase2 when it
        ''' is enabled. A phase name the current plan does not contain is skipped, so the list can
        ''' be empty. If Phase2 names the same phase as Phase, that phase appears twice.
        ''' </summary>
        Private Function PhasesOnLink(ByVal link As TRANSYTDataModel.TRANSYTData.Link) As List(Of SignalModel.PlanPhase)
            Dim ints As New List(Of SignalModel.PlanPhase)

            If Me.ControllerPlan.Phases.ContainsKey(link.Signals.Phase.Value) Then ints.Add(Me.ControllerPlan.Phases.Item(link.Signals.Phase.Value))
            If link.Signals.Phase2Enabled.Value = True AndAlso Me.ControllerPlan.Phases.ContainsKey(link.Signals.Phase2.Value) Then ints.Add(Me.ControllerPlan.Phases.Item(link.Signals.Phase2.Value))
            Return ints
        End Function


        ''' <summary>
        ''' Uses the same primary-then-Phase2 lookup as PhasesOnLink, but reads the traffic stream's
        ''' signals. The give-way checks use it to get a controlling stream's phases.
        ''' </summary>
        Private Function PhasesOnTrafficStream(ByVal stream As TRANSYTDataModel.TRANSYTData.TrafficStream) As List(Of SignalModel.PlanPhase)
            Dim ints As New List(Of SignalModel.PlanPhase)

            If Me.ControllerPlan.Phases.ContainsKey(stream.Signals.Phase.Value) Then ints.Add(Me.ControllerPlan.Phases.Item(stream.Signals.Phase.Value))
            If stream.Signals.Phase2Enabled.Value = True AndAlso Me.ControllerPlan.Phases.ContainsKey(stream.Signals.Phase2.Value) Then ints.Add(Me.ControllerPlan.Phases.Item(stream.Signals.Phase2.Value))
            Return ints
        End Function

        ''' <summary>
        ''' Uses the same primary-then-Phase2 lookup, applied to a pedestrian crossing's signals.
        ''' </summary>
        Private Function PhasesOnPedestrianLink(ByVal crossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing) As List(Of SignalModel.PlanPhase)
            Dim ints As New List(Of SignalModel.PlanPhase)

            If Me.ControllerPlan.Phases.ContainsKey(crossing.Signals.Phase.Value) Then ints.Add(Me.ControllerPlan.Phases.Item(crossing.Signals.Phase.Value))
            If crossing.Signals.Phase2Enabled.Value = True AndAlso Me.ControllerPlan.Phases.ContainsKey(crossing.Signals.Phase2.Value) Then ints.Add(Me.ControllerPlan.Phases.Item(crossing.Signals.Phase2.Value))
            Return ints
        End Function

#End Region

    End Class

End Namespace
