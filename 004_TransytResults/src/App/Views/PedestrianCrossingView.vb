' Draws and edits one pedestrian crossing on the network diagram. A BendingLine is built from the
' crossing's diagram line, and its bend and segment events are handled here to draw the crossing
' body, end markers, signal colours, queues, length bars and labels, and to fill context menus.
' ResolveReferences must run stage 1 first, so the traffic node and controller stream are looked
' up by ID in the parent world; until then the signal cone and labels are skipped. DrawOverlay
' samples the two exit links into ctrlUntil and ctrlAfter, which DrawCellOverlays later reads.
' Queue overlays read modelled results for the current time segment and animation step through
' GetQueueRange. The phase menu handlers write back to the crossing's signal data and then raise a
' refresh.
Imports Framework.GenericClasses.Geometry
Imports DiagramRendering
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports ArrowStyling
Imports App.Interaction
Imports DiagramNodes
Imports App.SignalDefaults
Imports ValidationResults
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports DataFileRules
Imports TRANSYTNetcon.Netcon
Imports DataEditorFields
Imports Localisation
Imports App.Utilities
Imports AuditTrail
Imports Utilities
Imports AppGlobals
Imports SignalModel
Imports ActiveDataNavigation
Imports LaneQueueModel
Imports App.NetworkSimulation
Imports App.Stopline.Timesteps
Imports App.Links
Imports LaneOccupancy
Imports App.DataLeafBinding

Namespace App.Views
''' <summary>
''' View of a logical pedestrian crossing on the network diagram
''' </summary>
''' <remarks></remarks>
Public Class PedestrianCrossingView
    Inherits ViewObjectBase

#Region "Fields and Properties"

    ''' <summary>
    ''' Owning collection, returned as Parent; it also gives the route to ParentWorld for ID lookups
    ''' and for the priority elements rebuilt after a bend drag.
    ''' </summary>
    Private _parentPedestrians As PedestrianCollection
    ''' <summary>
    ''' The same object the base receives as NetconData, kept with its TRANSYT type so graphics
    ''' options, the animator and results can be reached without casts.
    ''' </summary>
    Private _netconDataTransyt As TransytNetconView
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive this line's bend and segment
    ''' events; it is created in the constructor and disposed and cleared in ClearReferences.
    ''' </summary>
    Private WithEvents _line As BendingLine

    ''' <summary>
    ''' Set only by ResolveReferences at stage 1, and only when the crossing data names a traffic
    ''' node; disposed in ClearReferences.
    ''' </summary>
    Private _trafficNode As TrafficNodeDisplay
    ''' <summary>
    ''' Connectors keyed by string; the constructor creates it empty, and ResolveReferences,
    ''' DrawOverlay and ClearReferences walk its values.
    ''' </summary>
    Private _connectors As Dictionary(Of String, ViewObjectConnectedLink)
    ''' <summary>
    ''' Looked up by ID in ResolveReferences; while it is Nothing, DrawOverlay skips the cone and
    ''' DrawSignalLabel draws nothing at all.
    ''' </summary>
    Private _controllerStream As ControllerStreamView

    ''' <summary>
    ''' Running distance of the animated arrows along the crossing, advanced each DrawOverlay and
    ''' wrapped by Mod into the range from 0 up to the graphical length.
    ''' </summary>
    Private FlashTimeTotal As Double
    ''' <summary>
    ''' Flow samples of the exit links of side 2 (ctrlUntil) and side 1 (ctrlAfter), taken again on
    ''' every DrawOverlay; DrawCellOverlays draws nothing while either one is Nothing.
    ''' </summary>
    Private ctrlUntil As FlowSample
    Private ctrlAfter As FlowSample

    ''' <summary>
    ''' When set, UpdateOverlays feeds it the current modelled time, and DrawSignalLabel lets its
    ''' InQSIMMode and SignalsActualGreen flags decide the label colour last.
    ''' </summary>
    Private ctrlPedDft As LaneQueueTracker

    ''' <summary>
    ''' Written by CalculateOverlayOffsets on each 2D segment render; each one keeps its previous
    ''' value while its own overlay is switched off, and DrawCrossingLabels reads OffsetShadow.
    ''' </summary>
    Private OffsetCrossing As Double
    Private OffsetPavement As Double
    Private OffsetCentroid As Double
    Private OffsetShadow As Double

    ''' <summary>
    ''' Third item of the tuple from GetQueueRange: Queues when the range came from link queue
    ''' windows, Ctm when it came from the cell model's back of queue.
    ''' </summary>
    Public Enum QueueSource As Integer
        Queues = 0
        Ctm = 1
    End Enum

#End Region

#Region "Properties"
    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return _parentPedestrians
        End Get
    End Property

    Public ReadOnly Property ParentPedestrians() As PedestrianCollection
        Get
            Return _parentPedestrians
        End Get
    End Property

    Protected Overrides ReadOnly Property NetconData() As NetconDataBase
        Get
            Return _netconDataTransyt
        End Get
    End Property

    Protected ReadOnly Property NetconDataTransyt() As TransytNetconView
        Get
            Return _netconDataTransyt
        End Get
    End Property

    ''' <summary>
    ''' Casts the diagram object handed to the base constructor; most data lookups in this view go
    ''' through it and its XDataNodeItemPedestrianCrossing.
    ''' </summary>
    Public ReadOnly Property Crossing() As TransytDiagram.PedestrianCrossingView
        Get
            Return CType(_diagramObject, TransytDiagram.PedestrianCrossingView)
        End Get
    End Property

    ''' <summary>
    ''' Returns the dictionary's live Values collection, so callers see connectors added later.
    ''' </summary>
    Public ReadOnly Property Connectors() As ICollection(Of ViewObjectConnectedLink)
        Get
            Return _connectors.Values
        End Get
    End Property

    Public ReadOnly Property TrafficNode() As TrafficNodeDisplay
        Get
            Return _trafficNode
        End Get
    End Property

    Public ReadOnly Property ControllerStream() As ControllerStreamView
        Get
            Return _controllerStream
        End Get
    End Property

    Public ReadOnly Property Line() As BendingLine
        Get
            Return _line
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Initalisation"

    Public Sub New(ByVal netconDataIn As TransytNetconView, ByVal parentIn As PedestrianCollection, ByVal crossingIn As TransytDiagram.PedestrianCrossingView)
        ' The base keeps the netcon data and the crossing diagram object, which the Crossing
        ' property reads back.
        MyBase.New(netconDataIn, crossingIn)
        _parentPedestrians = parentIn
        _netconDataTransyt = netconDataIn
        ' The line wraps crossingIn.Line, so moving its bends edits the crossing's own line data;
        ' the connector dictionary starts empty here.
        _line = New BendingLine(netconDataIn, Me, crossingIn.Line)
        _connectors = New Dictionary(Of String, ViewObjectConnectedLink)
    End Sub

    Public Sub ResolveReferences(stage As Integer)
        ' Only stage 1 does any work; a call with any other stage number returns with nothing
        ' changed.
        If stage = 1 Then

            ''use the data file for this view(as traffic nodes moved outside of the time segment structure)
            If (Crossing.TrafficNode IsNot Nothing) Then
                ' The ID stored in the crossing data is resolved against the world's display
                ' objects, so this view holds the world's own traffic node rather than building
                ' one.
                _trafficNode = ParentPedestrians.ParentWorld.FindTrafficNode(Crossing.TrafficNode.ID)
            End If

            ''use the data file for this view(as controller streams moved outside of the time segment structure)
            If (Crossing.ControllerStream IsNot Nothing) Then
                ' When the data names no controller stream the field stays Nothing, which switches
                ' off the cone, the signal labels and the phase lists in the context menu.
                _controllerStream = ParentPedestrians.ParentWorld.FindControllerStream(Crossing.ControllerStream.ID)
            End If

            ' Runs after both lookups in the same stage, so each connector refreshes its upstream
            ' source once the node and stream fields are settled.
            For Each connector As ViewObjectConnectedLink In Connectors
                connector.UpdateUpstreamSource()
            Next

        End If
    End Sub

#End Region

#Region "Disposal"

    ''' <inheritdoc/>
    Protected Overrides Sub ClearReferences()
        ' The base is cleared first; then the line, each connector and the traffic node are
        ' disposed and their fields set to Nothing, while the controller stream field is left as
        ' it is.
        MyBase.ClearReferences()

        If (_line IsNot Nothing) Then
            _line.Dispose()
        End If
        _line = Nothing

        For Each connector As ViewObjectConnectedLink In _connectors.Values
            connector.Dispose()
        Next
        _connectors = Nothing

        If (_trafficNode IsNot Nothing) Then
            _trafficNode.Dispose()
        End If
        _trafficNode = Nothing

    End Sub

#End Region

