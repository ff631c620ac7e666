' Draws one lane of a traffic stream on the network diagram, and handles picking, dragging and the
' right-click menu for its segments. The lane reuses its arm's bend line through a BendingLine,
' and the Handles clauses below receive that line's events. ComputeLayout turns each bend into two
' edge points, one at each of the lane's two cached offsets from the arm line. The face, selection
' and arrow drawing all read those points back from _cornersByBend, so layout has to run before
' any of them. Each overlay pass reads the current and next snapshots of the last lane analysis
' run, advances the LaneQueueTracker to the current time, and picks a queue-cell,
' interpolated-queue, density or combined drawing by the report display mode. Collision quads come
' from GetSegmentCorners; drags move both bends of the picked segment, and menu items are enabled
' from the data file's add and remove rules.
Imports FrameworkModelUnits
Imports OpenGL
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports App.Utilities
Imports DiagramRendering
Imports App.Traffic.Analysis
Imports App.Common
Imports AppGlobals
Imports AuditTrail
Imports BendContracts
Imports TransytResults
Imports TransytDiagram
Imports ArrowStyling
Imports Validation.Reporting
Imports ItemEditors
Imports System.Math
Imports LaneQueueModel
Namespace App.Views
Partial Public Class LaneDiagramObject
    Inherits ViewObjectBase

    ' Classes
    Public Class BendCorners
        ''' <summary>
        ''' Corner of the lane at this bend on the side given by the arm's cached distance for index
        ''' 0; filled by ComputeLayout and read back as SP1/SP2 by RenderLaneFace.
        ''' </summary>
        Public PositionStart As Vector3D

        ''' <summary>
        ''' Corner at the same bend on the side given by the cached distance for index 1;
        ''' RenderLaneFace joins these as SP3/SP4 to form the lane's other long edge.
        ''' </summary>
        Public PositionEnd As Vector3D
    End Class

    ' Instance variables
    Private _trs As ViewObjectTrafficStream
    ''' <summary>
    ''' The one TRANSYT view for this object; NetconData and NetconDataTransyt both return this same
    ''' reference, and ClearReferences drops it.
    ''' </summary>
    Private _netconDataTransyt As TransytNetconView = Nothing
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses in this class receive its bend and segment
    ''' events; it is built on the parent arm's line, so the lane follows the arm's bends.
    ''' </summary>
    Private WithEvents _line As BendingLine
    ''' <summary>
    ''' Keyed by the bends of _line and rebuilt from scratch by ComputeLayout. Readers index it
    ''' directly, so a bend missing from it makes them throw KeyNotFoundException.
    ''' </summary>
    Public _cornersByBend As Dictionary(Of DiagramRendering.NetconBend, BendCorners)
    ''' <summary>
    ''' Queue state for this lane. RenderCellOverlays calls its Update once per overlay pass, before
    ''' the queue drawing reads Queue, QueueTotal and QueuePendingArrivals; RenderLaneFace also
    ''' reads its signal state.
    ''' </summary>
    Private _animator As LaneQueueTracker
    Private _pointList As List(Of Vector3D)

    ' Properties
    Public ReadOnly Property Animator As LaneQueueTracker
        Get
            Return _animator
        End Get
    End Property

    ''' <summary>
    ''' The owning traffic stream view, the same object as ParentTrafficstream; FindLaneObject and
    ''' GetDescription walk up through it.
    ''' </summary>
    Public Overrides ReadOnly Property Parent() As DiagramElement
        Get
            Return _trs
        End Get
    End Property

    Public ReadOnly Property ParentTrafficstream() As ViewObjectTrafficStream
        Get
            Return _trs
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
    ''' Casts the base class's diagram item, so it throws InvalidCastException if that item is not a
    ''' LaneDiagramItem.
    ''' </summary>
    Public ReadOnly Property lane() As LaneDiagramItem
        Get
            Return DirectCast(_diagramObject, LaneDiagramItem)
        End Get
    End Property

    Public ReadOnly Property line() As BendingLine
        Get
            Return _line
        End Get
    End Property

    ''' <summary>
    ''' Only a 2D display list is built; 3D drawing goes through DrawOverlay3D, and
    ''' DrawDisplayList3D is empty.
    ''' </summary>
    Protected Overrides ReadOnly Property HasDisplayList2D() As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overrides ReadOnly Property HasDisplayList3D() As Boolean
        Get
            Return False
        End Get
    End Property

    'Constructors
    Public Sub New(netconDataIn As TransytNetconView, parentIn As ViewObjectTrafficStream, lane As LaneDiagramItem)
        MyBase.New(netconDataIn, lane)
        _trs = parentIn
        _netconDataTransyt = netconDataIn
        ' The lane's line is created over the parent arm's line, not over a line of its own, so
        ' bend moves on the arm show up here.
        _line = New BendingLine(netconDataIn, Me, lane.ParentTrafficstream.ParentArm.Line)
        _cornersByBend = New Dictionary(Of DiagramRendering.NetconBend, BendCorners)
        ' The tracker is given the lane's data item and the last lane analysis results object held
        ' by the data file when this constructor runs.
        _animator = New LaneQueueTracker(Me.lane.xDataNodeItemLane, _netconDataTransyt.DataFileTransyt.LastRunLaneAnalysisResults, "", "", "")
    End Sub
    'Class-specific methods
    Protected Overrides Sub ClearReferences()
        _trs = Nothing
        _netconDataTransyt = Nothing
        ' _line was created in the constructor, so this object disposes it before dropping the
        ' reference.
        If _line IsNot Nothing Then
            _line.Dispose()
        End If
        _line = Nothing
    End Sub

    Protected Overrides Sub DrawOverlay()

    End Sub

    ''' <summary>
    ''' Each bend gets a zero-radius circle at the bend position, so a bend's collision shape is a
    ''' single point; picking on area uses the segment quads built in
    ''' Line_SegmentRecalculateCollisionModel.
    ''' </summary>
    Private Sub Line_BendRecalculateCollisionModel(FrameworkModelMapping As DiagramRendering.NetconBend, bend As BoundingCircle) Handles _line.BendRecalculateCollisionModel
        With bend
            .sphereCenter = FrameworkModelMapping.Bend.Position.Value
            .Radius = 0
        End With
    End Sub

    Protected Overrides Sub ComputeLayout()
        ' Cleared first because Dictionary.Add below throws on a key already present, and the set
        ' of bends can change between layouts.
        _cornersByBend.Clear()

        For Each bendInternal As DiagramRendering.NetconBend In _line.Bends

            Dim viewData As New BendCorners
            ' Offsets of the two lane sides, index 0 and 1, applied along each segment's
            ' perpendicular from the arm line; they are the same for every bend in the loop.
            Dim distanceStart As Double = ParentTrafficstream.Trafficstream.ParentArm.GetCachedDistance(lane.XDataNodeItem, 0)
            Dim distEnd As Double = ParentTrafficstream.Trafficstream.ParentArm.GetCachedDistance(lane.XDataNodeItem, 1)
            Dim lateralOffset As Integer = 0
            ' Three kinds of bend: interior (segments on both sides), last (no segment after it)
            ' and first (no segment before it).
            If bendInternal.EndSegment IsNot Nothing And bendInternal.StartSegment IsNot Nothing Then
                ' existing segment
                Dim P1 As Vector3D = bendInternal.StartSegment.VertexEnd + bendInternal.StartSegment.VectorPerpendicular * distanceStart
                Dim P2 As Vector3D = bendInternal.EndSegment.VertexEnd + bendInternal.EndSegment.VectorPerpendicular * distanceStart
                Dim P3 As Vector3D = bendInternal.StartSegment.VertexEnd + bendInternal.StartSegment.VectorPerpendicular * distEnd
                Dim P4 As Vector3D = bendInternal.EndSegment.VertexEnd + bendInternal.EndSegment.VectorPerpendicular * distEnd
                Dim P5 As Vector3D = bendInternal.StartSegment.VertexStart + bendInternal.StartSegment.VectorPerpendicular * distEnd
                Dim P6 As Vector3D = bendInternal.EndSegment.VertexStart + bendInternal.EndSegment.VectorPerpendicular * distEnd
                Dim P7 As Vector3D = bendInternal.StartSegment.VertexStart + bendInternal.StartSegment.VectorPerpendicular * distanceStart
                Dim P8 As Vector3D = bendInternal.EndSegment.VertexStart + bendInternal.EndSegment.VectorPerpendicular * distanceStart
                ' P1 and P8 are the index-0 offsets of the shared vertex, each taken along its own
                ' segment's perpendicular. They match when both perpendiculars agree, as at a
                ' straight-through joint, and the shared point is then used as is; otherwise
                ' ComputeCornerPoint gives the joint point for that offset.
                If P1 = P8 Then
                    ' Using vertex
                    viewData.PositionStart = P1
                Else
                    ' Using corner point
                    viewData.PositionStart = bendInternal.StartSegment.ComputeCornerPoint(bendInternal.EndSegment, distanceStart)
                End If
                ' Same test for the index-1 side, using P3 and P6.
                If P3 = P6 Then
                    ' Using vertex
                    viewData.PositionEnd = P3
                Else
                    ' Using corner point
                    viewData.PositionEnd = bendInternal.StartSegment.ComputeCornerPoint(bendInternal.EndSegment, distEnd)
                End If
                ' Each bend is stored exactly once per layout; the Clear above keeps Add from
                ' throwing on a repeat layout.
                _cornersByBend.Add(bendInternal, viewData)
            ElseIf bendInternal.EndSegment Is Nothing Then
                ' Last segment
                viewData.PositionStart = bendInternal.Bend.Position.Value + bendInternal.StartSegment.VectorPerpendicular * distanceStart - bendInternal.StartSegment.VectorDirection * lateralOffset
                viewData.PositionEnd = bendInternal.Bend.Position.Value + bendInternal.StartSegment.VectorPerpendicular * distEnd - bendInternal.StartSegment.VectorDirection * lateralOffset
                _cornersByBend.Add(bendInternal, viewData)
            ElseIf bendInternal.StartSegment Is Nothing Then
                ' First segment
                viewData.PositionStart = bendInternal.Bend.Position.Value + bendInternal.EndSegment.VectorPerpendicular * distanceStart - bendInternal.EndSegment.VectorDirection * lateralOffset
                viewData.PositionEnd = bendInternal.Bend.Position.Value + bendInternal.EndSegment.VectorPerpendicular * distEnd - bendInternal.EndSegment.VectorDirection * lateralOffset
                _cornersByBend.Add(bendInternal, viewData)
            End If
        Next
    End Sub
    Protected Overrides Sub DrawDisplayList2D()
        ' Lane drawing happens in the _line event handlers in this class; these render methods
        ' only call into _line.
        _line.Render()
    End Sub
    Public Sub UpdateLine()
        ' Public entry that runs _line's 2D pass directly, outside DrawDisplayList2D.
        _line.Render2D()
    End Sub
    Protected Overrides Sub UpdateCollisionBounds()

    End Sub
    Protected Overrides Sub DrawOverlay3D()
        ' In 3D the lane is drawn through the overlay pass, because there is no 3D display list.
        _line.Render3D()
    End Sub
    Protected Overrides Sub DrawDisplayList3D()

    End Sub


    Public Overrides Function GetDescription(Optional relativeTo As DiagramElement = Nothing) As String
        Dim sTemp As String = ""
        Dim sTempLabel As String


        ' In error overlay mode the description holds only the validation issues for the lane's
        ' data item, which may be an empty string; no lane, flow or parent text is added.
        If NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value = OverlayBoxOption.OverlayBoxType.ErrorOverlay Then
            sTempLabel = ValidationIssueFormatter.FormatIssues(NetconData.DataFile.Validator.GetIssuesForNode(lane.XDataNodeItem))
            If sTempLabel = "" Then
                ' do nothing, no name
            Else
                sTemp = sTemp & sTempLabel
            End If
            GetDescription = sTemp
            Exit Function
        End If

        ' The whole format string, bold tag included, is translated before the lane ID goes in.
        sTemp = sTemp & String.Format(Localisation.Translator.Translate("<b>Lane {0}"), lane.ID)

        ' Unrestricted streams say so. Restricted streams show the lane's own saturation flow,
        ' with units, only when the stream's flow source is the sum of its lanes; for any other
        ' source it is marked as not used.
        If Not ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.HasRestrictedFlow.Value Then
            sTemp = sTemp & String.Format(vbNewLine & Localisation.Translator.Translate("Saturation Flow: Unrestricted"))
        Else
            If ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.SaturationFlowSource.Value = SaturationFlowSourceSetting.SaturationFlowSource.SumOfLanes Then
                sTemp = sTemp & String.Format(vbNewLine & Localisation.Translator.Translate("Saturation Flow: {0}"), DataItemEditorFactory.Create(NetconDataTransyt.DataFile, lane.xDataNodeItemLane.SaturationFlow).DisplayValueWithUnits)
            Else
                sTemp = sTemp & String.Format(vbNewLine & Localisation.Translator.Translate("Saturation Flow: Not Used"))
            End If
        End If

        ' The traffic stream's own description follows after a blank line, so the text reads lane
        ' first, then stream.
        sTemp = sTemp & vbNewLine & vbNewLine & Parent.GetDescription(Nothing)

        GetDescription = sTemp
    End Function
    ''' <summary>
    ''' Walks up Parent links from any diagram element to the nearest enclosing LaneDiagramObject,
    ''' so a hit on a child of a lane resolves to that lane. Returns Nothing for Nothing, for input
    ''' that is not a DiagramElement, and when the chain of parents ends first.
    ''' </summary>
    Public Shared Function FindLaneObject(objectIn As Object) As LaneDiagramObject
        If objectIn Is Nothing Then
            Return Nothing
        End If
        If Not TypeOf objectIn Is DiagramElement Then
            Return Nothing
        End If
        Dim objectInT As DiagramElement = DirectCast(objectIn, DiagramElement)
        If TypeOf objectInT Is LaneDiagramObject Then
            Return DirectCast(objectIn, LaneDiagramObject)
        Else
            If objectInT.Parent Is Nothing Then
                Return Nothing
            Else
                Return FindLaneObject(objectInT.Parent)
            End If
        End If
    End Function


    Private Sub Line_SegmentRecalculateCollisionModel(FrameworkModelMapping As NetconLineSegment, segment As BoundingQuad) Handles _line.SegmentRecalculateCollisionModel
        ' The collision quad uses the same two lane offsets as ComputeLayout, passed to
        ' GetSegmentCorners in index order 0 then 1, so picking matches the drawn face.
        Dim pnt As Vector3D() = GetSegmentCorners(FrameworkModelMapping, ParentTrafficstream.Trafficstream.ParentArm.GetCachedDistance(lane.XDataNodeItem, 0), ParentTrafficstream.Trafficstream.ParentArm.GetCachedDistance(lane.XDataNodeItem, 1))
        segment.Vertex0 = pnt(0)
        segment.Vertex1 = pnt(1)
        segment.Vertex2 = pnt(2)
        segment.Vertex3 = pnt(3)
    End Sub

    Private Sub Line_SegmentRender2D(FrameworkModelMapping As NetconLineSegment) Handles _line.SegmentRender2D
        RenderLaneFace(FrameworkModelMapping)
    End Sub

    Private Sub Line_SegmentRenderOverlay2D(FrameworkModelMapping As NetconLineSegment) Handles _line.SegmentRenderOverlay2D
        ' Movement arrows are drawn at the end of the lane only
        If FrameworkModelMapping.EndBend.EndSegment Is Nothing Then
            RenderMovementArrows(FrameworkModelMapping)
        End If
        RenderSelection(FrameworkModelMapping)
        RenderCellOverlays(FrameworkModelMapping)
    End Sub

    Private Sub Line_SegmentRenderOverlay2DPost(FrameworkModelMapping As NetconLineSegment) Handles _line.SegmentRenderOverlay2D

    End Sub

    Private Sub RenderCellOverlays(FrameworkModelMapping As NetconLineSegment)
        ' Transyt version
        Dim CurrentTime As Cpdm.Units.Duration = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeInModelledPeriod
        Dim bRenderAnimatedSnapshots As Boolean = True

        Dim CurrentSnapshot As AnimationSnapshot = Me.GetSnapshotFromAnalysis(NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.SnapshotIndexCurrent)
        ' Animation is skipped when either snapshot is missing. That includes Summary mode, which
        ' does not itself read the snapshots.
        If CurrentSnapshot Is Nothing Then bRenderAnimatedSnapshots = False
        Dim NextSnapshot As AnimationSnapshot = Me.GetSnapshotFromAnalysis(NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.SnapshotIndexNext)
        If NextSnapshot Is Nothing Then bRenderAnimatedSnapshots = False
        ' Fraction of the way from the current snapshot to the next, used by the interpolating
        ' modes.
        Dim ClampedFractionalPart As Double = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentSnapshotPercentage


        If (bRenderAnimatedSnapshots = True) Then

            ' The tracker is advanced before any mode draws; of the modes below, only Summary
            ' reads its queues.
            _animator.Update(CurrentTime, NetconDataTransyt.GraphicsOptionsFileTransyt, NetconData, False)

            ' A display mode not listed here draws no animation, but the debug overlay below still
            ' runs.
            Select Case _netconDataTransyt.DataFileTransyt._reportConfiguration.Mode
                Case ReportSettings.DisplayMode.Summary
                    RenderQueueCellAnimation(FrameworkModelMapping, CurrentTime)
                Case ReportSettings.DisplayMode.Detailed
                    RenderContinuousAnimation(FrameworkModelMapping, CurrentSnapshot, NextSnapshot, ClampedFractionalPart)
                Case ReportSettings.DisplayMode.Flow
                    RenderDensityAnimation(FrameworkModelMapping, CurrentSnapshot, NextSnapshot, ClampedFractionalPart)
                Case ReportSettings.DisplayMode.Full
                    RenderContinuousAndDensityAnimation(FrameworkModelMapping, CurrentSnapshot, NextSnapshot, ClampedFractionalPart)
            End Select

            If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowDebug Then
                RenderConvergenceOverlay(FrameworkModelMapping)
            End If


        End If

        ' Transyt Data Cell Overlays

        If NetconDataTransyt.GraphicsOptionsTransyt.ArrowStyle <> 0 AndAlso NetconDataTransyt.GraphicsOptionsTransyt.Options.LabelMode = 0 Then
            CellOverlayRenderer.DrawFlowLabels(NetconDataTransyt, Me, FrameworkModelMapping, NetconData)
        End If


    End Sub

    ''' <summary>
    ''' The last lane run's snapshot for this lane, or Nothing when there is none. Snapshots are
    ''' spread evenly over the time segments, as in the connectors' queue drawing; the run names
    ''' its streams by display ID and numbers their lanes from 1.
    ''' </summary>
    Private Function GetSnapshotFromAnalysis(snapshotIndex As Integer) As AnimationSnapshot
        Dim results As SimulationResults = NetconDataTransyt.DataFileTransyt.LastRunLaneAnalysisResults
        If results Is Nothing Then Return Nothing

        ' VB's / gives a Double even for integer counts, so the ratio keeps its fraction. Example:
        ' 4 time segments and 12 snapshots give 1/3; index 7 maps to segment Floor(7/3) = 2 and to
        ' snapshot 7 Mod 3 = 1 within it. With 12 segments and 6 snapshots the ratio is 2; index 3
        ' maps to segment 6 and 3 Mod 0.5 = 0, the first snapshot there.
        Dim segmentsPerSnapshot As Double = NetconDataTransyt.DataFileTransyt.TimeSegmentManager.NumberOfTimeSegments / NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.NumberOfSnapshots
        Dim timeSegmentIndex As Integer = CInt(Math.Floor(snapshotIndex * segmentsPerSnapshot))
        Dim snapshotInSegment As Integer = CInt(snapshotIndex Mod (1 / segmentsPerSnapshot))

        Dim trafficStream As TRANSYTDataModel.TRANSYTData.TrafficStream = ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream
        Dim streamId As String = trafficStream.DisplayID.ToString()
        ' The lane key is the lane's 1-based position in the stream's lane list, as a string.
        Dim laneId As String = (trafficStream.Lanes.Lanes.IndexOf(lane.xDataNodeItemLane) + 1).ToString()

        ' Streams are matched by result name against the display ID, and the first match wins.
        Dim streamResult As TrafficStreamResult = results.TrafficStreamResults.Where(Function(r) r.Name = streamId).FirstOrDefault()
        If streamResult Is Nothing OrElse Not streamResult.LaneResults.ContainsKey(laneId) Then Return Nothing

        Dim laneResult As LaneResult = streamResult.LaneResults(laneId)
        ' An out-of-range segment or snapshot index returns Nothing instead of throwing, and
        ' RenderCellOverlays then skips the animation.
        If laneResult.Timesegments.Count() <= timeSegmentIndex Then Return Nothing
        Dim series As LaneQueueSeries = laneResult.Timesegments(timeSegmentIndex)
        If series.Snapshots.Count() <= snapshotInSegment Then Return Nothing
        Return series.Snapshots(snapshotInSegment)
    End Function

    ''' <summary>
    ''' Colours the lane by the convergence of the stream's result at index 1: green when converged,
    ''' otherwise a shade from GetColorFromProportion. The band is drawn across 0 to 999.
    ''' </summary>
    Private Sub RenderConvergenceOverlay(FrameworkModelMapping As NetconLineSegment)
        Dim col As Colour
        If ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.GetResultAt(1).Advanced.Converged.IsTrue = True Then
            col = New Colour(Drawing.Color.FromArgb(0, 255, 0))
        Else
            Dim stopCriteria As Double = _netconDataTransyt.DataFileTransyt.TransytData.Options.LaneSimulationOptions.StopCriteria.Value
            Dim CurrentConvergenceMeasure As Double = ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.GetResultAt(1).Advanced.ConvergenceMeasure.Value
            ' Example: a criterion of 0.01 and a measure of 0.04 give 0.25. A measure of zero with
            ' a positive criterion gives +Infinity, which GetColorFromProportion clamps to 1.
            Dim proportionAway As Double = stopCriteria / CurrentConvergenceMeasure
            col = New Colour(GetColorFromProportion(proportionAway))
        End If

        CellOverlayRenderer.DrawTrafficStreamFlow(NetconDataTransyt, Me, FrameworkModelMapping, col, 0.0, 999.0, False)
    End Sub
    Private Function GetColorFromProportion(Prop As Double) As Color

        Dim iR, iG As Double
        ' Prop is clamped to 0..1 and then scaled to 0..510, so each half of the range maps onto
        ' 0..255.
        Prop = Min(Max(0, Prop), 1.0)
        Prop = Prop * 2 * 255 'Avoid the div by two

        ' Lower half: full red, with green rising as a square root. Example: 0.25 scales to 127.5;
        ' Sqrt is 11.29, times 16 gives 180.7, rounded to 181, so (255,181,0). At 0 the result is
        ' pure red.
        If Prop < 255 Then
            iR = 255
            iG = Sqrt(Prop) * 16              'Gradual introduction of half green
            iG = Round(iG)
        Else
            ' Upper half: full green, with red falling as the square of the distance past the
            ' midpoint. Example: 0.75 is 127.5 past it; 127.5^2/255 = 63.75, so red is 256 - 63.75
            ' = 192.25, rounded to 192. At 1.0 red is 1.
            iG = 255
            Prop = Prop - 255               'Half made it
            iR = 256 - (Prop * Prop / 255)   'Half to go
            iR = Round(iR)
        End If

        'Sanity
        iR = Min(255, iR)
        iG = Min(255, iG)
        ' At exactly 0.5 the upper branch gives red 256; the cap above brings it to 255, so the
        ' midpoint is (255,255,0).
        Return Drawing.Color.FromArgb(CInt(iR), CInt(iG), 0)
    End Function

    Private Sub RenderLaneFace(FrameworkModelMapping As NetconLineSegment)
        ' With background and numbers only, the lane face and outline are not drawn;
        ' RenderMovementArrows makes the same check.
        If NetconData.GraphicsOptions.OptShowBackground = BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then
            Exit Sub
        End If
        Dim colourForeground As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        If Parent.HasState(1, Nothing) Then
            colourForeground = colourForeground.BlendWithWhite()
        End If

        colourForeground.ApplyGlColorWithAlpha(1.0)
        ' SP1 and SP2 are the index-0 side at the segment's start and end bends, and SP3 and SP4
        ' the index-1 side; all four come from ComputeLayout, so this needs a layout that covers
        ' both bends.
        Dim SP1 As Vector3D = _cornersByBend(FrameworkModelMapping.StartBend).PositionStart
        Dim SP2 As Vector3D = _cornersByBend(FrameworkModelMapping.EndBend).PositionStart
        Dim SP3 As Vector3D = _cornersByBend(FrameworkModelMapping.StartBend).PositionEnd
        Dim SP4 As Vector3D = _cornersByBend(FrameworkModelMapping.EndBend).PositionEnd

        Dim col As Colour = Nothing

        ' Colour precedence: the signal colour when linked signals are shown; then white for any
        ' overlay box or a nonzero arrow style, which overrides the signal colour; then the lane
        ' fallback below.
        If NetconDataTransyt.GraphicsOptionsTransyt.LinkSegmentSignals.Value Then
            ' In QSIM mode the tracker's green state chooses between the two default colours;
            ' otherwise the status colour comes from the stream's start phase state and the model
            ' options.
            If _animator.InQSIMMode Then
                If _animator.SignalsActualGreen = True Then
                    col = GlobalSettings.DefaultColorOne
                Else
                    col = GlobalSettings.DefaultColorThree
                End If
            Else
                col = ControllerStreamView.GetStatusColour(New Nullable(Of App.SignalDefaults.Status)(ParentTrafficstream.Trafficstream.GetStartPhaseState()), NetconDataTransyt.DataFileTransyt.TransytData.Options.ModelAndResults)
            End If
        End If

        If NetconDataTransyt.GraphicsOptionsTransyt.OverlayBoxBinding.Value <> OverlayBoxOption.OverlayBoxType.None Then
            col = New Colour(255.0, 255.0, 255.0)
        End If

        If NetconDataTransyt.GraphicsOptionsTransyt.ArrowStyle <> 0 Then
            col = New Colour(255.0, 255.0, 255.0)
        End If

        ' Fallback only: white when arm lanes are set to white, otherwise the stream colour
        ' blended with white by 50, and lighter still when the parent has state 1. Signal and
        ' white override colours skip this blending.
        If col Is Nothing Then
            If NetconDataTransyt.GraphicsOptionsFileTransyt.ArmLaneColourWhite.Value = True Then
                col = New Colour(255.0, 255.0, 255.0)
            Else
                col = lane.ParentTrafficstream.Colour.BlendWithWhite(50.0)
            End If

            If Parent.HasState(1, Nothing) Then
                col = col.BlendWithWhite()
            End If
        End If

        Dim fill As Boolean = NetconDataTransyt.GraphicsOptionsFileTransyt.ArmLaneOpaque.Value

        col.ApplyGlColorWithAlpha(1.0)

        ' The face is filled only when arm lanes are opaque; the outlines below are drawn either
        ' way.
        If fill = True Then
            GL.GLBegin(GL.gl_QUADS)
            GL.GLNormal3d(0, 0, 1)
            ' The two vertex orders trace the same quad in opposite directions, so the winding
            ' follows the driving side.
            If ParentTrafficstream.Trafficstream.ParentArm.ParentWorld.DrivingSide = DrivingSideSetting.DrivingSide.Left Then
                GL.GLVertex3d(SP3.x, SP3.y, SP3.z)
                GL.GLVertex3d(SP4.x, SP4.y, SP4.z)
                GL.GLVertex3d(SP2.x, SP2.y, SP2.z)
                GL.GLVertex3d(SP1.x, SP1.y, SP1.z)
            Else
                GL.GLVertex3d(SP3.x, SP3.y, SP3.z)
                GL.GLVertex3d(SP1.x, SP1.y, SP1.z)
                GL.GLVertex3d(SP2.x, SP2.y, SP2.z)
                GL.GLVertex3d(SP4.x, SP4.y, SP4.z)
            End If
            GL.GLEnd()
        End If

        ' Outlines use the foreground colour, lightened like the face when the parent has state 1.
        Dim colourline As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        If Parent.HasState(1, Nothing) Then
            colourline = colourline.BlendWithWhite()
        End If

        colourline.ApplyGlColorWithAlpha(1.0)
        ' Both long edges are always drawn. Cross edges are added only at the ends of the line, so
        ' joints between segments stay open.
        GL.GLBegin(GL.gl_LINES)
        GL.GLVertex3d(SP1.x, SP1.y, SP1.z)
        GL.GLVertex3d(SP2.x, SP2.y, SP2.z)
        GL.GLEnd()
        GL.GLBegin(GL.gl_LINES)
        GL.GLVertex3d(SP3.x, SP3.y, SP3.z)
        GL.GLVertex3d(SP4.x, SP4.y, SP4.z)
        GL.GLEnd()

        ' End cap, drawn only on the segment whose end bend has no following segment.
        If FrameworkModelMapping.EndBend.EndSegment Is Nothing Then
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex3d(SP4.x, SP4.y, SP4.z)
            GL.GLVertex3d(SP2.x, SP2.y, SP2.z)
            GL.GLEnd()
        End If

        ' Start cap, drawn only on the segment whose start bend has no earlier segment.
        If FrameworkModelMapping.StartBend.StartSegment Is Nothing Then
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex3d(SP3.x, SP3.y, SP3.z)
            GL.GLVertex3d(SP1.x, SP1.y, SP1.z)
            GL.GLEnd()
        End If


    End Sub

    ''' <summary>
    ''' Linear interpolation of the queue in pcus between the two snapshots. Example: 4 pcu now, 10
    ''' next and a fraction of 0.25 give 4 + 6 * 0.25 = 5.5, drawn in blue from 0 to 5.5.
    ''' </summary>
    Private Sub RenderContinuousAnimation(FrameworkModelMapping As NetconLineSegment, CurrentSnapshot As AnimationSnapshot, NextSnapshot As AnimationSnapshot, ClampedFractionalPart As Double)
        ' Get difference in pcus
        Dim speedDiff As MeasureModel.Occupancy = MeasureModel.Occupancy.Subtract(NextSnapshot.lqAnimation.pcu, CurrentSnapshot.lqAnimation.pcu)
        ' Add that multiplied by clamped fractional part
        Dim interpolatedPCUs As MeasureModel.Occupancy = MeasureModel.Occupancy.Add(CurrentSnapshot.lqAnimation.pcu, MeasureModel.Occupancy.Multiply(speedDiff, ClampedFractionalPart))
        'interpolated value has been selected, it can be sent away for rendering

        Dim col As New Colour(Drawing.Color.Blue)
        CellOverlayRenderer.DrawTrafficStreamFlow(NetconDataTransyt, Me, FrameworkModelMapping, col, 0, interpolatedPCUs.value, False)
    End Sub

    Private Sub RenderDensityAnimation(FrameworkModelMapping As NetconLineSegment, CurrentSnapshot As AnimationSnapshot, NextSnapshot As AnimationSnapshot, ClampedFractionalPart As Double)
        ' The report tolerance is passed to ComputePcuPercentile as its second argument; the
        ' interpolation then matches RenderContinuousAnimation, and the result is drawn as one
        ' opaque blue band from 0.
        Dim maxPCUs As Double = NetconDataTransyt.DataFileTransyt._reportConfiguration.Tolerance
        ' Find current density 
        Dim currentDensity As MeasureModel.Occupancy = QueueStatistics.ComputePcuPercentile(CurrentSnapshot, maxPCUs)
        Dim nextDensity As MeasureModel.Occupancy = QueueStatistics.ComputePcuPercentile(NextSnapshot, maxPCUs)


        ' Get difference in pcus
        Dim densityDiff As MeasureModel.Occupancy = MeasureModel.Occupancy.Subtract(nextDensity, currentDensity)
        ' Add that multiplied by clamped fractional part
        Dim interpolatedDensity As MeasureModel.Occupancy = MeasureModel.Occupancy.Add(currentDensity, MeasureModel.Occupancy.Multiply(densityDiff, ClampedFractionalPart))
        'interpolated density has been selected, it can be sent away for rendering

        Dim col As New Colour(0, 0, 1, 1, Colour.ColourSpace.OpenGl)
        CellOverlayRenderer.DrawTrafficStreamFlow(NetconDataTransyt, Me, FrameworkModelMapping, col, 0, interpolatedDensity.value, False)
    End Sub

    ''' <summary>
    ''' Draws 50 stacked bands at the values 1, 3, ... 99 passed to ComputePcuPercentile, each
    ''' interpolated between the snapshots like RenderDensityAnimation. Alpha falls from 0.99 at 1
    ''' to 0.01 at 99, so the later bands fade out.
    ''' </summary>
    Private Sub RenderContinuousAndDensityAnimation(FrameworkModelMapping As NetconLineSegment, CurrentSnapshot As AnimationSnapshot, NextSnapshot As AnimationSnapshot, ClampedFractionalPart As Double)
        Dim stepHasOccured As Boolean = False

        ' Starts at zero, so the first band is drawn from 0; after each pass it holds the upper
        ' value of the band just drawn.
        Dim oldPrevDensity As MeasureModel.Occupancy = MeasureModel.Occupancy.Zero
        For PercentageDistance As Integer = 1 To 100 Step 2
            ' Find current density 
            Dim currentDensity As MeasureModel.Occupancy = QueueStatistics.ComputePcuPercentile(CurrentSnapshot, PercentageDistance)
            Dim nextDensity As MeasureModel.Occupancy = QueueStatistics.ComputePcuPercentile(NextSnapshot, PercentageDistance)


            ' Get difference in pcus
            Dim densityDiff As MeasureModel.Occupancy = MeasureModel.Occupancy.Subtract(nextDensity, currentDensity)
            ' Add that multiplied by clamped fractional part
            Dim interpolatedDensity As MeasureModel.Occupancy = MeasureModel.Occupancy.Add(currentDensity, MeasureModel.Occupancy.Multiply(densityDiff, ClampedFractionalPart))

            ' When Occupancy.IsLessThan holds for the new value against the previous one, the previous value
            ' is reused, and that band is drawn with zero extent.
            If MeasureModel.Occupancy.IsLessThan(interpolatedDensity, oldPrevDensity) Then
                interpolatedDensity = oldPrevDensity
            End If

            Dim col As Colour = Nothing
            If stepHasOccured Then
                col = New Colour(1, 0, 0, 1.0 - (PercentageDistance / 100), Colour.ColourSpace.OpenGl)
            Else
                col = New Colour(0, 0, 1, 1.0 - (PercentageDistance / 100), Colour.ColourSpace.OpenGl)
            End If

            ' Each band spans from the previous value to this one, so the bands never overlap and
            ' together they run from 0 to the last value.
            CellOverlayRenderer.DrawTrafficStreamFlow(NetconDataTransyt, Me, FrameworkModelMapping, col, oldPrevDensity.value, interpolatedDensity.value, True)
            oldPrevDensity = interpolatedDensity

        Next

    End Sub

    Private Sub RenderQueueCellAnimation(FrameworkModelMapping As NetconLineSegment, CurrentTime As Cpdm.Units.Duration)
        'Transyt Version

        GL.GLLineWidth(CSng(NetconData.Camera.NormalLineWidth))

        '=================================================================================================================
        '=========TRANSYT VERSION=========================================================================================
        Dim prop As Double = ParentTrafficstream.Trafficstream.ProportionOfFlowAnimationToShowOnTrafficstream

        ' The stream length is split into an animated part (prop of the length) and the remaining
        ' MetresSection. Example: 120 m with prop 0.25 gives 30 m animated and 90 m remaining; if
        ' AppState.PcuLength were 6 m, the animated part would hold 5 pcus.
        Dim FullLength As UnitDistance = ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream.Length.Value
        Dim MetresTotal As Double = FullLength.metre

        ' metres of the lane shown with flow animation
        Dim NumberOfMetresSection As Double = MetresTotal * prop
        ' remaining metres of the lane
        Dim MetresSection As Double = MetresTotal - NumberOfMetresSection

        ' Divide the first section by the number of metres per car
        Dim nNumberOfPcusFirstSection As Double = NumberOfMetresSection / AppState.PcuLength

        '=================================================================================================================
        '=========TRANSYT VERSION=========================================================================================

        Dim nNumberOfBoxesUsed As Double = 1
        ' With labels on, the cells ahead of the modelled queue (QueueTotal minus Queue.Count)
        ' become placeholder boxes, drawn only where they fall inside the animated part, with grid
        ' lines and white fill as the report options ask. Example: QueueTotal 7 with 3 queued
        ' entries gives boxes 1 to 4, and the queued entries then take cells 5, 6 and 7.
        If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowLabels Then
            nNumberOfBoxesUsed = _animator.QueueTotal - _animator.Queue.Count
            For i As Double = 1 To nNumberOfBoxesUsed
                If i < nNumberOfPcusFirstSection Then
                    Dim colourLine As Colour = If(_netconDataTransyt.DataFileTransyt._reportConfiguration.ShowGrid, NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value, Nothing)
                    Dim colourFill As Colour = If(_netconDataTransyt.DataFileTransyt._reportConfiguration.ShowHidden, New Colour(Drawing.Color.White), Nothing)
                    CellOverlayRenderer.DrawFlowAnimation(NetconDataTransyt, Me, FrameworkModelMapping, _netconDataTransyt, i, 1, "", colourFill, True, colourLine)
                End If
            Next
            ' Steps past the placeholders; with none, the count goes from 0 to 1, the same start
            ' cell as with labels off.
            nNumberOfBoxesUsed += 1
        End If

        '=================================================================================================================
        '=========TRANSYT VERSION=========================================================================================


        For Each cellInfo As QueueEntry In _animator.Queue

            ' Each queued entry takes the next cell number in queue order, starting after any
            ' placeholders.
            Dim col As Drawing.Color = cellInfo.DisplayColor
            If _netconDataTransyt.DataFileTransyt._reportConfiguration.Animation = ReportSettings.AnimationStyle.Fade Then
                ' In Fade style the colour moves from yellow towards red by 10 green steps per
                ' second of the duration from Duration.Subtract, reaching full red at 25.5 s. For example,
                ' 12 s gives (255,135,0).
                Dim diff As Cpdm.Units.Duration = Cpdm.Units.Duration.Subtract(CurrentTime, cellInfo.EndTime)
                Dim green As Integer = Min(255, CInt(diff.second * 10))
                col = Drawing.Color.FromArgb(255, 255, 255 - green, 0)
            End If

            ' Queue cells pass True for bIgnorelanesStoppingCalc; pending arrivals below pass
            ' False.
            RenderHeadTailBox(FrameworkModelMapping, cellInfo, nNumberOfBoxesUsed, True, col)

            nNumberOfBoxesUsed += 1
        Next

        If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowLegend Then
            ' With the legend option on, pending arrivals are drawn as they approach. The time
            ' since each arrival's StartTime, times the mean cruise speed of the stream's sources
            ' (or the entry's speed when there are no sources), gives the distance travelled, and
            ' only the part past the non-animated MetresSection counts.
            For Each cellInfo As QueueEntry In _animator.QueuePendingArrivals

                Dim xCurrentTime As Cpdm.Units.Duration = NetconDataTransyt.DataFileTransyt.AnimatorTRANSYT.CurrentTimeInModelledPeriod

                Dim TsSources As TRANSYTDataModel.TRANSYTData.TrafficStream = ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream
                Dim SpeedofSource As Cpdm.Units.Speed = Nothing
                If TsSources.Sources.Sources.Count > 0 Then
                    For Each sourceItem As TRANSYTDataModel.TRANSYTData.TrafficStreamSourcesSource In TsSources.Sources.Sources
                        SpeedofSource = Cpdm.Units.Speed.Add(SpeedofSource, sourceItem.NormalCruiseSpeed.Value)
                    Next
                    SpeedofSource = Cpdm.Units.Speed.Divide(SpeedofSource, TsSources.Sources.Sources.Count)
                Else
                    SpeedofSource = TsSources.Sources.Entry.NormalCruiseSpeed.Value
                End If
                Dim DTarr As Cpdm.Units.Duration = cellInfo.StartTime
                Dim renderedTime As Cpdm.Units.Duration = Cpdm.Units.Duration.Subtract(xCurrentTime, DTarr)
                Dim distanceAway As Double = renderedTime.second * SpeedofSource.mps

                ' see how far along the time has gone and if the time is relevant
                distanceAway = distanceAway - MetresSection
                ' Example: at 10 m/s with 90 m remaining and 5 pcus of 6 m in the animated part,
                ' 10.2 s gives 102 - 90 = 12 m, so 2 pcus gone and 3 pcus away. The cell is drawn
                ' only when that exceeds the queue length, so arrivals sit past the last queued
                ' cell.
                If distanceAway > 0.0 Then
                    Dim NumberOfPcusGone As Double = distanceAway / AppState.PcuLength
                    Dim NumberOfPcusAway As Double = nNumberOfPcusFirstSection - NumberOfPcusGone
                    ' The length compared is the number of cells the queue drawing used:
                    ' QueueTotal with labels on, Queue.Count otherwise.
                    Dim RealOrModelledQueueLength As Double = If(_netconDataTransyt.DataFileTransyt._reportConfiguration.ShowLabels, _animator.QueueTotal, _animator.Queue.Count)
                    If NumberOfPcusAway > RealOrModelledQueueLength Then
                        Dim col As Drawing.Color = cellInfo.DisplayColor
                        ' In Fade style, arrivals are shown in blue rather than in their own
                        ' colour.
                        If _netconDataTransyt.DataFileTransyt._reportConfiguration.Animation = ReportSettings.AnimationStyle.Fade Then
                            col = Drawing.Color.Blue
                        End If
                        RenderHeadTailBox(FrameworkModelMapping, cellInfo, NumberOfPcusAway, False, col)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub RenderHeadTailBox(FrameworkModelMapping As NetconLineSegment, cellInfo As QueueEntry, CellNumber As Double, bIgnorelanesStoppingCalc As Boolean, CellColor As Drawing.Color)
        ' DistanceToStop is the proportion passed to the cell drawing, and OriginLink is passed as
        ' its label text.
        Dim prop As Double = cellInfo.DistanceToStop
        Dim atriodiffOfCell As String = cellInfo.OriginLink

        Dim bRenderCell As Boolean = True

        ' Priority entries are always drawn with their own values. Other entries need ShowFlows:
        ' with ShowPedestrians they are drawn at 1 in white; otherwise, with ShowGrid, they are
        ' drawn at 0 with the default Color value; otherwise they are not drawn.
        If cellInfo.IsPriority = False Then
            If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowFlows Then
                If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowPedestrians Then
                    prop = 1
                    CellColor = Drawing.Color.White
                Else
                    If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowGrid Then
                        prop = 0
                        CellColor = Nothing
                    Else
                        bRenderCell = False
                    End If
                End If
            Else
                bRenderCell = False
            End If
        End If

        If bRenderCell Then
            Dim colourLine As Colour = Nothing
            ' A grid line colour is passed only with ShowGrid; otherwise the line colour stays
            ' Nothing.
            If _netconDataTransyt.DataFileTransyt._reportConfiguration.ShowGrid Then
                colourLine = NetconData.DiagramDataInternal.GraphicsOptionsFile.ForegroundColour.Value
            End If
            CellOverlayRenderer.DrawFlowAnimation(NetconDataTransyt, Me, FrameworkModelMapping, _netconDataTransyt, CellNumber, prop, atriodiffOfCell, New Colour(CellColor), bIgnorelanesStoppingCalc, colourLine)
        End If
    End Sub

    Private Sub RenderSelection(FrameworkModelMapping As NetconLineSegment)
        ' When the segment has state 0, both long edges are drawn 1.5 thick in the selection
        ' colour. The parent line's last segment also closes its end, and its first segment closes
        ' its start.
        If FrameworkModelMapping.HasState(0, Nothing) Then
            Dim lineWidth As Double = 1.5
            BendArrowRenderer.DrawThickSegment(SelectionColour, _cornersByBend(FrameworkModelMapping.EndBend).PositionStart, _cornersByBend(FrameworkModelMapping.StartBend).PositionStart, lineWidth, NetconData.Camera)
            BendArrowRenderer.DrawThickSegment(SelectionColour, _cornersByBend(FrameworkModelMapping.EndBend).PositionEnd, _cornersByBend(FrameworkModelMapping.StartBend).PositionEnd, lineWidth, NetconData.Camera)
            ' Close off the ends of the line
            If FrameworkModelMapping Is FrameworkModelMapping.ParentLine.EndBend.StartSegment Then
                BendArrowRenderer.DrawThickSegment(SelectionColour, _cornersByBend(FrameworkModelMapping.EndBend).PositionStart, _cornersByBend(FrameworkModelMapping.EndBend).PositionEnd, lineWidth, NetconData.Camera)
            End If
            If FrameworkModelMapping Is FrameworkModelMapping.ParentLine.StartBend.EndSegment Then
                BendArrowRenderer.DrawThickSegment(SelectionColour, _cornersByBend(FrameworkModelMapping.StartBend).PositionStart, _cornersByBend(FrameworkModelMapping.StartBend).PositionEnd, lineWidth, NetconData.Camera)
            End If
        End If
    End Sub

    Private Sub RenderMovementArrows(FrameworkModelMapping As NetconLineSegment)
        If NetconData.GraphicsOptions.OptShowBackground = BackgroundStyle.BackgroundStyleValue.BackgroundAndNumbersOnly Then
            Exit Sub
        End If
        Dim colourArrow As Colour = NetconDataTransyt.GraphicsOptionsFileTransyt.ForegroundColour.Value
        ' Blue marks lanes whose movements are set by the user instead of automatically.
        If Not lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value Then
            colourArrow = New Colour(Drawing.Color.Blue)
        End If
        Dim arrowLength As Double = 2.6
        Dim headLength As Double = 1.0
        Dim headWidth As Double = 1.0
        Dim cornerStart As Vector3D = _cornersByBend(FrameworkModelMapping.EndBend).PositionStart
        Dim cornerEnd As Vector3D = _cornersByBend(FrameworkModelMapping.EndBend).PositionEnd
        ' The direction comes from the traffic stream's last segment. Crossing it with +Z gives
        ' the right-hand side in a plan with y up: direction (1,0,0) gives perpendicular (0,-1,0),
        ' so left arrows point along +y.
        Dim direction As Vector3D = ParentTrafficstream.line.EndBend.StartSegment.VectorDirection
        direction = direction.Normalized()
        Dim perpendicular As Vector3D = direction.Cross(New Vector3D(0, 0, 1))
        perpendicular = perpendicular.Normalized()
        ' Arrows start in the middle of the lane, a little back from the stop line
        Dim arrowStart As Vector3D = cornerStart + (cornerEnd - cornerStart) / 2 - ParentTrafficstream.line.EndBend.StartSegment.VectorDirection * 5
        If HasState(1, Nothing) Then
            colourArrow = colourArrow.BlendWithWhite()
        End If
        colourArrow.ApplyGlColorWithAlpha(1.0)

        If lane.LeftMovementArrow Or lane.AheadMovementArrow Or lane.RightMovementArrow Then
            ' One shared stem runs 3 units back from arrowStart whenever any arrow is shown.
            Dim stemEnd As Vector3D = arrowStart - direction * 3
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex3d(arrowStart.x, arrowStart.y, arrowStart.z)
            GL.GLVertex3d(stemEnd.x, stemEnd.y, stemEnd.z)
            GL.GLEnd()
        End If

        If lane.AheadMovementArrow Then
            ' Ahead arrow: the shaft reaches 3.1 units forward (a 0.5 base offset plus the 2.6
            ' length), and the head triangle has its base 1.5 units ahead, 1 unit to either side.
            Dim aheadBase As Vector3D = arrowStart + direction * 0.5
            Dim tip As Vector3D = aheadBase + direction * arrowLength
            Dim headSide1 As Vector3D = aheadBase + direction * headLength - perpendicular * headWidth
            Dim headSide2 As Vector3D = aheadBase + direction * headLength + perpendicular * headWidth
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex3d(arrowStart.x, arrowStart.y, arrowStart.z)
            GL.GLVertex3d(tip.x, tip.y, tip.z)
            GL.GLEnd()
            GL.GLBegin(GL.gl_TRIANGLES)
            GL.GLVertex3d(tip.x, tip.y, tip.z)
            GL.GLVertex3d(headSide1.x, headSide1.y, headSide1.z)
            GL.GLVertex3d(headSide2.x, headSide2.y, headSide2.z)
            GL.GLEnd()
        End If

        If lane.LeftMovementArrow Then
            ' Left and right shafts run 2.6 units sideways from arrowStart; each head has its base
            ' 1 unit out and spreads 1 unit either way along the direction.
            Dim tip As Vector3D = arrowStart - perpendicular * arrowLength
            Dim headSide1 As Vector3D = arrowStart - perpendicular * headLength - direction * headWidth
            Dim headSide2 As Vector3D = arrowStart - perpendicular * headLength + direction * headWidth
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex3d(arrowStart.x, arrowStart.y, arrowStart.z)
            GL.GLVertex3d(tip.x, tip.y, tip.z)
            GL.GLEnd()
            GL.GLBegin(GL.gl_TRIANGLES)
            GL.GLVertex3d(tip.x, tip.y, tip.z)
            GL.GLVertex3d(headSide1.x, headSide1.y, headSide1.z)
            GL.GLVertex3d(headSide2.x, headSide2.y, headSide2.z)
            GL.GLEnd()
        End If

        If lane.RightMovementArrow Then
            Dim tip As Vector3D = arrowStart + perpendicular * arrowLength
            Dim headSide1 As Vector3D = arrowStart + perpendicular * headLength + direction * headWidth
            Dim headSide2 As Vector3D = arrowStart + perpendicular * headLength - direction * headWidth
            GL.GLBegin(GL.gl_LINES)
            GL.GLVertex3d(arrowStart.x, arrowStart.y, arrowStart.z)
            GL.GLVertex3d(tip.x, tip.y, tip.z)
            GL.GLEnd()
            GL.GLBegin(GL.gl_TRIANGLES)
            GL.GLVertex3d(tip.x, tip.y, tip.z)
            GL.GLVertex3d(headSide1.x, headSide1.y, headSide1.z)
            GL.GLVertex3d(headSide2.x, headSide2.y, headSide2.z)
            GL.GLEnd()
        End If
    End Sub

    ''' <summary>
    ''' Returns the collision quad in a loop order: P0 and P1 at the end vertex (index-0 offset,
    ''' then index-1), P2 and P3 at the start vertex (index-1, then index-0). A side at a line end
    ''' is the vertex pushed along this segment's perpendicular. A side at a joint uses
    ''' ComputeCornerPoint, called on the earlier of the two segments with the later one.
    ''' </summary>
    Public Function GetSegmentCorners(FrameworkModelMapping As NetconLineSegment, PerpSideOfLaneAtStartOfBendFromCentreOfBend As Double, PerpSideOfLaneAtEndOfBendFromCentreOfBend As Double) As Vector3D()
        Dim P(3) As Vector3D

        ' A lone segment has no neighbours, so all four corners are plain offsets.
        If FrameworkModelMapping.EndBend.EndSegment Is Nothing And FrameworkModelMapping.StartBend.StartSegment Is Nothing Then
            'First and last bend
            P(0) = FrameworkModelMapping.VertexEnd + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtStartOfBendFromCentreOfBend  'Nearside
            P(1) = FrameworkModelMapping.VertexEnd + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtEndOfBendFromCentreOfBend           'Offside
            P(2) = FrameworkModelMapping.VertexStart + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtEndOfBendFromCentreOfBend
            P(3) = FrameworkModelMapping.VertexStart + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtStartOfBendFromCentreOfBend
            Return P
        Else
            'Other bends
            If FrameworkModelMapping.EndBend.EndSegment Is Nothing Then

                P(0) = FrameworkModelMapping.VertexEnd + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtStartOfBendFromCentreOfBend  'Nearside
                P(1) = FrameworkModelMapping.VertexEnd + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtEndOfBendFromCentreOfBend   'Offside

                P(3) = FrameworkModelMapping.StartBend.StartSegment.ComputeCornerPoint(FrameworkModelMapping, PerpSideOfLaneAtStartOfBendFromCentreOfBend) 'Nearside
                P(2) = FrameworkModelMapping.StartBend.StartSegment.ComputeCornerPoint(FrameworkModelMapping, PerpSideOfLaneAtEndOfBendFromCentreOfBend)   'Offside


            ElseIf FrameworkModelMapping.StartBend.StartSegment Is Nothing Then
                P(2) = FrameworkModelMapping.VertexStart + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtEndOfBendFromCentreOfBend  'Offside
                P(3) = FrameworkModelMapping.VertexStart + FrameworkModelMapping.VectorPerpendicular * PerpSideOfLaneAtStartOfBendFromCentreOfBend   'Nearside

                P(0) = FrameworkModelMapping.ComputeCornerPoint(FrameworkModelMapping.EndBend.EndSegment, PerpSideOfLaneAtStartOfBendFromCentreOfBend) 'Nearside
                P(1) = FrameworkModelMapping.ComputeCornerPoint(FrameworkModelMapping.EndBend.EndSegment, PerpSideOfLaneAtEndOfBendFromCentreOfBend)   'Offside


            Else

                P(3) = FrameworkModelMapping.StartBend.StartSegment.ComputeCornerPoint(FrameworkModelMapping, PerpSideOfLaneAtStartOfBendFromCentreOfBend) 'Nearside
                P(2) = FrameworkModelMapping.StartBend.StartSegment.ComputeCornerPoint(FrameworkModelMapping, PerpSideOfLaneAtEndOfBendFromCentreOfBend)   'Offside

                P(0) = FrameworkModelMapping.ComputeCornerPoint(FrameworkModelMapping.EndBend.EndSegment, PerpSideOfLaneAtStartOfBendFromCentreOfBend) 'Nearside
                P(1) = FrameworkModelMapping.ComputeCornerPoint(FrameworkModelMapping.EndBend.EndSegment, PerpSideOfLaneAtEndOfBendFromCentreOfBend)   'Offside


            End If
            Return P
        End If

    End Function

    Private Sub Line_SegmentOnMouseDragStart(FrameworkModelMapping As NetconLineSegment, e As PickInput) Handles _line.SegmentOnMouseDragStart
        ' Only logs the move start; the geometry change is applied when the drag ends.
        EventLogHelper.LogEvent(NetconData.DataFile, Localisation.Translator.Translate("Netcon - Link Segment Move"), "", EnumEventType.None)
    End Sub
    Private Sub Line_SegmentOnMouseDragEnd(FrameworkModelMapping As NetconLineSegment, e1 As PickInput) Handles _line.SegmentOnMouseDragEnd
        ' The move is applied through the parent arm, whose line this lane's BendingLine was built
        ' on.
        ParentTrafficstream.ParentArm.ApplySegmentMove(FrameworkModelMapping)
    End Sub
    Private Sub Line_SegmentOnMouseUpInternal(FrameworkModelMapping As NetconLineSegment, e1 As PickInput, e2 As PickInput) Handles _line.SegmentOnMouseUpInternal
        ' Context menu on right click
        If e2.Button = MouseButtons.Right And FrameworkModelMapping.HitSelected Then
            SegmentMnuShow(FrameworkModelMapping, e2)
        End If
    End Sub
    Public Sub AddDragItems(FrameworkModelMapping As NetconLineSegment, mouse1 As PickInput, mouse2 As PickInput, list As List(Of App.Interaction.MoveRequest)) Handles _line.SegmentGetItemsMoving

        ' Moving a hit-selected segment shifts both its end bends by the mouse delta between the
        ' two pick points, so the segment keeps its shape; for any other segment the list is left
        ' unchanged.
        If FrameworkModelMapping.HitSelected Then
            Dim vector As Vector3D = mouse2.IntersectPoint - mouse1.IntersectPoint

            list.Add(TransytNetconView.CreateMovableItem(FrameworkModelMapping.EndBend, vector, App.Interaction.Grade.Medium))
            list.Add(TransytNetconView.CreateMovableItem(FrameworkModelMapping.StartBend, vector, App.Interaction.Grade.Medium))
        End If
    End Sub

    Private Sub SegmentMnuShow(FrameworkModelMapping As NetconLineSegment, mouse As PickInput)
        Dim frmToolbar As TRANSYTNetcon.Netcon.frmNetcon = DirectCast(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)
        ' Runs before the lane settings below, so for any items both touch, the values set here
        ' are the last written.
        ParentTrafficstream.PrepareContextMenu()

        Dim xDataNodeItemLane As Core.IModelObject = Me.lane.XDataNodeItem
        ' Add and copy share one rule check, and delete has its own, both asked about the lane's
        ' data item.
        If DataFileRules.RuleRegistry.AddRemoveRules.CanAdd(NetconData.DataFile, xDataNodeItemLane) Then
            frmToolbar.mnuAddCopyLane.Enabled = True
            frmToolbar.mnuAddNewLane.Enabled = True
        Else
            frmToolbar.mnuAddCopyLane.Enabled = False
            frmToolbar.mnuAddNewLane.Enabled = False
        End If

        If DataFileRules.RuleRegistry.AddRemoveRules.CanRemove(NetconData.DataFile, xDataNodeItemLane) Then
            frmToolbar.mnuDeleteLane.Enabled = True
        Else
            frmToolbar.mnuDeleteLane.Enabled = False
        End If

        If FrameworkModelMapping.EndBend.EndSegment Is Nothing And FrameworkModelMapping.StartBend.StartSegment Is Nothing Then
            ' This bend does not have a segment before and in front. This is the end of a line and the only segment there is
            ' this means that this segment cannot be deleted
            frmToolbar.mnuDeleteSegment.Enabled = False
            ' We can't straighten a line with no other segments to straighten to
            frmToolbar.mnuStraightenLink.Enabled = False
        Else
            frmToolbar.mnuDeleteSegment.Enabled = True
            frmToolbar.mnuStraightenLink.Enabled = True
        End If

        ' Movement checks mirror the lane's user flags; they can be changed only when movements
        ' are not set automatically.
        frmToolbar.mnuStreamAheadMovement.Checked = lane.xDataNodeItemLane.Netcon.AheadUserMovement.Value
        frmToolbar.mnuStreamLeftMovement.Checked = lane.xDataNodeItemLane.Netcon.LeftUserMovement.Value
        frmToolbar.mnuStreamRightMovement.Checked = lane.xDataNodeItemLane.Netcon.RightUserMovement.Value
        frmToolbar.mnuStreamAutoSetUserMovements.Checked = lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value

        frmToolbar.mnuStreamLeftMovement.Enabled = Not (lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value)
        frmToolbar.mnuStreamAheadMovement.Enabled = Not (lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value)
        frmToolbar.mnuStreamRightMovement.Enabled = Not (lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value)

        ' Set text of lane adding
        frmToolbar.mnuAddCopyLane.Text = String.Format(Localisation.Translator.Translate("Add a copy of Lane {0}"), lane.ID)
        frmToolbar.mnuDeleteLane.Text = String.Format(Localisation.Translator.Translate("Delete Lane {0}"), lane.ID)
        ' Separating a lane needs at least two lanes in the stream.
        frmToolbar.mnuSeparateLane.Enabled = (ParentTrafficstream.Trafficstream.lanes.Count > 1)


        Dim frmT As TRANSYTNetcon.Netcon.frmNetcon = DirectCast(NetconData.OwnerForm, TRANSYTNetcon.Netcon.frmNetcon)
        Dim mnuArmSeg As ContextMenuStrip = frmT.ctxArmSegment
        ' Set stream options to visible for and only for the following things
        For Each item As ToolStripItem In mnuArmSeg.Items
            item.Visible = CStr(item.Tag) = "Lane" Or CStr(item.Tag) = "TrafficStream"
        Next
        ' The separate commands are shown only when they are enabled.
        frmT.mnuSeparateLane.Visible = frmT.mnuSeparateLane.Enabled
        frmT.cmdSeparateTrafficStream.Visible = frmT.cmdSeparateTrafficStream.Enabled

        ' In Windows Forms a ToolStripItem has only one owner, so adding these moves them into
        ' this menu.
        mnuArmSeg.Items.Add(frmToolbar.tssStoreCollection)
        mnuArmSeg.Items.Add(frmToolbar.mnuStoreNewCollection)
        mnuArmSeg.Items.Add(frmToolbar.mnuAddToExistingCollection)
        mnuArmSeg.Tag = FrameworkModelMapping

        ' The menu is handed over as pending rather than shown here.
        NetconData.ContextMenu.SetPendingContextMenu(mnuArmSeg)
    End Sub

End Class
End Namespace
