' Runs the traffic stream data-entry window. The constructor binds each grid to the data file with
' a manual-selection filter and a column layout taken from the schema, then starts a first
' refresh. OnRefreshData works out two selections. The current stream goes into
' _primaryStreamData, and the padlock can hold it fixed. The chosen give-way movement goes into
' _secondaryStreamData. Both are then passed to UpdateDisplay, or UpdateDisplayNoContent when
' there is no stream, which gives each grid its stream's child collections and sets captions and
' tab visibility. Each add and delete handler checks one of those two fields before it changes the
' data file.
Imports Framework.DataFileNS
Imports FrameworkGui.Forms
Imports Localisation
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports SchemaModel
Imports DataGridLayouts
Imports DataGridFiltering
Imports ActiveDataNavigation
Imports DataEditorFields
Imports App.Common
Imports App.Base
Imports App.FileLoading
Imports App.TransytHelpers
Imports Utilities

Namespace TRANSYT_GUI.Forms.DataEntry
    Partial Friend Class frmTrafficStreamData
        Inherits TRANSYT_GUI.Forms.frmCommonTemplate

#Region "New"

        ''' <summary>
        ''' The order matters. The base constructor runs first, InitializeComponent then creates the
        ''' controls, and translation needs those controls to exist. Every grid is bound and given
        ''' its fields before the OnRefresh call at the end.
        ''' </summary>
        Public Sub New(ByVal dataFileIn As DataFile)

            MyBase.New(dataFileIn)

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

            Translator.TranslateFormAndComponents(Me, _components)

            ' Each grid gets its own FilteredGridItems over the same data file. The
            ' ManualSelection filter works with the FilterItemsNodeList assignments in
            ' UpdateDisplay, which supply the rows for the chosen stream.
            Me.dgvFlowsMain.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvFlowsMain.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            ' The columns come from the schema node at this path. LoadDefaultFields fills the
            ' layout with that node's default fields before the grid receives it.
            Dim fullSchema As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Flows")

            Dim nlist As FieldLayout = New FieldLayout(Me.dataFile, fullSchema)
            nlist.LoadDefaultFields()


            Me.dgvFlowsMain.SetDatagridFields(nlist)

            Me.dgvFlowsMain.DisplayBreadcrumbDepth = 1


            Me.dgvFlowsUpstream.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvFlowsUpstream.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            ' Same setup for the upstream sources grid, using the schema node of a single Source.
            Dim fullSchema2 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Sources/Source")

            Dim nlist2 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema2)
            nlist2.LoadDefaultFields()

            ' The upstream grid lists the selected stream's own sources, so this column is taken
            ' out of the default set. The other grids built here keep their full default layouts.
            nlist2.RemoveField("DestinationTrafficStream")

            Me.dgvFlowsUpstream.SetDatagridFields(nlist2)

            Me.dgvFlowsUpstream.DisplayBreadcrumbDepth = 1


            Me.dgvFlowsEntry.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvFlowsEntry.CurrentItemSet.Filter = FilterDefinition.ManualSelection


            ' The entry grid is built from the Entry schema node. UpdateDisplay gives it a
            ' one-element list, not a collection.
            Dim fullSchema3 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Sources/Entry")

            Dim nlist3 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema3)
            nlist3.LoadDefaultFields()


            Me.dgvFlowsEntry.SetDatagridFields(nlist3)

            ' Unlike the other grids, which set a breadcrumb depth, the entry grid turns its
            ' breadcrumb off completely.
            Me.dgvFlowsEntry.DisplayBreadcrumb = False

            Me.dgvLanes.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvLanes.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            ' Lanes, flares and the three per-path grids below follow the same bind, filter,
            ' layout and breadcrumb pattern, each with its own schema path.
            Dim fullSchema4 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Lanes/Lane")

            Dim nlist4 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema4)
            nlist4.LoadDefaultFields()


            Me.dgvLanes.SetDatagridFields(nlist4)

            Me.dgvLanes.DisplayBreadcrumbDepth = 1

            Me.dgvQuickFlares.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvQuickFlares.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            Dim fullSchema5 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Flares/Flare")

            Dim nlist5 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema5)
            nlist5.LoadDefaultFields()


            Me.dgvQuickFlares.SetDatagridFields(nlist5)

            Me.dgvQuickFlares.DisplayBreadcrumbDepth = 1

            Me.dgvNormalPerPath.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvNormalPerPath.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            Dim fullSchema6 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Normal/PerPath")

            Dim nlist6 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema6)
            nlist6.LoadDefaultFields()


            Me.dgvNormalPerPath.SetDatagridFields(nlist6)

            Me.dgvNormalPerPath.DisplayBreadcrumbDepth = 1

            Me.dgvBusPerPath.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvBusPerPath.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            Dim fullSchema7 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Buses/PerPath")

            Dim nlist7 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema7)
            nlist7.LoadDefaultFields()


            Me.dgvBusPerPath.SetDatagridFields(nlist7)

            Me.dgvBusPerPath.DisplayBreadcrumbDepth = 1


            Me.dgvTramPerPath.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvTramPerPath.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            Dim fullSchema8 As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Trams/PerPath")

            Dim nlist8 As FieldLayout = New FieldLayout(Me.dataFile, fullSchema8)
            nlist8.LoadDefaultFields()


            Me.dgvTramPerPath.SetDatagridFields(nlist8)

            Me.dgvTramPerPath.DisplayBreadcrumbDepth = 1


            ' dgvConflicts is bound here but gets no field layout yet. Its columns depend on
            ' whether the selected give-way item is a Movement or an AllMovements, so
            ' UpdateDisplay sets them on each refresh.
            Me.dgvConflicts.Bind(Me.dataFile, New FilteredGridItems(Me.dataFile))
            Me.dgvConflicts.CurrentItemSet.Filter = FilterDefinition.ManualSelection

            ' The movement list, the stream picker and the flow diagram get the data file now.
            ' OnRefreshData loads their items later.
            Me.lstMovements.SetDataFile(Me.dataFile)

            Me.XNodeList1.SetDataFile(dataFile)
            Me.LinkFlowDiagram1.SetDataFile(dataFileIn)

            ' TrafficStream becomes the ignored item type on the eight grids that show the
            ' stream's children. dgvConflicts is left out of this list.
            Dim trafficStreamType As Type = GetType(TrafficStream)
            Me.dgvFlowsMain._ignoredItemType = trafficStreamType
            Me.dgvFlowsUpstream._ignoredItemType = trafficStreamType
            Me.dgvFlowsEntry._ignoredItemType = trafficStreamType
            Me.dgvLanes._ignoredItemType = trafficStreamType
            Me.dgvQuickFlares._ignoredItemType = trafficStreamType
            Me.dgvNormalPerPath._ignoredItemType = trafficStreamType
            Me.dgvBusPerPath._ignoredItemType = trafficStreamType
            Me.dgvTramPerPath._ignoredItemType = trafficStreamType

            ' The first refresh passes True and the form as sender. Selecting the traffic stream
            ' tab afterwards can raise tabControlMain.Selected, and its handler refreshes again
            ' with False.
            Me.OnRefresh(True, Me)

            Me.tabControlMain.SelectedTab = Me.tabTrafficstream

        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Recomputes both selections and then the whole display. The stream comes from the data
        ''' file's selection. The give-way item depends on the stream's opposed-traffic mode.
        ''' UpdateDisplay or UpdateDisplayNoContent does the rest. The padlock handler also calls
        ''' this directly.
        ''' </summary>
        Protected Overrides Sub OnRefreshData()

            ' ResolveSelection receives the previous value, the padlock and TrafficStream as the
            ' only allowed kind. Its result replaces _primaryStreamData, which the add, delete and
            ' link handlers read.
            Me._primaryStreamData = UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, Me._primaryStreamData, Me.padlockTrafficStream, New List(Of DataItemKind)(New DataItemKind() {DataItemKind.TrafficStream}))

            Dim currentTrafficStream As TrafficStream = Nothing
            If Me._primaryStreamData IsNot Nothing Then
                currentTrafficStream = DirectCast(Me._primaryStreamData.DataNode, TrafficStream)
            End If

            ' The picker lists every traffic stream in the network, highlights the current one and
            ' labels each row with XNodeList1_Text. It is disabled while the padlock is locked, so
            ' the user cannot switch away from the locked stream.
            Me.XNodeList1.LoadItems(dataFileTransyt.TransytData.Network.GetAllTrafficStreams, currentTrafficStream, AddressOf XNodeList1_Text)
            Me.XNodeList1.Enabled = Not Me.padlockTrafficStream.Locked

            Me.SetSelectedItem("TRAFFICSTREAM", currentTrafficStream)

            Dim giveWayItems As IEnumerable(Of IModelObject) = Nothing
            If currentTrafficStream IsNot Nothing Then

                ' OpposedTraffic decides which items the movement list shows. In Movement mode it
                ' is the stream's Movements collection. In AllTraffic mode it is a one-item list
                ' holding the AllMovements node. The secondary selection is resolved against the
                ' matching data kind. Any other value throws, so a new opposition type needs a
                ' case here and one in the fallback below.
                Select Case currentTrafficStream.GiveWayData.OpposedTraffic.Value
                    Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement
                        giveWayItems = currentTrafficStream.GiveWayData.Movements

                        ' *** Select Movement
                        Me._secondaryStreamData = UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, Me._secondaryStreamData, Nothing, New List(Of DataItemKind)(New DataItemKind() {DataItemKind.Movement}))

                    Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                        giveWayItems = New List(Of IModelObject)(New IModelObject() {currentTrafficStream.GiveWayData.AllMovements})

                        ' *** Select Movement
                        Me._secondaryStreamData = UtilityRegistry.UtilSelection.ResolveSelection(Me.dataFile, Me._secondaryStreamData, Nothing, New List(Of DataItemKind)(New DataItemKind() {DataItemKind.AllMovements}))


                    Case Else
                        Throw New System.NotImplementedException("Unknown Opposition Type")
                End Select

                If Me._secondaryStreamData IsNot Nothing Then
                    ' A resolved movement is kept only if it lies under the current stream. For
                    ' example, after a switch from stream A to stream B, a movement of A that is
                    ' still selected is dropped here, so B's first movement can be picked below.
                    If Not DataModelUtilities.UtilDataModel.IsDescendantOf(Me._secondaryStreamData.DataNode, Me._primaryStreamData.DataNode) Then
                        Me._secondaryStreamData = Nothing
                    End If
                End If

                ' Fallback when nothing valid was resolved. Movement mode takes the first
                ' movement, or leaves the selection empty if the collection is empty. AllTraffic
                ' mode uses the stream's AllMovements node.
                If Me._secondaryStreamData Is Nothing Then
                    Select Case currentTrafficStream.GiveWayData.OpposedTraffic.Value
                        Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.Movement

                            If currentTrafficStream.GiveWayData.Movements.Count > 0 Then
                                Me._secondaryStreamData = New ActiveElement(Me.dataFile, currentTrafficStream.GiveWayData.Movements.Item(0), False)
                            End If

                        Case MetaEnumerationGiveWayDataMovementType.MetaEnumGiveWayDataMovementType.AllTraffic
                            Me._secondaryStreamData = New ActiveElement(Me.dataFile, currentTrafficStream.GiveWayData.AllMovements, False)

                    End Select

                End If

            Else
                ' With no stream there is no movement either. The list below is then loaded with
                ' Nothing, and both movement tables stay hidden.
                Me._secondaryStreamData = Nothing
            End If

            Dim selectedGiveWayMovementItem As IModelObject = Nothing
            If Me._secondaryStreamData IsNot Nothing Then
                selectedGiveWayMovementItem = Me._secondaryStreamData.DataNode
            End If

            ' lstMovements_Text returns the column heading, so each row is labelled with the
            ' report section heading it is given, not with data from the item.
            Me.lstMovements.LoadItems(giveWayItems, selectedGiveWayMovementItem, AddressOf lstMovements_Text)

            ' At most one detail table is shown. The runtime type of the give-way item picks it,
            ' along with the key passed to SetSelectedItem. Both tables are hidden when no item is
            ' selected.
            If selectedGiveWayMovementItem IsNot Nothing Then

                If TypeOf selectedGiveWayMovementItem Is TransytResults.AllMovements Then
                    Me.tblAllMovement.Visible = True
                    Me.tblMovement.Visible = False
                    Me.SetSelectedItem("ALLMOVEMENTS", selectedGiveWayMovementItem)

                ElseIf TypeOf selectedGiveWayMovementItem Is TRANSYTDataModel.TRANSYTData.Movement Then
                    Me.tblAllMovement.Visible = False
                    Me.tblMovement.Visible = True
                    Me.SetSelectedItem("MOVEMENT", selectedGiveWayMovementItem)

                Else
                    ' *** Not Reachable
                    Me.tblAllMovement.Visible = False
                    Me.tblMovement.Visible = False
                End If

            Else
                Me.tblAllMovement.Visible = False
                Me.tblMovement.Visible = False
            End If

            If currentTrafficStream IsNot Nothing Then
                ' The give-way tabs appear only for a stream whose IsGiveWay flag is set.
                ' Otherwise, or when there is no stream, the explanatory label takes their place.
                If currentTrafficStream.IsGiveWay.Value Then
                    Me.lblNotGiveWay2.Visible = False
                    Me.tabControlGivewayData.Visible = True
                Else
                    Me.lblNotGiveWay2.Visible = True
                    Me.tabControlGivewayData.Visible = False
                End If
            Else
                Me.lblNotGiveWay2.Visible = True
                Me.tabControlGivewayData.Visible = False
            End If

            ' Adding or deleting a conflict needs a target movement, so both buttons are enabled
            ' only when a give-way item is selected.
            If selectedGiveWayMovementItem Is Nothing Then
                Me.btnAddConflict.Enabled = False
                Me.btnDelConflict.Enabled = False
            Else
                Me.btnAddConflict.Enabled = True
                Me.btnDelConflict.Enabled = True
            End If

            ' A stream with at least one upstream source shows the sources grid. A stream with
            ' none shows the entry grid, which UpdateDisplay fills with the single Sources.Entry
            ' node. Having no stream counts as having zero sources.
            If currentTrafficStream IsNot Nothing AndAlso currentTrafficStream.Sources.Sources.Count > 0 Then
                Me.dgvFlowsUpstream.Visible = True
                Me.dgvFlowsEntry.Visible = False
            Else
                Me.dgvFlowsUpstream.Visible = False
                Me.dgvFlowsEntry.Visible = True
            End If

            ' SetSelectedLink is called even when currentTrafficStream is Nothing, so the diagram is
            ' reset along with the rest of the window.
            Me.LinkFlowDiagram1.SetSelectedLink(currentTrafficStream)

            If currentTrafficStream IsNot Nothing Then
                ' UpdateDisplay reads the stream's child collections, so it is reached only when a
                ' stream exists. Otherwise the window collapses to the no-content state.
                Me.UpdateDisplay(currentTrafficStream, selectedGiveWayMovementItem)

            Else
                Me.UpdateDisplayNoContent()

            End If

        End Sub


        ''' <summary>
        ''' Used when no traffic stream resolves. It hides the whole tab control behind the
        ''' no-streams label and sets a translated caption. The grids keep the node lists they last
        ''' had, but they are out of view.
        ''' </summary>
        Protected Sub UpdateDisplayNoContent()

            Me.lblNoTrafficStreams.Visible = True

            Me.tabControlMain.Visible = False

            Me.Text = String.Format(Translator.Translate("Traffic Streams - No Current Traffic Stream"))

        End Sub

        ''' <summary>
        ''' Label callback for lstMovements. It ignores the item and returns the heading of the
        ''' report section passed in.
        ''' </summary>
        Private Function lstMovements_Text(ByVal abstractDataModel As IModelObject, ByVal dgv_column As ReportSection) As String
            Return dgv_column.Heading

        End Function

        ''' <summary>
        ''' Label callback for the stream picker, using ArmTrafficStreamId.BuildTrafficStreamId. The
        ''' node is cast with DirectCast, so only TrafficStream items may be loaded into XNodeList1,
        ''' which is what OnRefreshData does.
        ''' </summary>
        Private Function XNodeList1_Text(ByVal abstractDataModel As IModelObject, ByVal dgv_column As ReportSection) As String
            Return ArmTrafficStreamId.BuildTrafficStreamId(DirectCast(abstractDataModel, TrafficStream), False)

        End Function

        ''' <summary>
        ''' Fills the window for one stream, in this order: caption, tab and link visibility from
        ''' the presentation rules, the conflicts grid for the give-way item, each grid's node list,
        ''' scalar binds, and finally the grid refreshes. The node lists must be assigned before
        ''' RefreshGrid runs.
        ''' </summary>
        Protected Sub UpdateDisplay(ByVal selectedStream As TrafficStream, ByVal giveWayItem As IModelObject)

            Me.lblNoTrafficStreams.Visible = False

            Me.tabControlMain.Visible = True

            Dim currentTrafficStreamName As String = ArmTrafficStreamId.BuildTrafficStreamId(selectedStream, False)

            ' The caption shows whether the padlock is locked. The template is translated before
            ' String.Format inserts the stream id, so the {0} placeholder has to survive
            ' translation.
            If Me.padlockTrafficStream.Locked Then
                Me.Text = String.Format(Translator.Translate("Traffic Streams - Locked to Traffic Stream {0}"), currentTrafficStreamName)
            Else
                Me.Text = String.Format(Translator.Translate("Traffic Streams - Traffic Stream {0}"), currentTrafficStreamName)
            End If

            ' Each tab is set through tabControlMain's indexer to whether the presentation rules
            ' mark the matching child section of the stream as visible in reports.
            Me.tabControlMain(Me.tabSignals) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.Signals).VisibleInReport

            Me.tabControlMain(Me.tabGiveway) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GiveWayData).VisibleInReport

            Me.tabControlMain(Me.tabQuickFlares) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.Flares).VisibleInReport

            Me.tabControlMain(Me.tabNormal) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.Normal).VisibleInReport

            Me.tabControlMain(Me.tabBus) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.Buses).VisibleInReport

            Me.tabControlMain(Me.tabTram) = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.Trams).VisibleInReport

            ' The bus and tram tabs take their captions from names stored in the network's
            ' advanced traffic options. Renaming those parameters renames the tabs on the next
            ' refresh.
            Dim busesName As String = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Name.Value
            Dim tramsName As String = Me.dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Name.Value

            Me.tabBus.Text = busesName
            Me.tabTram.Text = tramsName

            ' Both results group boxes show the heading of the stream's result for the current
            ' time segment. GetResultAt is called again on each line below, so everything uses the
            ' time segment that is current during this refresh.
            grpResults1.Text = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment)).Heading
            grpResults2.Text = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment)).Heading

            ' Each result link is shown only when its section of the current time segment's result
            ' is visible in reports.
            Me.lnkFlowsAndSignals.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals).VisibleInReport

            Me.lnkStopsAndDelays.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays).VisibleInReport

            Me.lnkQueuesAndBlocking.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking).VisibleInReport

            Me.lnkJourneyTimes.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment).JourneyTimes).VisibleInReport

            Me.lnkFlare.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment).Flare).VisibleInReport

            Me.lnkAdvanced.Visible = PresentationRulesProvider.SectionPresentationStyleRules.BuildItemNode(Me.dataFile, selectedStream.GetResultAt(dataFile.TimeSegmentManager.CurrentTimeSegment).Advanced).VisibleInReport

            ' With no give-way item the conflicts grid is disabled and shows a placeholder
            ' message. Its earlier field layout and node list are left as they were.
            If giveWayItem Is Nothing Then

                Me.dgvConflicts.Enabled = False

                Me.dgvConflicts.DefaultGridString = Translator.Translate("No downstream movements / connectors exist")

            ElseIf TypeOf giveWayItem Is TransytResults.AllMovements Then
                ' The AllMovements and Movement branches differ only in the schema node used for
                ' the columns and the Conflicts collection they assign. Both give the grid table
                ' mode with other columns 100 wide.
                Dim fullSchema As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/AllMovements/Conflict")

                Dim nlist As FieldLayout = New FieldLayout(Me.dataFile, fullSchema)
                nlist.LoadDefaultFields()

                Me.dgvConflicts.SetDatagridFields(nlist)

                Me.dgvConflicts.Enabled = True

                Me.dgvConflicts.CurrentItemSet.FilterItemsNodeList = DirectCast(giveWayItem, TransytResults.AllMovements).Conflicts

                Me.dgvConflicts.TableMode = True
                Me.dgvConflicts._otherColumnWidth = 100
                Me.dgvConflicts.DisplayBreadcrumbDepth = 1

                ' After this loop, ActiveDataItems holds exactly the filtered conflict rows.
                ' Clearing it first keeps rows from a previously selected movement from staying in
                ' the active set.
                Me.dgvConflicts.CurrentItemSet.ActiveDataItems.Clear()
                For Each item As ActiveElement In Me.dgvConflicts.CurrentItemSet.FilteredItems.ActiveDataItems
                    Me.dgvConflicts.CurrentItemSet.ActiveDataItems.Add(item)
                Next

            ElseIf TypeOf giveWayItem Is TRANSYTDataModel.TRANSYTData.Movement Then
                Dim fullSchema As SchemaElement = AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/Movement/Conflict")

                Dim nlist As FieldLayout = New FieldLayout(Me.dataFile, fullSchema)
                nlist.LoadDefaultFields()

                Me.dgvConflicts.SetDatagridFields(nlist)

                Me.dgvConflicts.Enabled = True

                Me.dgvConflicts.TableMode = True
                Me.dgvConflicts._otherColumnWidth = 100
                Me.dgvConflicts.DisplayBreadcrumbDepth = 1

                ' Here the node list is assigned after the display settings, the reverse of the
                ' AllMovements branch above.
                Me.dgvConflicts.CurrentItemSet.FilterItemsNodeList = DirectCast(giveWayItem, TRANSYTDataModel.TRANSYTData.Movement).Conflicts

                Me.dgvConflicts.CurrentItemSet.ActiveDataItems.Clear()
                For Each item As ActiveElement In Me.dgvConflicts.CurrentItemSet.FilteredItems.ActiveDataItems
                    Me.dgvConflicts.CurrentItemSet.ActiveDataItems.Add(item)
                Next

            End If

            ' Each grid now gets the selected stream's collection. The entry grid gets a
            ' one-element list because Entry is a single node, not a collection.
            Me.dgvFlowsMain.CurrentItemSet.FilterItemsNodeList = selectedStream.Flowss

            Me.dgvFlowsUpstream.CurrentItemSet.FilterItemsNodeList = selectedStream.Sources.Sources

            Me.dgvFlowsEntry.CurrentItemSet.FilterItemsNodeList = New List(Of IModelObject)(New IModelObject() {selectedStream.Sources.Entry})

            ' Lanes and flares use table mode with other columns 75 wide, narrower than the 100
            ' used for conflicts.
            Me.dgvLanes.TableMode = True
            Me.dgvLanes._otherColumnWidth = 75
            Me.dgvLanes.CurrentItemSet.FilterItemsNodeList = selectedStream.Lanes.Lanes

            Me.dgvQuickFlares.TableMode = True
            Me.dgvQuickFlares._otherColumnWidth = 75
            Me.dgvQuickFlares.CurrentItemSet.FilterItemsNodeList = selectedStream.Flares.Flares

            Me.dgvNormalPerPath.CurrentItemSet.FilterItemsNodeList = selectedStream.Normal.PerPaths

            Me.dgvBusPerPath.CurrentItemSet.FilterItemsNodeList = selectedStream.Buses.PerPaths

            Me.dgvTramPerPath.CurrentItemSet.FilterItemsNodeList = selectedStream.Trams.PerPaths

            ' Scalar-bound controls on the form are refreshed once all the node lists are set.
            Me.RefreshXmlScalarBinds(Me)

            ' Each grid whose node list was assigned above is refreshed. dgvConflicts is not in
            ' this list.
            Me.dgvFlowsMain.RefreshGrid()
            Me.dgvFlowsUpstream.RefreshGrid()
            Me.dgvFlowsEntry.RefreshGrid()
            Me.dgvLanes.RefreshGrid()
            Me.dgvQuickFlares.RefreshGrid()
            Me.dgvNormalPerPath.RefreshGrid()
            Me.dgvBusPerPath.RefreshGrid()
            Me.dgvTramPerPath.RefreshGrid()

        End Sub

#End Region

#Region "Event Handling Methods"

        ''' <summary>
        ''' Toggling the padlock re-resolves the selection straight away. This enables or disables
        ''' the stream picker and switches the caption between the locked and unlocked text.
        ''' </summary>
        Private Sub padlockTrafficStream_StateChanged() Handles padlockTrafficStream.StateChanged
            Me.OnRefreshData()

        End Sub


        ''' <summary>
        ''' Opens the flows and signals results of the selected stream. Does nothing when no stream
        ''' is selected.
        ''' </summary>
        Private Sub ShowFlowsAndSignals_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)
                Me.ShowFlowsAndSignalsDialog(stream)
            End If

        End Sub

        ''' <summary>
        ''' Opens the flows and signals results of the stream (the selected stream when Nothing) for
        ''' the current time segment in the default editor.
        ''' </summary>
        Private Sub ShowFlowsAndSignalsDialog(ByVal stream As TrafficStream)
            ' When Nothing is passed, falls back to the selected stream, and returns quietly if
            ' there is none.
            If stream Is Nothing AndAlso Me._primaryStreamData IsNot Nothing Then
                stream = CType(Me._primaryStreamData.DataNode, TrafficStream)
            End If
            If stream Is Nothing Then Return

            ' The result node becomes the active selection first. OpenItem then receives the
            ' selection's first element, so the editor opens whatever SetActiveDataNode stored.
            Me.dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals)
            UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
        End Sub


        Private Sub DeleteTrafficStream_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)
                ' If this is the only stream under its parent, the node removed is
                ' stream.Parent.Parent, two levels up, not the stream. With two or more streams,
                ' only this stream is removed.
                If stream.Parent.TrafficStreams.Count = 1 Then
                    DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me.dataFile, stream.Parent.Parent, False)
                Else
                    DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me.dataFile, stream, False)
                End If
            End If

        End Sub

        Private Sub lnkJourneyTimes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
            ' Passing Nothing makes ShowFlowsAndSignalsDialog use the selected stream.
            Me.ShowFlowsAndSignalsDialog(Nothing)
        End Sub


        Private Sub tabControlMain_Selected(sender As Object, e As TabControlEventArgs) Handles tabControlMain.Selected
            ' A tab switch triggers a refresh with False as the first argument, while the
            ' constructor passes True. The tab control is the sender.
            Me.OnRefresh(False, sender)

        End Sub

        Private Sub btnViewControllerStream_Click(sender As Object, e As EventArgs) Handles btnViewControllerStream.Click
            If Me._primaryStreamData IsNot Nothing Then
                If Me._primaryStreamData.DataNode IsNot Nothing Then
                    Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                    ' If the controller stream object cannot be found, the message shows the
                    ' stored reference value from Signals.ControllerStream. Otherwise that object
                    ' becomes the active node before the controller stream form is loaded, so the
                    ' form can pick it up from the data file's selection.
                    If stream.ControllerStreamObj Is Nothing Then
                        MsgBox(String.Format(Translator.Translate("Controller Stream {0} is missing."), stream.Signals.ControllerStream.Value), MsgBoxStyle.Exclamation, AppHost.ElvitroApplication.ApplicationDisplayName)
                    Else
                        Me.dataFile.SelectedItems.SetActiveDataNode(Me, stream.ControllerStreamObj)

                        Dim csf As TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData = DirectCast(frmTemplateMDIChild.LoadForm(Me.dataFile, GetType(TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData), False, True, True), TRANSYT_GUI.Forms.DataEntry.frmControllerStreamData)
                    End If
                End If
            End If
        End Sub


#Region "Conflicts"

        Private Sub btnAddConflict_Click(sender As Object, e As EventArgs) Handles btnAddConflict.Click

            ' Adds one conflict under the selected give-way item. Movement and AllMovements both
            ' expose Conflicts, and its schema tells CreateSingleNode what kind of node to create.
            ' Any other type throws.
            If Me._secondaryStreamData IsNot Nothing Then

                If TypeOf Me._secondaryStreamData.DataNode Is TRANSYTDataModel.TRANSYTData.Movement Then
                    Dim move As TRANSYTDataModel.TRANSYTData.Movement = DirectCast(Me._secondaryStreamData.DataNode, TRANSYTDataModel.TRANSYTData.Movement)

                    DataModelUtilities.UtilDataModelModification.CreateSingleNode(Me.dataFile, Translator.Translate("Conflict"), move, move.Conflicts.Schema)
                ElseIf TypeOf Me._secondaryStreamData.DataNode Is TransytResults.AllMovements Then
                    Dim move As TransytResults.AllMovements = DirectCast(Me._secondaryStreamData.DataNode, TransytResults.AllMovements)

                    DataModelUtilities.UtilDataModelModification.CreateSingleNode(Me.dataFile, Translator.Translate("Conflict"), move, move.Conflicts.Schema)
                Else
                    Throw New NotImplementedException("Unknown type of movement")
                End If

            End If

        End Sub

        Private Sub btnDelConflict_Click(sender As Object, e As EventArgs) Handles btnDelConflict.Click

            ' Deletes only when the active data field's parent is a conflict whose own parent is
            ' the selected movement. A field from another movement's conflict, or from an
            ' unrelated node, is ignored.
            If Me._secondaryStreamData IsNot Nothing AndAlso Me.dataFileTransyt.SelectedItems.ActiveDataField IsNot Nothing AndAlso Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent IsNot Nothing Then
                '   .parent - Conflict
                '   .parent.parent = movement/allmovement

                If Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent.Parent IsNot Nothing Then

                    ' Compares the grandparent of the active field with the selected give-way
                    ' node. This ties the deletion to the movement shown in lstMovements.
                    If Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent.Parent.Equals(Me._secondaryStreamData.DataNode) Then

                        ' Only the two known conflict node types are removed. Any other parent
                        ' type falls through, and nothing is deleted.
                        If TypeOf Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent Is TRANSYTDataModel.TRANSYTData.AllMovementsConflict Then

                            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me.dataFile, Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent, False)

                        ElseIf TypeOf Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent Is TRANSYTDataModel.TRANSYTData.MovementConflict Then

                            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(Me.dataFile, Me.dataFileTransyt.SelectedItems.ActiveDataField.Parent, False)

                        End If
                    End If

                End If

            End If

        End Sub

#End Region


#End Region

#Region "Lanes/Quickflares/ETC"

        Private Sub btnAddLanes_Click(sender As Object, e As EventArgs) Handles btnAddLanes.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                ' Lanes are created under stream.Lanes with CreateNodesWithPrompt. Conflicts and
                ' per-path items use CreateSingleNode instead.
                DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(Me.dataFile, Translator.Translate("Lanes"), stream.Lanes, stream.Lanes.Lanes.Schema)

            End If

        End Sub

        Private Sub btnDellane_Click(sender As Object, e As EventArgs) Handles btnDellane.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim checkLane As TrafficStreamLanesLane = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TrafficStreamLanesLane)(Me.dataFile)

                If checkLane IsNot Nothing Then
                    ' The selected lane is deleted only if its grandparent (lane, then Lanes, then
                    ' stream) is the current stream. A lane belonging to a different stream is
                    ' left alone.
                    If checkLane.Parent.Parent.Equals(Me._primaryStreamData.DataNode) Then

                        DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Translator.Translate("Lane"), checkLane, False, True)

                    End If
                End If

            End If
        End Sub


        Private Sub btnAddQuickFlare_Click(sender As Object, e As EventArgs) Handles btnAddQuickFlare.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                ' Quick flares are created under stream.Flares with a prompt, the same way as
                ' lanes.
                DataModelUtilities.UtilDataModelModification.CreateNodesWithPrompt(Me.dataFile, Translator.Translate("Quick flares"), stream.Flares, stream.Flares.Flares.Schema)
            End If

        End Sub

        Private Sub btnDelQuickFlare_Click(sender As Object, e As EventArgs) Handles btnDelQuickFlare.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim checkItem As TrafficStreamFlaresFlare = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TrafficStreamFlaresFlare)(Me.dataFile)

                If checkItem IsNot Nothing Then
                    ' Same two-level check as for lanes: flare, then Flares, then stream. The
                    ' flare must belong to the current stream before it is deleted.
                    If checkItem.Parent.Parent.Equals(Me._primaryStreamData.DataNode) Then

                        DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Translator.Translate("Quick flare"), checkItem, False, True)

                    End If
                End If
            End If
        End Sub

#End Region

#Region "Per Path - Normal"

        Private Sub btnAddPerPathNormal_Click(sender As Object, e As EventArgs) Handles btnAddPerPathNormal.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                ' One per-path item is created directly under stream.Normal, using the schema of
                ' its PerPaths collection.
                DataModelUtilities.UtilDataModelModification.CreateSingleNode(Me.dataFile, Translator.Translate("Per Path"), stream.Normal, stream.Normal.PerPaths.Schema)

            End If

        End Sub

        Private Sub btnDelPerPathNormal_Click(sender As Object, e As EventArgs) Handles btnDelPerPathNormal.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                Dim checkItem As NormalPerPath = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of NormalPerPath)(Me.dataFile)

                If checkItem IsNot Nothing Then
                    ' Per-path items sit directly under Normal, so one Parent step is compared
                    ' with stream.Normal. Lanes and flares check two levels up, at the stream
                    ' itself.
                    If checkItem.Parent.Equals(stream.Normal) Then
                        DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Translator.Translate("Per Path"), checkItem, False, True)

                    End If

                End If
            End If
        End Sub

#End Region

#Region "Per Path - Bus"

        Private Sub btnAddPerPathBus_Click(sender As Object, e As EventArgs) Handles btnAddPerPathBus.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                ' Same single-node creation as the normal per-path case, under stream.Buses.
                DataModelUtilities.UtilDataModelModification.CreateSingleNode(Me.dataFile, Translator.Translate("Per Path"), stream.Buses, stream.Buses.PerPaths.Schema)

            End If

        End Sub

        Private Sub btnDelPerPathBus_Click(sender As Object, e As EventArgs) Handles btnDelPerPathBus.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                Dim checkItem As BusesPerPath = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of BusesPerPath)(Me.dataFile)

                If checkItem IsNot Nothing Then
                    ' A bus per-path item is deleted only if its parent is this stream's Buses
                    ' node.
                    If checkItem.Parent.Equals(stream.Buses) Then
                        DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Translator.Translate("Per Path"), checkItem, False, True)

                    End If

                End If
            End If
        End Sub

#End Region

#Region "Per Path - Tram"

        Private Sub btnAddPerPathTram_Click(sender As Object, e As EventArgs) Handles btnAddPerPathTram.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                ' Same single-node creation as the normal per-path case, under stream.Trams.
                DataModelUtilities.UtilDataModelModification.CreateSingleNode(Me.dataFile, Translator.Translate("Per Path"), stream.Trams, stream.Trams.PerPaths.Schema)

            End If

        End Sub

        Private Sub btnDelPerPathTram_Click(sender As Object, e As EventArgs) Handles btnDelPerPathTram.Click
            If Me._primaryStreamData IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)

                Dim checkItem As TramsPerPath = DataModelUtilities.UtilDataModelModification.GetSelectedNode(Of TramsPerPath)(Me.dataFile)

                If checkItem IsNot Nothing Then
                    ' A tram per-path item is deleted only if its parent is this stream's Trams
                    ' node.
                    If checkItem.Parent.Equals(stream.Trams) Then
                        DataModelUtilities.UtilDataModelModification.DeleteNode(Me.dataFile, Translator.Translate("Per Path"), checkItem, False, True)

                    End If

                End If
            End If
        End Sub

#End Region

#Region "Results"


        Private Sub lnkFlowsAndSignals_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkFlowsAndSignals.LinkClicked
            ' Does the same as ShowFlowsAndSignalsDialog, but also requires DataNode to be
            ' non-null. It makes the current time segment's FlowsAndSignals result active, then
            ' opens it in the default editor.
            If Me._primaryStreamData IsNot Nothing AndAlso Me._primaryStreamData.DataNode IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)
                Me.dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).FlowsAndSignals)
                UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End Sub

        Private Sub lnkStopsAndDelays_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkStopsAndDelays.LinkClicked
            If Me._primaryStreamData IsNot Nothing AndAlso Me._primaryStreamData.DataNode IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)
                ' Same pattern for the StopsAndDelays section of the current time segment's
                ' result.
                Me.dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).StopsAndDelays)
                UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End Sub

        Private Sub lnkQueuesAndBlocking_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkQueuesAndBlocking.LinkClicked
            If Me._primaryStreamData IsNot Nothing AndAlso Me._primaryStreamData.DataNode IsNot Nothing Then
                Dim stream As TrafficStream = CType(Me._primaryStreamData.DataNode, TrafficStream)
                ' Same pattern for the QueuesAndBlocking section of the current time segment's
                ' result.
                Me.dataFile.SelectedItems.SetActiveDataNode(Me, stream.GetResultAt(Me.dataFileTransyt.TimeSegmentManager.CurrentTimeSegment).QueuesAndBlocking)
                UtilityRegistry.UtilFormDisplayer.OpenItem(Me.dataFileTransyt, AppHost.SettingsFramework.DefaultEditor, Me.dataFile.SelectedItems.FirstElement.DataNode, Nothing)
            End If
        End Sub

#End Region

    End Class
End Namespace