#Region "Collision detection & Rectangular bounding box"

    ''' <inheritdoc/>
    Protected Overrides Sub UpdateCollisionBounds()
        ' Only the first point of the first segment and the last point of the last segment count,
        ' so for a start of (10, 5) and an end of (2, 8) the box runs from (2, 5) to (10, 8) with
        ' z at 0 and inner bends are not included.
        Dim startPos As Vector3D = Line.StartBend.EndSegment.VertexStart
        Dim endPos As Vector3D = Line.EndBend.StartSegment.VertexEnd

        Dim startX As Double = Math.Min(startPos.x, endPos.x)
        Dim endX As Double = Math.Max(startPos.x, endPos.x)
        Dim startY As Double = Math.Min(startPos.y, endPos.y)
        Dim endY As Double = Math.Max(startPos.y, endPos.y)

        Me.CollisionObject.SetBounds(New Vector3D(startX, startY, 0), New Vector3D(endX, endY, 0))

    End Sub

#End Region

#Region "Rendering"

    Protected Overrides Sub ComputeLayout()
    End Sub

    ''' <summary>
    ''' draws a small triangle icon representing the crossing's controller stream
    ''' </summary>
    ''' <param name="vertex">the position to draw the icon</param>
    ''' <param name="size">half the width of the triangle base</param>
    ''' <param name="color">colour with which to draw the icon</param>
    Private Sub RenderStageWarningFlash(vertex As Vector3D, size As Double, color As Colour)

        ' Standard alpha blending is set here, so the faint 0.1 alpha below shows the diagram
        ' underneath the cone.
        OpenGL.GL.GLBlendFunc(OpenGL.GL.gl_SRC_ALPHA, OpenGL.GL.gl_ONE_MINUS_SRC_ALPHA)

        ' State 1 lightens the colour by blending it with white, the same rule the other draw
        ' methods in this view apply.
        If Me.HasState(1, Nothing) Then
            color = color.BlendWithWhite()
        End If

        Dim point As Vector3D = Line.EndBend.Bend.Position.Value

        ' The apex of the cone is the midpoint of the segment returned by GetSegmentAtLength(0.5),
        ' taken with an exact offset of 0.5 along it.
        Dim centre As Vector3D = Line.GetSegmentAtLength(0.5).GetPointAtOffset(0.5, PositionMode.Exact).Position

        ' The base is square to the line from the controller stream to the centre: for a vertex at
        ' (0,0,0), a centre at (10,0,0) and size 2, the perpendicular is (0,-1,0), giving base
        ' corners (0,2,0) and (0,-2,0) with the apex at (10,0,0).
        Dim vectorPerpendicular As Vector3D = (centre - vertex).Normalized().Cross(New Vector3D(0, 0, 1)).Normalized()
        Dim point1 As Vector3D = vertex - vectorPerpendicular * size
        Dim point2 As Vector3D = vertex + vectorPerpendicular * size
        Dim point3 As Vector3D = centre

        color.ApplyGlColorWithAlpha(0.1)

        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
        OpenGL.GL.GLVertex3d(point1.x, point1.y, point1.z)
        OpenGL.GL.GLVertex3d(point2.x, point2.y, point2.z)
        color.ApplyGlColorWithAlpha(0.1)

        OpenGL.GL.GLVertex3d(point3.x, point3.y, point3.z)
        OpenGL.GL.GLEnd()
    End Sub

    Protected Overrides Sub DrawDisplayList2D()
        ' The 2D display list holds just the bending line's own rendering; the overlays below are
        ' drawn separately.
        _line.Render()
    End Sub

    Protected Overrides Sub DrawOverlay()
        If ControllerStream IsNot Nothing Then
            ' And binds tighter than Or here, so the cone shows when the cones option is on, or
            ' when the stream is hit-selected while the signal boxes option is off.
            If NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsCones.Value Or ControllerStream.HitSelected And (Not NetconDataTransyt.GraphicsOptionsTransyt.NodeSignalsBoxes.Value) Then
                Me.RenderStageWarningFlash(Crossing.ControllerStream.Position.Value, NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value, NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSignalsConeColour.Value)
            End If
        End If

        ' Side 2's exit link feeds ctrlUntil and side 1's feeds ctrlAfter; DrawCellOverlays draws
        ' them with opposite direction flags.
        Me.ctrlUntil = LinkFlowSampler.SampleLinkFromDataLink(NetconDataTransyt, Crossing.XDataNodeItemPedestrianCrossing.Sides(1).ExitLink)
        Me.ctrlAfter = LinkFlowSampler.SampleLinkFromDataLink(NetconDataTransyt, Crossing.XDataNodeItemPedestrianCrossing.Sides(0).ExitLink)

        For Each connector As ViewObjectConnectedLink In _connectors.Values
            connector.Render()
        Next

        ' Only in the Option2 link display mode does the end status drive state 4: red clears it
        ' and any other status sets it; in other modes state 4 keeps whatever it already holds.
        If (NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option2) Then
            If Crossing.GetEndStatus() = Status.Red Then
                Me.ClearState(4)
            Else
                Me.SetState(4, False, 0)
            End If
        End If

        _line.Render2D()

        ''add an animated arrow graphic to the logical link
        If HasState(4, Nothing) Then
            ' For a graphical length of 100, a total of 95 and a heartbeat delta of 0.2, the total
            ' becomes 96 and flashPosition 0.96, so the three arrows sit at 0.96, 0.29 and 0.62
            ' along the line.
            Dim s As Double = Crossing.Line.GraphicalLength
            FlashTimeTotal = FlashTimeTotal + NetconData.DataFile.Animator.HeartbeatTimeDelta * 5
            FlashTimeTotal = FlashTimeTotal Mod s
            Dim flashPosition As Double = FlashTimeTotal / s
            ' With a zero length both Mod and the division give NaN, so the total and position are
            ' reset to 0 after the arithmetic to keep the arrows at the start and the next frame
            ' usable.
            If s = 0 Then
                FlashTimeTotal = 0
                flashPosition = 0
            End If
            ' The 3.33 and 6.66 shifts reduce under Mod 1 to about a third and two thirds, spacing
            ' the three arrows evenly along the line.
            ArrowRenderer.DrawArrow(flashPosition Mod 1, _line, NetconDataTransyt.Templates)
            ArrowRenderer.DrawArrow((flashPosition + 3.33) Mod 1, _line, NetconDataTransyt.Templates)
            ArrowRenderer.DrawArrow((flashPosition + 6.66) Mod 1, _line, NetconDataTransyt.Templates)
        End If

    End Sub

    Protected Overrides Sub DrawOverlay3D()
        _line.Render3D()
    End Sub

    ''' <summary>
    ''' Render in 2D the signal state of the crossing at both of its ends
    ''' </summary>
    Public Sub UpdateOverlays()
        ' Skipped entirely while this view has state 1, so neither the pedestrian model update nor
        ' the end labels happen then.
        If Not HasState(1, Nothing) Then

            ''update the pedestrian model with the current details
            If ctrlPedDft IsNot Nothing Then
                ' The model is updated only once lane analysis results exist, using the animator's
                ' current time within the modelled period.
                If _netconDataTransyt.DataFileTransyt.LastRunLaneAnalysisResults IsNot Nothing Then
                    Dim t As Cpdm.Units.Duration = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeInModelledPeriod
                    ctrlPedDft.Update(t, NetconDataTransyt.GraphicsOptionsFileTransyt, NetconData, False)
                End If
            End If

            ' Both labels use the bend positions held in the crossing's data line, one at each
            ' end.
            Me.DrawSignalLabel(Crossing.Line.StartBend.Position.Value)
            Me.DrawSignalLabel(Crossing.Line.EndBend.Position.Value)

        End If
    End Sub

    ''' <summary>
    ''' Render in 2D the signal state icon and phase label at the given position
    ''' </summary>
    Public Sub DrawSignalLabel(position As Vector3D)

        ' Nothing is drawn until ResolveReferences has found the controller stream.
        If ControllerStream IsNot Nothing Then
            ' Labels appear when phase signals are switched on for all, or when this crossing's
            ' controller stream is hit-selected.
            If NetconDataTransyt.GraphicsOptionsTransyt.PhaseSignals.Value Or ControllerStream.HitSelected Then

                ''set when the only selected item is a phase or stage used by this crossing
                Dim isSelectedPhase As Boolean = False

                Dim selectedElements As ICollection(Of ActiveElement) = NetconData.DataFile.SelectedItems.ActiveDataItems
                ' The phase and stage filtering applies only when phase signals are off and
                ' exactly one active item is selected; any other selection draws the label in its
                ' status colour.
                If Not NetconDataTransyt.GraphicsOptionsTransyt.PhaseSignals.Value AndAlso NetconData.DataFile.SelectedItems.ActiveDataItems.Count = 1 Then

                    ''check to see if the only selected element is a phase of this crossing
                    Dim phase As SignalPhase = DataModelUtilities.UtilDataModel.FindAncestorByType(Of SignalPhase)(selectedElements.First().DataNode)
                    ' A selected phase's grandparent must be this crossing's controller stream,
                    ' otherwise the label is not drawn.
                    If phase IsNot Nothing Then
                        If phase.Parent.Parent.UniqueID.Value <> Crossing.ControllerStream.ID Then
                            Exit Sub
                        End If
                        isSelectedPhase = True

                        ' With a second phase enabled, a match with either phase passes; otherwise
                        ' only the first phase counts, and a mismatch leaves the label undrawn.
                        If Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.IsTrue Then
                            Dim first As SignalPhase = Crossing.XDataNodeItemPedestrianCrossing.PhaseObj
                            Dim second As SignalPhase = Crossing.XDataNodeItemPedestrianCrossing.Phase2Obj
                            If Not (phase.UniqueID.Value = first.UniqueID.Value Or phase.UniqueID.Value = second.UniqueID.Value) Then
                                Exit Sub
                            End If
                        Else
                            Dim first As SignalPhase = Crossing.XDataNodeItemPedestrianCrossing.PhaseObj
                            If phase.UniqueID.Value <> first.UniqueID.Value Then
                                Exit Sub
                            End If
                        End If
                    End If

                    ' A selected item may also be checked as a stage; a selection that is neither
                    ' phase nor stage goes on to draw with isSelectedPhase False.
                    Dim stage As ResultantStage = DataModelUtilities.UtilDataModel.FindAncestorByType(Of ResultantStage)(selectedElements.First().DataNode)

                    Dim phases As New List(Of String)
                    If stage IsNot Nothing Then
                        If stage.Parent.Parent.UniqueID.Value <> Crossing.ControllerStream.ID Then
                            Exit Sub
                        End If
                        isSelectedPhase = True
                        ' The stage's phase list is split on commas, so "A,B,C" gives A, B and C,
                        ' and a crossing phase of B passes the test below.
                        phases = Split(stage.PhasesInThisStage.Value, ",").ToList()

                        If Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.IsTrue Then
                            Dim first As SignalPhase = Crossing.XDataNodeItemPedestrianCrossing.PhaseObj
                            Dim second As SignalPhase = Crossing.XDataNodeItemPedestrianCrossing.Phase2Obj
                            If Not (phases.Contains(first.UniqueID.Value) Or phases.Contains(second.UniqueID.Value)) Then
                                Exit Sub
                            End If
                        Else
                            Dim first As SignalPhase = Crossing.XDataNodeItemPedestrianCrossing.PhaseObj
                            If Not phases.Contains(first.UniqueID.Value) Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                Dim bend As DiagramRendering.NetconBend = Line.EndBend
                Dim seg As NetconLineSegment = Line.EndBend.StartSegment
                Dim iconScale As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.NodeSize.Value

                Dim imageSize As Double = 4
                ''create the right colour for the crossing
                Select Case Crossing.GetStartStatus()
                    ' The colour follows the crossing's start status, so both end labels share it:
                    ' Green, Amber and the Red, Unknown or NotRunning group each map to a global
                    ' default colour, and anything else draws mid grey.
                    Case Status.Green
                        GlobalSettings.DefaultColorOne.ApplyGlColor()
                    Case Status.Amber
                        GlobalSettings.DefaultColorFour.ApplyGlColor()
                    Case Status.Red, Status.Unknown, Status.NotRunning
                        GlobalSettings.DefaultColorThree.ApplyGlColor()
                    Case Else
                        OpenGL.GL.GLColor4d(0.5, 0.5, 0.5, 1)
                End Select

                ''give a visual confirmation that the selected phase or stage is used by this crossing
                If isSelectedPhase Then
                    ' A phase or stage match overrides the status colour with pure green so the
                    ' user sees that this crossing uses the selection.
                    OpenGL.GL.GLColor4d(0, 1, 0, 1)
                End If

                ' Applied last, so in QSIM mode the model's actual green decides the colour over
                ' both the status and the selection highlight.
                If ctrlPedDft IsNot Nothing AndAlso ctrlPedDft.InQSIMMode Then
                    If ctrlPedDft.SignalsActualGreen Then
                        GlobalSettings.DefaultColorOne.ApplyGlColor()
                    Else
                        GlobalSettings.DefaultColorThree.ApplyGlColor()
                    End If
                End If

                ' The filled disc is drawn first and then a black outline of the same size on top
                ' of it.
                BendArrowRenderer.DrawDiscWithOutline(position, imageSize, 15)

                OpenGL.GL.GLColor4d(0, 0, 0, 1)
                BendArrowRenderer.DrawCircleLoop(position, imageSize, 15)

                '' print the phase display string
                Dim phaseIds As List(Of String) = Crossing.PhaseIds
                ' Only the display string is printed; it is centred on the disc position.
                Dim stageDisplayString As String = Crossing.PhaseDisplayString

                OpenGL.GL.GLPushMatrix()
                OpenGL.GL.GLTranslated(position.x, position.y, position.z)
                ' The text is scaled so its width comes to just under 7 units: an extent of 1.8
                ' gives a divisor of 2.0, a scale of 3.5 and a printed width of 6.3.
                Dim textWidth As Double = NetconData.OpenGLView.FontBold.ExtentX(stageDisplayString) + 0.2
                OpenGL.GL.GLScaled(7 / textWidth, 7 / textWidth, 7 / textWidth)

                NetconData.OpenGLView.FontBold.Print(stageDisplayString, 0, 0, True)

                OpenGL.GL.GLPopMatrix()
            End If
        End If
    End Sub

    Protected Overrides Sub DrawDisplayList3D()
        _line.ReconstructGraphics()
    End Sub


    ''' <inheritdoc/>
    Public Overrides Function GetDescription(Optional forElement As DiagramElement = Nothing) As String
        ' Builds text such as "Pedestrian Crossing X, Side 2" followed by a line naming the
        ' controller and phase, plus Phase 2 when that is enabled.
        Dim warning As String = ""

        ''determine whether the description is for the start or end of the pedestrian crossing
        If (TypeOf forElement Is DiagramRendering.NetconBend) Then
            ' Only the line's end bend counts as side 2; the start bend and any inner bend are
            ' reported as side 1.
            Dim side As Integer = 1
            If forElement Is Me.Line.EndBend Then
                side = 2
            End If
            warning = warning & String.Format(Translator.Translate("Pedestrian Crossing {0}, Side {1}"), Crossing.ID, side)
        Else
            warning = warning & String.Format(Translator.Translate("Pedestrian Crossing {0}"), Crossing.ID)
        End If


        ' The second phase is named only when Phase2Enabled is True; all strings pass through the
        ' translator before formatting.
        If Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.Value = False Then
            warning = warning & String.Format(vbCrLf & Translator.Translate("Signal Controlled: Controller: {0}, Phase: {1}"), Crossing.XDataNodeItemPedestrianCrossing.Signals.ControllerStream.Value, Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase.Value)
        Else
            warning = warning & String.Format(vbCrLf & Translator.Translate("Signal Controlled: Controller: {0}, Phase: {1}, Phase 2: {2}"), Crossing.XDataNodeItemPedestrianCrossing.Signals.ControllerStream.Value, Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase.Value, Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value)
        End If

        Return warning

    End Function

    ''' <summary>
    ''' Will get the pedestrian crossing view that owns a line segment or bend
    ''' </summary>
    ''' <param name="diagramObject">The segment or bend to get the crossing for</param>
    ''' <returns>the crossing or nothing if no crossing found</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function FromLineObject(diagramObject As Object) As PedestrianCrossingView

        ' A segment or a bend gives its parent line; any other object, or Nothing, falls through
        ' to return Nothing.
        Dim parentLine As BendingLine = Nothing

        ''determine whether the diagram object is a segment or bend
        If (TypeOf diagramObject Is NetconLineSegment) Then
            parentLine = CType(diagramObject, NetconLineSegment).ParentLine
        End If
        If (TypeOf diagramObject Is DiagramRendering.NetconBend) Then
            parentLine = CType(diagramObject, DiagramRendering.NetconBend).ParentLine
        End If

        If (parentLine Is Nothing) Then
            Return Nothing
        End If


        ' The line may belong to some other view type, in which case Nothing is returned rather
        ' than a failed cast.
        If TypeOf parentLine.Parent Is PedestrianCrossingView Then
            Return CType(parentLine.Parent, PedestrianCrossingView)
        End If


        Return Nothing
    End Function


    ''' <inheritdoc/>
    Public Overrides Sub OnMouseUp(mouseDown As PickInput, mouseUp As PickInput)
        ' A right click only takes effect while this view is hit-selected; the form's connector
        ' menu is then tagged with this view so its handlers can reach the crossing.
        If (mouseUp.Button = System.Windows.Forms.MouseButtons.Right And Me.HitSelected) Then
            Dim menu As ContextMenuStrip = CType(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon).ctxPedCrossingConnector
            ''we are setting the tag of the context to be a reference to this element.
            menu.Tag = Me
            ' The menu is handed over as pending and is not shown here.
            Me.NetconData.ContextMenu.SetPendingContextMenu(menu)
        End If
    End Sub

