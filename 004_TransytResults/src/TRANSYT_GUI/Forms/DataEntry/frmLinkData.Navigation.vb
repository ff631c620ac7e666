' Handlers and helpers in the link data entry form that move from the link being edited to related
' items, and add or delete the link's conflicts, lanes and flares. Each handler reads the link
' from _selectionHolder.DataNode. Add and delete buttons hand the real work to
' UtilDataModelModification. Result links put one section of the link's result for the current
' time segment into dataFile.SelectedItems, then open the first selected item in the default
' editor. SelectTabForItem picks the tab that shows a given model object, and two overridden
' properties report outline sync support and the padlock state.
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYTDataModel
Imports TRANSYT_GUI.Forms
Imports FrameworkGui.Controls
Imports App.Base
Imports Core
Imports Utilities
Imports TransytResults
Imports App.Common
Imports ActiveDataNavigation

Namespace TRANSYT_GUI.Forms.DataEntry
Partial Class frmLinkData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' If the link's ControllerStreamObj is Nothing, shows a warning naming the stream number from
    ''' Signals.ControllerStream. Otherwise it adds the stream object to dataFile's selection, with
    ''' this form as the source, and then loads the controller stream form for the same data file.
    ''' </summary>
    Private Sub OpenControllerStream(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnViewControllerStream.Click
        ' Both checks are needed because the DataNode is converted to Link on the next lines. With
        ' no node there is nothing to open.
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link
            ' The conversion is implicit, so a DataNode that is not a Link raises an invalid cast
            ' here at run time rather than being skipped.
            objLink = _selectionHolder.DataNode

            If objLink.ControllerStreamObj Is Nothing Then
                MsgBox(String.Format(Localisation.Translator.Translate("Controller Stream {0} is missing."), objLink.Signals.ControllerStream.Value), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
            Else
                dataFile.SelectedItems.Add(Me, objLink.ControllerStreamObj)
                Dim frmControllerStream As frmControllerStreamData = FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(dataFile, GetType(frmControllerStreamData), False, True, True)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Creates one conflict node under the link's GiveWayData, using the schema of its Conflicts
    ''' collection. Unlike the lane and flare handlers, the TypeOf guard makes this do nothing when
    ''' the node is not a Link.
    ''' </summary>
    Private Sub ShowGiveWayConflicts(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddConflict.Click
        If Not _selectionHolder Is Nothing Then
            Dim objLink As TRANSYTDataModel.TRANSYTData.Link
            If TypeOf _selectionHolder.DataNode Is TRANSYTDataModel.TRANSYTData.Link Then
                objLink = _selectionHolder.DataNode
                DataModelUtilities.UtilDataModelModification.CreateSingleNode(dataFile, Localisation.Translator.Translate("Conflict"), objLink.GiveWayData, objLink.GiveWayData.Conflicts.Schema)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the conflict currently selected in dataFile, but only when its grandparent is the
    ''' node this form shows. For example, a conflict selected under another link is ignored, and so
    ''' is an empty selection.
    ''' </summary>
    Private Sub OpenConflictItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelConflict.Click
        If Not _selectionHolder Is Nothing Then
            Dim objLinkGiveWayDataConflict As LinkGiveWayDataConflict
            objLinkGiveWayDataConflict = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of LinkGiveWayDataConflict)(dataFile)
            If Not objLinkGiveWayDataConflict Is Nothing AndAlso objLinkGiveWayDataConflict.Parent.Parent.Equals(_selectionHolder.DataNode) Then
                DataModelUtilities.UtilDataModelModification.DeleteNode(dataFile, Localisation.Translator.Translate("Conflict"), objLinkGiveWayDataConflict, False, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prompts for and creates lane nodes in objLink.Lanes, using the schema of the inner Lanes
    ''' collection. The node is converted to Link without a type check, so a non-Link node raises an
    ''' invalid cast.
    ''' </summary>
    Private Sub ShowLanes(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddLanes.Click
        If Not _selectionHolder Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(dataFile, Localisation.Translator.Translate("Lanes"), objLink.Lanes, objLink.Lanes.Lanes.Schema)
        End If
    End Sub

    ''' <summary>
    ''' Same guarded delete as the conflict handler, for the LinkLane currently selected. Nothing
    ''' happens unless that lane's grandparent is the displayed node.
    ''' </summary>
    Private Sub OpenLaneItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelLanes.Click
        If Not _selectionHolder Is Nothing Then
            Dim objLane As LinkLane
            objLane = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of LinkLane)(dataFile)
            If Not objLane Is Nothing AndAlso objLane.Parent.Parent.Equals(_selectionHolder.DataNode) Then
                DataModelUtilities.UtilDataModelModification.DeleteNode(dataFile, Localisation.Translator.Translate("Lane"), objLane, False, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same prompt-and-create pattern as ShowLanes, for the link's Flares collection.
    ''' </summary>
    Private Sub ShowFlares(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddFlare.Click
        If Not _selectionHolder Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(dataFile, Localisation.Translator.Translate("Flares"), objLink.Flares, objLink.Flares.Flares.Schema)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected LinkFlaresFlare only when its grandparent is the displayed node.
    ''' </summary>
    Private Sub OpenFlareItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelFlare.Click
        If Not _selectionHolder Is Nothing Then
            Dim objFlare As LinkFlaresFlare
            objFlare = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of LinkFlaresFlare)(dataFile)
            If Not objFlare Is Nothing AndAlso objFlare.Parent.Parent.Equals(_selectionHolder.DataNode) Then
                DataModelUtilities.UtilDataModelModification.DeleteNode(dataFile, Localisation.Translator.Translate("Flare"), objFlare, False, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The result links all follow one pattern. Each fetches the link's result for the time segment
    ''' currently chosen in dataFileTransyt's TimeSegmentManager and selects one section of it. That
    ''' result section changes when the user switches time segment.
    ''' </summary>
    Private Sub OpenFlowsAndSignals(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFlowsAndSignals.LinkClicked
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            ' Adding to the shared selection has to happen before the next line, because the
            ' editor is opened on the selection's first element, not on the section directly.
            Me.dataFile.SelectedItems.Add(Me, objLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals)
            ' Opens whatever is first in the selection after the add, in the framework's default
            ' editor. No owner object is passed.
            UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End If

    End Sub

    Private Sub OpenStopsAndDelays(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkStopsAndDelays.LinkClicked
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            ' Same as OpenFlowsAndSignals, but selects the StopsAndDelays section of the current
            ' segment's result.
            Me.dataFile.SelectedItems.Add(Me, objLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays)
            UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End If

    End Sub

    Private Sub OpenQueuesAndBlocking(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkQueuesAndBlocking.LinkClicked
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            ' Selects the QueuesAndBlocking section of the current segment's result before opening
            ' the first selected item.
            Me.dataFile.SelectedItems.Add(Me, objLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking)
            UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End If

    End Sub

    Private Sub OpenJourneyTimes(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkJourneyTimes.LinkClicked
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            ' Selects the JourneyTimes section of the current segment's result.
            Me.dataFile.SelectedItems.Add(Me, objLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).JourneyTimes)
            UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End If

    End Sub

    Private Sub OpenFlare(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkFlare.LinkClicked
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            ' Selects the Flare section of the current segment's result.
            Me.dataFile.SelectedItems.Add(Me, objLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Flare)
            UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End If

    End Sub

    Private Sub OpenAdvanced(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAdvanced.LinkClicked
        If Not _selectionHolder Is Nothing AndAlso Not _selectionHolder.DataNode Is Nothing Then
            Dim objLink As Link = _selectionHolder.DataNode
            ' Selects the Advanced section of the current segment's result.
            Me.dataFile.SelectedItems.Add(Me, objLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Advanced)
            UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Branches are tested in order and the first matching type wins. Some branches also switch an
    ''' inner tab control, for example a LinkFlowsAdvanced item opens Flows and then its Advanced
    ''' page. TypeOf on Nothing is False, so a Nothing item, or any type not listed, falls through
    ''' to the General tab.
    ''' </summary>
    Public Sub SelectTabForItem(ByVal item As IModelObject, ByVal owner As IXmlTextSerializable)
        If TypeOf item Is LinkSignals Then
            tabControlMain.SelectedTab = tabSignals
        ElseIf TypeOf item Is LinkGiveWayData Or TypeOf item Is LinkGiveWayDataConflict Then
            tabControlMain.SelectedTab = tabGiveway
            tabGiveWayConflicts.SelectedTab = tabConflicts
        ElseIf TypeOf item Is LinkModelling Or TypeOf item Is LinkModellingAdvanced Then
            tabControlMain.SelectedTab = tabModelling
            TabControl2.SelectedTab = TabPage2
        ElseIf TypeOf item Is LinkFlowSet Then
            tabControlMain.SelectedTab = tabFlows
            tabControlFlows.SelectedTab = tabFlowsFlows
        ElseIf TypeOf item Is LinkFlowsAdvanced Then
            tabControlMain.SelectedTab = tabFlows
            tabControlFlows.SelectedTab = tabFlowsAdvanced
        ElseIf TypeOf item Is LinkSources Or TypeOf item Is LinkSourcesSource Or TypeOf item Is FlowsElement Or TypeOf item Is LinkSourcesEntry Then
            tabControlMain.SelectedTab = tabFlows
            tabControlFlows.SelectedTab = tabFlowsUpstream
        ElseIf TypeOf item Is LinkFlaresCollection Or TypeOf item Is LinkFlaresFlare Then
            tabControlMain.SelectedTab = tabFlares
        ElseIf TypeOf item Is VehicleSummaryResults Then
            tabControlMain.SelectedTab = tabResults
        Else
            tabControlMain.SelectedTab = tabGeneral
        End If
    End Sub

    ''' <summary>
    ''' Always True, so this form always reports that it can sync with the data outline.
    ''' </summary>
    Public Overrides ReadOnly Property CanSyncDataOutline() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Read afresh from PadlockControl1 each time, so it follows the padlock's current state rather
    ''' than a cached value.
    ''' </summary>
    Public Overrides ReadOnly Property PadLocked() As Boolean
        Get
            Return PadlockControl1.Locked
        End Get
    End Property

End Class
End Namespace
