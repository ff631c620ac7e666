' Handles the diagram form's menu commands for source connectors, line segments, bends, OD matrix
' and OD location elements, traffic nodes and signal controllers. Most handlers take their target
' from a context menu's Tag, either through the clicked item's Owner or directly from a named menu
' such as ctxSource, and cast it to the expected diagram type. They then act through the
' data-model utilities, SourceConnector, GeometryScaler or the diagram data. Most end by raising a
' refresh or change notification so the view redraws. Each menu's Tag must hold the expected type
' when the item is clicked, because DirectCast throws InvalidCastException on any other type.
Imports App.Base
Imports App.Common
Imports App.Views
Imports AuditTrail
Imports Core
Imports DiagramNodes
Imports DiagramRendering
Imports Framework.DataFileNS.EventLogging
Imports Framework.Utilities
Imports Localisation
Imports TransytDiagram
Imports TRANSYTNetcon.Netcon.ViewDataNS
Imports Utilities

Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon
    Inherits Global.App.Interaction.FrmNetcon

    ''' <summary>
    ''' Collects every upstream connection of every link and of every arm traffic stream and resets
    ''' each one's bends with ResetBendsSparse. RecurveAllConnectors walks the same connections but
    ''' calls ResetBendsDense.
    ''' </summary>
    Private Sub StraightenAllConnectors(sender As Object, e As EventArgs) Handles mnuStraightenAllSources.Click

        EventLogHelper.LogEvent(dataFile, Translator.Translate("Straighten all connectors"), "", EnumEventType.None)

        ' The query is deferred and runs when the loop enumerates it. It flattens each link's
        ' UpstreamLinks into one sequence, so a link with three upstream links adds three
        ' connections.
        Dim lLinkConnections = From lLinkI In NetconDataTransyt.ViewWorldTransyt.Links, lConnectedLinkI In lLinkI.UpstreamLinks Select lConnectedLinkI

        ' This flattens three levels: arms to traffic streams to the values of each stream's
        ' Upstreams collection. Only the values are used, not the keys.
        Dim lArmConnections = From lArmI In NetconDataTransyt.ViewWorldTransyt.Arms, lStreamI In lArmI.TrafficStreams, lConnectedStreamI In lStreamI.Upstreams.Values Select lConnectedStreamI

        For Each lEndSegDetectorI In lLinkConnections

            SourceConnector.ResetBendsSparse(lEndSegDetectorI.Connection.xDataNodeItemSourceNetcon, DataFileTransyt)
        Next

        For Each lEndSegDetectorI In lArmConnections

            SourceConnector.ResetBendsSparse(lEndSegDetectorI.Connection.xDataNodeItemSourceNetcon, DataFileTransyt)

        Next

        ' One refresh is raised after all connections are reset, not one per connection. The form
        ' is passed as the sender.
        NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

    End Sub

    ''' <summary>
    ''' Uses the same link and arm traversal as StraightenAllConnectors, but resets bends with
    ''' ResetBendsDense.
    ''' </summary>
    Private Sub RecurveAllConnectors(sender As Object, e As EventArgs) Handles mnuReCurveAllSourceBends.Click


        EventLogHelper.LogEvent(dataFile, Translator.Translate("Recurve all connectors"), "", EnumEventType.None)

        Dim lLinkConnections = From lLinkI In NetconDataTransyt.ViewWorldTransyt.Links, lConnectedLinkI In lLinkI.UpstreamLinks Select lConnectedLinkI

        Dim lArmConnections = From lArmI In NetconDataTransyt.ViewWorldTransyt.Arms, lStreamI In lArmI.TrafficStreams, lConnectedStreamI In lStreamI.Upstreams.Values Select lConnectedStreamI

        For Each lEndSegDetectorI In lLinkConnections

            SourceConnector.ResetBendsDense(lEndSegDetectorI.Connection.xDataNodeItemSourceNetcon, DataFileTransyt)
        Next

        For Each lEndSegDetectorI In lArmConnections

            SourceConnector.ResetBendsDense(lEndSegDetectorI.Connection.xDataNodeItemSourceNetcon, DataFileTransyt)

        Next

        NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)
    End Sub

    Private Sub RemoveBendItem(sender As Object, e As EventArgs) Handles mnuDeleteSourceBend.Click

        ' The clicked item's Owner is the context menu, whose Tag must be a NetconBend. The bend's
        ' model node is removed, not the view object.
        Dim lBendItem As IModelObject = DirectCast(DirectCast(sender, ToolStripItem).Owner.Tag, NetconBend).Bend.XDataNodeItem
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, lBendItem, False)


    End Sub

    ''' <summary>
    ''' Resolves the connection from the owning menu's Tag and resets its bends with
    ''' ResetBendsDense. The refresh then names that connection as its sender, not the form.
    ''' </summary>
    Private Sub StraightenConnector(sender As Object, e As EventArgs) Handles mnuRecurveSourceBends2.Click

        Dim objLink = ViewObjectConnection.FindConnection(DirectCast(sender, ToolStripItem).Owner.Tag)

        SourceConnector.ResetBendsDense(objLink.Connection.xDataNodeItemSourceNetcon, DataFileTransyt)

        NetconDataTransyt.DataFile.RaiseRefresh(True, objLink)
    End Sub

    Private Sub EditConnector(sender As Object, e As EventArgs) Handles mnuBendDeleteUpstream.Click

        ' The connection is resolved the same way as for the single-connector reset and is then
        ' passed to DeleteConnection.
        Dim objLink = ViewObjectConnection.FindConnection(DirectCast(sender, ToolStripItem).Owner.Tag)

        DeleteConnection(objLink)

    End Sub

    Private Sub EditSelectedItem(sender As Object, e As EventArgs) Handles mnuSourceProperties.Click

        ' Opens the default editor on the first selected item's data node, so only one item is
        ' edited even when several are selected.
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

    End Sub

    Private Sub StraightenSourceConnector(sender As Object, e As EventArgs) Handles mnuRecurveSourceBends.Click


        ' Reads the Tag from ctxSource itself rather than from the clicked item's owner. It must
        ' be a DiagramElement that FindConnection can resolve.
        Dim lConnection = ViewObjectConnection.FindConnection(DirectCast(ctxSource.Tag, DiagramElement))
        SourceConnector.ResetBendsDense(lConnection.Connection.xDataNodeItemSourceNetcon,
                                        DataFileTransyt)

        NetconDataTransyt.DataFile.RaiseRefresh(True, lConnection)


    End Sub

    Private Sub AddSourceSegment(sender As Object, e As EventArgs) Handles mnuAddSourceSection.Click

        Dim lSegment As Segment = DirectCast(ctxSource.Tag, NetconLineSegment).LineSegment


        ' The log text names the section through the parent line's presentation style, formatted
        ' into the translated template.
        EventLogHelper.LogEvent(dataFile, String.Format(Translator.Translate("Source Section Added on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, lSegment.ParentLine.XDataNodeItem, True)), "", EnumEventType.None)


        NetconDataTransyt.DiagramDataTransyt.ApplyLineChange(lSegment)


        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)

        ' After the line change, the connector bend-handles graphics option is switched on.
        ' RefreshCheckedStates then runs so checked menu states are re-read after the option
        ' changed.
        NetconDataTransyt.GraphicsOptionsTransyt.ConnectorBendHandles.Value = True


        RefreshCheckedStates()


    End Sub
    Private Sub DeleteSegment(sender As Object, e As EventArgs) Handles mnuDeleteSourceSection.Click

        Dim lSegment As NetconLineSegment = DirectCast(ctxSource.Tag, NetconLineSegment)
        Dim lLineSegment As Segment = lSegment.LineSegment
        EventLogHelper.LogEvent(dataFile, String.Format(Translator.Translate("Delete Segment on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, lLineSegment.ParentLine.XDataNodeItem, True)), "", EnumEventType.None)


        ' Chooses which bend to modify. If the segment's end bend has a following segment, the end
        ' bend is used. For the last segment of a line, whose end bend has no EndSegment, the
        ' start bend is used instead.
        If lSegment.EndBend.EndSegment IsNot Nothing Then
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(lSegment.EndBend.Bend)
        Else
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(lSegment.StartBend.Bend)
        End If
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)


    End Sub
    Private Sub StraightenSegment(sender As Object, e As EventArgs) Handles mnuStraightenSource.Click

        Dim lSegment As Segment = DirectCast(ctxSource.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(dataFile,
                  String.Format(Translator.Translate("Straighten {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, lSegment.ParentLine.XDataNodeItem, True)), "", EnumEventType.None)

        ' RemoveInnerBends works on the whole parent line, so straightening one segment
        ' straightens every segment of that line.
        lSegment.ParentLine.RemoveInnerBends()
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    Private Sub EditSourceConnector(sender As Object, e As EventArgs) Handles mnuSegmentDeleteUpstream.Click

        ' The untyped ctxSource.Tag goes straight to FindConnection, and the result is deleted
        ' through DeleteConnection.
        Dim objLink = ViewObjectConnection.FindConnection(ctxSource.Tag)

        DeleteConnection(objLink)

    End Sub


    Private Sub EnableMenuTarget(sender As Object, e As EventArgs) Handles mnuOdMatrixAddCopyOf.Click
        ' Inserts an element based on the OD matrix node from the owning menu's Tag. True is
        ' passed for the add-copy menu item, and the add-new handler below passes False.
        Dim lDataNodeItem = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner.Tag, DiagramElement).DiagramObject.XDataNodeItem
        InsertElement(lDataNodeItem, True)

    End Sub

    Private Sub DisableMenuTarget(sender As Object, e As EventArgs) Handles mnuOdMatrixAddNew.Click
        Dim lDataNodeItem = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner.Tag, DiagramElement).DiagramObject.XDataNodeItem
        InsertElement(lDataNodeItem, False)
    End Sub
    Private Sub DeleteMenuTarget(sender As Object, e As EventArgs) Handles mnuOdMatrixDelete.Click
        Dim lDataNodeItem = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner.Tag, DiagramElement).DiagramObject.XDataNodeItem
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, lDataNodeItem, False)
    End Sub

    Private Sub EditODMatrix(sender As Object,
                             e As EventArgs) Handles mnuOdMatrixShowFlowAllocationTool.Click

        ' The target comes from ctxODMatrix.Tag, and the item opens with the Special editor choice
        ' instead of the default editor.
        Dim lDataNodeItem = DirectCast(ctxODMatrix.Tag, DiagramElement).DiagramObject.XDataNodeItem

        UtilityRegistry.UtilFormDisplayer.OpenItem(dataFile,
                                                     App_Options.EnumShowDataEditorOrGrid.Special,
                                                     lDataNodeItem,
                                                     Nothing)

    End Sub


    Private Sub EnableLocationTarget(sender As Object, e As EventArgs) Handles mnuOdLocationAddCopyOf.Click

        ' OD location handlers read ctxODLocation.Tag. Add-copy passes True to InsertElement,
        ' add-new passes False, and delete removes the model node.
        Dim lDataNodeItem = DirectCast(ctxODLocation.Tag, DiagramElement).DiagramObject.XDataNodeItem
        InsertElement(lDataNodeItem, True)
    End Sub

    Private Sub DisableLocationTarget(sender As Object, e As EventArgs) Handles mnuOdLocationAddNew.Click


        Dim lDataNodeItem = DirectCast(ctxODLocation.Tag, DiagramElement).DiagramObject.XDataNodeItem
        InsertElement(lDataNodeItem, False)

    End Sub
    Private Sub DeleteLocation(sender As Object, e As EventArgs) Handles mnuOdLocationDelete.Click
        Dim lNode = DirectCast(ctxODLocation.Tag, DiagramElement).DiagramObject.XDataNodeItem
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, lNode, False)
    End Sub


    Private Sub AdjustLinkSpacing(sender As Object, e As EventArgs) Handles mnuAdjustLinkSpacing.Click
        Dim lSpacingAdjustPercent As String = InputBox(Translator.Translate("Enter the percentage to adjust link/arm spacing (100 means no change)"), Translator.Translate("Link Spacing Adjust"), "100")


        ' InputBox returns an empty string when the user cancels, so nothing is logged or scaled.
        If lSpacingAdjustPercent = "" Then Exit Sub 'Abort
        ' Non-numeric text ends the handler silently. Any numeric text, including 0 or negative
        ' values, goes on to the scaler unchanged.
        If Not IsNumeric(lSpacingAdjustPercent) Then Exit Sub

        EventLogHelper.LogEvent(dataFile, Translator.Translate("Adjust Link/Arm Spacing"), "", EnumEventType.None)

        ' The entry is a percentage. For example 150 gives a factor of 1.5, 50 gives 0.5 and 100
        ' gives 1.0, which changes nothing. Non-numeric text has already left above, before the
        ' event was logged and before any scaling.
        Dim lAdjustFactor = CDbl(lSpacingAdjustPercent) / 100

        ' Scales link and arm bend geometry by the factor, then one change notification follows.
        GeometryScaler.ScaleLinkAndArmBends(NetconDataTransyt.DiagramDataTransyt, lAdjustFactor)

        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)

    End Sub
    Private Sub AdjustNetworkSpacing(sender As Object, e As EventArgs) Handles mnuAdjustNetworkSpacing.Click

        Dim lSpacingAdjustPercent As String = InputBox(Translator.Translate("Enter the percentage to adjust network spacing (100 means no change)"), Translator.Translate("Network Spacing Adjust"), "100")


        If lSpacingAdjustPercent = "" Then Exit Sub 'Abort
        If Not IsNumeric(lSpacingAdjustPercent) Then Exit Sub

        EventLogHelper.LogEvent(dataFile, Translator.Translate("Adjust Network Spacing"), "", EnumEventType.None)

        ' The percentage becomes a factor as for link spacing. For example, 200 gives 2.0 and 80
        ' gives 0.8.
        Dim lAdjustFactor = CDbl(lSpacingAdjustPercent) / 100

        ' The third argument passed to ScaleWorldPositions is read from the
        ' ScaleBackgroundWithDrawing2 graphics option.
        Dim lKeepNodeSizes As Boolean = NetconDataTransyt.DiagramDataTransyt.GraphicsOptionsFileTransyt.ScaleBackgroundWithDrawing2.Value

        GeometryScaler.ScaleWorldPositions(NetconDataTransyt.DiagramDataTransyt, lAdjustFactor, lKeepNodeSizes)

        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    Private Sub EditNodeSettings(sender As Object, e As EventArgs) Handles mnuNode.Click

        ' ctxNode.Tag must be a TrafficNodeDisplay. Its traffic node, or one of that node's
        ' ancestors, must be a TrafficNodeDiagram, because the result's XDataNodeItem is read
        ' directly.
        Dim lObjectNode = DirectCast(ctxNode.Tag, TrafficNodeDisplay)
        Dim lDatanodeItem As IModelObject = FindSignalNode(lObjectNode.TrafficNode).XDataNodeItem


        ' The node is made the active selection before its editor opens, with the form given as
        ' the source of the selection change.
        dataFile.SelectedItems.SetActiveDataNode(Me, lDatanodeItem)

        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt,
                                                     AppHost.SettingsFramework.DefaultEditor,
                                                     lDatanodeItem,
                                                     Nothing)


    End Sub

    ''' <summary>
    ''' Walks up the Parent chain until it reaches a TrafficNodeDiagram, starting with the given
    ''' node itself. If the node passed in already is one, it is returned at once. If the chain ends
    ''' without one, the result is Nothing.
    ''' </summary>
    Private Function FindSignalNode(ByVal diagramNode As DiagramNode) As TrafficNodeDiagram
        If diagramNode Is Nothing Then Return Nothing
        If TypeOf diagramNode Is TrafficNodeDiagram Then Return DirectCast(diagramNode, TrafficNodeDiagram)
        Return FindSignalNode(diagramNode.Parent)

    End Function

    ''' <summary>
    ''' Walks up the Parent chain the same way, but returns the nearest SignalControllerNode, or
    ''' Nothing when the chain runs out.
    ''' </summary>
    Private Function FindNodeContainer(ByVal diagramNode As DiagramNode) As SignalControllerNode
        If diagramNode Is Nothing Then
            Return Nothing
        ElseIf TypeOf diagramNode Is SignalControllerNode Then
            Return DirectCast(diagramNode, SignalControllerNode)
        Else
            Return FindNodeContainer(diagramNode.Parent)
        End If
    End Function


    Private Sub ToggleTimingWheel(sender As Object, e As EventArgs) Handles mnuShowTimingWheel.Click

        ' Copies the menu item's Checked state into the controller stream's ShowTimingWheel
        ' option. ctxSignalController.Tag must be a ControllerStreamView.
        DirectCast(ctxSignalController.Tag, ControllerStreamView).SignalController.XDataNodeItemControllerStream.TimingWheel.ShowTimingWheel.Value = mnuShowTimingWheel.Checked

        ' The world is recalculated after the option changes.
        NetconDataTransyt.ViewWorldTransyt.World.Recalculate()
    End Sub


End Class
End Namespace
