' Shows and edits pedestrian crossings: a crossing list, tabs with conflict and connector grids,
' and link labels that open one side's result items for the current time segment. The constructor
' binds both grids to the data file and sets the connector columns once, then asks for a refresh.
' OnRefreshData resolves the current crossing, taking the padlock into account, and either fills
' the tabs through ShowCrossing or hides them through ShowNoCrossingState. The resolved selection
' in _currentSelection is shared state, and the crossing-specific buttons and links read it before
' touching the model. All adds and deletes go through the shared model-modification utilities
' rather than through the grids themselves.
Imports CrossingInOutType = TRANSYTDataModel.TRANSYTData.CrossingInOutType
Imports PedestrianCrossing = TRANSYTDataModel.TRANSYTData.PedestrianCrossing
Imports PedestrianCrossingConnector = TRANSYTDataModel.TRANSYTData.PedestrianCrossingConnector
Imports ConflictsConflict = TRANSYTDataModel.TRANSYTData.ConflictsConflict
Imports Localisation
Imports ActiveDataNavigation
Imports App.Base
Imports App.Common
Imports App.FileLoading
Imports Core
Imports DataEditorFields
Imports DataGridFiltering
Imports DataGridLayouts
Imports SchemaModel
Imports Utilities

Namespace TRANSYT_GUI.Forms.DataEntry
Partial Friend Class frmPedestrianData
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' Typed view of the inherited dataFile. DirectCast throws InvalidCastException if the form was
    ''' built with a data file of another type.
    ''' </summary>
    Public ReadOnly Property dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return DirectCast(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)

        ' The base constructor must run first, because the steps below read the dataFile it
        ' stores.
        MyBase.New(dataFileIn)

        ' This call is required by the Windows Form Designer.
        InitializeControls()

        ' Add any initialization after the InitializeControls() call.
        Translator.TranslateFormAndComponents(Me, _components)

        ' Both grids use manual-selection filtering, and the node lists they show are assigned
        ' later, in ShowCrossing, through FilterItemsNodeList.
        dgvConflicts.Bind(dataFile, New FilteredGridItems(dataFile))
        dgvConflicts.CurrentItemSet.Filter = FilterDefinition.ManualSelection

        dgvConnectors.Bind(dataFile, New FilteredGridItems(dataFile))
        dgvConnectors.CurrentItemSet.Filter = FilterDefinition.ManualSelection

        ' Connector columns depend only on this schema node and not on which crossing is shown, so
        ' they are set once here. The conflict columns are rebuilt on every ShowCrossing call
        ' instead.
        Dim crossingItemSchema As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/PedestrianCrossingConnectors/PedestrianCrossingConnector")
        Dim vd2 As FieldLayout = New FieldLayout(dataFile, crossingItemSchema)
        vd2.LoadDefaultFields()

        dgvConnectors.SetDatagridFields(vd2)
        dgvConnectors.Enabled = True

        ' The form always opens on the General tab, whatever item led to it.
        tabControlMain.SelectedTab = tabGeneral

        ' The list gets the data file here, before OnRefreshData calls LoadItems on it.
        Me.lstCrossings.SetDataFile(dataFile)

        ' First refresh, passing True. The tab-change handler passes False instead.
        Me.OnRefresh(True, Me)

    End Sub

    ''' <summary>
    ''' Adds nothing to the base setup.
    ''' </summary>
    Protected Overrides Sub SetupControls()

        MyBase.SetupControls()

    End Sub

    ''' <summary>
    ''' Removes the selected crossing's own data node from the data file. With no selection it does
    ''' nothing.
    ''' </summary>
    Private Sub EditSelectedCrossing(sender As Object, e As LinkLabelLinkClickedEventArgs)

        If Me._currentSelection IsNot Nothing Then
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, Me._currentSelection.DataNode, False)
        End If

    End Sub

    ''' <summary>
    ''' Switches to the no-crossing view without clearing _currentSelection, so the next data
    ''' refresh can show the crossing again.
    ''' </summary>
    Private Sub ClearSelectedCrossing(sender As Object, e As LinkLabelLinkClickedEventArgs)

        Me.DisplayControlByNode(Nothing)

    End Sub

    ''' <summary>
    ''' Re-shows the current selection. The DirectCast throws if the selected node is not a
    ''' PedestrianCrossing.
    ''' </summary>
    Private Sub SelectCrossing(sender As Object, e As LinkLabelLinkClickedEventArgs)

        If Me._currentSelection IsNot Nothing Then
            Me.DisplayControlByNode(DirectCast(Me._currentSelection.DataNode, PedestrianCrossing))
        End If

    End Sub

    ''' <summary>
    ''' Label callback for lstCrossings.LoadItems. It ignores the node and uses the report section's
    ''' subheading.
    ''' </summary>
    Private Function GetCrossingLabel(ByVal node As IModelObject, ByVal child As ReportSection) As String

        Return child.Subheading

    End Function

    Protected Overrides Sub OnRefreshData()

        ' Re-resolves the selection from the previous one and the padlock, restricted to the
        ' PedestrianCrossing kind. When it returns Nothing, the no-crossing state is shown below.
        Me._currentSelection = UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, Me._currentSelection, Me.padlockCrossing, New List(Of DataItemKind) From {DataItemKind.PedestrianCrossing})

        Dim selectedCrossing As PedestrianCrossing = Nothing
        Dim selectedConflict As ConflictsConflict = Nothing

        If Me._currentSelection IsNot Nothing Then
            selectedCrossing = Me._currentSelection.DataNode

        End If

        ' The list is reloaded on every data refresh, so added or removed crossings appear, and
        ' the resolved crossing is passed as the selected item.
        Me.lstCrossings.LoadItems(dataFileTransyt.TransytData.Network.PedestrianCrossings.PedestrianCrossings, selectedCrossing, AddressOf GetCrossingLabel)

        ' While the padlock is locked, the list is disabled so another crossing cannot be picked.
        Me.lstCrossings.Enabled = Not padlockCrossing.Locked

        Me.SetSelectedItem("LINK", selectedCrossing)

        ' The conflict argument is still Nothing at this point, because nothing above assigns it.
        If selectedCrossing IsNot Nothing Then
            ShowCrossing(selectedCrossing, selectedConflict)
        Else
            ShowNoCrossingState()
        End If

    End Sub

    ''' <summary>
    ''' Shows the tabs for the crossing, with the conflicts grid on its conflicts and the connectors
    ''' grid on the network's connectors.
    ''' </summary>
    Private Sub ShowCrossing(ByVal selectedCrossing As PedestrianCrossing, ByVal selectedConflict As ConflictsConflict)

        ' The label and the tab control are shown as exact opposites; ShowNoCrossingState reverses
        ' both lines.
        Me.lblNoLinks.Visible = False
        Me.tabControlMain.Visible = True

        ' The title shows whether the form is pinned to this crossing, using its Name value in the
        ' {0} slot.
        If Me.padlockCrossing.Locked Then
            Me.Text = String.Format(Translator.Translate("Crossings - Locked to Crossing {0}"), selectedCrossing.Name.Value)
        Else
            Me.Text = String.Format(Translator.Translate("Crossings - Crossing {0}"), selectedCrossing.Name.Value)
        End If

        ' The conflict layout is rebuilt from the schema on each call, while the connector layout
        ' stays as the constructor set it.
        Dim conflictSchema As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Conflicts/Conflict")
        Dim conflictLayout As FieldLayout = New FieldLayout(dataFile, conflictSchema)
        conflictLayout.LoadDefaultFields()
        Me.dgvConflicts.SetDatagridFields(conflictLayout)
        ' Narrows the conflicts grid to the shown crossing's own conflict list.
        Me.dgvConflicts.CurrentItemSet.FilterItemsNodeList = selectedCrossing.Conflicts.Conflicts

        ' Connectors belong to the network, not to a crossing, so this grid lists every connector
        ' whichever crossing is shown.
        Me.dgvConnectors.CurrentItemSet.FilterItemsNodeList = dataFileTransyt.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors

        ' Refreshing after both lists are assigned makes the grids draw the new contents.
        Me.dgvConflicts.RefreshGrid()
        Me.dgvConnectors.RefreshGrid()

    End Sub

    ''' <summary>
    ''' Shows the crossing's tabs, or the no-crossing label for Nothing.
    ''' </summary>
    Private Sub DisplayControlByNode(ByVal crossing As PedestrianCrossing)

        If crossing IsNot Nothing Then
            ShowCrossing(crossing, Nothing)
        Else
            ShowNoCrossingState()
        End If

    End Sub

    ''' <summary>
    ''' Brings up the tab that shows the item: signals, conflicts, connectors, or the side (or its
    ''' results) the item is under; anything else shows the General tab.
    ''' </summary>
    Public Sub SelectPedestrianItem(ByVal item As IModelObject, ByVal node As IXmlTextSerializable)

        ' Nothing when the item is neither a Side nor under one. Only the last two branches use
        ' this value.
        Dim side As TRANSYTDataModel.TRANSYTData.Side = DataModelUtilities.UtilDataModel.FindAncestorOrSelfByType(Of TRANSYTDataModel.TRANSYTData.Side)(item)

        ' The type checks come before the Side test, so an item matching one of them opens that
        ' tab even if it also lies under a Side.
        If TypeOf item Is TRANSYTDataModel.TRANSYTData.PedestrianCrossingSignals Then
            tabControlMain.SelectedTab = tabSignals
        ElseIf TypeOf item Is TransytResults.PedestrianCrossingConflicts OrElse TypeOf item Is ConflictsConflict Then
            tabControlMain.SelectedTab = tabConflicts
        ElseIf TypeOf item Is PedestrianCrossingConnector Then
            tabControlMain.SelectedTab = tabConnectors
        ElseIf side IsNot Nothing Then
            ' The Count guard keeps Sides(0) from being read on an empty list. Example: the side
            ' at index 0 gives True and opens Side 1 or Results 1, while a side at any other index
            ' opens the second-side tabs.
            Dim isFirstSide As Boolean = side.Parent.Sides.Count > 0 AndAlso side Is side.Parent.Sides(0)
            ' An item under a SideResults opens that side's results tab, and any other item under
            ' the side opens its data tab.
            If DataModelUtilities.UtilDataModel.FindAncestorOrSelfByType(Of TRANSYTDataModel.TRANSYTData.SideResults)(item) IsNot Nothing Then
                tabControlMain.SelectedTab = If(isFirstSide, tabResults1, tabResults2)
            Else
                tabControlMain.SelectedTab = If(isFirstSide, tabSide1, tabSide2)
            End If
        Else
            tabControlMain.SelectedTab = tabGeneral
        End If

    End Sub

    ''' <summary>
    ''' Hides the tabs but leaves the grids' lists as they were; ShowCrossing replaces them when a
    ''' crossing is shown again.
    ''' </summary>
    Private Sub ShowNoCrossingState()

        Me.lblNoLinks.Visible = True
        Me.tabControlMain.Visible = False

        Me.Text = String.Format(Translator.Translate("Crossings - No Current Crossing"))

    End Sub




    ''' <summary>
    ''' Toggling the padlock re-runs the data refresh directly, so the list's enabled state and the
    ''' title follow the lock at once.
    ''' </summary>
    Private Sub RefreshCrossings() Handles padlockCrossing.StateChanged

        Me.OnRefreshData()

    End Sub

    ''' <summary>
    ''' Switching tabs refreshes the form, passing False where the constructor passes True.
    ''' </summary>
    Private Sub OnMainTabChanged(sender As Object, e As TabControlEventArgs) Handles tabControlMain.Selected

        Me.OnRefresh(False, Me)

    End Sub

    Private Sub ShowHelp(sender As Object, e As System.EventArgs)

        ' The {0} slot takes two line breaks, so the two help sentences appear as separate
        ' paragraphs.
        MsgBox(String.Format(Translator.Translate("You can add and delete flares, flow sources and green periods by right-clicking on the row-headers on the left-hand side of the appropriate data grid.{0}You can add and remove columns by right-clicking on the column headers at the top of each data grid."), vbCrLf & vbCrLf), MsgBoxStyle.Information)

    End Sub

    Private Sub OpenControllerStream(sender As Object, e As System.EventArgs) Handles btnViewControllerStream.Click

        ' The button does nothing unless a crossing is selected.
        If (Me._currentSelection IsNot Nothing) AndAlso (Me._currentSelection.DataNode IsNot Nothing) Then

            Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

            ' ControllerStreamObj is Nothing when no stream object stands behind the crossing's
            ' Signals.ControllerStream value. The message shows that value instead.
            If selectedCrossing.ControllerStreamObj Is Nothing Then

                MsgBox(String.Format(Translator.Translate("Controller Stream {0} is missing."), selectedCrossing.Signals.ControllerStream.Value), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)

            Else
                ' Makes the stream the active node first, then loads the controller stream form
                ' for the same data file.
                Me.dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.ControllerStreamObj)

                Dim aFormCsData As TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData = FrameworkGui.Forms.frmTemplateMDIChild.LoadForm(Me.dataFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData), False, True, True)

            End If

        End If

    End Sub

    Private Sub EditConflicts(sender As System.Object, e As System.EventArgs) Handles btnAddConflict.Click

        ' Adds one conflict to the selected crossing. The TypeOf test is also False when DataNode
        ' is Nothing, so nothing is created without a crossing.
        If (Me._currentSelection IsNot Nothing) AndAlso (TypeOf Me._currentSelection.DataNode Is TRANSYTDataModel.TRANSYTData.PedestrianCrossing) Then
            Dim selectedCrossing As TRANSYTDataModel.TRANSYTData.PedestrianCrossing = Me._currentSelection.DataNode

            ' The new node goes under the crossing's Conflicts element, using the schema of its
            ' conflict list. The translated "Conflict" text is passed along with it.
            DataModelUtilities.UtilDataModelModification.CreateSingleNode(dataFile, Translator.Translate("Conflict"), selectedCrossing.Conflicts, selectedCrossing.Conflicts.Conflicts.Schema)

        End If

    End Sub

    Private Sub DeleteSelectedConflict(sender As Object, e As System.EventArgs) Handles btnDelConflict.Click

        If (Me._currentSelection IsNot Nothing) Then
            ' The conflict is taken from the data file's selected items, not from the grid's own
            ' row state.
            Dim selectedCrossingConflict = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TRANSYTDataModel.TRANSYTData.ConflictsConflict)(Me.dataFile)

            ' Parent.Parent climbs from the conflict through its Conflicts element to its
            ' crossing, so a selected conflict belonging to another crossing is left in place.
            If (selectedCrossingConflict IsNot Nothing) AndAlso (selectedCrossingConflict.Parent.Parent.Equals(Me._currentSelection.DataNode)) Then

                DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, selectedCrossingConflict, False)
            End If

        End If

    End Sub

    ''' <summary>
    ''' No crossing check is needed, since connectors are added under the network's connector list.
    ''' </summary>
    Private Sub AddConnector(sender As Object, e As System.EventArgs) Handles btnAddConnector.Click

        DataModelUtilities.UtilDataModelModification.CreateSingleNode(dataFile, Translator.Translate("Connector"), dataFileTransyt.TransytData.Network.PedestrianCrossingConnectors, dataFileTransyt.TransytData.Network.PedestrianCrossingConnectors.PedestrianCrossingConnectors.Schema)

    End Sub

    Private Sub DeleteConnector(sender As Object, e As System.EventArgs) Handles btnDelConnector.Click

        ' Any selected connector is removed, whichever crossing is shown, since connectors are
        ' network-wide.
        Dim selectedConnector = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of PedestrianCrossingConnector)(Me.dataFile)

        If selectedConnector IsNot Nothing Then
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, selectedConnector, False)
        End If

    End Sub

    ''' <summary>
    ''' The side 1 and side 2 handlers for each kind of data differ only in the side they read
    ''' (the crossing's first or second side).
    ''' </summary>
    Private Sub ShowFlowsAndSignalsFirst(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide1FlowsAndSignals.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Side 1 is the crossing's first side; the data is for the time segment current at
                ' the click, not when the crossing was selected.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(0).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals)
                ' Opens the node just made active, reading it back from the selection's first
                ' element, in the user's default editor.
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same as the side 1 handler except that side 2 is the crossing's second side.
    ''' </summary>
    Private Sub ShowFlowsAndSignalsSecond(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide2FlowsAndSignals.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Requires the crossing to have a second side at index 1.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(1).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowStopsAndDelaysFirst(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide1StopsAndDelays.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Opens the first side's StopsAndDelays item for the current time segment, the
                ' same way as the flows-and-signals link.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(0).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowStopsAndDelaysSecond(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide2StopsAndDelays.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Same as above but for the second side's StopsAndDelays item.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(1).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowQueuesAndBlockingFirst(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide1QueuesAndBlocking.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Sets the first side's QueuesAndBlocking item for the current time segment as
                ' active, then opens it below.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(0).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking)

                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowQueuesAndBlockingSecond(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide2QueuesAndBlocking.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Second-side counterpart of the queues-and-blocking link.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(1).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowJourneyTimesFirst(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide1JourneyTimes.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Uses the first side's JourneyTimes item for the current time segment.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(0).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).JourneyTimes)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowJourneyTimesSecond(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide2JourneyTimes.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Uses the second side's JourneyTimes item for the current time segment.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(1).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).JourneyTimes)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowAdvancedFirst(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide1Advanced.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Uses the first side's Advanced item for the current time segment.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(0).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Advanced)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    Private Sub ShowAdvancedSecond(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSide2Advanced.LinkClicked

        If (Me._currentSelection IsNot Nothing) Then

            If (Me._currentSelection.DataNode IsNot Nothing) Then

                Dim selectedCrossing As PedestrianCrossing = Me._currentSelection.DataNode

                ' Uses the second side's Advanced item for the current time segment.
                dataFile.SelectedItems.SetActiveDataNode(Me, selectedCrossing.Sides(1).Resultss(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).Advanced)
                UtilityRegistry.UtilFormDisplayer.OpenItem(dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, dataFile.SelectedItems.FirstElement.DataNode, Nothing)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Always True for this form, whatever crossing or padlock state it has.
    ''' </summary>
    Public Overrides ReadOnly Property CanSyncDataOutline As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Exposes the crossing padlock's state to the base form.
    ''' </summary>
    Public Overrides ReadOnly Property PadLocked As Boolean
        Get
            Return Me.padlockCrossing.Locked
        End Get
    End Property

End Class
End Namespace
