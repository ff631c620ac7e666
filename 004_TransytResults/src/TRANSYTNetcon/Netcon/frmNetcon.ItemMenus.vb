' Handles the context-menu commands of the TRANSYT network diagram form for links, pedestrian
' crossings and their sides, bends, traffic nodes and crossing connectors. Each handler reads the
' diagram object stored in the Tag of the context menu that opened it. It maps that object to its
' data-model node, then edits the data file or opens that node in the default editor. Additions go
' through InsertElement, which checks the add/remove rules first. Geometry edits go through
' DiagramDataTransyt and end with NotifyChanged, while property edits end with
' DataFile.RaiseRefresh. The Properties items ignore the Tag and open the first item of the data
' file's current selection, so they rely on that selection already being set.
Imports App.Base
Imports App.Common
Imports App.Views
Imports AuditTrail
Imports Core
Imports Cpdm.Units
Imports DataFileRules
Imports DiagramNodes
Imports DiagramRendering
Imports Framework.GenericClasses.Geometry
Imports FrameworkModelUnits
Imports MeasureModel
Imports SchemaModel
Imports TransytDiagram
Imports TransytResults
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities

Namespace TRANSYTNetcon.Netcon
Partial Public Class frmNetcon

    Inherits App.Interaction.FrmNetcon