#End Region

    Private Sub _line_BendOnMouseDragStart(elem As DiagramRendering.NetconBend, mouseDown As PickInput) Handles _line.BendOnMouseDragStart
        ' Records the start of a bend move in the data file's event log; the log text goes through
        ' the translator.
        EventLogHelper.LogEvent(Me.NetconData.DataFile, Translator.Translate("Netcon - Link Bend Move"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
    End Sub

    Private Sub _line_BendOnMouseDragEnd(elem As DiagramRendering.NetconBend, mouseDown As PickInput) Handles _line.BendOnMouseDragEnd
        ' Every end-of-drag pins the dragged bend and both end bends of the data line to the XY
        ' plane at zero height.
        elem.Bend.Position.ConstrainToXYAtZero()

        Crossing.Line.EndBend.Position.ConstrainToXYAtZero()
        Crossing.Line.StartBend.Position.ConstrainToXYAtZero()

        ' All priority T-junctions and roundabouts in the world are rebuilt, not just those near
        ' the crossing, before the crossing itself.
        For Each pt As PriorityTJunction In Me.ParentPedestrians.ParentWorld.PriorityTJunctions
            pt.PriorityElement.Rebuild()
        Next
        For Each pt As PriorityRoundabout In Me.ParentPedestrians.ParentWorld.PriorityRoundabouts
            pt.PriorityElement.Rebuild()
        Next
        ' The crossing is rebuilt last (its phases and connectors), once all positions are final.
        Crossing.Rebuild()
    End Sub

    Private Sub _line_BendOnMouseUpInternal(elem As DiagramRendering.NetconBend, mouseDown As PickInput, mouseUp As PickInput) Handles _line.BendOnMouseUpInternal
        ' Only a right click on a hit-selected bend opens the bend menu.
        If (mouseUp.Button = System.Windows.Forms.MouseButtons.Right And elem.HitSelected) Then
            Me.bendContextMenuAttach(elem, mouseUp)
        End If
    End Sub

    Public Sub AddBendDragItems(elem As DiagramRendering.NetconBend, mouseDown As PickInput, mouseUp As PickInput, moving As List(Of MoveRequest)) Handles _line.BendGetItemsMoving
        If (elem.HitSelected) Then
            ' The move is the mouse travel from down to up, and only a hit-selected bend is queued
            ' with it at medium grade.
            Dim diff As Vector3D = mouseUp.IntersectPoint - mouseDown.IntersectPoint
            moving.Add(TransytNetconView.CreateMovableItem(elem, diff, Grade.Medium))
        End If
    End Sub

    Private Sub _line_BendRecalculateCollisionModel(elem As DiagramRendering.NetconBend, sphere As BoundingCircle) Handles _line.BendRecalculateCollisionModel
        ' The pick sphere is centred on the bend with the control point radius from the general
        ' graphics options.
        sphere.sphereCenter = elem.Bend.Position.Value
        sphere.Radius = NetconData.GraphicsOptions.ControlPointRadius
        ' Bend picking is turned on while bend handles are shown and off while they are hidden.
        elem.CollisionObject.IsDisabled = Not NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value
    End Sub

    Private Sub bendContextMenuAttach(element As DiagramRendering.NetconBend, mouseDown As PickInput)

        ' The form's menu items are shared by every crossing, so each one's enabled and ticked
        ' state is set afresh on each right click.
        Dim menuForm As TRANSYTNetcon.Netcon.frmNetcon = CType(Me.NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)

        ' A bend handle can be deleted only when it has segments on both sides; the end bends that
        ' anchor the crossing cannot.
        If (element.StartSegment Is Nothing Or element.EndSegment Is Nothing) Then
            menuForm.mnuDeletePedCrossingBendHandle.Enabled = False
        Else
            menuForm.mnuDeletePedCrossingBendHandle.Enabled = True
        End If

        ' All ticks are cleared first so an inner bend, whose items are disabled below, shows none
        ' ticked.
        menuForm.mnuPedCrossingPavement.Checked = False
        menuForm.mnuPedCrossingIsland.Checked = False

        menuForm.mnuPedCrossingLookLeft.Checked = False
        menuForm.mnuPedCrossingLookRight.Checked = False
        menuForm.mnuPedCrossingLookLeftAndRight.Checked = False

        ''the style choices only apply to the bends at the ends of the crossing
        If (element.EndSegment IsNot Nothing And element.StartSegment IsNot Nothing) Then
            menuForm.mnuPedCrossingPavement.Enabled = False
            menuForm.mnuPedCrossingIsland.Enabled = False
            menuForm.mnuPedCrossingLookLeft.Enabled = False
            menuForm.mnuPedCrossingLookRight.Enabled = False
            menuForm.mnuPedCrossingLookLeftAndRight.Enabled = False
        Else
            menuForm.mnuPedCrossingPavement.Enabled = True
            menuForm.mnuPedCrossingIsland.Enabled = True
            menuForm.mnuPedCrossingLookLeft.Enabled = True
            menuForm.mnuPedCrossingLookRight.Enabled = True
            menuForm.mnuPedCrossingLookLeftAndRight.Enabled = True

            ' The start bend (no start segment) maps to Sides(0) and the end bend to Sides(1), the
            ' same indexing used for the side labels and queues.
            Dim crossingEnd As Side
            If (element.StartSegment Is Nothing) Then
                crossingEnd = Crossing.XDataNodeItemPedestrianCrossing.Sides(0)
            Else
                crossingEnd = Crossing.XDataNodeItemPedestrianCrossing.Sides(1)
            End If

            ' Exactly one look item is ticked; a value outside the three known directions throws
            ' and the menu is not attached.
            Select Case crossingEnd.PedestrianLookDirection.Value
                Case PedestrianLookSetting.PedestrianLookDirection.LookLeft
                    menuForm.mnuPedCrossingLookLeft.Checked = True
                Case PedestrianLookSetting.PedestrianLookDirection.LookRight
                    menuForm.mnuPedCrossingLookRight.Checked = True
                Case PedestrianLookSetting.PedestrianLookDirection.LookLeftAndRight
                    menuForm.mnuPedCrossingLookLeftAndRight.Checked = True
                Case Else
                    Throw New NotImplementedException("Unknown Look Direction")
            End Select


            ' Likewise one style is ticked, and a style other than pavement or island throws.
            Select Case crossingEnd.PedestrianCrossingStyle.Value
                Case PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement
                    menuForm.mnuPedCrossingPavement.Checked = True
                Case PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island
                    menuForm.mnuPedCrossingIsland.Checked = True
                Case Else
                    Throw New NotImplementedException("Unknown Crossing Style")
            End Select
        End If

        ''we are setting the tag of the context to be a reference to this element.
        Dim menu As System.Windows.Forms.ContextMenuStrip = menuForm.ctxPedCrossingNode
        ' The menu is tagged with the bend itself rather than with this view, so the bend menu
        ' handlers act on that bend.
        menu.Tag = element
        Me.NetconData.ContextMenu.SetPendingContextMenu(menu)

    End Sub

    Private Sub _line_BendRender2D(elem As DiagramRendering.NetconBend) Handles _line.BendRender2D
        ' Handles are drawn only while the bend handles option is on; the pushed matrix moves the
        ' origin to the bend.
        If (NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value) Then

            OpenGL.GL.GLPushMatrix()
            Dim handleColor As Colour = NetconDataTransyt.GraphicsOptionsTransyt.HighlightColor

            OpenGL.GL.GLTranslated(elem.Bend.Position.Value.x, elem.Bend.Position.Value.y, elem.Bend.Position.Value.z)

            ' End bends are drawn at double size so the two ends stand out from inner handles.
            If elem.StartSegment Is Nothing Or elem.EndSegment Is Nothing Then
                OpenGL.GL.GLScaled(2, 2, 2)
            End If

            If (elem.HasState(1, Nothing)) Then
                handleColor = handleColor.BlendWithWhite()
            End If

            handleColor.ApplyGlColorWithAlpha(1)

            NetconDataTransyt.Templates.BendHandleDisplayList.Call()

            ' The side number is pushed with a further scale of 2, so on an end bend it prints at
            ' 4 times the base size, with z scaled to 0 to keep it flat.
            If (elem.StartSegment Is Nothing) Then
                OpenGL.GL.GLPushMatrix()
                OpenGL.GL.GLColor4d(1.0, 1.0, 1.0, 1.0)
                OpenGL.GL.GLScalef(2.0F, 2.0F, 0.0F)
                ''print the side number
                NetconData.OpenGLView.FontNormal.Print("1", 0, 0)
                OpenGL.GL.GLPopMatrix()
            End If

            If (elem.EndSegment Is Nothing) Then
                OpenGL.GL.GLPushMatrix()
                OpenGL.GL.GLColor4d(1.0, 1.0, 1.0, 1.0)
                OpenGL.GL.GLScalef(2.0F, 2.0F, 0.0F)
                ''print the side number
                NetconData.OpenGLView.FontNormal.Print("2", 0, 0)
                OpenGL.GL.GLPopMatrix()
            End If

            OpenGL.GL.GLPopMatrix()
        End If
    End Sub

    Private Sub _line_BendRenderOverlay2D(elem As DiagramRendering.NetconBend) Handles _line.BendRenderOverlay2D
        ' The ring overlay follows the same bend handles option as the handles themselves.
        If (NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value) Then
            Me.BendDrawOverlay(elem)
        End If
    End Sub

    ''' <summary>
    ''' Draws a ring in the selection colour around an end bend that has state 0; inner bends, with
    ''' segments on both sides, return at once.
    ''' </summary>
    Private Sub BendDrawOverlay(elem As DiagramRendering.NetconBend)
        ''only render selected end bends in the selection colour
        If (elem.HasState(0, Nothing) = False) _
           OrElse (elem.StartSegment IsNot Nothing And elem.EndSegment IsNot Nothing) Then
            Return
        End If
        Dim color As Colour = SelectionColour
        BendArrowRenderer.DrawRingStrip(elem.Bend.Position.Value, color, 2.0, 5.0, 0.0, NetconData.Camera)
    End Sub

    Private Sub _line_SegmentRecalculateCollisionModel(seg As NetconLineSegment, rect As BoundingQuad) Handles _line.SegmentRecalculateCollisionModel
        ''update the collision rect to reflect any changes in position and rotation
        Dim lineOffset As Double = NetconDataTransyt.GraphicsOptionsTransyt.LowQueueThreshold

        ' The pick rectangle extends LowQueueThreshold either side of the segment, so a threshold
        ' of 3 makes a strip 6 units wide along it.
        rect.Vertex1 = seg.VertexEnd - seg.VectorPerpendicular * lineOffset
        rect.Vertex2 = seg.VertexEnd + seg.VectorPerpendicular * lineOffset
        rect.Vertex3 = seg.VertexStart + seg.VectorPerpendicular * lineOffset
        rect.Vertex0 = seg.VertexStart - seg.VectorPerpendicular * lineOffset
    End Sub

    Private Sub _line_SegmentRender2D(seg As NetconLineSegment) Handles _line.SegmentRender2D

        ' Offsets are worked out before anything else because DrawCrossingLabels, reached through
        ' DisplayDetails below, reads OffsetShadow.
        CalculateOverlayOffsets(seg)

        DrawPedCrossingPavement(seg)

        ' Markers are drawn only on segments that touch an end bend, so a crossing of several
        ' segments gets exactly one marker at each end.
        If seg.EndBend.EndSegment Is Nothing Then
            DrawEndMarker(seg)
        End If

        If seg.StartBend.StartSegment Is Nothing Then
            DrawStartMarker(seg)
        End If

        'Figure out the midpoint of the crossing
        Dim midpointOfCrossing As Double = seg.ParentLine.Line.GraphicalLength / 2

        'Find the start and end bend positions
        Dim startBendPositionAlongLine As Double = seg.StartBend.Bend.PositionAlongLine
        Dim endBendPositionAlongLine As Double = seg.EndBend.Bend.PositionAlongLine

        'checks if the midpoint of the crossing lies between the start and end bend of the current segment
        'if it does, add the labels
        If (midpointOfCrossing > startBendPositionAlongLine And midpointOfCrossing <= endBendPositionAlongLine) Then
            ' For a length of 100 the midpoint is 50; a segment with bends at 40 and 70 draws the
            ' labels, and the > and <= pair means a midpoint lying exactly on a bend is labelled
            ' by the segment ending there and by no other.
            DisplayDetails(seg)
        End If
    End Sub

    ''' <summary>
    ''' Checks whether the pedestrian crossing or any part of its line is selected
    ''' </summary>
    ''' <returns>boolean, true if crossing or part of it is selected</returns>
    Private Function IsCrossingSelected() As Boolean
        ' Checks the view, then the whole line, then each bend and the segment that follows it.
        If HitSelected Then
            Return True
        End If

        If _line.HitSelected Then
            Return True
        End If

        ' Each segment is the end segment of its start bend, so looping over the bends covers
        ' every segment as well.
        For Each b As DiagramRendering.NetconBend In _line.Bends
            If b.HitSelected Then
                Return True
            End If
            If b.EndSegment IsNot Nothing AndAlso b.EndSegment.HitSelected Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub _line_SegmentRenderOverlay2D(seg As NetconLineSegment) Handles _line.SegmentRenderOverlay2D
        ' These overlays are drawn in this order on every segment; the selection outline comes
        ' after the flash and the queues.
        DrawWarningFlash(seg)
        DrawOverlayBox(seg)
        DrawCellOverlays(seg, False, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D)
        DrawModelledQueues(seg)
        DrawMeanMaxQueues(seg)
        DrawLengthBars(seg)
        DrawSegmentSelection(seg)

        ' Signal boxes follow the same end-only rule as the markers: one at the start bend and one
        ' at the end bend.
        If seg.StartBend.StartSegment Is Nothing Then
            DrawStoplineSignal(seg, True)
        End If

        If seg.EndBend.EndSegment Is Nothing Then
            DrawStoplineSignal(seg, False)
        End If

        ' The traffic and junction arrows are drawn only while the crossing or some part of it is
        ' selected and walking on red is allowed, all in black.
        If IsCrossingSelected() Then
            Dim pedCrossing As PedestrianCrossing = Crossing.XDataNodeItemPedestrianCrossing
            If pedCrossing.AllowWalkOnRed.Value Then
                OpenGL.GL.GLColor3d(0, 0, 0)

                ''traffic direction at side 1
                Dim sign1 As Integer = GetLookDirectionSign(pedCrossing.Sides(0))
                ' Side 1's traffic arrow sits 7 units before the segment midpoint and runs 10
                ' units across it, from +5 to -5 times the perpendicular scaled by the look sign.
                Dim centre1 As Vector3D = seg.GetPointAtOffset(0.5, PositionMode.Exact).Position - seg.VectorDirection * 7
                Dim from1 As Vector3D = centre1 + seg.VectorPerpendicular * 5 * sign1
                Dim to1 As Vector3D = centre1 - seg.VectorPerpendicular * 5 * sign1
                DrawTrafficArrow(from1, to1, Translator.Translate("Traffic"))

                ''traffic direction at side 2
                Dim sign2 As Integer = GetLookDirectionSign(pedCrossing.Sides(1))
                ' Side 2's arrow sits 7 units past the midpoint with from and to swapped, so for
                ' equal signs the two arrows point in opposite directions.
                Dim centre2 As Vector3D = seg.GetPointAtOffset(0.5, PositionMode.Exact).Position + seg.VectorDirection * 7
                Dim from2 As Vector3D = centre2 - seg.VectorPerpendicular * 5 * sign2
                Dim to2 As Vector3D = centre2 + seg.VectorPerpendicular * 5 * sign2
                DrawTrafficArrow(from2, to2, Translator.Translate("Traffic"))

                ' Only side 1's setting is checked; when it is not an isolated crossing, the
                ' junction arrows of both sides are drawn 4 units either side of the midpoint and
                ' 5 units long.
                If pedCrossing.Sides(0).FirstVehicleDirection.Value <> FirstVehicleDirectionSetting.FirstVehicleDirection.IsolatedCrossing Then
                    Dim junctionSign1 As Integer = GetVehicleDirectionSign(pedCrossing.Sides(0))
                    Dim junctionFrom1 As Vector3D = seg.GetPointAtOffset(0.5, PositionMode.Exact).Position - seg.VectorDirection * 4
                    Dim junctionTo1 As Vector3D = junctionFrom1 + seg.VectorPerpendicular * 5 * junctionSign1
                    DrawJunctionArrow(junctionFrom1, junctionTo1, Translator.Translate("Junction"))

                    Dim junctionSign2 As Integer = GetVehicleDirectionSign(pedCrossing.Sides(1))
                    Dim junctionFrom2 As Vector3D = seg.GetPointAtOffset(0.5, PositionMode.Exact).Position + seg.VectorDirection * 4
                    Dim junctionTo2 As Vector3D = junctionFrom2 - seg.VectorPerpendicular * 5 * junctionSign2
                    DrawJunctionArrow(junctionFrom2, junctionTo2, Translator.Translate("Junction"))
                End If
            End If
        End If
    End Sub

    Private Sub _line_SegmentRenderOverlay3D(seg As NetconLineSegment) Handles _line.SegmentRenderOverlay3D
        ' In 3D only the cell overlays are drawn, with the 3D cell box option choosing the mode.
        DrawCellOverlays(seg, True, NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes3D)
    End Sub

    ''' <summary>
    ''' Draws the body of the crossing between the two sides of the segment
    ''' </summary>
    ''' <param name="seg">Segment of the line bend</param>
    Private Sub DrawPedCrossingPavement(ByVal seg As NetconLineSegment)

        ''try to get the colour from data file
        Dim colour As Colour = Crossing.colour

        ''get a reference to the Netcon form
        Dim menuForm As TRANSYTNetcon.Netcon.frmNetcon = CType(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)

        ' The link width is used as the offset on each side, so the quad is twice this value
        ' wide. A width of 3 gives 3 each side, 6 in all.
        Dim cw As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value

        Dim v1 As Vector3D
        Dim v2 As Vector3D
        Dim v3 As Vector3D
        Dim v4 As Vector3D

        ' Corners run v1, v2 at the end and v3, v4 at the start, each side of the centreline; the
        ' quad is sent as v1, v4, v3, v2 and the outline as v1 to v4, tracing the same rectangle
        ' in opposite orders.
        v1 = seg.VertexEnd - seg.VectorPerpendicular * cw
        v2 = seg.VertexEnd + seg.VectorPerpendicular * cw

        v3 = seg.VertexStart + seg.VectorPerpendicular * cw
        v4 = seg.VertexStart - seg.VectorPerpendicular * cw

        ' A pure black data colour (0, 0, 0) is taken as no colour and replaced by the foreground
        ' colour, so black itself cannot be chosen this way.
        If (colour.RedGdi = 0) And (colour.GreenGdi = 0) And (colour.BlueGdi = 0) Then
            colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        End If

        If (seg.HasState(1, Nothing)) Then
            colour = colour.BlendWithWhite()
        End If

        ' The fill is fully opaque; the outline drawn after it uses the same colour.
        colour.ApplyGlColorWithAlpha(1.0)

        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
        OpenGL.GL.GLNormal3d(0, 0, 1)
        OpenGL.GL.GLVertex3d(v1.x, v1.y, v1.z)
        OpenGL.GL.GLVertex3d(v4.x, v4.y, v4.z)
        OpenGL.GL.GLVertex3d(v3.x, v3.y, v3.z)
        OpenGL.GL.GLVertex3d(v2.x, v2.y, v2.z)
        OpenGL.GL.GLEnd()

        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
        OpenGL.GL.GLNormal3d(0, 0, 1)
        OpenGL.GL.GLVertex3d(v1.x, v1.y, v1.z)
        OpenGL.GL.GLVertex3d(v2.x, v2.y, v2.z)
        OpenGL.GL.GLVertex3d(v3.x, v3.y, v3.z)
        OpenGL.GL.GLVertex3d(v4.x, v4.y, v4.z)
        OpenGL.GL.GLEnd()

    End Sub

    ''' <summary>
    ''' Works out the offsets of the overlays drawn beside the crossing
    ''' </summary>
    Private Sub CalculateOverlayOffsets(ByVal seg As NetconLineSegment)
        ' With a width of 3 and both the queue boxes and the mean maximum queue on, there are 2
        ' extras and the start is -(2/2*3*2) = -6.
        Dim CrossingIslandWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value

        ''count the overlays that are shown
        Dim numberOfExtras As Integer = 0
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues) Then
            numberOfExtras += 1
        End If

        If NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value Then
            numberOfExtras += 1
        End If

        ' The mean maximum queue takes -6 and the offset steps on to 0; the queue boxes then take
        ' 0 for crossing and pavement and step on to 6.
        Dim positiveOffset As Double = -(numberOfExtras / 2 * CrossingIslandWidth * 2)
        If (NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value) Then
            OffsetCentroid = positiveOffset
            positiveOffset += CrossingIslandWidth * 2
        End If

        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues) Then
            OffsetCrossing = positiveOffset
            OffsetPavement = positiveOffset
            positiveOffset += CrossingIslandWidth * 2
        End If

        Dim islandRight As Double = -1
        ' The right edge starts at the running offset; length labels or any cell box mode raise it
        ' to at least twice the link width.
        islandRight = positiveOffset

        If (NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value) Then
            islandRight = Math.Max(islandRight, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value * 2)
        End If

        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value <> LinkDisplayOption.LinkDisplayMode.None) Then
            islandRight = Math.Max(islandRight, NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value * 2)
        End If

        ' Continuing the example, a right edge of 6 gives a shadow offset of 0.6, which pushes the
        ' crossing labels further from the centreline.
        OffsetShadow = islandRight * 0.1
    End Sub

    Private Sub DrawSegmentSelection(seg As NetconLineSegment)
        ' State 0 on the segment draws a thick outline of width 2.0 in the selection colour.
        If seg.HasState(0, Nothing) Then
            BendArrowRenderer.DrawThickSegment(SelectionColour, seg.VertexStart, seg.VertexEnd, 2.0, NetconData.Camera)
        End If
    End Sub

    ''' <summary>
    ''' Draws the segment in the colour of the signal state of the crossing
    ''' </summary>
    Private Sub DrawWarningFlash(seg As NetconLineSegment)
        ' The flash is drawn at width 2.5 on every segment while the segment signals option is on,
        ' coloured by the crossing's start status.
        If (NetconDataTransyt.GraphicsOptionsTransyt.LinkSegmentSignals.Value) Then

            Dim signalColour As Colour = Nothing

            Dim state As Status = Crossing.GetStartStatus()
            If state = Status.Green Then
                signalColour = GlobalSettings.DefaultColorOne
            ElseIf state = Status.Red Then
                signalColour = GlobalSettings.DefaultColorThree
            ElseIf state = Status.Amber Then
                signalColour = GlobalSettings.DefaultColorFour
            End If

            ' Statuses other than green, red and amber, such as Unknown or NotRunning, leave the
            ' colour Nothing and draw no flash.
            If signalColour IsNot Nothing Then
                If (seg.HasState(1, Nothing)) Then
                    signalColour = signalColour.BlendWithWhite()
                End If

                BendArrowRenderer.DrawThickSegment(signalColour, seg.VertexStart, seg.VertexEnd, 2.5, NetconData.Camera)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the mean maximum queue at each end of the crossing
    ''' </summary>
    Private Sub DrawMeanMaxQueues(seg As NetconLineSegment)
        ' The mean maximum queue is read from the results for the current time segment and drawn
        ' as orange blocks.
        If NetconDataTransyt.GraphicsOptionsTransyt.LinkMmq2D.Value Then
            Dim queueColour As New Colour(255, 185, 15)
            Dim timeSegment As Integer = NetconDataTransyt.DiagramDataTransyt.DataFile.TimeSegmentManager.CurrentTimeSegment

            ' The start end uses Sides(0) with the blocks facing along the segment; the end bend
            ' uses Sides(1) with the direction reversed, so both point into the crossing.
            If seg.StartBend.StartSegment Is Nothing Then
                Dim queue As Double = Crossing.XDataNodeItemPedestrianCrossing.Sides(0).Resultss(timeSegment).QueuesAndBlocking.MeanMaxQueue.Value.value
                Dim position As Vector3D = Line.StartBend.Bend.Position.Value
                Dim direction As Vector3D = seg.VectorDirection
                DrawQueueBlocks(position, direction, queue, queueColour)
            End If

            If seg.EndBend.EndSegment Is Nothing Then
                Dim queue As Double = Crossing.XDataNodeItemPedestrianCrossing.Sides(1).Resultss(timeSegment).QueuesAndBlocking.MeanMaxQueue.Value.value
                Dim position As Vector3D = Line.EndBend.Bend.Position.Value
                Dim direction As Vector3D = New Vector3D(0, 0, 0) - seg.VectorDirection
                DrawQueueBlocks(position, direction, queue, queueColour)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws bars showing the modelled length of the crossing against its drawn length
    ''' </summary>
    Private Sub DrawLengthBars(seg As NetconLineSegment)
        ' Modelled length is compared with drawn length in metres: a modelled 12 m against a drawn
        ' 10 m gives a ratio of 1.2.
        If NetconDataTransyt.GraphicsOptionsTransyt.LinkLengthLabels.Value Then
            Dim modelledLength As Double = Crossing.XDataNodeItemPedestrianCrossing.Length.Value.metre
            Dim drawnLength As Double = Crossing.Line.GraphicalLength / NetconDataTransyt.ViewWorld.Scale.Scale.Scale
            Dim factor As Double = 1
            Dim ratio As Double = modelledLength / (drawnLength * factor)
            Dim barColour As New Colour(255, 255, 0)
            Dim width As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value

            ' With transparent queues on, the bars use an alpha of 0.7 instead of full opacity.
            If NetconDataTransyt.GraphicsOptionsTransyt.TransparentQueues.Value Then
                barColour.AlphaOpenGL = 0.7
            End If

            ' The first bar covers fractions 0 to the ratio with a half width of one link width;
            ' reversed, 0 to 1.2 becomes -0.2 to 1, so it reaches past the start.
            DrawLengthBar(seg, barColour, -width, -width, width * 2, width * 2, 0, ratio, True)
            ' When the modelled length is the longer one, a second bar twice as wide marks the
            ' excess: 2 - 1.2 = 0.8 to 1, which reverses to 0 to 0.2.
            If ratio > 1 Then
                DrawLengthBar(seg, barColour, -width * 2, -width * 2, width * 4, width * 4, 2 - ratio, 1, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a queue as rows of blocks, six blocks to a row
    ''' </summary>
    Private Sub DrawQueueBlocks(position As Vector3D, direction As Vector3D, queue As Double, colour As Colour)
        ' Blocks are 2 units square and are laid in rows of up to six across the direction; the
        ' first row is 3 units back from the given position.
        Dim blockSize As Double = 2
        Dim perpendicular As Vector3D = direction.Cross(New Vector3D(0, 0, 1))
        Dim signWidth As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkArrowSize.Value
        ' The shift away from the direction, together with the rows below, stacks the blocks
        ' outward from the crossing end.
        position = position - direction * 3

        Dim firstRow As Double = queue
        Dim secondRow As Double = 0
        Dim thirdRow As Double = 0
        ' For a queue of 8.5 the rows are 6 and 2.5; above 12 the first two rows hold 6 each and
        ' all the rest goes to the third row, which can then hold more than six.
        If queue > 6 Then
            firstRow = 6
            secondRow = queue - 6
        End If
        If queue > 12 Then
            firstRow = 6
            secondRow = 6
            thirdRow = queue - 12
        End If

        ' The loop runs to the floor inclusive and gives the last block the fractional width, so
        ' 2.5 draws widths 2, 2 and 1 at offsets -2.5, -0.5 and 1.5, centred; a whole number gives
        ' a last block of width 0.
        Dim firstCount As Integer = CInt(Math.Floor(firstRow))
        For i As Integer = 0 To firstCount
            Dim offset As Double = i * blockSize - firstRow / 2 * blockSize
            Dim blockPosition As Vector3D = position + perpendicular * offset
            If i = firstCount Then
                Dim partWidth As Double = (firstRow - firstCount) * blockSize
                DrawQueueBlock(colour, blockPosition, direction, perpendicular, partWidth, blockSize)
            Else
                DrawQueueBlock(colour, blockPosition, direction, perpendicular, blockSize, blockSize)
            End If
        Next

        Dim secondCount As Integer = CInt(Math.Floor(secondRow))
        ' The second and third rows are drawn only when non-empty, one and two block depths
        ' further back respectively.
        If secondRow > 0 Then
            For i As Integer = 0 To secondCount
                Dim offset As Double = i * blockSize - secondRow / 2 * blockSize
                Dim blockPosition As Vector3D = position + perpendicular * offset - direction * blockSize * 1
                If i = secondCount Then
                    Dim partWidth As Double = (secondRow - secondCount) * blockSize
                    DrawQueueBlock(colour, blockPosition, direction, perpendicular, partWidth, blockSize)
                Else
                    DrawQueueBlock(colour, blockPosition, direction, perpendicular, blockSize, blockSize)
                End If
            Next
        End If

        Dim thirdCount As Integer = CInt(Math.Floor(thirdRow))
        If thirdRow > 0 Then
            For i As Integer = 0 To thirdCount
                Dim offset As Double = i * blockSize - thirdRow / 2 * blockSize
                Dim blockPosition As Vector3D = position + perpendicular * offset - direction * blockSize * 2
                If i = thirdCount Then
                    Dim partWidth As Double = (thirdRow - thirdCount) * blockSize
                    DrawQueueBlock(colour, blockPosition, direction, perpendicular, partWidth, blockSize)
                Else
                    DrawQueueBlock(colour, blockPosition, direction, perpendicular, blockSize, blockSize)
                End If
            Next
        End If
    End Sub

    Private Sub DrawQueueBlock(colour As Colour, position As Vector3D, direction As Vector3D, perpendicular As Vector3D, width As Double, depth As Double)
        ' The block spans width along the perpendicular and depth along the direction, starting at
        ' the given corner.
        Dim corner1 As Vector3D = position
        Dim corner2 As Vector3D = position + perpendicular * width
        Dim corner3 As Vector3D = position + direction * depth + perpendicular * width
        Dim corner4 As Vector3D = position + direction * depth
        Dim borderColour As New Colour(0, 0, 0, 1, Colour.ColourSpace.OpenGl)

        ' Both fill and border follow this view's state 1 rather than the segment's.
        If HasState(1, Nothing) Then
            colour = colour.BlendWithWhite()
            borderColour = borderColour.BlendWithWhite()
        End If

        colour.ApplyGlColorWithAlpha(1)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
        OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
        OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
        OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
        OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
        OpenGL.GL.GLEnd()

        borderColour.ApplyGlColorWithAlpha(1)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
        OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
        OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
        OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
        OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
        OpenGL.GL.GLEnd()
    End Sub

    ''' <summary>
    ''' Draws the animated modelled queue at each end of the crossing
    ''' </summary>
    Private Sub DrawModelledQueues(seg As NetconLineSegment)
        ' Modelled queues are drawn in the Queues and Traffic cell modes; the length is the range
        ' end minus start, drawn in red.
        If NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Queues Or NetconDataTransyt.GraphicsOptionsTransyt.CtmCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.Traffic Then
            If seg.StartBend.StartSegment Is Nothing Then
                ' Side numbers here are 1-based: 1 for the start bend and 2 for the end bend.
                Dim range As Tuple(Of Double, Double, QueueSource) = GetQueueRange(1)
                If range IsNot Nothing Then
                    Dim queue As Double = range.Item2 - range.Item1
                    Dim queueColour As New Colour(255, 0, 0)
                    Dim position As Vector3D = Line.StartBend.Bend.Position.Value
                    Dim direction As Vector3D = seg.VectorDirection
                    DrawQueueBlocks(position, direction, queue, queueColour)
                End If
            End If

            If seg.EndBend.EndSegment Is Nothing Then
                Dim range As Tuple(Of Double, Double, QueueSource) = GetQueueRange(2)
                If range IsNot Nothing Then
                    Dim queue As Double = range.Item2 - range.Item1
                    Dim queueColour As New Colour(255, 0, 0)
                    Dim position As Vector3D = Line.EndBend.Bend.Position.Value
                    Dim direction As Vector3D = New Vector3D(0, 0, 0) - seg.VectorDirection
                    DrawQueueBlocks(position, direction, queue, queueColour)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the start and end of the modelled queue on the given side for the current animation time step
    ''' </summary>
    ''' <param name="sideNumber">the side of the crossing, 1 or 2</param>
    Public Function GetQueueRange(sideNumber As Integer) As Tuple(Of Double, Double, QueueSource)
        Dim result As Tuple(Of Double, Double, QueueSource)
        ' The cycle time comes from the side's advanced modelling data and selects the animator's
        ' current and next time steps.
        Dim cycleTime As Integer = Crossing.XDataNodeItemPedestrianCrossing.Sides(sideNumber - 1).Modelling.Advanced.CycleTime.Value
        Dim timeSegment As Integer = NetconData.DataFile.TimeSegmentManager.CurrentTimeSegment
        Dim currentStep As Integer = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimestep(cycleTime)
        Dim nextStep As Integer = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.NextTimestep(cycleTime)

        ' Time segment 0, a missing data set or an unknown entry link each give Nothing, so no
        ' queue is drawn.
        If timeSegment = 0 Then
            result = Nothing
        ElseIf NetconDataTransyt.DataFileTransyt(timeSegment) Is Nothing Then
            result = Nothing
        Else
            Dim approach As NetworkModel.Approach = NetconDataTransyt.DataFileTransyt(timeSegment).InputData.FindLink(Crossing.XDataNodeItemPedestrianCrossing.Sides(sideNumber - 1).EntryLink)
            If approach Is Nothing Then
                result = Nothing
            ElseIf approach.Network.TimesegmentCount <> NetconData.DataFile.TimeSegmentManager.NumberOfTimeSegments Then
                result = Nothing
            ElseIf approach.Network.TimeSteps <> NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.NumberOfTimesteps(cycleTime) Then
                result = Nothing
            Else
                Dim stoplineData As IStopline = NetconDataTransyt.DataFileTransyt(timeSegment).Stoplines(approach.Stopline)
                Dim stoplineSet As IStoplineSet = NetconDataTransyt.DataFileTransyt(timeSegment)(approach)
                Dim detailedResults As IStoplineDetailedResults = stoplineData.results
                Dim setResults As IStoplineResults = stoplineSet.Results
                ' Animation fraction between the current and next time step, used for
                ' interpolation.
                Dim fraction As Double = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT(cycleTime)

                ' Link queue results on the stopline set are tried before cell model results on
                ' the stopline itself.
                If TypeOf setResults Is LinkQueueResults Then
                    Dim queueResults As LinkQueueResults = CType(setResults, LinkQueueResults)
                    Dim currentWindow As QueueWindow = queueResults.queues(currentStep)
                    Dim nextWindow As QueueWindow = queueResults.queues(nextStep)
                    Dim queueStart As Double = currentWindow.QueueStart.value
                    Dim queueEnd As Double = currentWindow.QueueEnd.value
                    If NetconDataTransyt.GraphicsOptionsFileTransyt.InterpolateValues.Value Then
                        Dim nextStart As Double = nextWindow.QueueStart.value
                        Dim nextEnd As Double = nextWindow.QueueEnd.value
                        ' Interpolation moves both ends toward the next step unless the next end
                        ' is 0: start 2, end 10, next 4 and 14 at a fraction of 0.25 give 2.5 and
                        ' 11.
                        If nextEnd <> 0 Then
                            queueStart += fraction * (nextStart - queueStart)
                            queueEnd += fraction * (nextEnd - queueEnd)
                        End If
                    End If
                    result = New Tuple(Of Double, Double, QueueSource)(queueStart, queueEnd, QueueSource.Queues)
                ElseIf TypeOf detailedResults Is CtmResult Then
                    Dim ctmResults As CtmResult = CType(detailedResults, CtmResult)
                    ' The cell model gives only the back of queue, so the range always starts at
                    ' 0; a current 8 and next 12 at a fraction of 0.5 give an end of 10.
                    Dim currentOccupancy As MeasureModel.Occupancy = ctmResults.TimestepsCtm(currentStep).QueueBack
                    Dim nextOccupancy As MeasureModel.Occupancy = ctmResults.TimestepsCtm(nextStep).QueueBack
                    Dim queueStart As Double = 0
                    Dim queueEnd As Double = currentOccupancy.value
                    If NetconDataTransyt.GraphicsOptionsFileTransyt.InterpolateValues.Value Then
                        Dim nextEnd As Double = nextOccupancy.value
                        If nextEnd <> 0 Then
                            queueStart = 0
                            queueEnd += fraction * (nextEnd - queueEnd)
                        End If
                    End If
                    result = New Tuple(Of Double, Double, QueueSource)(queueStart, queueEnd, QueueSource.Ctm)
                Else
                    result = Nothing
                End If
            End If
        End If

        Return result
    End Function

    Private Sub DrawCellOverlays(seg As NetconLineSegment, is3D As Boolean, displayOption As DataLeafAdapter)
        ' Cells are drawn when sources, flow arrows or a cell box mode is on, but only after both
        ' flow samples exist.
        If (NetconDataTransyt.GraphicsOptionsTransyt.CtmSources.Value Or Not (displayOption.Value = LinkDisplayOption.LinkDisplayMode.None) Or NetconDataTransyt.GraphicsOptionsTransyt.CtmFlowArrows.Value) AndAlso Not (ctrlUntil Is Nothing Or ctrlAfter Is Nothing) Then
            ' Each sample is drawn once with cells and once with link arrows, and the two calls
            ' differ only in the sample and the boolean flag.
            CellOverlayRenderer.DrawOverlayCellsReversed(NetconDataTransyt, displayOption.Value, seg, ctrlUntil, 1, False, True, is3D)
            CellOverlayRenderer.DrawOverlayCellsReversed(NetconDataTransyt, displayOption.Value, seg, ctrlAfter, 1, False, False, is3D)
            CellOverlayRenderer.DrawLinkArrows(NetconDataTransyt, seg, ctrlUntil, 1, False, True)
            CellOverlayRenderer.DrawLinkArrows(NetconDataTransyt, seg, ctrlAfter, 1, False, False)
        End If
    End Sub

    Private Sub DrawLengthBar(seg As NetconLineSegment, colour As Colour, startOffset As Double, endOffset As Double, startWidth As Double, endWidth As Double, startFraction As Double, endFraction As Double, reverse As Boolean)
        ' The segment's state 1 lightens both the fill and the black border.
        Dim borderColour As New Colour(0, 0, 0, 1, Colour.ColourSpace.OpenGl)
        If seg.HasState(1, Nothing) Then
            colour = colour.BlendWithWhite()
            borderColour = borderColour.BlendWithWhite()
        End If

        Dim startFrame As LineFrame
        Dim endFrame As LineFrame
        ' Reversing mirrors the span: fractions a to b become 1 - b to 1 - a, so 0 to 1.2 becomes
        ' -0.2 to 1.
        If reverse Then
            Dim temp As Double = endFraction
            endFraction = 1 - startFraction
            startFraction = 1 - temp
        End If

        ' The Extend modes let fractions outside 0 to 1 land beyond the segment's ends; if either
        ' frame is Nothing, nothing is drawn.
        startFrame = seg.LineSegment.GetPositionAt(startFraction, PositionMode.ExtendStart)
        endFrame = seg.LineSegment.GetPositionAt(endFraction, PositionMode.ExtendEnd)

        If startFrame IsNot Nothing AndAlso endFrame IsNot Nothing Then
            ' Offsets and widths are scaled by 0.1: a link width of 3 puts the first bar from -0.3
            ' to +0.3 across the segment.
            Dim corner1 As Vector3D = startFrame.Position + seg.VectorPerpendicular * (startOffset * 0.1)
            Dim corner2 As Vector3D = corner1 + seg.VectorPerpendicular * (startWidth * 0.1)
            Dim corner4 As Vector3D = endFrame.Position + seg.VectorPerpendicular * (endOffset * 0.1)
            Dim corner3 As Vector3D = corner4 + seg.VectorPerpendicular * (endWidth * 0.1)

            colour.ApplyGlColor()
            OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
            OpenGL.GL.GLNormal3d(0, 0, 1)
            OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
            OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
            OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
            OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
            OpenGL.GL.GLEnd()

            borderColour.ApplyGlColorWithAlpha(1)
            OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
            OpenGL.GL.GLNormal3d(0, 0, 1)
            OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
            OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
            OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
            OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
            OpenGL.GL.GLEnd()
        End If
    End Sub

    Private Sub DrawEndMarker(seg As NetconLineSegment)
        ' The matrix is set to the end vertex, rotated to the text angle and shifted by TextFlip,
        ' then popped; the look marking is drawn afterward with its own positions and colours.
        Dim thickness As Single = CSng(NetconDataTransyt.GraphicsOptionsTransyt.LineThickness)
        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(seg.VertexEnd.x, seg.VertexEnd.y, seg.VertexEnd.z)
        OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(seg.TextAngle) - 90, 0, 0, 1)
        OpenGL.GL.GLTranslated(thickness * 1.5 * seg.TextFlip, 0, 0)
        Dim colour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        If seg.HasState(1, Nothing) Then
            colour = colour.BlendWithWhite()
        End If
        colour.ApplyGlColorWithAlpha(1)
        OpenGL.GL.GLPopMatrix()
        ' The end marker passes atStart False, so the marking uses side 2 data and the reversed
        ' direction.
        DrawLookMarking(seg, False)
    End Sub

    Private Sub DrawOutlinedTriangle(point1 As Vector3D, point2 As Vector3D, point3 As Vector3D, colour As Colour, borderColour As Colour)
        ' The fill is drawn first, then a border in the second colour on top.
        colour.ApplyGlColorWithAlpha(1)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
        OpenGL.GL.GLVertex3d(point1.x, point1.y, point1.z)
        OpenGL.GL.GLVertex3d(point2.x, point2.y, point2.z)
        OpenGL.GL.GLVertex3d(point3.x, point3.y, point3.z)
        OpenGL.GL.GLEnd()

        borderColour.ApplyGlColorWithAlpha(1)
        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINE_LOOP)
        OpenGL.GL.GLVertex3d(point1.x, point1.y, point1.z)
        OpenGL.GL.GLVertex3d(point2.x, point2.y, point2.z)
        OpenGL.GL.GLVertex3d(point3.x, point3.y, point3.z)
        OpenGL.GL.GLEnd()
    End Sub

    ''' <summary>
    ''' Display the crossing id and name beside the middle of the segment
    ''' </summary>
    ''' <param name="seg">the segment to render on</param>
    Private Sub DrawCrossingLabels(seg As NetconLineSegment)
        ' Labels are centred halfway along this segment only, and the frame is rotated 90 degrees
        ' less than the text angle.
        Dim linelength As Double = (seg.VertexEnd - seg.VertexStart).Length()

        Dim posit As Vector3D = seg.VertexStart + seg.VectorDirection * (linelength / 2)

        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(posit.x, posit.y, posit.z)
        OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(seg.TextAngle) - 90, 0, 0, 1)

        Dim flip As Integer = seg.TextFlip * (-1)

        Dim col As Colour

        If NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdShow.Value Then
            col = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdColour.Value
            Dim scale As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdSize.Value

            If seg.HasState(1, Nothing) Then
                col = col.BlendWithWhite()
            End If

            col.ApplyGlColorWithAlpha(1)
            OpenGL.GL.GLPushMatrix()
            ' The ID is offset by -TextFlip times (half the link width + 0.5 + OffsetShadow):
            ' width 3 and shadow 0.6 give 2.6 units.
            OpenGL.GL.GLTranslated(0, -seg.TextFlip * (NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value / 2 + 0.5 + OffsetShadow), 0)
            OpenGL.GL.GLScaled(scale, scale, 1)
            NetconData.OpenGLView.FontBold.Print(Crossing.ID, 0, seg.TextFlip)
            OpenGL.GL.GLPopMatrix()
        End If

        If NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextNameShow.Value Then
            Dim crossingName As String = Crossing.XDataNodeItemPedestrianCrossing.Name.Value
            col = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkIdColour.Value
            Dim scale As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkTextNameSize.Value

            If seg.HasState(1, Nothing) Then
                col = col.BlendWithWhite()
            End If

            col.ApplyGlColorWithAlpha(1)
            OpenGL.GL.GLPushMatrix()
            ' The name is offset by the same distance but without TextFlip, and it uses the ID
            ' colour at the name size.
            OpenGL.GL.GLTranslated(0, -(NetconDataTransyt.GraphicsOptionsFileTransyt.LinkWidth.Value / 2 + 0.5 + OffsetShadow), 0)
            OpenGL.GL.GLScaled(scale, scale, 0)
            NetconData.OpenGLView.FontNormal.Print(Crossing.XDataNodeItemPedestrianCrossing.Name.Value, 0, -seg.TextFlip)
            OpenGL.GL.GLPopMatrix()
        End If

        OpenGL.GL.GLPopMatrix()
    End Sub

    Private Sub DisplayDetails(seg As NetconLineSegment)
        DrawCrossingLabels(seg)
    End Sub

    ''' <summary>
    ''' Gets the side of the crossing from which traffic approaches, as seen by a pedestrian
    ''' </summary>
    Private Function GetLookDirectionSign(crossingSide As Side) As Integer
        ' Look left gives -1 and look right +1; look both takes its sign from the file's driving
        ' side, right giving -1 and left +1.
        Dim lookDirection As PedestrianLookSetting.PedestrianLookDirection = crossingSide.PedestrianLookDirection.Value
        Dim sign As Integer = 1
        Select Case lookDirection
            Case PedestrianLookSetting.PedestrianLookDirection.LookLeft
                sign = -1
            Case PedestrianLookSetting.PedestrianLookDirection.LookRight
                sign = 1
            Case PedestrianLookSetting.PedestrianLookDirection.LookLeftAndRight
                Select Case NetconDataTransyt.DataFileTransyt.TransytData.FileDescription.DrivingSide.Value
                    Case DrivingSideSetting.DrivingSide.Right
                        sign = -1
                    Case DrivingSideSetting.DrivingSide.Left
                        sign = 1
                    Case Else
                        ' Any other driving side or look direction throws, stopping the overlay
                        ' drawing.
                        Throw New NotImplementedException("Unknown Driving Side")
                End Select
            Case Else
                Throw New NotImplementedException("Unknown Look Direction")
        End Select
        Return sign
    End Function

    Private Function GetVehicleDirectionSign(crossingSide As Side) As Integer
        Dim direction As FirstVehicleDirectionSetting.FirstVehicleDirection = crossingSide.FirstVehicleDirection.Value
        ' Starts from the look sign and flips it for traffic into the junction: look right into
        ' the junction gives -1; out of the junction and other values keep it.
        Dim sign As Integer = GetLookDirectionSign(crossingSide)
        If direction = FirstVehicleDirectionSetting.FirstVehicleDirection.IntoJunction Then
            sign = sign * -1
        ElseIf direction = FirstVehicleDirectionSetting.FirstVehicleDirection.OutOfJunction Then
            sign = sign * 1
        End If
        Return sign
    End Function

    ''' <summary>
    ''' Draws a line of arrow heads showing the direction of traffic, with a label at its start
    ''' </summary>
    Private Sub DrawTrafficArrow(fromPoint As Vector3D, toPoint As Vector3D, textLabel As String)
        ' Four heads sit at 0.1, 0.4, 0.7 and 1.0 along the line, each 1.5 long and 1.4 wide;
        ' colour comes from the caller's current GL colour.
        Dim direction As Vector3D = (toPoint - fromPoint).Normalized()
        Dim perpendicular As Vector3D = direction.Cross(New Vector3D(0, 0, 1))
        Dim labelPosition As Vector3D = fromPoint - direction * 1
        Dim arrowPoints As New List(Of Vector3D)
        arrowPoints.Add(fromPoint + (toPoint - fromPoint) * 0.1)
        arrowPoints.Add(fromPoint + (toPoint - fromPoint) * 0.4)
        arrowPoints.Add(fromPoint + (toPoint - fromPoint) * 0.7)
        arrowPoints.Add(toPoint)

        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
        OpenGL.GL.GLVertex3d(fromPoint.x, fromPoint.y, fromPoint.z)
        OpenGL.GL.GLVertex3d(toPoint.x, toPoint.y, toPoint.z)
        OpenGL.GL.GLEnd()

        OpenGL.GL.GLBegin(OpenGL.GL.gl_TRIANGLES)
        Dim angle As Double
        Dim alignment As Integer
        For Each arrowPoint As Vector3D In arrowPoints
            Dim left As Vector3D = arrowPoint - direction * 1.5 + perpendicular * 0.7
            Dim right As Vector3D = arrowPoint - direction * 1.5 - perpendicular * 0.7
            OpenGL.GL.GLVertex3d(arrowPoint.x, arrowPoint.y, arrowPoint.z)
            OpenGL.GL.GLVertex3d(right.x, right.y, right.z)
            OpenGL.GL.GLVertex3d(left.x, left.y, left.z)
        Next
        OpenGL.GL.GLEnd()

        ' The label is rotated to the arrow; when the camera does not face the arrow's direction
        ' it turns 180 degrees and its alignment flips so it stays readable.
        angle = Vector3D.RadiansToDegrees(direction.SignedAngleX(New Vector3D(0, 1, 0)))
        alignment = 1
        If Not NetconDataTransyt.Camera.IsFacing(direction) Then
            angle -= 180
            alignment = -1
        End If

        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(labelPosition.x, labelPosition.y, labelPosition.z)
        OpenGL.GL.GLScalef(3, 3, 1)
        OpenGL.GL.GLRotated(angle + 90, 0, 0, 1)
        NetconDataTransyt.OpenGLView.FontNormal.Print(textLabel, alignment, 0)
        OpenGL.GL.GLPopMatrix()
    End Sub

    ''' <summary>
    ''' Draws an arrow showing the direction of the junction, with a label at its head
    ''' </summary>
    Private Sub DrawJunctionArrow(fromPoint As Vector3D, toPoint As Vector3D, textLabel As String)
        Dim direction As Vector3D = (toPoint - fromPoint).Normalized()
        Dim perpendicular As Vector3D = direction.Cross(New Vector3D(0, 0, 1))
        ' The head lines run 1 unit back and 1 unit aside from the tip, and the label sits 1 unit
        ' beyond the tip.
        Dim headLeft As Vector3D = toPoint - direction + perpendicular
        Dim headRight As Vector3D = toPoint - direction - perpendicular
        Dim labelPosition As Vector3D = toPoint + direction * 1

        OpenGL.GL.GLBegin(OpenGL.GL.gl_LINES)
        OpenGL.GL.GLVertex3d(fromPoint.x, fromPoint.y, fromPoint.z)
        OpenGL.GL.GLVertex3d(toPoint.x, toPoint.y, toPoint.z)
        OpenGL.GL.GLVertex3d(toPoint.x, toPoint.y, toPoint.z)
        OpenGL.GL.GLVertex3d(headLeft.x, headLeft.y, headLeft.z)
        OpenGL.GL.GLVertex3d(toPoint.x, toPoint.y, toPoint.z)
        OpenGL.GL.GLVertex3d(headRight.x, headRight.y, headRight.z)
        OpenGL.GL.GLEnd()

        Dim angle As Double = Vector3D.RadiansToDegrees(direction.SignedAngleX(New Vector3D(0, 1, 0)))
        ' The alignment starts at -1, the reverse of the traffic arrow, because the label is at
        ' the head rather than the tail.
        Dim alignment As Integer = -1
        If Not NetconDataTransyt.Camera.IsFacing(direction) Then
            angle -= 180
            alignment = 1
        End If

        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(labelPosition.x, labelPosition.y, labelPosition.z)
        OpenGL.GL.GLScalef(3, 3, 1)
        OpenGL.GL.GLRotated(angle + 90, 0, 0, 1)
        NetconDataTransyt.OpenGLView.FontNormal.Print(textLabel, alignment, 0)
        OpenGL.GL.GLPopMatrix()
    End Sub

    Private Sub DrawStartMarker(seg As NetconLineSegment)
        ' Mirrors DrawEndMarker at the start vertex with the TextFlip shift negated, then draws
        ' the start look marking.
        Dim thickness As Single = CSng(NetconDataTransyt.GraphicsOptionsTransyt.LineThickness)
        OpenGL.GL.GLPushMatrix()
        OpenGL.GL.GLTranslated(seg.VertexStart.x, seg.VertexStart.y, seg.VertexStart.z)
        OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(seg.TextAngle) - 90, 0, 0, 1)
        OpenGL.GL.GLTranslated(-thickness * 1.5 * seg.TextFlip, 0, 0)
        Dim colour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        If seg.HasState(1, Nothing) Then
            colour = colour.BlendWithWhite()
        End If
        colour.ApplyGlColorWithAlpha(1)
        OpenGL.GL.GLPopMatrix()
        DrawLookMarking(seg, True)
    End Sub

    ''' <summary>
    ''' Draws the overlay box colour under the segment
    ''' </summary>
    Private Sub DrawOverlayBox(seg As NetconLineSegment)
        ' A Nothing overlay colour means no box is drawn on this segment.
        Dim boxColour As Colour = CellOverlayRenderer.GetOverlayColour(NetconDataTransyt, Crossing.XDataNodeItem)
        If boxColour IsNot Nothing Then
            If seg.HasState(1, Nothing) Then
                boxColour = boxColour.BlendWithWhite()
            End If
            boxColour.ApplyGlColor()

            ' The box extends the overlay box width either side of the centreline for the full
            ' segment.
            Dim width As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxWidth.Value
            Dim v1 As Vector3D = seg.VertexEnd - seg.VectorPerpendicular * width
            Dim v2 As Vector3D = seg.VertexEnd + seg.VectorPerpendicular * width
            Dim v3 As Vector3D = seg.VertexStart + seg.VectorPerpendicular * width
            Dim v4 As Vector3D = seg.VertexStart - seg.VectorPerpendicular * width

            OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
            OpenGL.GL.GLVertex3d(v1.x, v1.y, v1.z)
            OpenGL.GL.GLVertex3d(v4.x, v4.y, v4.z)
            OpenGL.GL.GLVertex3d(v3.x, v3.y, v3.z)
            OpenGL.GL.GLVertex3d(v2.x, v2.y, v2.z)
            OpenGL.GL.GLEnd()
        End If
    End Sub

    ''' <summary>
    ''' Draws the pavement or island marker and the look direction text at one end of the crossing
    ''' </summary>
    Private Sub DrawLookMarking(seg As NetconLineSegment, atStart As Boolean)
        ' At the start the direction runs along the segment into the crossing; at the end it is
        ' reversed so it again points inward.
        Dim position As Vector3D = Nothing
        Dim direction As Vector3D = Nothing
        If atStart Then
            position = seg.StartBend.Bend.Position.Value
            direction = seg.VectorDirection
        Else
            position = seg.EndBend.Bend.Position.Value
            direction = New Vector3D(0, 0, 0) - seg.VectorDirection
        End If

        ' The marker sits 1.5 units back from the bend, outside the crossing; its size is three
        ' times the link arrow size.
        position = position - direction * 1.5
        Dim perpendicular As Vector3D = direction.Cross(New Vector3D(0, 0, 1))
        Dim size As Double = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkArrowSize.Value * 3
        Dim markerColour As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.LinkPedArrowsColour.Value
        If seg.HasState(1, Nothing) Then
            markerColour = markerColour.BlendWithWhite()
        End If

        Dim borderColour As New Colour(0, 0, 0)
        If HasState(1, Nothing) Then
            borderColour = borderColour.BlendWithWhite()
        End If

        ' Markers and look text are drawn only when walking on red is allowed.
        If Crossing.XDataNodeItemPedestrianCrossing.AllowWalkOnRed.IsTrue Then
            ' And binds tighter than Or: pavement style at whichever end is being drawn gives the
            ' pavement marker, and anything else gives the island.
            If atStart And Crossing.StartStyle = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement Or Not atStart And Crossing.EndStyle = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement Then
                DrawPavementMarker(position, direction, perpendicular, size, markerColour, borderColour)
            Else
                DrawIslandMarker(position, direction, perpendicular, size, markerColour, borderColour)
            End If

            Dim lookText As String = ""
            Dim lookDirection As PedestrianLookSetting.PedestrianLookDirection
            If atStart Then
                lookDirection = Crossing.XDataNodeItemPedestrianCrossing.Sides(0).PedestrianLookDirection.Value
            Else
                lookDirection = Crossing.XDataNodeItemPedestrianCrossing.Sides(1).PedestrianLookDirection.Value
            End If

            Select Case lookDirection
                Case PedestrianLookSetting.PedestrianLookDirection.LookLeft
                    lookText = Translator.Translate("LOOK LEFT")
                Case PedestrianLookSetting.PedestrianLookDirection.LookRight
                    lookText = Translator.Translate("LOOK RIGHT")
                Case PedestrianLookSetting.PedestrianLookDirection.LookLeftAndRight
                    lookText = Translator.Translate("LOOK BOTH")
                Case Else
                    Throw New Exception("Unknown Look Direction")
            End Select

            ' Text sits 4 units inward from the marker, which puts it 2.5 units inside the
            ' crossing end.
            If lookText <> "" Then
                Dim textPosition As Vector3D = position + direction * 4
                Dim textAngle As Double = seg.TextAngle
                ' The angle turns by pi when TextFlip is 1 and again at the start, so TextFlip 1
                ' at the start gives a full turn and the angle is unchanged.
                If seg.TextFlip = 1 Then
                    textAngle += Math.PI
                End If
                If atStart Then
                    textAngle += Math.PI
                End If

                OpenGL.GL.GLColor4d(0, 0, 0, 1)
                OpenGL.GL.GLPushMatrix()
                OpenGL.GL.GLTranslated(textPosition.x, textPosition.y, textPosition.z)
                OpenGL.GL.GLRotated(Vector3D.RadiansToDegrees(textAngle), 0, 0, 1)
                OpenGL.GL.GLScalef(1.5F, 1.5F, 0.0F)
                NetconData.OpenGLView.FontNormal.Print(lookText, 0, -1)
                OpenGL.GL.GLPopMatrix()
            End If
        End If
    End Sub

    Private Sub DrawIslandMarker(position As Vector3D, direction As Vector3D, perpendicular As Vector3D, size As Double, colour As Colour, borderColour As Colour)
        ' The tip points into the crossing with its base one size back and two sizes wide: size 3
        ' gives a base 3 back, spanning ±3.
        Dim tip As Vector3D = position
        Dim corner1 As Vector3D = position - direction * size + perpendicular * size
        Dim corner2 As Vector3D = position - direction * size - perpendicular * size
        DrawOutlinedTriangle(corner2, corner1, tip, colour, borderColour)
    End Sub

    Private Sub DrawPavementMarker(position As Vector3D, direction As Vector3D, perpendicular As Vector3D, size As Double, colour As Colour, borderColour As Colour)
        ' Each point is placed at position plus (sine times direction + cosine times
        ' perpendicular) times a radius; these angles are all negative and greater than -pi, so
        ' every point falls behind the position, away from the crossing.
        Dim angle1 As Double = -0.3141592653589793
        Dim angle2 As Double = -0.6283185307179586
        Dim angle3 As Double = -1.017876019763093
        Dim angle4 As Double = -1.1780972450961724
        Dim angle5 As Double = -1.5707963267948966
        Dim angle6 As Double = -1.9634954084936207
        Dim angle7 As Double = -2.1205750411731104
        Dim angle8 As Double = -2.5132741228718345
        Dim angle9 As Double = -2.827433388230814

        ' The outer and far points share a radius of twice the size, while each inner point stays
        ' 0.5 from the position, so each triangle narrows to almost a point there.
        Dim outerOffset As Double = size * 2
        Dim innerOffset As Double = 0.5
        Dim farOffset As Double = size * 2

        Dim x1 As Vector3D = position + direction * Math.Sin(angle1) * outerOffset + perpendicular * Math.Cos(angle1) * outerOffset
        Dim x2 As Vector3D = position + direction * Math.Sin(angle2) * innerOffset + perpendicular * Math.Cos(angle2) * innerOffset
        Dim x3 As Vector3D = position + direction * Math.Sin(angle3) * farOffset + perpendicular * Math.Cos(angle3) * farOffset

        Dim y1 As Vector3D = position + direction * Math.Sin(angle4) * outerOffset + perpendicular * Math.Cos(angle4) * outerOffset
        Dim y2 As Vector3D = position + direction * Math.Sin(angle5) * innerOffset + perpendicular * Math.Cos(angle5) * innerOffset
        Dim y3 As Vector3D = position + direction * Math.Sin(angle6) * farOffset + perpendicular * Math.Cos(angle6) * farOffset

        Dim z1 As Vector3D = position + direction * Math.Sin(angle7) * outerOffset + perpendicular * Math.Cos(angle7) * outerOffset
        Dim z2 As Vector3D = position + direction * Math.Sin(angle8) * innerOffset + perpendicular * Math.Cos(angle8) * innerOffset
        Dim z3 As Vector3D = position + direction * Math.Sin(angle9) * farOffset + perpendicular * Math.Cos(angle9) * farOffset

        ' Three triangles, each from one group of three angles, share the same fill and border
        ' colours.
        DrawOutlinedTriangle(x1, x2, x3, colour, borderColour)

        DrawOutlinedTriangle(y1, y2, y3, colour, borderColour)

        DrawOutlinedTriangle(z1, z2, z3, colour, borderColour)
    End Sub

    ''' <summary>
    ''' Draws the signal state box at one end of the crossing
    ''' </summary>
    Private Sub DrawStoplineSignal(seg As NetconLineSegment, atStart As Boolean)
        ' The box is 1 unit deep and 8 wide, centred on the end bend and square to the segment.
        If NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplineSignals.Value Then
            Dim position As Vector3D = Nothing
            Dim direction As Vector3D = Nothing
            If atStart Then
                position = seg.StartBend.Bend.Position.Value
                direction = seg.VectorDirection
            Else
                position = seg.EndBend.Bend.Position.Value
                direction = New Vector3D(0, 0, 0) - seg.VectorDirection
            End If

            Dim perpendicular As Vector3D = direction.Cross(New Vector3D(0, 0, 1))
            Dim halfWidth As Double = 4
            Dim corner1 As Vector3D = position - direction * 0.5 + perpendicular * halfWidth
            Dim corner2 As Vector3D = position - direction * 0.5 - perpendicular * halfWidth
            Dim corner3 As Vector3D = position + direction * 0.5 - perpendicular * halfWidth
            Dim corner4 As Vector3D = position + direction * 0.5 + perpendicular * halfWidth

            Dim signalColour As Colour = Nothing
            ' Both ends take their colour from the start status; other statuses draw no box.
            Dim state As Status = Crossing.GetStartStatus()
            If state = Status.Green Then
                signalColour = GlobalSettings.DefaultColorOne
            ElseIf state = Status.Red Then
                signalColour = GlobalSettings.DefaultColorThree
            ElseIf state = Status.Amber Then
                signalColour = GlobalSettings.DefaultColorFour
            End If

            If signalColour IsNot Nothing Then
                If HasState(1, Nothing) Then
                    signalColour = signalColour.BlendWithWhite()
                End If
                signalColour.ApplyGlColorWithAlpha(1)
                OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)
                OpenGL.GL.GLVertex3d(corner1.x, corner1.y, corner1.z)
                OpenGL.GL.GLVertex3d(corner4.x, corner4.y, corner4.z)
                OpenGL.GL.GLVertex3d(corner3.x, corner3.y, corner3.z)
                OpenGL.GL.GLVertex3d(corner2.x, corner2.y, corner2.z)
                OpenGL.GL.GLEnd()
            End If
        End If
    End Sub

    Private Sub _line_SegmentRender3D(seg As NetconLineSegment) Handles _line.SegmentRender3D
        ''show the overlay block at the end of the link
        If seg.EndBend.EndSegment Is Nothing AndAlso NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ValueComparison Then
            ''get the name of the attribute we want to select for this display node
            Dim id As String = NetconDataTransyt.GraphicsOptionsTransyt.FlowVariable
            Dim upper As Double = NetconDataTransyt.GraphicsOptionsTransyt.MaxFlow
            Dim lower As Double = NetconDataTransyt.GraphicsOptionsTransyt.MinFlow

            ' The value is picked from the crossing data by the flow variable path; when it is
            ' missing, the error style colour and a value of 1.0 are used.
            Dim imobject As IXmlTextSerializable = DataModelUtilities.UtilDataModelXPathHelper.SelectValue(Crossing.XDataNodeItemPedestrianCrossing, id)

            Dim autAlias As Colour
            Dim valueAlias As Double = 1.0
            If (imobject Is Nothing) Then
                autAlias = FileValidator.GetSeverityStyle(ViewMode.Error2)
            Else
                autAlias = NetconDataTransyt.GraphicsOptionsFileTransyt.OverlayBoxRootColour.Value
                valueAlias = DataModelUtilities.UtilDataModelIO.GetDouble(imobject)
            End If

            ' The height fraction is (value - min) / (max - min): a minimum of 0, a maximum of
            ' 2000 and a value of 500 give 0.25.
            Dim fraction As Double = (valueAlias - NetconDataTransyt.GraphicsOptionsTransyt.MinFlow) / (NetconDataTransyt.GraphicsOptionsTransyt.MaxFlow - NetconDataTransyt.GraphicsOptionsTransyt.MinFlow)

            Dim length As Vector3D = seg.VectorDirection
            Dim perpendicular As Vector3D = seg.VectorPerpendicular
            ' The box height is 10 times the fraction, so 0.25 makes it 2.5 units tall.
            Dim widen As Vector3D = New Vector3D(0, 0, 10 * fraction)

            Dim one As Vector3D = seg.VertexEnd + length + perpendicular
            Dim two As Vector3D = seg.VertexEnd + length - perpendicular
            Dim three As Vector3D = seg.VertexEnd - length - perpendicular
            Dim four As Vector3D = seg.VertexEnd - length + perpendicular

            Dim five As Vector3D = seg.VertexEnd + length + perpendicular + widen
            Dim six As Vector3D = seg.VertexEnd + length - perpendicular + widen
            Dim seven As Vector3D = seg.VertexEnd - length - perpendicular + widen
            Dim eight As Vector3D = seg.VertexEnd - length + perpendicular + widen

            ' Four side faces are drawn, each with its outward normal; the box has no top or
            ' bottom face.
            OpenGL.GL.GLBegin(OpenGL.GL.gl_QUADS)

            autAlias.ApplyGlColorWithAlpha(1)
            OpenGL.GL.GLNormal3d(length.x, length.y, length.z)
            OpenGL.GL.GLVertex3d(one.x, one.y, one.z)
            OpenGL.GL.GLVertex3d(five.x, five.y, five.z)
            OpenGL.GL.GLVertex3d(six.x, six.y, six.z)
            OpenGL.GL.GLVertex3d(two.x, two.y, two.z)

            OpenGL.GL.GLNormal3d(-perpendicular.x, -perpendicular.y, -perpendicular.z)
            OpenGL.GL.GLVertex3d(six.x, six.y, six.z)
            OpenGL.GL.GLVertex3d(seven.x, seven.y, seven.z)
            OpenGL.GL.GLVertex3d(three.x, three.y, three.z)
            OpenGL.GL.GLVertex3d(two.x, two.y, two.z)

            OpenGL.GL.GLNormal3d(-length.x, -length.y, -length.z)
            OpenGL.GL.GLVertex3d(seven.x, seven.y, seven.z)
            OpenGL.GL.GLVertex3d(eight.x, eight.y, eight.z)
            OpenGL.GL.GLVertex3d(four.x, four.y, four.z)
            OpenGL.GL.GLVertex3d(three.x, three.y, three.z)

            OpenGL.GL.GLNormal3d(perpendicular.x, perpendicular.y, perpendicular.z)
            OpenGL.GL.GLVertex3d(eight.x, eight.y, eight.z)
            OpenGL.GL.GLVertex3d(five.x, five.y, five.z)
            OpenGL.GL.GLVertex3d(one.x, one.y, one.z)
            OpenGL.GL.GLVertex3d(four.x, four.y, four.z)
            OpenGL.GL.GLEnd()
        End If
    End Sub

    Private Sub _line_SegmentOnMouseDragStart(seg As NetconLineSegment, mouseDown As PickInput) Handles _line.SegmentOnMouseDragStart
        EventLogHelper.LogEvent(Me.NetconData.DataFile, Translator.Translate("Netcon - Link Segment Move"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
    End Sub

    Private Sub _line_SegmentOnMouseDragEnd(seg As NetconLineSegment, mouseDown As PickInput) Handles _line.SegmentOnMouseDragEnd
        ' Both bends of the dragged segment are pinned to zero height before the parent line is
        ' rebuilt.
        seg.LineSegment.EndBend.Position.ConstrainToXYAtZero()
        seg.LineSegment.StartBend.Position.ConstrainToXYAtZero()
        seg.LineSegment.Parent.Rebuild()
    End Sub

    Private Sub _line_SegmentOnMouseUpInternal(seg As NetconLineSegment, mouseDown As PickInput, mouseUp As PickInput) Handles _line.SegmentOnMouseUpInternal
        If ((mouseUp.Button = System.Windows.Forms.MouseButtons.Right) And seg.HitSelected) Then
            SegmentContextMenuAttach(seg, mouseUp)
        End If
    End Sub

    Public Sub AddSegmentDragItems(seg As NetconLineSegment, mouseDown As PickInput, mouseUp As PickInput, moving As List(Of MoveRequest)) Handles _line.SegmentGetItemsMoving
        If (seg.HitSelected) Then
            Dim diff As Vector3D = mouseUp.IntersectPoint - mouseDown.IntersectPoint
            ' Both bends move by the same mouse travel, so the segment shifts without turning.
            moving.Add(TransytNetconView.CreateMovableItem(seg.EndBend, diff, Grade.Medium))
            moving.Add(TransytNetconView.CreateMovableItem(seg.StartBend, diff, Grade.Medium))
        End If
    End Sub

    Private Sub SegmentContextMenuAttach(seg As NetconLineSegment, mouseDown As PickInput)
        ''update the state of the menu to determine whether we can
        ''remove segments from the pedestrian link
        UpdateControlValues(seg)

        ''we are setting the tag of the context to be a reference to this element.
        Dim menu As System.Windows.Forms.ContextMenuStrip = CType(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon).ctxPedCrossing
        ' The menu is tagged with the segment, so its handlers act on that segment.
        menu.Tag = seg
        Me.NetconData.ContextMenu.SetPendingContextMenu(menu)
    End Sub

    Private Sub UpdateControlValues(seg As NetconLineSegment)
        ' The shared crossing menu is refreshed on each right click: add and copy follow the add
        ' rules, delete follows the remove rules, and the item texts carry this crossing's ID.
        Dim menuForm As TRANSYTNetcon.Netcon.frmNetcon = CType(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)

        Dim d As System.Windows.Forms.ContextMenuStrip = menuForm.ctxPedCrossing

        Dim cr As PedestrianCrossing = Crossing.XDataNodeItemPedestrianCrossing
        If RuleRegistry.AddRemoveRules.CanAdd(NetconData.DataFile, cr) Then
            menuForm.mnuCopyPedCrossing.Enabled = True
            menuForm.mnuAddnewPedCrossing.Enabled = True
        Else
            menuForm.mnuCopyPedCrossing.Enabled = False
            menuForm.mnuAddnewPedCrossing.Enabled = False
        End If

        If RuleRegistry.AddRemoveRules.CanRemove(NetconData.DataFile, cr) Then
            menuForm.mnuDeletePedCrossing.Enabled = True
        Else
            menuForm.mnuDeletePedCrossing.Enabled = False
        End If

        ''a single segment can not be removed or straightened
        If (seg.EndBend.EndSegment Is Nothing And seg.StartBend.StartSegment Is Nothing) Then
            menuForm.mnuDeletePedCrossingSegment.Enabled = False
            menuForm.mnuStraightedPedCrossing.Enabled = False
        Else
            menuForm.mnuDeletePedCrossingSegment.Enabled = True
            menuForm.mnuStraightedPedCrossing.Enabled = True
        End If

        ''update the name of the menu
        menuForm.mnuCopyPedCrossing.Text = String.Format(Translator.Translate("Add copy of Pedestrian Crossing {0}"), Crossing.ID)
        menuForm.mnuDeletePedCrossing.Text = String.Format(Translator.Translate("Delete Pedestrian Crossing {0}"), Crossing.ID)

        ''update the ticked elements in the menu structure
        menuForm.mnuPedCrossingPhase.Enabled = True
        ' Click handlers are removed before the items are cleared so the discarded items no longer
        ' call into this view.
        For Each toolItem As Object In menuForm.mnuPedCrossingPhase.DropDownItems
            If (TypeOf toolItem Is ToolStripMenuItem) Then
                RemoveHandler CType(toolItem, ToolStripMenuItem).Click, AddressOf OnSignalPhaseClicked
            End If
        Next
        ' Clearing also removes the separator and second-phase entry added on the last open, so
        ' they appear only once below.
        menuForm.mnuPedCrossingPhase.DropDownItems.Clear()

        ' Phase items are listed only when the data names a controller stream and the stream was
        ' resolved.
        If (Crossing.XDataNodeItemPedestrianCrossing.Signals.ControllerStream.Value <> "" AndAlso Crossing.ControllerStream IsNot Nothing) Then
            ''create a menu item for each phase in the signal
            For Each stage As PlanPhase In Crossing.ControllerStream.SignalData.Phases.Values
                Dim lmnu As New ToolStripMenuItem(PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(NetconDataTransyt.DataFileTransyt, stage.XPhase).Heading)
                ' Each item's Tag holds the phase ID, which the click handler reads back; the
                ' crossing's current phase is ticked.
                lmnu.Tag = stage.Id
                AddHandler lmnu.Click, AddressOf OnSignalPhaseClicked

                If (Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase.Value = stage.Id) Then
                    lmnu.Checked = True
                Else
                    lmnu.Checked = False
                End If

                menuForm.mnuPedCrossingPhase.DropDownItems.Add(lmnu)
            Next
        End If

        ''create the second phase
        menuForm.mnuPedCrossingPhase.DropDownItems.Add(New ToolStripSeparator())
        ' The second-phase submenu is nested in the phase menu after a separator and rebuilt the
        ' same way.
        menuForm.mnuPedCrossingPhase.DropDownItems.Add(menuForm.mnuPedCrossingSecondPhase)
        For Each toolItem As Object In menuForm.mnuPedCrossingSecondPhase.DropDownItems
            If (TypeOf toolItem Is ToolStripMenuItem) Then
                RemoveHandler CType(toolItem, ToolStripMenuItem).Click, AddressOf OnSecondPhaseClicked
            End If
        Next
        menuForm.mnuPedCrossingSecondPhase.DropDownItems.Clear()

        If (Crossing.XDataNodeItemPedestrianCrossing.Signals.ControllerStream.Value <> "" AndAlso Crossing.ControllerStream IsNot Nothing) Then
            '' add a 'None' item to the Second Phase menu first
            Dim nonePhaseMenuItem As New ToolStripMenuItem("[None]")
            ' [None] is always first and is ticked when no second phase is set.
            nonePhaseMenuItem.Tag = "[None]"
            AddHandler nonePhaseMenuItem.Click, AddressOf OnSecondPhaseClicked

            If (Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value = String.Empty) Then
                nonePhaseMenuItem.Checked = True
            Else
                nonePhaseMenuItem.Checked = False
            End If
            menuForm.mnuPedCrossingSecondPhase.DropDownItems.Add(nonePhaseMenuItem)

            For Each stage As PlanPhase In Crossing.ControllerStream.SignalData.Phases.Values
                Dim lmnu As New ToolStripMenuItem(PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(NetconDataTransyt.DataFileTransyt, stage.XPhase).Heading)
                lmnu.Tag = stage.Id
                AddHandler lmnu.Click, AddressOf OnSecondPhaseClicked

                If (Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value = stage.Id) Then
                    lmnu.Checked = True
                Else
                    lmnu.Checked = False
                End If

                menuForm.mnuPedCrossingSecondPhase.DropDownItems.Add(lmnu)
            Next
        End If

        ''add the collection items to the menu
        d.Items.Add(menuForm.tssStoreCollection)
        ' The collection items are added to the crossing menu each time it is prepared.
        d.Items.Add(menuForm.mnuStoreNewCollection)
        d.Items.Add(menuForm.mnuAddToExistingCollection)

    End Sub

    Public Sub OnSignalPhaseClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tick reflects the state from when the menu was built: ticked clears the phase if it
        ' still matches; unticked sets it.
        Dim phaseName As String = CType(sender, ToolStripMenuItem).Tag.ToString()
        If CType(sender, ToolStripMenuItem).Checked Then
            ''if it is the phase for this pedestrian crossing then clear it
            If (Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase.Value = phaseName) Then
                Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase.Value = ""
            End If
        Else ''we clicked to tick it
            Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase.Value = phaseName
        End If

        ''need to update all signals
        NetconData.DataFile.RaiseRefresh(True, Me)
    End Sub

    Public Sub OnSecondPhaseClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim phaseName As String = CType(sender, ToolStripMenuItem).Tag.ToString()

        ' Clicking a ticked [None] sets Phase2Enabled True and leaves Phase2; clicking an unticked
        ' [None] clears Phase2 and disables it.
        If phaseName = "[None]" Then
            If CType(sender, ToolStripMenuItem).Checked Then
                Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.Value = True
            Else
                ''set second phase to be not active
                Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value = ""
                Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.Value = False
            End If
        Else
            ' Clicking a ticked phase clears and disables the second phase if it still matches; an
            ' unticked one becomes the second phase and is enabled.
            If CType(sender, ToolStripMenuItem).Checked Then
                ''if it is the second phase for this pedestrian crossing then clear it
                If (Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value = phaseName) Then
                    Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value = ""
                    Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.Value = False
                End If
            Else ''we clicked to tick it
                Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2.Value = phaseName
                Crossing.XDataNodeItemPedestrianCrossing.Signals.Phase2Enabled.Value = True
            End If
        End If

        ''need to update all signals
        NetconData.DataFile.RaiseRefresh(True, Me)
    End Sub

End Class

End Namespace
