' Context-menu handlers for the network diagram form that act on the arm, arm section, traffic
' stream, lane or timing wheel under the cursor. Each handler finds its target from
' ctxArmSegment.Tag, either through a FindFromObject or FindLaneObject lookup or by a direct cast
' to NetconLineSegment or TimingWheelView. Structural edits go through InsertElement, which gets
' True from the copy items and False from the add-new items, and through RemoveNode on dataFile.
' After a copy, the bends of connections leaving the new arm or stream are reset, and the
' separate-lane and separate-stream commands share SeparateIntoCopy. Most handlers end with
' RaiseRefresh or NotifyChanged, and the timing-wheel handlers also rebuild the view world.
#Region "Imports"

Imports App.Base
Imports App.Common
Imports App.SignalDefaults
Imports App.Views
Imports AuditTrail
Imports Core
Imports DiagramNodes
Imports DiagramRendering
Imports Localisation
Imports TransytDiagram
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Utilities

#End Region ' Imports

Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon
    Inherits App.Interaction.FrmNetcon

#Region "Properties"


#Region "Selection Items"

#End Region


#Region "Context Menu Code"

    ''' <summary>
    ''' Copies the arm under the cursor. If InsertElement returns Nothing, no copy was made and
    ''' nothing else happens. Otherwise the new arm's outgoing connections are re-routed and the
    ''' diagram is refreshed.
    ''' </summary>
    Private Sub ResetArmConnections(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddCopyArm.Click
        Dim viewArm = ViewObjectArm.FindFromObject(ctxArmSegment.Tag)
        Dim armItem As IModelObject = viewArm.Arm.XDataNodeItem
        Dim armnew As IModelObject = InsertElement(armItem, True)
        If armnew IsNot Nothing Then
            Dim armOutput As Arm = armnew
            ' Matching on the arm ID finds the view arm for the new copy, and only connections
            ' leaving its streams have their bends reset. The query runs when the loop enumerates
            ' it, after the copy exists.
            Dim ConStreams = From arm In NetconDataTransyt.ViewWorldTransyt.Arms _
                             Where arm.Arm.ID = DirectCast(armOutput, IUniquelyIdentified).UniqueID.Value _
                             From stream In arm.TrafficStreams _
                             From upstream In stream.Upstreams.Values _
                             Select upstream.Connection
            For Each connection In ConStreams

                ' Each connection's bends are rebuilt from its source item, so routes cloned from
                ' the original arm's connections are redrawn for the copy's position.
                SourceConnector.ResetBendsDense(connection.xDataNodeItemSourceNetcon, DataFileTransyt)
            Next

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
        End If
    End Sub
    ''' <summary>
    ''' Removes the arm's data node from the file. Its streams and lanes are children of the arm, so
    ''' they go with it.
    ''' </summary>
    Private Sub DeleteArm(ByVal sender As Object, e As EventArgs) Handles mnuDeleteArm.Click
        Dim viewArm = ViewObjectArm.FindFromObject(ctxArmSegment.Tag)
        Dim armItem As Arm = viewArm.Arm.xDataNodeItemArm
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, armItem, False)
    End Sub

    ''' <summary>
    ''' Adds a new arm with InsertElement, using the arm under the cursor as the reference item and
    ''' False as the copy flag. Unlike the copy handler, it neither resets connection bends nor
    ''' raises a refresh itself.
    ''' </summary>
    Private Sub RemoveArmItem(sender As Object, e As EventArgs) Handles mnuAddNewArm.Click
        Dim viewarm As ViewObjectArm = ViewObjectArm.FindFromObject(ctxArmSegment.Tag)
        Dim armItem As IModelObject = viewarm.Arm.XDataNodeItem
        Dim armOutput As IModelObject = InsertElement(armItem, False)

    End Sub

    ''' <summary>
    ''' Splits the arm under the cursor into two halves, as a link is split: a copy becomes the
    ''' upstream half, and each of its traffic streams feeds the original's stream in the same
    ''' place, which keeps the downstream half and the stream's control. Each stream keeps half its
    ''' length.
    ''' </summary>
    Private Sub SplitArm(sender As Object, e As EventArgs) Handles mnuSplitArm.Click
        Dim viewArm As ViewObjectArm = ViewObjectArm.FindFromObject(ctxArmSegment.Tag)
        Dim armToSplit As Arm = viewArm.Arm.xDataNodeItemArm
        ' Removing inner bends before the copy is made leaves only the first and last bends, so
        ' the midpoint computed below lies on the straight arm.
        viewArm.Arm.Line.RemoveInnerBends()
        Dim armCopy As Arm = CType(InsertElement(armToSplit, True), Arm)
        If armCopy Is Nothing Then Exit Sub

        ' Example: start (0,0,0), end (100,0,0), LinkArrowSize 2 gives halfGap (1,0,0)*2*5 =
        ' (10,0,0) and midPoint (50,0,0). The original then runs from (60,0,0) and the copy from
        ' (0,0,0) to (40,0,0), leaving a 20-unit gap between the halves.
        Dim startPoint As Framework.GenericClasses.Geometry.Vector3D = armToSplit.Netcon.Bends.Bends.ToSortedList.First().Position.Value
        Dim endPoint As Framework.GenericClasses.Geometry.Vector3D = armToSplit.Netcon.Bends.Bends.ToSortedList.Last().Position.Value
        Dim halfGap As Framework.GenericClasses.Geometry.Vector3D = (endPoint - startPoint).Normalized() * DataFileTransyt.TransytData.Netcon.Settings.Links.LinkArrowSize.Value * 5
        Dim midPoint As Framework.GenericClasses.Geometry.Vector3D = (endPoint + startPoint) / 2
        armToSplit.Netcon.Bends.Bends.ToSortedList.First().Position.Value = midPoint + halfGap
        ' The copy, set off as copies are, runs from the old start, as a split link's copy does.
        armCopy.Netcon.Bends.Bends.ToSortedList.First().Position.Value = startPoint
        armCopy.Netcon.Bends.Bends.ToSortedList.Last().Position.Value = midPoint - halfGap

        ' Streams are paired by position, so the index-th stream of the original is matched to the
        ' index-th stream of the copy. Both lists are taken with ToList before the loop edits
        ' sources and lengths.
        Dim copyStreams = armCopy.TrafficStreams.TrafficStreams.ToList()
        Dim index As Integer = 0
        For Each stream As TrafficStream In armToSplit.TrafficStreams.TrafficStreams.ToList()
            Dim copyStream As TrafficStream = copyStreams(index)
            index += 1
            ' The length is read in metres and halved for both halves, so a 120 m stream becomes
            ' two 60 m streams.
            Dim slength As Double = stream.Length.Value.metre
            stream.Length.Value = New FrameworkModelUnits.UnitDistance(slength / 2, Cpdm.Units.Phase.Metre)
            copyStream.Length.Value = New FrameworkModelUnits.UnitDistance(slength / 2, Cpdm.Units.Phase.Metre)
            ' The upstream copy loses signal, give-way and restricted-flow control, so only the
            ' original, the downstream half, keeps the stream's control.
            copyStream.IsSignalControlled.Value = False
            copyStream.IsGiveWay.Value = False
            copyStream.HasRestrictedFlow.Value = False

            ' Any previous sources of the original are dropped. It ends with exactly one source:
            ' the copy stream, referenced by display ID with an empty link.
            stream.Sources.Sources.Clear()
            Dim source As New TrafficStreamSourcesSource(stream.Sources)
            source.SourceType.Value = TransytResults.SourceTypeNode.SourceKind.TrafficStream
            source.SourceLink.Value = ""
            source.SourceTrafficStream.Value = copyStream.DisplayID.ToString()
            stream.Sources.Sources.Add(source)
        Next
        NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Works on the clicked line segment itself rather than an arm lookup. It logs the change with
    ''' the line's presentation name, then applies it and notifies.
    ''' </summary>
    Private Sub AddArmSection(sender As Object, e As EventArgs) Handles mnuAddArmSection.Click
        Dim modelSegment As Segment = CType(ctxArmSegment.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(dataFile, String.Format(Translator.Translate("Arm Section Added on {0}"), CObj(DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, modelSegment.ParentLine.XDataNodeItem, True))), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        NetconDataTransyt.DiagramDataTransyt.ApplyLineChange(modelSegment)
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        ' Turns on bend handles so the new section's handles can be seen and dragged, then syncs
        ' the menu check marks with that option.
        NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value = True
        Me.RefreshCheckedStates()
    End Sub

    Private Sub DeleteSegment2(sender As Object, e As EventArgs) Handles mnuDeleteArmSection.Click
        Dim selectedViewItem = CType(ctxArmSegment.Tag, NetconLineSegment)
        Dim modelSegment As Segment = selectedViewItem.LineSegment
        EventLogHelper.LogEvent(dataFile, String.Format(Translator.Translate("Delete Segment on {0}"), CObj(DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, modelSegment.ParentLine.XDataNodeItem, True))), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

        ' When the segment's end bend has a following segment, the end bend is passed to
        ' ApplyModification. For the last segment of a line, which has none, the start bend is
        ' used instead.
        If selectedViewItem.EndBend.EndSegment IsNot Nothing Then
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(selectedViewItem.EndBend.Bend)
        Else
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(selectedViewItem.StartBend.Bend)
        End If
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    Private Sub StraightenSegment2(sender As Object, e As EventArgs) Handles mnuStraightenArm.Click
        Dim modelSegment As Segment = CType(ctxArmSegment.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(dataFile, String.Format(Translator.Translate("Straighten {0}"), CObj(DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, modelSegment.ParentLine.XDataNodeItem, True))), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' Removes every inner bend of the whole parent line, not just those of this segment.
        modelSegment.ParentLine.RemoveInnerBends()
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    Private Sub EditArm(sender As Object, e As EventArgs) Handles mnuArmProperties.Click
        Dim segObject = ViewObjectArm.FindFromObject(ctxArmSegment.Tag)
        Dim seg As IModelObject = segObject.Arm.XDataNodeItem
        ' The arm becomes the active selected node before its editor opens, so the editor and
        ' other views agree on the current item.
        dataFile.SelectedItems.SetActiveDataNode(Me, seg)
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, seg, Nothing)

    End Sub

    ''' <summary>
    ''' Copies the lane under the cursor. Unlike the arm and stream copies, no bend reset or refresh
    ''' follows here.
    ''' </summary>
    Private Sub AddLane(sender As Object, e As EventArgs) Handles mnuAddCopyLane.Click
        Dim laneObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        Dim itemtocopy As IModelObject = laneObject.lane.XDataNodeItem
        InsertElement(itemtocopy, True)
    End Sub
    ''' <summary>
    ''' Adds a new traffic stream with the copy flag False, using the stream under the cursor as the
    ''' reference item.
    ''' </summary>
    Private Sub RemoveTrafficStreamItem(sender As Object, e As EventArgs) Handles mnuAddNewTrafficStream.Click
        Dim streamobject = ViewObjectTrafficStream.FindFromObject(ctxArmSegment.Tag)
        Dim stream As IModelObject = streamobject.Trafficstream.XDataNodeItem
        InsertElement(stream, False)

    End Sub

    ''' <summary>
    ''' Copies the stream under the cursor. When a copy is made, the bends of its outgoing
    ''' connections are reset and the diagram is refreshed.
    ''' </summary>
    Private Sub ResetTrafficStreamConnections(sender As Object, e As EventArgs) Handles mnuAddCopyTrafficStream.Click
        Dim objecttrafficstream = ViewObjectTrafficStream.FindFromObject(ctxArmSegment.Tag)
        Dim streamtocopy As IModelObject = objecttrafficstream.Trafficstream.XDataNodeItem
        Dim newtrafficstream As IModelObject = InsertElement(streamtocopy, True)
        If newtrafficstream IsNot Nothing Then
            ' This is a narrowing assignment from IModelObject, so it relies on InsertElement
            ' having returned a TrafficStream.
            Dim streamOutput As TrafficStream = newtrafficstream
            ' Matches the new stream by display ID and resets only the bends of connections leaving
            ' it.
            Dim ConStreams = From arm In NetconDataTransyt.ViewWorldTransyt.Arms _
                             From stream In arm.TrafficStreams _
                             Where stream.TrafficStream.DisplayIDString = streamOutput.DisplayID.ToString() _
                             From upstream In stream.Upstreams.Values _
                             Select upstream.Connection
            For Each connection In ConStreams

                SourceConnector.ResetBendsDense(connection.xDataNodeItemSourceNetcon, DataFileTransyt)
            Next

            NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
        End If
    End Sub

    Private Sub DeleteTrafficStream(sender As Object, e As EventArgs) Handles mnuDeleteTrafficStream.Click
        Dim selectedtrafficstreamobject = ViewObjectTrafficStream.FindFromObject(ctxArmSegment.Tag)
        Dim objectTrafficstreamChosen As TrafficStream = selectedtrafficstreamobject.Trafficstream.xDataNodeItemTrafficstream
        ' When this is the arm's only stream, the whole arm (the stream's grandparent node) is
        ' removed rather than leaving an arm with no streams.
        If selectedtrafficstreamobject.ParentArm.TrafficStreams.Count = 1 Then
            DataModelUtilities.UtilDataModelModification.RemoveNode(Of Arm)(dataFile, objectTrafficstreamChosen.Parent.Parent, False)
        Else
            DataModelUtilities.UtilDataModelModification.RemoveNode(Of TrafficStream)(dataFile, objectTrafficstreamChosen, False)
        End If

    End Sub

    Private Sub RefreshTrafficStream(sender As Object, e As EventArgs) Handles cmdSeparateTrafficStream.Click
        Dim selectedtrafficstreamobject = ViewObjectTrafficStream.FindFromObject(ctxArmSegment.Tag)
        Dim trafficstreamChosen = selectedtrafficstreamobject.Trafficstream
        Dim trafficstreamchosenXDataItem As IModelObject = trafficstreamChosen.XDataNodeItem
        ' The display ID is captured before the separation because the original stream is removed
        ' at the end of it. The renamer then repoints references from this ID to the copy.
        Dim oldId As String = trafficstreamChosen.DisplayIDString
        ' The new arm is a copy of the old one (set off beside it, as copies are) that keeps only
        ' the copy of this stream; references to the stream are repointed at the copy, and the old
        ' arm then loses the stream.
        SeparateIntoCopy(Of TrafficStream)(trafficstreamchosenXDataItem.Parent.Parent, Function(arm) DirectCast(arm, Arm).TrafficStreams.TrafficStreams, DirectCast(trafficstreamchosenXDataItem, TrafficStream),
            Sub(streamCopy) TrafficStreamRenamer.RenameStreamReferences(NetconDataTransyt.DiagramDataTransyt, oldId, streamCopy))

    End Sub

    ''' <summary>
    ''' Adds a new lane with the copy flag False, using the lane under the cursor as the reference
    ''' item.
    ''' </summary>
    Private Sub RemoveLaneItem(sender As Object, e As EventArgs) Handles mnuAddNewLane.Click
        Dim laneObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        Dim itemtocopy As IModelObject = laneObject.lane.XDataNodeItem
        InsertElement(itemtocopy, False)

    End Sub
    ''' <summary>
    ''' Removes only the lane node. Unlike stream deletion, this does not check whether it is the
    ''' stream's last lane.
    ''' </summary>
    Private Sub DeleteLane(sender As Object, e As EventArgs) Handles mnuDeleteLane.Click
        Dim laneObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        Dim laneDelete As TrafficStreamLanesLane = laneObject.lane.xDataNodeItemLane
        DataModelUtilities.UtilDataModelModification.RemoveNode(Of TrafficStreamLanesLane)(dataFile, laneDelete, False)

    End Sub
    ''' <summary>
    ''' This and the three handlers below each invert one per-lane movement flag and raise a refresh
    ''' with False, rather than the True used by structural edits.
    ''' </summary>
    Private Sub ToggleAutoSetMovements(sender As Object, e As EventArgs) Handles mnuStreamAutoSetUserMovements.Click
        Dim selectedItem As LaneDiagramObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        selectedItem.lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value = Not selectedItem.lane.xDataNodeItemLane.Netcon.AutoSetUserMovements.Value
        dataFile.RaiseRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' Inverts the lane's user-set left movement.
    ''' </summary>
    Private Sub ToggleLeftMovement(sender As Object, e As EventArgs) Handles mnuStreamLeftMovement.Click
        Dim selectedItem As LaneDiagramObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        selectedItem.lane.xDataNodeItemLane.Netcon.LeftUserMovement.Value = Not selectedItem.lane.xDataNodeItemLane.Netcon.LeftUserMovement.Value
        dataFile.RaiseRefresh(False, Me)
    End Sub

    Private Sub ToggleAheadMovement(sender As Object, e As EventArgs) Handles mnuStreamAheadMovement.Click
        Dim selectedItem As LaneDiagramObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        selectedItem.lane.xDataNodeItemLane.Netcon.AheadUserMovement.Value = Not selectedItem.lane.xDataNodeItemLane.Netcon.AheadUserMovement.Value
        dataFile.RaiseRefresh(False, Me)
    End Sub

    Private Sub ToggleRightMovement(sender As Object, e As EventArgs) Handles mnuStreamRightMovement.Click
        Dim selectedItem As LaneDiagramObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        selectedItem.lane.xDataNodeItemLane.Netcon.RightUserMovement.Value = Not selectedItem.lane.xDataNodeItemLane.Netcon.RightUserMovement.Value
        dataFile.RaiseRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' This has no Handles clause, so it must be wired to each phase menu item elsewhere. The
    ''' item's Tag carries the phase name.
    ''' </summary>
    Public Sub SetPhase(ByVal sender As Object, ByVal e As EventArgs)
        Dim phaseName As String = CType(sender, ToolStripMenuItem).Tag.ToString
        Dim viewStream As ViewObjectTrafficStream = ViewObjectTrafficStream.FindFromObject(ctxArmSegment.Tag)
        If viewStream IsNot Nothing Then
            Dim stream As TrafficstreamDiagramItem = viewStream.Trafficstream
            ' A checked item clears the stream's phase, but only if the phase still equals this
            ' item's phase. An unchecked item sets it. Example: with the stream on "A", clicking a
            ' checked "A" gives "", and clicking an unchecked "B" gives "B".
            If CType(sender, ToolStripMenuItem).Checked = True Then
                If stream.xDataNodeItemTrafficstream.Signals.Phase.Value = phaseName Then
                    stream.xDataNodeItemTrafficstream.Signals.Phase.Value = ""
                End If
            Else
                stream.xDataNodeItemTrafficstream.Signals.Phase.Value = phaseName
            End If
            ' Refreshes with a Nothing sender, so this form is not named as the origin of the
            ' change.
            NetconData.DataFile.RaiseRefresh(True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Sets the stream's second phase from a menu item whose Tag holds the phase name or "[None]".
    ''' Phase2 and Phase2Enabled are changed together.
    ''' </summary>
    Public Sub SetPhase2(ByVal sender As Object, ByVal e As EventArgs)
        Dim phaseName As String = CType(sender, ToolStripMenuItem).Tag.ToString
        Dim viewStream As ViewObjectTrafficStream = ViewObjectTrafficStream.FindFromObject(ctxArmSegment.Tag)
        If viewStream IsNot Nothing Then
            Dim stream As TrafficstreamDiagramItem = viewStream.Trafficstream
            ' For "[None]", a checked item only enables the second phase and leaves Phase2 as it
            ' is. An unchecked one clears Phase2 and disables it.
            If phaseName = "[None]" Then
                If CType(sender, ToolStripMenuItem).Checked = True Then
                    stream.xDataNodeItemTrafficstream.Signals.Phase2Enabled.Value = True
                Else
                    stream.xDataNodeItemTrafficstream.Signals.Phase2.Value = ""
                    stream.xDataNodeItemTrafficstream.Signals.Phase2Enabled.Value = False
                End If
            Else
                ' For a named phase, a checked item matching the current Phase2 clears and
                ' disables it. An unchecked item sets the phase and enables it. Example: Phase2
                ' "C" with a checked "C" gives "" and False; an unchecked "D" gives "D" and True.
                If CType(sender, ToolStripMenuItem).Checked = True Then
                    If stream.xDataNodeItemTrafficstream.Signals.Phase2.Value = phaseName Then
                        stream.xDataNodeItemTrafficstream.Signals.Phase2.Value = ""
                        stream.xDataNodeItemTrafficstream.Signals.Phase2Enabled.Value = False
                    End If
                Else
                    stream.xDataNodeItemTrafficstream.Signals.Phase2.Value = phaseName
                    stream.xDataNodeItemTrafficstream.Signals.Phase2Enabled.Value = True
                End If
            End If

            NetconData.DataFile.RaiseRefresh(True, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Separates the clicked lane from its stream.
    ''' </summary>
    Friend Sub OnLaneMenuOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSeparateLane.Click
        ' A lookup that finds no lane passes Nothing on, and SeparateLane then returns without
        ' changes.
        Dim viewItemSelected As LaneDiagramObject = LaneDiagramObject.FindLaneObject(ctxArmSegment.Tag)
        SeparateLane(viewItemSelected)
    End Sub

    ''' <summary>
    ''' Moves one lane out of its traffic stream into a new stream of its own. The new stream is a
    ''' copy of the old one (same arm, signals and connections); the copy keeps only the lane at
    ''' the separated lane's position and the old stream loses that lane. Streams with a single
    ''' lane are left alone.
    ''' </summary>
    Friend Sub SeparateLane(ByVal laneObject As LaneDiagramObject)
        If laneObject Is Nothing Then
            Return
        End If
        Dim oldStream As TrafficStream = laneObject.ParentTrafficstream.Trafficstream.xDataNodeItemTrafficstream
        Dim xLane As TrafficStreamLanesLane = laneObject.lane.xDataNodeItemLane
        ' The lane list is snapshotted to find the lane's position. The check below skips streams
        ' with fewer than two lanes and lanes not found in their stream.
        Dim oldLanes As New List(Of TrafficStreamLanesLane)(oldStream.Lanes.Lanes)
        Dim laneIndex As Integer = oldLanes.IndexOf(xLane)
        If oldLanes.Count < 2 OrElse laneIndex < 0 Then
            Return
        End If
        SeparateIntoCopy(Of TrafficStreamLanesLane)(oldStream, Function(stream) DirectCast(stream, TrafficStream).Lanes.Lanes, xLane)
    End Sub

    ''' <summary>
    ''' Copies the parent, keeps in the copy only the child at the separated child's place, hands
    ''' that kept copy to withCopy (if given), and removes the separated child from the parent.
    ''' </summary>
    Private Sub SeparateIntoCopy(Of TChild As IModelObject)(ByVal parent As IModelObject, ByVal childrenOf As Func(Of IModelObject, IEnumerable(Of TChild)), ByVal child As TChild, Optional ByVal withCopy As Action(Of TChild) = Nothing)
        ' The child's position is taken before copying, because the copy is matched by position.
        ' This relies on the copied children keeping the parent's order.
        Dim childIndex As Integer = New List(Of TChild)(childrenOf(parent)).IndexOf(child)
        Dim parentCopy As IModelObject = InsertElement(parent, True)
        If parentCopy Is Nothing Then
            Return
        End If
        Dim copiedChildren As New List(Of TChild)(childrenOf(parentCopy))
        ' Example: with three children and childIndex 1, the copy's children at 2 and 0 are
        ' removed, leaving only the copy of child 1. The list is a snapshot, so these removals do
        ' not shift its indexes.
        For index As Integer = copiedChildren.Count - 1 To 0 Step -1
            If index <> childIndex Then
                DataModelUtilities.UtilDataModelModification.RemoveNode(Of TChild)(dataFile, copiedChildren(index), False)
            End If
        Next
        If withCopy IsNot Nothing Then
            ' The callback gets the kept copy while the original child still exists. The stream
            ' renamer runs at this point.
            withCopy(copiedChildren(childIndex))
        End If
        ' The original child is removed only after the copy is trimmed and the callback has run.
        ' One NotifyChanged then covers the whole separation.
        DataModelUtilities.UtilDataModelModification.RemoveNode(Of TChild)(dataFile, child, False)
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    Private Sub HideTimingWheel(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHideTimingWheel.Click
        ' Clears the controller stream's show-wheel flag. The world is then rebuilt so the wheel
        ' is dropped from the view.
        CType(ctxTimingWheel.Tag, TimingWheelView).timingwheel.xControllerstream.TimingWheel.ShowTimingWheel.Value = False
        Me.NetconDataTransyt.ViewWorldTransyt.World.Rebuild()
    End Sub

    ''' <summary>
    ''' Logs the redistribution against the controller stream's unique ID before changing any
    ''' timings.
    ''' </summary>
    Private Sub RedistributeTiming(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRepairTimingTimingWheel.Click
        Dim timingwheel = CType(ctxTimingWheel.Tag, TimingWheelView)
        Dim title As String = Translator.Translate("Timing Diagram: Redistribute Timing")
        Dim listElementDescription As String = String.Format(Translator.Translate("Controller Stream {0}"), CObj(timingwheel.timingwheel.xControllerstream.UniqueID.Value))
        EventLogHelper.LogEvent(NetconData.DataFile, title, listElementDescription, Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' Stage timings are applied before SaveToModel so the saved timings use the
        ' redistributed values. The data refresh comes before the rebuild so the view is built
        ' from the updated timings.
        StageTimingTools.ApplyStageTimings(timingwheel.timingwheel.ControllerStream.SignalData, True, 0)
        timingwheel.timingwheel.ControllerStream.SignalData.SaveToModel()
        Me.dataFile.RaiseRefresh(True, Nothing)
        Me.NetconDataTransyt.ViewWorldTransyt.World.Rebuild()
    End Sub

#End Region


    ''' <summary>
    ''' Handles the show both layers command
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub RefreshOpenGLView()
        ' Recalculates and redraws only when netcon data exists and at least one of these is on:
        ' segment signals, stop-line signals or link display mode Option2. Otherwise the call does
        ' nothing.
        If NetconData IsNot Nothing AndAlso (NetconDataTransyt.GraphicsOptionsTransyt.LinkSegmentSignals.Value Or NetconDataTransyt.GraphicsOptionsTransyt.LinkStoplineSignals.Value Or NetconDataTransyt.GraphicsOptionsTransyt.LinkDisplayMode = FlowOverlay.ViewSettings.LinkDisplayModeKind.Option2) Then
            NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
            NetconData.OpenGLView.RefreshSurface(True)
        End If
    End Sub

    Public Overrides Sub RefreshOpenGLOnActivate()
        ' The base class handles activation first. The surface is then redrawn only when the data
        ' file recalculates automatically.
        MyBase.RefreshOpenGLOnActivate()
        If NetconData IsNot Nothing AndAlso Me.dataFile.AutoRecalculate Then
            NetconData.OpenGLView.RefreshSurface(True)
        End If
    End Sub

#End Region ' Context Menu Code

End Class
End Namespace