#Region "Properties TRANSYT"
    ''' <summary>
    ''' Typed view of the inherited NetconData. CType throws InvalidCastException if the form was
    ''' given a view of another type.
    ''' </summary>
    Public ReadOnly Property NetconDataTransyt As TransytNetconView
        Get
            Return CType(Me.NetconData, TransytNetconView)
        End Get
    End Property
    ''' <summary>
    ''' Typed view of the inherited DataFile. The editor-opening handlers pass this to OpenItem,
    ''' while the model edits use the untyped DataFile.
    ''' </summary>
    Public ReadOnly Property DataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return CType(Me.DataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property

#End Region

End Class

#Region "Initialise Menu TRANSYT"
Partial Public Class frmNetcon

    ''' <summary>
    ''' The base menu is built first and its return value is discarded. The TRANSYT menu is then
    ''' returned instead, with the three collection-store items appended. The Contains checks let
    ''' this run on every menu opening without adding the same item twice.
    ''' </summary>
    Public Overrides Function GetDefaultContextMenu() As ContextMenuStrip
        MyBase.GetDefaultContextMenu()
        If Not ctxDefaultTransyt.Items.Contains(tssStoreCollection) Then
            ctxDefaultTransyt.Items.Add(tssStoreCollection)
        End If
        If Not ctxDefaultTransyt.Items.Contains(mnuStoreNewCollection) Then
            ctxDefaultTransyt.Items.Add(mnuStoreNewCollection)
        End If
        If Not ctxDefaultTransyt.Items.Contains(mnuAddToExistingCollection) Then
            ctxDefaultTransyt.Items.Add(mnuAddToExistingCollection)
        End If
        Return ctxDefaultTransyt
    End Function

    ''' <summary>
    ''' Adds a node of the same schema next to element, under element's parent. It returns the added
    ''' node, or Nothing when the add/remove rules refuse the addition, and then nothing is changed.
    ''' Copy mode resolves the node from element. Non-copy mode creates a fresh node from the parent
    ''' and schema.
    ''' </summary>
    Private Function InsertElement(ByVal element As IModelObject, ByVal copy As Boolean) As IModelObject
        Dim GetParent As IModelObject = element.Parent
        Dim SchemaOfElement As SchemaElement = element.Schema
        ' The rule check uses the parent and schema rather than the element itself, so a refusal
        ' covers both the copy mode and the create mode.
        If RuleRegistry.AddRemoveRules.CanAddToNode(DataFile, GetParent, SchemaOfElement) Then
            Dim PasteElementValue As IModelObject
            If copy Then
                PasteElementValue = DataModelUtilities.UtilDataModelGenericModification.ResolveNodeFromParent(element)
            Else
                PasteElementValue = DataModelUtilities.UtilDataModelGenericModification.CreateNode(GetParent, SchemaOfElement)
            End If
            ' element is passed as the last argument for both modes, so AddNode also receives the
            ' node that the command was opened on.
            DataModelUtilities.UtilDataModelGenericModification.AddNode(DataFile, PasteElementValue, False, True, True, True, element)
            Return PasteElementValue
        End If
        Return Nothing
    End Function

    Private Sub mnuModelling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuModelling.Click
        ' ctxLinkSegment.Tag holds the diagram segment under the cursor. GetViewObjectLink maps it
        ' to the link view, whose data node supplies the modelling block. The block is made the
        ' active node before the editor opens, so the editor and the selection refer to the same
        ' item.
        Dim xLinkModelling As LinkModelling = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink.Modelling
        DataFile.SelectedItems.SetActiveDataNode(Me, xLinkModelling)
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, xLinkModelling, Nothing)
    End Sub
    ''' <summary>
    ''' Follows the same pattern as mnuModelling_Click, for the link's flow set.
    ''' </summary>
    Private Sub mnuLinkFlows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLinkFlows.Click
        Dim xLinkFlows As LinkFlowSet = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink.Flows
        DataFile.SelectedItems.SetActiveDataNode(Me, xLinkFlows)
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, xLinkFlows, Nothing)
    End Sub

    ''' <summary>
    ''' Follows the same pattern as mnuModelling_Click, for the link's sources.
    ''' </summary>
    Private Sub mnuEntrySource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEntrySource.Click
        Dim xLinkSources As LinkSources = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink.Sources
        DataFile.SelectedItems.SetActiveDataNode(Me, xLinkSources)
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, xLinkSources, Nothing)
    End Sub
    ''' <summary>
    ''' Follows the same pattern as mnuModelling_Click, for the link's give-way data.
    ''' </summary>
    Private Sub mnuGiveWayData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGiveWayData.Click
        Dim xGiveWayData As LinkGiveWayData = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink.GiveWayData
        DataFile.SelectedItems.SetActiveDataNode(Me, xGiveWayData)
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, xGiveWayData, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the whole link rather than one of its sub-blocks, after making it the active node.
    ''' </summary>
    Private Sub mnuLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLink.Click
        Dim xLink As Link = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink
        DataFile.SelectedItems.SetActiveDataNode(Me, xLink)
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, xLink, Nothing)
    End Sub

    ''' <summary>
    ''' Copies the crossing that the menu was opened on. The result of InsertElement is not used, so
    ''' a refusal by the rules passes silently.
    ''' </summary>
    Private Sub mnuCopyPedCrossing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyPedCrossing.Click
        Dim ViewObjectCrossing As IModelObject = App.Views.PedestrianCrossingView.FromLineObject(ctxPedCrossing.Tag).Crossing.XDataNodeItem
        InsertElement(ViewObjectCrossing, True)
    End Sub
    ''' <summary>
    ''' Adds a new crossing of the same schema under the same parent, with no copied content.
    ''' </summary>
    Private Sub mnuAddnewPedCrossing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddnewPedCrossing.Click
        Dim ViewObjectCrossing As IModelObject = App.Views.PedestrianCrossingView.FromLineObject(ctxPedCrossing.Tag).Crossing.XDataNodeItem
        InsertElement(ViewObjectCrossing, False)

    End Sub
    ''' <summary>
    ''' Removes the crossing's data node. The diagram picks up the change through the data file
    ''' rather than through a call here.
    ''' </summary>
    Private Sub mnuDeletePedCrossing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeletePedCrossing.Click
        Dim xpedcross As PedestrianCrossing = App.Views.PedestrianCrossingView.FromLineObject(ctxPedCrossing.Tag).Crossing.XDataNodeItemPedestrianCrossing
        DataModelUtilities.UtilDataModelModification.RemoveNode(DataFile, xpedcross, False)
    End Sub
    ''' <summary>
    ''' ctxPedCrossing.Tag must be a NetconLineSegment here, or the CType throws. The event is
    ''' logged before the line changes, so the logged section name refers to the line as it was.
    ''' </summary>
    Private Sub mnuAddNewPedCrossingSegment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddNewPedCrossingSegment.Click
        Dim xLineSegment As Segment = CType(ctxPedCrossing.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(NetconData.DataFile, String.Format(Localisation.Translator.Translate("Pedestrian Crossing Section Added on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, xLineSegment.ParentLine.XDataNodeItem, True)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' ApplyLineChange on the clicked segment adds the new bend, and NotifyChanged then redraws
        ' the diagram.
        NetconDataTransyt.DiagramDataTransyt.ApplyLineChange(xLineSegment)
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        ' Adding a bend also switches the link bend handles on. RefreshCheckedStates then brings the
        ' menu check marks in line with that option.
        NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value = True
        RefreshCheckedStates()

    End Sub
    ''' <summary>
    ''' The log names the section through oline.Parent, while the add handler uses ParentLine.
    ''' </summary>
    Private Sub mnuDeletePedCrossingSegment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeletePedCrossingSegment.Click
        Dim xLineSegment As NetconLineSegment = CType(ctxPedCrossing.Tag, NetconLineSegment)
        Dim oline As Segment = xLineSegment.LineSegment
        EventLogHelper.LogEvent(DataFile, String.Format(Localisation.Translator.Translate("Delete Segment on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, oline.Parent.XDataNodeItem, True)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' An end bend with no following segment is the final endpoint of the line. In that case
        ' the segment's start bend is passed to ApplyModification, so the line's endpoint is not
        ' the bend chosen.
        If Not xLineSegment.EndBend.EndSegment Is Nothing Then
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(xLineSegment.EndBend.Bend)
        Else
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(xLineSegment.StartBend.Bend)
        End If
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub
    ''' <summary>
    ''' Removes every inner bend of the crossing's line, leaving only the start and end bends, so
    ''' the line becomes straight.
    ''' </summary>
    Private Sub mnuStraightedPedCrossing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStraightedPedCrossing.Click
        Dim xLineSegment As Segment = CType(ctxPedCrossing.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(DataFile, String.Format(Localisation.Translator.Translate("Delete Segment on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, xLineSegment.Parent.XDataNodeItem, True)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)

        xLineSegment.ParentLine.RemoveInnerBends()

        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub
    ''' <summary>
    ''' Opens the first selected item, not the Tag object, so this works only when the crossing is
    ''' already selected.
    ''' </summary>
    Private Sub mnuPedCrossingProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingProperties.Click
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, DataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    ''' <summary>
    ''' ctxPedCrossingNode.Tag must be a NetconBend. Its data node is removed from the data file.
    ''' </summary>
    Private Sub mnuDeletePedCrossingBendHandle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeletePedCrossingBendHandle.Click
        Dim xBend As IModelObject = CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend).Bend.XDataNodeItem
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFile, xBend, False)
    End Sub

    ''' <summary>
    ''' Maps an end bend of a crossing line to a side of that crossing. A bend without a start
    ''' segment is the first bend and gives Sides(0). A bend without an end segment is the last bend
    ''' and gives Sides(1).
    ''' </summary>
    Private Function GetSide(ByVal bend As DiagramRendering.NetconBend) As Side
        Dim xPedestrianCrossing As PedestrianCrossing = App.Views.PedestrianCrossingView.FromLineObject(bend).Crossing.XDataNodeItemPedestrianCrossing
        If bend.StartSegment Is Nothing Then
            Return xPedestrianCrossing.Sides(0)
        ElseIf bend.EndSegment Is Nothing Then
            Return xPedestrianCrossing.Sides(1)
        Else
            ' An inner bend has both segments, so it matches neither side. Every side handler
            ' below therefore throws if its menu was opened on an inner bend.
            Throw New ArgumentException("Unknown Side")
        End If
    End Function
    ''' <summary>
    ''' Sets the style of the side chosen by the clicked end bend. RaiseRefresh(False, …) then
    ''' updates the views.
    ''' </summary>
    Private Sub mnuPedCrossingIsland_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingIsland.Click
        GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend)).PedestrianCrossingStyle.Value = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Island
        DataFile.RaiseRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' Same as the island handler, with the pavement style.
    ''' </summary>
    Private Sub mnuPedCrossingPavement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingPavement.Click
        GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend)).PedestrianCrossingStyle.Value = PedestrianCrossingStyleProperty.PedestrianCrossingStyleKind.Pavement
        DataFile.RaiseRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' The three look-direction handlers set PedestrianLookDirection on the side picked by GetSide
    ''' and then refresh.
    ''' </summary>
    Private Sub mnuPedCrossingLookLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingLookLeft.Click
        GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend)).PedestrianLookDirection.Value = PedestrianLookSetting.PedestrianLookDirection.LookLeft
        DataFile.RaiseRefresh(False, Me)
    End Sub

    Private Sub mnuPedCrossingLookRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingLookRight.Click
        GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend)).PedestrianLookDirection.Value = PedestrianLookSetting.PedestrianLookDirection.LookRight
        DataFile.RaiseRefresh(False, Me)
    End Sub

    Private Sub mnuPedCrossingLookLeftAndRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingLookLeftAndRight.Click
        GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend)).PedestrianLookDirection.Value = PedestrianLookSetting.PedestrianLookDirection.LookLeftAndRight
        DataFile.RaiseRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' The side's entry link becomes the active node before OnViewLoaded is invoked, so the
    ''' handlers of that event find the link in the selection.
    ''' </summary>
    Private Sub mnuPedCrossingViewCFP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingViewCFP.Click
        Dim xSide As Side = GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend))
        DataFile.SelectedItems.SetActiveDataNode(Me, xSide.EntryLink)
        NetconDataTransyt.OnViewLoaded.Invoke()
    End Sub

    ''' <summary>
    ''' Same selection step as mnuPedCrossingViewCFP_Click, followed by OnViewClosed instead.
    ''' </summary>
    Private Sub mnuPedCrossingViewQueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingViewQueue.Click
        Dim xSide As Side = GetSide(CType(ctxPedCrossingNode.Tag, DiagramRendering.NetconBend))
        DataFile.SelectedItems.SetActiveDataNode(Me, xSide.EntryLink)
        NetconDataTransyt.OnViewClosed.Invoke()
    End Sub

    ''' <summary>
    ''' Like the other Properties items, this opens the current selection rather than the side found
    ''' through the Tag.
    ''' </summary>
    Private Sub mnuPedCrossingSideProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPedCrossingSideProperties.Click
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, DataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    ''' <summary>
    ''' FindConnector maps the menu Tag to the connector view. Its connected-crossing node is
    ''' removed and the refresh is raised with True.
    ''' </summary>
    Private Sub mnuDeletePedCrossingConnector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeletePedCrossingConnector.Click
        Dim linkToDelete As TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector = PedestrianCrossingConnectorView.FindConnector(ctxPedCrossingConnector.Tag).Connection.XDataNodeItemConnectedCrossing
        DataModelUtilities.UtilDataModelModification.RemoveNode(DataFile, linkToDelete, False)
        DataFile.RaiseRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Copies the clicked link through InsertElement in copy mode, and ignores the result.
    ''' </summary>
    Private Sub mnuAddCopyLink_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuAddCopyLink.Click
        Dim ViewObjectLink As Link = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink
        InsertElement(ViewObjectLink, True)
    End Sub

    ''' <summary>
    ''' Splits a link into two halves with a gap between them. The added node becomes the upstream
    ''' half and the original link keeps the downstream half. It is then fed from the added node,
    ''' and origin–destination entries that named it are moved to the added node.
    ''' </summary>
    Private Sub mnuSplitLink_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuSplitLink.Click
        Dim xlinktoSplit As Link = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink
        ' Links marked as minor-shared are refused with a message, and nothing is changed.
        If (xlinktoSplit.IsMinorShared.Value = True) Then
            MsgBox(Localisation.Translator.Translate("Error splitting links: shared links cannot be split.  Please try again."), MsgBoxStyle.Exclamation)
        Else
            Dim pt2 As New Framework.GenericClasses.Geometry.Vector3D
            Dim pt3 As New Framework.GenericClasses.Geometry.Vector3D
            Dim LinkId As String = Nothing

            ' Finds the diagram link of the data link. It records its ID, straightens its line and
            ' keeps the start (pt2) and end (pt3) positions. If no diagram link matches, LinkId
            ' stays Nothing and both points keep their default value.
            For Each lG As DiagramLink In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Links
                If lG.xDataNodeItemLink Is xlinktoSplit Then
                    LinkId = lG.ID
                    lG.line.RemoveInnerBends()
                    pt2 = lG.line.StartBend.Position.Value
                    pt3 = lG.line.EndBend.Position.Value

                End If
            Next

            ' The length is read before InsertElement, while the link is unchanged, so it can be
            ' halved between the two links later.
            Dim slength As Double
            slength = xlinktoSplit.Length.Value.metre

            ' If the rules refuse the addition, the method does no more. The line stays
            ' straightened and no data is changed.
            Dim i_link As IModelObject = InsertElement(xlinktoSplit, True)
            If Not i_link Is Nothing Then
                Dim xcopylink As Link = CType(i_link, Link)
                ' p1 and p2 are the data model's first and last bend positions of the original
                ' link. They are used only to find the midpoint and the direction.
                Dim p1 As Framework.GenericClasses.Geometry.Vector3D = xlinktoSplit.Netcon.Bends.FirstBend().Position.Value
                Dim p2 As Framework.GenericClasses.Geometry.Vector3D = xlinktoSplit.Netcon.Bends.LastBend().Position.Value

                ' p0 is the unit vector from start to end. p5 is the midpoint, and p3 and p4 lie 5
                ' arrow sizes before and after it. With p1 = (0,0,0), p2 = (100,0,0) and an arrow
                ' size of 2, p3 is (40,0,0) and p4 is (60,0,0).
                Dim p0 As Framework.GenericClasses.Geometry.Vector3D = (p2 - p1).Normalized()

                Dim p5 As Framework.GenericClasses.Geometry.Vector3D = (p2 + p1) / 2
                Dim p3 As Framework.GenericClasses.Geometry.Vector3D = p5 - p0 * DataFileTransyt.TransytData.Netcon.Settings.Links.LinkArrowSize.Value * 5
                Dim p4 As Framework.GenericClasses.Geometry.Vector3D = p5 + p0 * DataFileTransyt.TransytData.Netcon.Settings.Links.LinkArrowSize.Value * 5

                ' The original now runs from p4 to pt3, and the added link runs from pt2 to p3.
                ' This leaves a gap of 10 arrow sizes around the midpoint, so the two arrows do
                ' not overlap. In the example above, the gap runs from 40 to 60.
                xlinktoSplit.Netcon.Bends.FirstBend().Position.Value = p4
                xlinktoSplit.Netcon.Bends.LastBend().Position.Value = pt3
                xcopylink.Netcon.Bends.FirstBend().Position.Value = pt2
                xcopylink.Netcon.Bends.LastBend().Position.Value = p3


                ' Both halves get half the original length. A 120 m link becomes two links of 60 m
                ' each.
                xlinktoSplit.Length.Value = New UnitDistance(slength / 2, Phase.Metre)
                xcopylink.Length.Value = New UnitDistance(slength / 2, Phase.Metre)

                ' Clears the added link's queue limit, signal and give-way flags, traffic node,
                ' restricted flow and saturation flow. Only the downstream half keeps the
                ' original's control settings.
                xcopylink.Modelling.HasQueueLimit.Value = False
                xcopylink.Modelling.QueueLimit.Value = New Occupancy()
                xcopylink.IsSignalControlled.Value = False
                xcopylink.IsGiveWay.Value = False
                xcopylink.TrafficNode.Value = ""
                xcopylink.HasRestrictedFlow.Value = False
                xcopylink.SaturationFlow.Value = Nothing

                ' The added node's diagram ID is looked up after InsertElement, because its
                ' diagram link exists only once the node has been added.
                Dim CopyLinkId As String = Nothing
                For Each lGI As DiagramLink In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Links
                    If lGI.xDataNodeItemLink Is xcopylink Then
                        CopyLinkId = lGI.ID
                    End If
                Next

                'Remove Sources
                xlinktoSplit.Sources.Sources.Clear()
                'Add CopyLink Id
                For Each lGN As DiagramLink In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Links
                    ' Replaces the original link's sources with a single entry, whose destination
                    ' is the original's diagram ID and whose source is the added link's ID. All
                    ' traffic entering the downstream half therefore comes from the upstream half.
                    If lGN.xDataNodeItemLink Is xlinktoSplit Then
                        Dim lS As LinkSourcesSource = New LinkSourcesSource(lGN.xDataNodeItemLink.Sources)
                        lS.DestinationLink.Value = lGN.ID
                        For Each lGS As DiagramLink In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Links
                            If lGS.xDataNodeItemLink Is xcopylink Then
                                lS.SourceLink.Value = lGS.ID
                            End If
                        Next
                        lGN.xDataNodeItemLink.Sources.Sources.Add(lS)
                    End If
                Next

                'Add  correct local matrices 
                For Each ll As DiagramLink In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Links
                    ' For each location of each local matrix, the original link's ID in the
                    ' Entries CSV list is swapped for the added link's ID. Remove returns False
                    ' when the ID is absent, and then the list is left as it was. The new ID is
                    ' appended, so it moves to the end of the list.
                    If ll.xDataNodeItemLink Is xlinktoSplit Then
                        Dim dList As New List(Of String)
                        For Each lm As OdMatrixNode In NetconDataTransyt.DiagramDataTransyt.WorldTransyt.LocalMatrices
                            For Each lmp As KeyValuePair(Of String, LocalLocation) In lm.Locations
                                Dim location As LocalLocation = lmp.Value
                                dList = location.XDataNodeItemLocation.Entries.ValueCsv
                                If dList.Remove(LinkId) Then
                                    dList.Add(CopyLinkId)
                                    location.XDataNodeItemLocation.Entries.ValueCsv = dList
                                End If
                            Next
                        Next
                    End If
                Next
                ' A single refresh, with True, runs after all the geometry, source and matrix
                ' edits.
                NetconDataTransyt.DiagramDataTransyt.DataFile.RaiseRefresh(True, Me)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a fresh link of the clicked link's schema under the same parent. No content is copied.
    ''' </summary>
    Private Sub mnuAddNewLink_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuAddNewLink.Click
        Dim xnewlink As Link = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink
        InsertElement(xnewlink, False)

    End Sub

    ''' <summary>
    ''' Removes the clicked link's data node.
    ''' </summary>
    Private Sub mnuDeleteLink_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuDeleteLink.Click
        Dim linkToDelete As Link = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag).link.xDataNodeItemLink
        DataModelUtilities.UtilDataModelModification.RemoveNode(DataFile, linkToDelete, False)
    End Sub
    ''' <summary>
    ''' This is the link version of mnuAddNewPedCrossingSegment_Click: it logs, adds the bend,
    ''' notifies and turns the bend handles on.
    ''' </summary>
    Private Sub mnuAddLinkBend_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuAddLinkBend.Click
        Dim xLineSegment As Segment = CType(ctxLinkSegment.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(DataFile, String.Format(Localisation.Translator.Translate("Link Section Added on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, xLineSegment.ParentLine.XDataNodeItem, True)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        NetconDataTransyt.DiagramDataTransyt.ApplyLineChange(xLineSegment)
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
        ' Adding a bend also switches the link bend handles on. RefreshCheckedStates then brings the
        ' menu check marks in line with that option.
        NetconDataTransyt.GraphicsOptionsTransyt.LinkBendHandles.Value = True
        RefreshCheckedStates()
    End Sub
    ''' <summary>
    ''' This is the link version of mnuDeletePedCrossingSegment_Click. The bend choice follows the
    ''' same rule, so the final endpoint is never the bend passed to ApplyModification.
    ''' </summary>
    Private Sub mnuDeleteSegment_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuDeleteSegment.Click
        Dim xLineSegment As NetconLineSegment = CType(ctxLinkSegment.Tag, NetconLineSegment)
        Dim oline As Segment = xLineSegment.LineSegment
        EventLogHelper.LogEvent(DataFile, String.Format(Localisation.Translator.Translate("Delete Segment on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(NetconDataTransyt.DiagramDataTransyt.DataFile, oline.ParentLine.XDataNodeItem, True)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        ' If the segment's end bend has a following segment, it is an inner bend and is used.
        ' Otherwise the segment is the last one, and its start bend is used instead.
        If Not xLineSegment.EndBend.EndSegment Is Nothing Then
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(xLineSegment.EndBend.Bend)
        Else
            NetconDataTransyt.DiagramDataTransyt.ApplyModification(xLineSegment.StartBend.Bend)
        End If
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    ''' <summary>
    ''' Removes all inner bends of the clicked link's line and then redraws. The line's endpoints
    ''' are kept.
    ''' </summary>
    Private Sub mnuStraightenLink_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuStraightenLink.Click
        Dim xLineSegment As Segment = CType(ctxLinkSegment.Tag, NetconLineSegment).LineSegment
        EventLogHelper.LogEvent(DataFile, String.Format(Localisation.Translator.Translate("Delete Segment on {0}"), DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(DataFile, xLineSegment.ParentLine.XDataNodeItem, True)), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        xLineSegment.ParentLine.RemoveInnerBends()
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(True, Me)
    End Sub

    ''' <summary>
    ''' The three movement handlers each flip one user movement flag of the link's Netcon data, then
    ''' notify with False.
    ''' </summary>
    Private Sub mnuLeftMovement_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuLeftMovement.Click
        Dim xLink As netcon.ViewDataNS.ViewObjectLink = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag)
        xLink.link.xDataNodeItemLink.Netcon.LeftUserMovement.Value = Not xLink.link.xDataNodeItemLink.Netcon.LeftUserMovement.Value
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(False, Me)
    End Sub
    Private Sub mnuStraightMovement_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuStraightMovement.Click
        Dim xLink As netcon.ViewDataNS.ViewObjectLink = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag)
        xLink.link.xDataNodeItemLink.Netcon.AheadUserMovement.Value = Not xLink.link.xDataNodeItemLink.Netcon.AheadUserMovement.Value
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(False, Me)
    End Sub
    Private Sub mnuRightMovement_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuRightMovement.Click
        Dim xLink As netcon.ViewDataNS.ViewObjectLink = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag)
        xLink.link.xDataNodeItemLink.Netcon.RightUserMovement.Value = Not xLink.link.xDataNodeItemLink.Netcon.RightUserMovement.Value
        NetconDataTransyt.DiagramDataTransyt.NotifyChanged(False, Me)
    End Sub
    ''' <summary>
    ''' The double-headed arrow can be toggled only on a link with no upstream and no downstream
    ''' connections. For any other link, the check mark is cleared and the stored value is left
    ''' unchanged.
    ''' </summary>
    Private Sub mnuPedDoubleHeaded_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuPedDoubleHeaded.Click
        Dim xLink As netcon.ViewDataNS.ViewObjectLink = netcon.ViewDataNS.ViewObjectLink.GetViewObjectLink(ctxLinkSegment.Tag)
        ' The check mark is set from the stored value after the flip, so the menu shows the data,
        ' not the click.
        If xLink.link.DownstreamConnections.Count = 0 And xLink.link.UpstreamConnections.Count = 0 Then
            xLink.link.xDataNodeItemLink.Netcon.ShowPedDoubleHead.Value = Not xLink.link.xDataNodeItemLink.Netcon.ShowPedDoubleHead.Value
            mnuPedDoubleHeaded.Checked = xLink.link.xDataNodeItemLink.Netcon.ShowPedDoubleHead.Value
        Else
            mnuPedDoubleHeaded.Checked = False
        End If

        DataFile.RaiseRefresh(False, Me)
    End Sub
    ''' <summary>
    ''' Opens the first selected item, so the link must already be selected when the menu is used.
    ''' </summary>
    Private Sub mnuLinkProperties_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuLinkProperties.Click
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, DataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub
    ''' <summary>
    ''' ctxLinkNode.Tag must be a NetconBend. Its bend node is removed from the data file.
    ''' </summary>
    Private Sub mnuDeleteBend_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuDeleteBend.Click
        Dim xBend As IModelObject = CType(ctxLinkNode.Tag, DiagramRendering.NetconBend).Bend.XDataNodeItem
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFile, xBend, False)
    End Sub

    ''' <summary>
    ''' ctxNode.Tag must be a TrafficNodeDisplay. Its traffic node is copied through InsertElement.
    ''' </summary>
    Private Sub mnuAddCopyNode_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuAddCopyNode.Click
        Dim xNewNode As IModelObject = CType(ctxNode.Tag, TrafficNodeDisplay).TrafficNode.XDataNodeItem
        InsertElement(xNewNode, True)
    End Sub
    ''' <summary>
    ''' Adds a fresh traffic node of the same schema under the same parent.
    ''' </summary>
    Private Sub mnuAddNewNode_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuAddNewNode.Click
        Dim xNewNode As IModelObject = CType(ctxNode.Tag, TrafficNodeDisplay).TrafficNode.XDataNodeItem
        InsertElement(xNewNode, False)
    End Sub
    ''' <summary>
    ''' Removes the traffic node that the menu was opened on.
    ''' </summary>
    Private Sub mnuDeleteNode_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuDeleteNode.Click
        Dim xDeleteNode As TRANSYTDataModel.TRANSYTData.TrafficNode = CType(ctxNode.Tag, TrafficNodeDisplay).TrafficNode.XDataNodeItemTrafficNode
        DataModelUtilities.UtilDataModelModification.RemoveNode(DataFile, xDeleteNode, False)
    End Sub

    ''' <summary>
    ''' This menu item only raises the view's OnSelectionChanged callback. The handlers of that
    ''' callback act on it.
    ''' </summary>
    Private Sub mnuShowIntergreen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuShowIntergreen.Click
        NetconDataTransyt.OnSelectionChanged.Invoke()
    End Sub

    ''' <summary>
    ''' This menu item only raises OnRedrawRequested on the view.
    ''' </summary>
    Private Sub mnuShowLinkTimings_Click(sender As Object, e As EventArgs) Handles mnuShowLinkTimings.Click
        NetconDataTransyt.OnRedrawRequested.Invoke()
    End Sub

    ''' <summary>
    ''' Opens the first selected item rather than the node found through ctxNode.Tag.
    ''' </summary>
    Private Sub mnuNodeProperties_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuNodeProperties.Click
        UtilityRegistry.UtilFormDisplayer.OpenItem(DataFileTransyt, AppHost.SettingsFramework.DefaultEditor, DataFile.SelectedItems.FirstElement.DataNode, Nothing)
    End Sub

    ''' <summary>
    ''' This menu item only raises OnModeChanged on the view.
    ''' </summary>
    Private Sub mnuStageSequenceDiagram_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuStageSequenceDiagram.Click
        NetconDataTransyt.OnModeChanged.Invoke()
    End Sub

    ''' <summary>
    ''' Removes the data node behind a connection view from the data file.
    ''' </summary>
    Private Sub DeleteConnection(ByVal viewConnection As ViewDataNS.ViewObjectConnection)
        Dim pedX As IModelObject = viewConnection.Connection.XDataNodeItem
        DataModelUtilities.UtilDataModelGenericModification.RemoveNode(DataFile, pedX, False)
    End Sub
End Class
#End Region

End Namespace
