' Drives a data-entry window for the network's links, where one link is current at a time. The
' constructor binds each data grid with a manual-selection filter, so the grids show nothing until
' a link is chosen. OnRefreshData then resolves that link through the padlock-aware selection,
' fills the link list and the results panels, and calls ShowLinkDetails. ShowLinkDetails sets
' which panels, tabs and labels are visible, lists the shared-stopline group and points each
' grid's filter at the link's own collections. Adding, copying and removing links change the data
' file, and the padlock and tab events start a new refresh.
Imports TRANSYTDataModel.TRANSYTData

Namespace TRANSYT_GUI.Forms.DataEntry
Partial Class frmLinkData

    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' Casts the base dataFile to the TRANSYT type; CType throws InvalidCastException if the form
    ''' was built with a data file of another type.
    ''' </summary>
    Public ReadOnly Property dataFileTransyt As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return CType(dataFile, TRANSYT.DataFileNS.DataFileTransyt)
        End Get
    End Property

    ''' <summary>
    ''' Translation runs before the grids are bound. Every grid uses ManualSelection, so each stays
    ''' empty until ShowLinkDetails gives it a FilterItemsNodeList for the current link.
    ''' </summary>
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        MyBase.New(dataFileIn)

        InitializeControls()
        Localisation.Translator.TranslateFormAndComponents(Me, _components)

        lblSharedInfo.Text = String.Format(Localisation.Translator.Translate("To set up shared stoplines, use the 'Is Minor Link' " & _
                                           "field to specify minor links.  You can also do this via Netcon.  The items below cannot be edited but are shown for reference."))

        dgvLanes.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
        dgvLanes.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
        Dim lanesSchema = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Lanes/Lane")
        Dim laneLayout As New DataGridLayouts.FieldLayout(dataFile, lanesSchema)
        laneLayout.LoadDefaultFields()
        dgvLanes.SetDatagridFields(laneLayout)
        dgvLanes.DisplayBreadcrumbDepth = 1

        dgvFlares.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
        dgvFlares.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
        Dim flaresSchema = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Flares/Flare")
        Dim flaresLayout As New DataGridLayouts.FieldLayout(dataFile, flaresSchema)
        flaresLayout.LoadDefaultFields()
        dgvFlares.SetDatagridFields(flaresLayout)
        dgvFlares.DisplayBreadcrumbDepth = 1

        ' Flows is a single object, not a collection, so this grid and the default-source grid
        ' turn the breadcrumb off, while the collection grids keep a depth of 1.
        dgvFlow.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
        dgvFlow.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
        Dim flowSchema = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Flows")
        Dim flowsLayout As New DataGridLayouts.FieldLayout(dataFile, flowSchema)
        flowsLayout.LoadDefaultFields()
        dgvFlow.SetDatagridFields(flowsLayout)
        dgvFlow.DisplayBreadcrumb = False

        dgvFlowUpstreams.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
        dgvFlowUpstreams.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
        Dim sourcesSchema = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Sources/Source")
        Dim sourcesLayout As New DataGridLayouts.FieldLayout(dataFile, sourcesSchema)
        sourcesLayout.LoadDefaultFields()
        dgvFlowUpstreams.SetDatagridFields(sourcesLayout)
        dgvFlowUpstreams.DisplayBreadcrumbDepth = 1

        dgvFlowDefaultUpstream.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
        dgvFlowDefaultUpstream.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
        Dim defaultSourceSchema = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/Sources/Entry")
        Dim defaultSourceLayout As New DataGridLayouts.FieldLayout(dataFile, defaultSourceSchema)
        defaultSourceLayout.LoadDefaultFields()
        dgvFlowDefaultUpstream.SetDatagridFields(defaultSourceLayout)
        dgvFlowDefaultUpstream.DisplayBreadcrumb = False

        dgvConflicts.Bind(dataFile, New DataGridFiltering.FilteredGridItems(dataFile))
        dgvConflicts.CurrentItemSet.Filter = DataGridFiltering.FilterDefinition.ManualSelection
        Dim conflictsSchema = App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Links/Link/GiveWayData/Conflict")
        Dim conflictsLayout As New DataGridLayouts.FieldLayout(dataFile, conflictsSchema)
        conflictsLayout.LoadDefaultFields()
        dgvConflicts.SetDatagridFields(conflictsLayout)
        dgvConflicts.Enabled = True
        dgvConflicts.TableMode = True
        dgvConflicts._otherColumnWidth = 100
        dgvConflicts.DisplayBreadcrumbDepth = 1

        ' Both upstream grids start hidden; ShowLinkDetails shows exactly one of them, depending
        ' on whether the link has any sources.
        dgvFlowDefaultUpstream.Visible = False
        dgvFlowUpstreams.Visible = False

        lstLinks.SetDataFile(dataFile)

        LinkFlowDiagram1.SetDataFile(dataFileIn)

        ' The constructor passes True here, while tab changes call OnRefresh with False.
        OnRefresh(True, Me)

    End Sub

    Protected Overrides Sub SetupControls()
        MyBase.SetupControls()

    End Sub

    ''' <summary>
    ''' Removes the selected link node from the data file, despite the handler's name; with no
    ''' selection it does nothing.
    ''' </summary>
    Private Sub EditCurrentDataNode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If _selectionHolder IsNot Nothing Then

            Global.Utilities.DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, _selectionHolder.DataNode, False)

        End If

    End Sub

    Private Sub AddNewLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        CreateLink(Nothing)

    End Sub

    ''' <summary>
    ''' A Nothing link creates a blank child of the links collection, and any other link is copied.
    ''' Either way the user is first asked for a new ID, and a Nothing reply stops before any node
    ''' is built.
    ''' </summary>
    Private Sub CreateLink(link As TRANSYTDataModel.TRANSYTData.Link)
        Dim links As TransytResults.LinkCollection = dataFileTransyt.TransytData.Network.Links
        Dim linksSchema As SchemaModel.SchemaElement = links.Links.Schema

        Dim newID As String = Global.Utilities.DataModelUtilities.UtilDataModelId.PromptForNewId(links, linksSchema)

        If newID IsNot Nothing Then

            Dim nextCable As TRANSYTDataModel.TRANSYTData.Link = Nothing

            If link Is Nothing Then
                nextCable = Global.Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.Link)(links)
            Else
                nextCable = Global.Utilities.DataModelUtilities.UtilDataModelModification.CopyNode(Of TRANSYTDataModel.TRANSYTData.Link)(link)
            End If
            ' The ID is set before AttachNode, so the node joins the data file already carrying
            ' its prompted ID and not the copied one.
            nextCable.UniqueID.Value = newID
            Global.Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.Link)(dataFile, nextCable, False, False, True, True)

        End If

    End Sub

    ''' <summary>
    ''' Copying goes through CreateLink, so the copy always gets a freshly prompted ID and not the
    ''' source link's ID.
    ''' </summary>
    Private Sub CopyCurrentLink(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If _selectionHolder IsNot Nothing Then
            ' The cast holds because selection is limited to Link items in OnRefreshData.
            CreateLink(CType(_selectionHolder.DataNode, TRANSYTDataModel.TRANSYTData.Link))
        End If
    End Sub

    ''' <summary>
    ''' The link list's label callback ignores the item and always returns the section's subheading.
    ''' </summary>
    Private Function GetItemLabel(item As Core.IModelObject, section As DataEditorFields.ReportSection) As String
        Return section.Subheading
    End Function

    ''' <summary>
    ''' The padlock control takes part in resolving the selection, and the allowed kinds hold only
    ''' Link, so the selection is either Nothing or a Link.
    ''' </summary>
    Protected Overrides Sub OnRefreshData()
        _selectionHolder = App.Base.UtilityRegistry.UtilSelection.ResolveSelection(dataFile, _selectionHolder, PadlockControl1, New List(Of App.FileLoading.DataItemKind)(New App.FileLoading.DataItemKind() {App.FileLoading.DataItemKind.Link}))

        Dim newSelectedLink As TRANSYTDataModel.TRANSYTData.Link = Nothing
        Dim newSelectedConflict As TransytResults.IConflict = Nothing

        If _selectionHolder IsNot Nothing Then
            newSelectedLink = CType(_selectionHolder.DataNode, TRANSYTDataModel.TRANSYTData.Link)
        End If

        lstLinks.LoadItems(dataFileTransyt.TransytData.Network.Links.Links, newSelectedLink, AddressOf GetItemLabel)

        ' While the padlock is locked the list cannot change the current link.
        lstLinks.Enabled = Not PadlockControl1.Locked

        If newSelectedLink IsNot Nothing Then
            Dim newSelectedConflicts = newSelectedLink.GiveWayData.Conflicts
        End If

        ' Summary editors are added only when tblResults1 is still empty, so later refreshes do
        ' not add a second set of controls. The items come from the vehicle summary of the current
        ' time segment's result.
        If newSelectedLink IsNot Nothing And tblResults1.Controls.Count = 0 Then
            Dim summaryData As ICollection(Of Core.IDataItem) = App.Base.UtilityRegistry.UtilDataEditor.CollectItems(dataFile, newSelectedLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).VehicleSummary)
            Dim ctr As Integer = 0
            For Each summaryVar As Core.IDataItem In App.Base.UtilityRegistry.UtilDataEditor.CollectItems(dataFile, newSelectedLink.GetResult(dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).VehicleSummary)
                Dim summaryEditor As ItemEditors.DataItemEditor = ItemEditors.DataItemEditorFactory.Create(dataFile, summaryVar)
                Dim cmNew As FrameworkGui.Controls.XmlFields.XMLControl = FrameworkGui.Controls.XmlFields.ControlFactory.CreateControl(dataFile, summaryEditor)
                ' The division is floating point, so with 5 items the limit is 2.5. Items 0, 1 and
                ' 2 go to the first table and items 3 and 4 to the second, which puts any odd item
                ' in the first column.
                If ctr < summaryData.Count / 2 Then
                    tblResults1.Controls.Add(cmNew)
                Else
                    tblResults2.Controls.Add(cmNew)
                End If
                cmNew.LabelWidth = 200
                ctr += 1
            Next
        End If

        SetSelectedItem("LINK", newSelectedLink)

        ' The diagram receives the selection even when it is Nothing.
        LinkFlowDiagram1.SetSelectedLink(newSelectedLink)

        If newSelectedLink IsNot Nothing Then
            ShowLinkDetails(newSelectedLink, newSelectedConflict)
        Else
            ShowNoLinkMessage()
        End If

    End Sub

    ''' <summary>
    ''' Hides the whole tab control, so no grid or panel tied to a link stays on screen.
    ''' </summary>
    Private Sub ShowNoLinkMessage()
        lblNoLinks.Visible = True
        tabControlMain.Visible = False
        Me.Text = String.Format(Localisation.Translator.Translate("Links - No Current Link"))
    End Sub

    ''' <summary>
    ''' Each optional panel comes as a pair: a table shown when the link has the feature, and a
    ''' label shown in its place when it does not.
    ''' </summary>
    Private Sub ShowLinkDetails(ByVal newSelectedLink As TRANSYTDataModel.TRANSYTData.Link, ByVal conflict As TransytResults.IConflict)

        If newSelectedLink IsNot Nothing AndAlso newSelectedLink.IsGiveWay.Value Then
            tblGiveWay.Visible = True
            lblNotGiveWay2.Visible = False
            tabGiveWayConflicts.Visible = True
        Else
            tblGiveWay.Visible = False
            lblNotGiveWay2.Visible = True
            tabGiveWayConflicts.Visible = False
        End If

        If newSelectedLink IsNot Nothing AndAlso newSelectedLink.IsSignalControlled.Value Then

            lblNotSignalled.Visible = False
            tblSignals.Visible = True

        Else

            lblNotSignalled.Visible = True
            tblSignals.Visible = False

        End If

        ' The lanes table needs both restricted flow and UseRR67 to be on; if either is off, only
        ' the label shows.
        If newSelectedLink IsNot Nothing AndAlso newSelectedLink.HasRestrictedFlow.Value AndAlso newSelectedLink.UseRR67.Value Then

            lblLanes.Visible = False
            tblLanes.Visible = True

        Else

            lblLanes.Visible = True
            tblLanes.Visible = False

        End If

        lblNoLinks.Visible = False
        tabControlMain.Visible = True

        ' Precondition: newSelectedLink is not Nothing. OnRefreshData calls this only for a
        ' non-null link, and the UniqueID and section lookups below dereference it without checks.
        If PadlockControl1.Locked Then
            Me.Text = String.Format(Localisation.Translator.Translate("Links - Locked to Link {0}"), newSelectedLink.UniqueID.Value)
        Else
            Me.Text = String.Format(Localisation.Translator.Translate("Links - Link {0}"), newSelectedLink.UniqueID.Value)
        End If

        ' Each tab is given the VisibleInReport flag of the presentation node for the matching
        ' section of the current link.
        tabControlMain(tabLanes) = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.Lanes).VisibleInReport
        tabControlMain(tabSignals) = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.Signals).VisibleInReport
        tabControlMain(tabGiveway) = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GiveWayData).VisibleInReport
        tabControlMain(tabFlares) = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.Flares).VisibleInReport

        tabControlFlows(tabFlowsAdvanced) = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.Flows.Advanced).VisibleInReport

        ' Both results group boxes share the heading of the current time segment's result, because
        ' the summary fields are split across the two tables.
        grpResults1.Text = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment)).Heading

        grpResults2.Text = grpResults1.Text

        ' Each results link label follows the report visibility of its own section within the
        ' current time segment's result.
        lnkFlowsAndSignals.Visible = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals).VisibleInReport
        lnkStopsAndDelays.Visible = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays).VisibleInReport
        lnkQueuesAndBlocking.Visible = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking).VisibleInReport
        lnkJourneyTimes.Visible = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment).JourneyTimes).VisibleInReport
        lnkFlare.Visible = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment).Flare).VisibleInReport
        lnkAdvanced.Visible = DataEditorFields.PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, newSelectedLink.GetResult(dataFile.TimeSegmentManager.CurrentTimeSegment).Advanced).VisibleInReport

        ' The shared-stopline list is rebuilt on every refresh and stays disabled, because it is
        ' only for reference.
        ListView1.Clear()
        ListView1.View = System.Windows.Forms.View.List

        ListView1.Enabled = False

        Dim majorLinkObj As TRANSYTDataModel.TRANSYTData.Link = Nothing

        ' A minor shared link shows its major link as the head of the group; any other link is
        ' treated as its own major link, and the checkbox reflects which case applies.
        If newSelectedLink.IsMinorShared.Value Then
            majorLinkObj = newSelectedLink.MajorLinkObj
            chkIsMajorLink.Checked = False
        Else
            majorLinkObj = newSelectedLink
            chkIsMajorLink.Checked = True
        End If

        ' A minor link whose major cannot be resolved shows its raw MajorLink value in bold as an
        ' invalid ID, and no minor links are listed after it.
        If majorLinkObj Is Nothing Then
            Dim NewListItem As New ListViewItem(String.Format(Localisation.Translator.Translate("Invalid Major Link ID: '{0}'"), newSelectedLink.MajorLink.Value))
            NewListItem.Font = New Font(ListView1.Font, FontStyle.Bold)
            ListView1.Items.Add(NewListItem)
        Else
            Dim MajorListItem As New ListViewItem(majorLinkObj.UniqueID.Value)
            MajorListItem.Font = New Font(ListView1.Font, FontStyle.Bold)
            ListView1.Items.Add(MajorListItem)
        End If

        If majorLinkObj IsNot Nothing Then
            For Each MinorLink As TRANSYTDataModel.TRANSYTData.Link In majorLinkObj.MinorLinkObj
                ListView1.Items.Add(MinorLink.UniqueID.Value)
            Next
        End If

        ' With zero sources the grid for the single default Entry is shown; with one or more, the
        ' grid for the Sources collection is shown.
        If newSelectedLink.Sources.Sources.Count = 0 Then
            dgvFlowDefaultUpstream.Visible = True
            dgvFlowUpstreams.Visible = False
        Else
            dgvFlowDefaultUpstream.Visible = False
            dgvFlowUpstreams.Visible = True
        End If

        ' These lists decide what each ManualSelection grid displays. Single objects such as Flows
        ' and Sources.Entry are wrapped in one-element lists.
        dgvLanes.CurrentItemSet.FilterItemsNodeList = newSelectedLink.Lanes.Lanes
        dgvFlow.CurrentItemSet.FilterItemsNodeList = New List(Of Core.IModelObject)(New Core.IModelObject() {newSelectedLink.Flows})
        dgvFlares.CurrentItemSet.FilterItemsNodeList = newSelectedLink.Flares.Flares
        dgvFlowUpstreams.CurrentItemSet.FilterItemsNodeList = newSelectedLink.Sources.Sources
        dgvFlowDefaultUpstream.CurrentItemSet.FilterItemsNodeList = New List(Of Core.IModelObject)(New Core.IModelObject() {newSelectedLink.Sources.Entry})
        dgvConflicts.CurrentItemSet.FilterItemsNodeList = newSelectedLink.GiveWayData.Conflicts

        ' This runs only while both the give-way tab and its conflicts sub-tab are selected. The
        ' conflicts grid's fields are rebuilt from the current link's Conflicts schema. The active
        ' items are cleared before the filtered items are copied in, so repeated refreshes do not
        ' add duplicates.
        If tabControlMain.SelectedTab.Equals(tabGiveway) AndAlso tabGiveWayConflicts.SelectedTab.Equals(tabConflicts) Then
            Dim conflictsSchema As SchemaModel.SchemaElement = newSelectedLink.GiveWayData.Conflicts.Schema
            Dim smallerConflictsLayout As New DataGridLayouts.FieldLayout(dataFile, conflictsSchema)
            smallerConflictsLayout.LoadDefaultFields()
            dgvConflicts.SetDatagridFields(smallerConflictsLayout)
            dgvConflicts.Enabled = True
            dgvConflicts.TableMode = True
            dgvConflicts._otherColumnWidth = 100
            dgvConflicts.DisplayBreadcrumbDepth = 1
            dgvConflicts.CurrentItemSet.ActiveDataItems.Clear()
            For Each item As ActiveDataNavigation.ActiveElement In dgvConflicts.CurrentItemSet.FilteredItems.ActiveDataItems
                dgvConflicts.CurrentItemSet.ActiveDataItems.Add(item)
            Next
        End If

        ' Runs after every filter and visibility change above has been made.
        RefreshXmlScalarBinds(Me)

    End Sub

    ''' <summary>
    ''' Locking or unlocking goes straight to OnRefreshData, so the selection, the list's enabled
    ''' state and the window title all follow the padlock.
    ''' </summary>
    Private Sub RefreshLinks() Handles PadlockControl1.StateChanged
        OnRefreshData()
    End Sub

    ''' <summary>
    ''' Selecting a tab triggers a refresh with False, unlike the True the constructor passes. The
    ''' conflicts grid setup in ShowLinkDetails depends on which tab is selected.
    ''' </summary>
    Private Sub OnMainTabSelected(sender As Object, e As TabControlEventArgs) Handles tabControlMain.Selected
        OnRefresh(False, Me)
    End Sub

    ''' <summary>
    ''' The {0} placeholder is filled with two line breaks, which splits the help text into two
    ''' paragraphs.
    ''' </summary>
    Private Sub ShowHelpMessage(sender As Object, e As EventArgs)
        MsgBox(String.Format(Localisation.Translator.Translate("You can add and delete flares, flow sources and green periods by right-clicking on the row-headers on the left-hand side of the appropriate data grid.{0}You can add and remove columns by right-clicking on the column headers at the top of each data grid."),
                             vbCrLf & vbCrLf),
               MsgBoxStyle.Information)
    End Sub

End Class
End Namespace
