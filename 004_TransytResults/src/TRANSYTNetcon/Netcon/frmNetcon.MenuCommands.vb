' Handles the menus, context menus and toolbar commands of the network diagram form. Most commands
' read the object that was right-clicked from the owning context menu's Tag. Go-to commands check
' that an ID exists in the data model, then fit the camera to that object's view bounds. Editing
' commands log an event, change the data model and then call RaiseRefresh. The options and
' flythrough windows are created on first use and reused while they stay undisposed, and the
' store-to-collection items are rebuilt each time a context menu opens.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports Framework.GenericClasses.Geometry
Imports Framework.DataFileNS.EventLogging
Imports Localisation
Imports TRANSYTDataModel.TRANSYTData
Imports Core
Imports Utilities
Imports App.Traffic
Imports App.Managers
Imports App.Views
Imports App.Netcon
Imports App.TransytHelpers
Imports App.RouteCreation
Imports FlowOverlay
Imports AuditTrail
Imports DiagramRendering
Imports DiagramNodes

Namespace TRANSYTNetcon.Netcon
    Partial Public Class frmNetcon
        Inherits App.Interaction.FrmNetcon

        ''' <summary>
        ''' Swaps the unit suffix of a traffic-stream flow path between Veh and PCU according to the
        ''' results flow type. Example: ".../TrafficStream/BusFlowVeh" with FlowType Vehicles
        ''' becomes ".../TrafficStream/BusFlowPCU", and ".../BusFlowPCU" with FlowType
        ''' PassengerCarUnits becomes ".../BusFlowVeh".
        ''' </summary>
        Private Function ToActiveFlowUnitPath(ByVal flowPath As String) As String

            ' Only paths under the traffic stream node are changed. Any other path skips every
            ' test and is returned exactly as given.
            If flowPath.StartsWith("*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/") Then

                ' The two tests in each pair need different FlowType values, so at most one of
                ' them fires. A path rewritten to PCU by this test is not turned back by the next
                ' one while FlowType is Vehicles.
                If flowPath.EndsWith("/TotalFlowVeh") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles Then
                    flowPath = flowPath.Replace("/TotalFlowVeh", "/TotalFlowPCU")
                End If

                If flowPath.EndsWith("/TotalFlowPCU") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits Then
                    flowPath = flowPath.Replace("/TotalFlowPCU", "/TotalFlowVeh")

                End If


                ' The same pairwise swap is repeated for normal, bus and tram flows. A path ends
                ' in only one of these suffixes, so at most one rewrite happens per call.
                If flowPath.EndsWith("/NormalFlowVeh") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles Then
                    flowPath = flowPath.Replace("/NormalFlowVeh", "/NormalFlowPCU")
                End If

                If flowPath.EndsWith("/NormalFlowPCU") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits Then
                    flowPath = flowPath.Replace("/NormalFlowPCU", "/NormalFlowVeh")
                End If

                If flowPath.EndsWith("/BusFlowVeh") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles Then
                    flowPath = flowPath.Replace("/BusFlowVeh", "/BusFlowPCU")
                End If

                If flowPath.EndsWith("/BusFlowPCU") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits Then
                    flowPath = flowPath.Replace("/BusFlowPCU", "/BusFlowVeh")
                End If

                If flowPath.EndsWith("/TramFlowVeh") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles Then
                    flowPath = flowPath.Replace("/TramFlowVeh", "/TramFlowPCU")
                End If

                If flowPath.EndsWith("/TramFlowPCU") And DataFileTransyt.UnitManager.TrafficResults.FlowType = TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits Then
                    flowPath = flowPath.Replace("/TramFlowPCU", "/TramFlowVeh")
                End If

            End If

            Return flowPath

        End Function

        '**************************************************************************************************************************************************************
        '***Layout Management
        Private Sub RebuildTextsMenu()
            ' Clears before refilling, so layout entries are not duplicated each time the data
            ' object is set.
            ClearTextsMenu()


            ' Each layout gets one item captioned with its name. LoadTextSetClick later reads that
            ' caption back as the layout to load.
            For Each layoutSet As String In NetconTextsRegistry.NetconTextsManager.AllLayouts

                Dim mnu As ToolStripMenuItem = New ToolStripMenuItem(layoutSet)
                AddHandler mnu.Click, AddressOf LoadTextSetClick
                mnu.Font = New Font("Tahoma", 8)

                cmdTexts.DropDownItems.Add(mnu)

            Next

            ' The separator and "Manage sets..." come after the layouts and are added even when
            ' there are no layouts.
            cmdTexts.DropDownItems.Add(New ToolStripSeparator)
            Dim mnuManageSets As ToolStripMenuItem = New ToolStripMenuItem(Translator.Translate("Manage sets..."))
            AddHandler mnuManageSets.Click, AddressOf ManageTextSetsClick
            mnuManageSets.Font = New Font("Tahoma", 8)
            cmdTexts.DropDownItems.Add(mnuManageSets)
        End Sub

        Private Sub ClearTextsMenu()
            ' Detaches LoadTextSetClick from each item before the collection is emptied. The
            ' separator and the manage item never had that handler, so removing it from them does
            ' nothing.
            For Each tsmiItem As ToolStripItem In cmdTexts.DropDownItems
                RemoveHandler tsmiItem.Click, AddressOf LoadTextSetClick
            Next

            cmdTexts.DropDownItems.Clear()
        End Sub

        Private Sub ManageTextSetsClick(ByVal sender As Object, ByVal e As EventArgs)
            ' ToggleNetconOptionsWindow is called only when no usable options form exists. The
            ' next lines rely on it leaving _netconOptionsForm set to a live form.
            If (Me._netconOptionsForm Is Nothing OrElse Me._netconOptionsForm.IsDisposed) Then

                Me.ToggleNetconOptionsWindow()
            End If
            Me._netconOptionsForm.Show()
            ' The tab is selected after Show, so an already open window also switches to the Texts
            ' tab.
            Me._netconOptionsForm.TabControlMain.SelectedTab = Me._netconOptionsForm.tabTexts
        End Sub

        '***Backgrounds Management

        Protected Overrides Sub ShowBackgroundOptions()
            ' Same lazy open as ManageTextSetsClick, but this one ends on the Backgrounds tab.
            If (Me._netconOptionsForm Is Nothing OrElse Me._netconOptionsForm.IsDisposed) Then

                Me.ToggleNetconOptionsWindow()
            End If
            Me._netconOptionsForm.Show()
            Me._netconOptionsForm.TabControlMain.SelectedTab = Me._netconOptionsForm.tabBackgrounds
        End Sub


        Private Sub LoadTextSetClick(ByVal sender As Object, ByVal e As EventArgs)

            ' The clicked item's caption is the layout name added by RebuildTextsMenu. The texts
            ' of that layout are read into the network's text settings.
            NetconTextsRegistry.NetconTextsManager.ReadLayoutTexts(CType(sender, System.Windows.Forms.ToolStripItem).Text, DataFileTransyt.TransytData.Netcon.Settings.Texts)
            ' The refresh makes the views redraw with the texts just loaded.
            Me.dataFile.RaiseRefresh(True, Me)

        End Sub

        Protected Overrides Sub OnDataObjectSet(ByVal dataObject As Object)
            MyBase.OnDataObjectSet(dataObject)

            ' Runs after the base has taken the new data object, so the menu lists the layouts
            ' available for it.
            Me.RebuildTextsMenu()
        End Sub

        Private Sub EditSignalControllerClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddNewSignalController.Click
            ' ctxSignalController.Tag must hold a ControllerStreamView when the menu is clicked, or
            ' CType throws.
            Dim iSignalController As IModelObject = CType(ctxSignalController.Tag, ControllerStreamView).SignalController.XDataNodeItem
            ' Both signal controller insert handlers pass the same model object to InsertElement.
            ' The Boolean, False here and True in SignalControllerLinkClick, is the only
            ' difference between them.
            InsertElement(iSignalController, False)
        End Sub

        Private Sub DeleteControllerStreamClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeleteSignalController.Click
            ' Takes the controller stream itself rather than the generic model item. It is removed
            ' through the typed RemoveNode overload.
            Dim selectedStream As ControllerStream = CType(ctxSignalController.Tag, ControllerStreamView).SignalController.XDataNodeItemControllerStream

            DataModelUtilities.UtilDataModelModification.RemoveNode(Of ControllerStream)(dataFile, selectedStream, False)

        End Sub

        Private Sub SignalControllerLinkClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddCopySignalController.Click

            Dim iSignalController As IModelObject = CType(ctxSignalController.Tag, ControllerStreamView).SignalController.XDataNodeItem
            InsertElement(iSignalController, True)

        End Sub

        Private Sub EditPriorityElementClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddPriority.Click

            ' Like the signal controller pair, the two priority handlers differ only in the
            ' Boolean passed to InsertElement.
            Dim iPriorityElement As IModelObject = CType(ctxPriorityElement.Tag, PriorityElementView).PriorityElement.XDataNodeItem
            InsertElement(iPriorityElement, False)

        End Sub

        Private Sub PriorityElementLinkClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuAddCopyPriority.Click

            Dim iPriorityElement As IModelObject = CType(ctxPriorityElement.Tag, PriorityElementView).PriorityElement.XDataNodeItem
            InsertElement(iPriorityElement, True)

        End Sub

        Private Sub DeletePriorityElementClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDeletePriority.Click

            Dim iPriorityElement As IModelObject = CType(ctxPriorityElement.Tag, PriorityElementView).PriorityElement.XDataNodeItem
            ' Priority elements are removed through the generic RemoveNode, which takes an
            ' IModelObject.
            DataModelUtilities.UtilDataModelGenericModification.RemoveNode(dataFile, iPriorityElement, False)

        End Sub

        ''' <summary>
        ''' Stores the links and traffic streams entering and leaving the priority junction as a new
        ''' collection, under an ID the user enters; a blank or cancelled ID adds nothing.
        ''' </summary>
        Private Sub PriorityAddToCollectionClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPriorityAddToCollection.Click
            Dim junction As TransytDiagram.JunctionNodeBase = CType(ctxPriorityElement.Tag, PriorityElementView).PriorityElement
            Dim items As New List(Of String)
            ' Links are stored by ID, and traffic streams in the next loop by their DisplayID
            ' text. Both kinds go into one list of strings.
            For Each link As TransytDiagram.DiagramLink In junction.EnteringLinks.Concat(junction.ExitingLinks)
                items.Add(link.ID)
            Next
            For Each stream As TransytDiagram.TrafficstreamDiagramItem In junction.EnteringTrafficstreams.Concat(junction.ExitingTrafficstreams)
                items.Add(stream.xDataNodeItemTrafficstream.DisplayID.ToString())
            Next

            Dim collections As TransytResults.NetworkCollections = DataFileTransyt.TransytData.Network.Collections
            ' Asks for a new ID that is checked against the existing collections' schema.
            Dim modelID As String = Global.Utilities.DataModelUtilities.UtilDataModelId.PromptForNewId(collections, collections.Collections.Schema)
            If String.IsNullOrEmpty(modelID) Then Exit Sub
            ' The event is logged before the collection is created.
            EventLogHelper.LogEvent(DataFileTransyt, String.Format(Translator.Translate("Add Selection To Collection {0}"), modelID), "", EnumEventType.None)
            ' Distinct drops IDs that occur more than once, for example a link that is both
            ' entering and exiting. The list of items is passed as the last argument, with an
            ' empty list for the earlier one.
            RouteCreator.AddRoute(DataFileTransyt, modelID, New List(Of String), Nothing, Nothing, items.Distinct().ToList())
            DataFileTransyt.RaiseRefresh(True, Me)
        End Sub

        Public Overrides Sub ShowToolStrips()
            ' The base strips are shown first, then the two TRANSYT-specific ones.
            MyBase.ShowToolStrips()

            tspTRANSYT1.Show()

            ToolStrip1.Show()
        End Sub

        Public Overrides Sub HideToolStrips()
            ' Mirrors ShowToolStrips so the same strips are hidden.
            MyBase.HideToolStrips()

            tspTRANSYT1.Hide()

            ToolStrip1.Hide()
        End Sub


        Private Sub GoToLinkClick(sender As Object, e As EventArgs) Handles GoToLinkToolStripMenuItem.Click

            Dim answers As String = InputBox(Translator.Translate("Enter link ID:"), Translator.Translate("Go to link"))

            ' An empty answer, which is also what a cancelled box returns, skips the existence
            ' check. The code then goes on to the view lookup below with that empty ID.
            If answers <> "" Then

                If NetconDataTransyt.DataFileTransyt.TransytData.Network.FindLink(answers) Is Nothing Then
                    MsgBox(Translator.Translate("Link does not exist."), MsgBoxStyle.Exclamation)
                    Exit Sub

                End If

            End If

            ' The view lookup uses the same text that was checked in the data model. The Nothing
            ' test below stops the camera move if no view matches.
            Dim linkView As ViewDataNS.ViewObjectLink = NetconDataTransyt.ViewWorldTransyt.FindLink(answers)

            ' Fits the camera to the link's collision box from min to max, with the factor 1.2.
            If Not linkView Is Nothing Then NetconData.Camera.FitToBounds(linkView.CollisionObject.min, linkView.CollisionObject.max, 1.2)

        End Sub


        Private Sub GoToTrafficStreamClick(sender As Object, e As EventArgs) Handles GoToTrafficStreamToolStripMenuItem.Click

            Dim answers As String = InputBox(String.Format(Translator.Translate("Enter Traffic Stream ID:{0}(In the form Arm/TrafficStream)"), vbCrLf),
                                                     Translator.Translate("Go to Traffic Stream"))

            ' Here the whole lookup is inside the test, so an empty answer does nothing.
            If answers <> "" Then

                ' The typed ID is parsed from the text for the data-model check. The view lookup
                ' below still takes the raw string.
                Dim id As ArmTrafficStreamId = New ArmTrafficStreamId(answers)

                If NetconDataTransyt.DataFileTransyt.TransytData.Network.FindTrafficStream(id) Is Nothing Then
                    MsgBox(Translator.Translate("Traffic Stream does not exist."), MsgBoxStyle.Exclamation)
                    Exit Sub

                End If

                Dim streamView As ViewDataNS.ViewObjectTrafficStream = NetconDataTransyt.ViewWorldTransyt.FindTrafficStream(answers)

                If Not streamView Is Nothing Then NetconData.Camera.FitToBounds(streamView.CollisionObject.min, streamView.CollisionObject.max, 1.2)
            End If

        End Sub


        Private Sub GoToCrossingClick(sender As Object, e As EventArgs) Handles GoToCrossingToolStripMenuItem.Click

            Dim answers As String = InputBox(Translator.Translate("Enter pedestrian crossing ID:"), Translator.Translate("Go to crossing"))

            If answers <> "" Then

                ' The data model is searched by PedestrianSideId, while the view world is searched
                ' by the raw text through FindPedestrianGroup.
                If NetconDataTransyt.DataFileTransyt.TransytData.Network.FindPedestrianCrossing(New PedestrianSideId(answers)) Is Nothing Then
                    MsgBox(Translator.Translate("Crossing does not exist."), MsgBoxStyle.Exclamation)
                    Exit Sub

                End If

                Dim crossing As PedestrianCrossingView = NetconDataTransyt.ViewWorldTransyt.FindPedestrianGroup(answers)

                If Not crossing Is Nothing Then NetconData.Camera.FitToBounds(crossing.CollisionObject.min, crossing.CollisionObject.max, 1.2)
            End If

        End Sub


        Private Sub GoToControllerStreamClick(sender As Object, e As EventArgs) Handles GoToControllerStreamToolStripMenuItem.Click

            Dim answers As String = InputBox(Translator.Translate("Enter Controller Stream ID:"), Translator.Translate("Go to Controller Stream"))

            ' As in GoToLinkClick, an empty answer bypasses the check and reaches the view lookup.
            ' The Nothing test is then the only guard.
            If answers <> "" Then

                If DataFileTransyt.TransytData.Network.GetControllerStream(answers) Is Nothing Then
                    MsgBox(Translator.Translate("Controller stream does not exist."), MsgBoxStyle.Exclamation)
                    Exit Sub

                End If

            End If

            Dim ctrlStream As ControllerStreamView = NetconDataTransyt.ViewWorldTransyt.FindControllerStream(answers)

            If Not ctrlStream Is Nothing Then NetconData.Camera.FitToBounds(ctrlStream.CollisionObject.min, ctrlStream.CollisionObject.max, 1.2)

        End Sub


        Private Sub ShowScaleClick(sender As Object, e As EventArgs) Handles GoToScaleRulerToolStripMenuItem.Click

            ' The scale is switched on first so the ruler is drawn once the camera reaches it.
            ' RefreshCheckedStates keeps the menu ticks in step with that setting.
            NetconDataTransyt.GraphicsOptionsTransyt.ScaleSetting.Value = True

            RefreshCheckedStates()

            Dim scaleruler As WorldScale = NetconDataTransyt.DiagramDataTransyt.WorldTransyt.Scale

            Dim vectors As List(Of Vector3D) = New List(Of Vector3D)

            ' Only the two end bends of the ruler are framed, and FitToPoints uses the factor 1.0.
            vectors.Add(scaleruler.ScaleLine.StartBend.Position.Value)
            vectors.Add(scaleruler.ScaleLine.EndBend.Position.Value)

            NetconData.Camera.FitToPoints(vectors, 1.0)

        End Sub


        Private Sub DeleteConnectionClick(sender As Object, e As EventArgs) Handles ctxODConnectionRemove.Click
            ' The context menu's Tag must hold a ConnectionViewBase when this runs, or CType
            ' throws.
            Dim connectionToRemove As ConnectionViewBase = CType(Me.ctxODConnection.Tag, ConnectionViewBase)

            ' The log text names the link or traffic stream the connection is attached to, and the
            ' parent of the connection's diagram object, each in its presentation style.
            Dim sToAppend As String = String.Format(Translator.Translate("Delete Connection from {0} to {1}"),
                                                    DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, connectionToRemove.AttachedLinkOrTrafficStream.XDataNodeItem, True),
                                                    DataModelUtilities.UtilDataModelDisplay.GetSectionPresentationStyle(dataFile, connectionToRemove.DiagramObject.Parent.XDataNodeItem, True))

            EventLogHelper.LogEvent(dataFile, sToAppend, "", EnumEventType.None)
            ' The event is logged before Visit is called on the connection through IItemVisitor,
            ' with Nothing as the argument.
            CType(connectionToRemove, IItemVisitor).Visit(Nothing)
            dataFile.RaiseRefresh(True, Me)

        End Sub

        Private Sub ContextMenuOpening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ctxNode.Opening,
                                                                                        ctxSignalController.Opening,
                                                                                        ctxLinkNode.Opening,
                                                                                        ctxDefaultTransyt.Opening,
                                                                                        ctxArmSegment.Opening,
                                                                                        ctxPedCrossing.Opening

            ' Delete-selection shows only for two or more selected items. With exactly one item it
            ' stays hidden, while the collection items below can still show.
            If (NetconData.SelectionManager.SelectedRenderableItems.Count > 1) Then
                Me.SetDeleteSelectionVisible(True)
            Else
                Me.SetDeleteSelectionVisible(False)
            End If

            ' The collection items are asked for whenever anything is selected.
            ' SetCollectionMenuVisible still hides them outside advanced mode.
            If (NetconData.SelectionManager.SelectedRenderableItems.Count > 0) Then
                Me.SetCollectionMenuVisible(True)
            Else
                Me.SetCollectionMenuVisible(False)
            End If
        End Sub

        Private Sub ClearSelectionClick(sender As Object, e As EventArgs) Handles mnuDeleteSelection.Click
            NetconData.SelectionMode.DeleteSelected()
        End Sub

        Private Sub StoreNewCollectionClick(ByVal sender As Object, ByVal e As EventArgs) Handles mnuStoreNewCollection.Click
            RouteCreator.AddCollection(DataFileTransyt)

        End Sub

        Private Sub SetDeleteSelectionVisible(ByVal visible As Boolean)
            ' The menu item and its separator are always set together so no stray separator is
            ' left.
            mnuDeleteSelection.Visible = visible
            tssDeleteSelection.Visible = visible
        End Sub

        ''' <summary>
        ''' The store items show only in advanced mode and only when asked for.
        ''' mnuAddToExistingCollection is hidden here, but on the visible path its state is left to
        ''' RebuildAddToCollectionMenu.
        ''' </summary>
        Private Sub SetCollectionMenuVisible(ByVal visible As Boolean)
            ' Both conditions are needed for the visible path. Anything else hides all three
            ' collection entries.
            If (NetconDataTransyt.DataFile.Data.Mode.AdvancedMode.Value And visible) Then
                Me.mnuStoreNewCollection.Visible = True
                tssStoreCollection.Visible = True
                ' Rebuilt on each opening so collections added since the last opening are listed.
                Me.RebuildAddToCollectionMenu()
                Return
            End If
            Me.mnuStoreNewCollection.Visible = False
            tssStoreCollection.Visible = False
            Me.mnuAddToExistingCollection.Visible = False
        End Sub

        ''' <summary>
        ''' Turns chains of IDs into the view objects they name, plus the connection objects that
        ''' join each element to the one before it in the same chain. IDs that contain the
        ''' arm/stream separator are treated as traffic streams, and all others as links.
        ''' </summary>
        Private Function CollectSelectedConnectedItems(ByVal chains As List(Of List(Of String))) As ICollection(Of DiagramElement)
            Dim items As List(Of DiagramElement) = New List(Of DiagramElement)()
            Dim viewObject As DiagramElement
            For Each chain As List(Of String) In chains
                ' Cleared at the start of every chain, so the first element of a chain adds only
                ' itself and no connection.
                viewObject = Nothing
                For Each current As String In chain

                    If ArmTrafficStreamId.HasSeparator(current) Then

                        Dim streamView As ViewDataNS.ViewObjectTrafficStream = NetconDataTransyt.ViewWorldTransyt.FindTrafficStream(current)

                        ' Contains keeps each view object once, even when several chains pass
                        ' through it.
                        If Not items.Contains(streamView) Then
                            items.Add(streamView)
                        End If

                        ' For a chain such as link L1 then stream S, S's upstream connections are
                        ' scanned for one whose link is L1. That connection is added alongside L1
                        ' and S.
                        If viewObject IsNot Nothing Then
                            'if not start link:
                            For Each connectedStream As ViewDataNS.ViewObjectConnectedStream In streamView.Upstreams.Values

                                ' A connection matches when the previous element is either its
                                ' upstream traffic stream or its link, so a stream can follow
                                ' either kind of element.
                                If viewObject.Equals(connectedStream.UpstreamTrafficStream) AndAlso Not items.Contains(connectedStream) Then
                                    items.Add(connectedStream)
                                End If

                                If viewObject.Equals(connectedStream.Link) AndAlso Not items.Contains(connectedStream) Then
                                    items.Add(connectedStream)
                                End If
                            Next

                        End If

                        ' The current element becomes the previous one for the next ID in the
                        ' chain.
                        viewObject = streamView
                    Else

                        Dim linkView As ViewDataNS.ViewObjectLink = NetconDataTransyt.ViewWorldTransyt.FindLink(current)

                        If Not items.Contains(linkView) Then
                            items.Add(linkView)
                        End If

                        If viewObject IsNot Nothing Then
                            'if not start link:
                            For Each connectedLink As ViewDataNS.ViewObjectConnectedLink In linkView.UpstreamLinks

                                If viewObject.Equals(connectedLink.UpstreamTrafficStream) AndAlso Not items.Contains(connectedLink) Then
                                    items.Add(connectedLink)
                                End If

                                If viewObject.Equals(connectedLink.Link) AndAlso Not items.Contains(connectedLink) Then
                                    items.Add(connectedLink)
                                End If
                            Next

                        End If

                        viewObject = linkView
                    End If
                Next

            Next

            ' Items come back in the order they were first met, with no duplicates.
            Return items
        End Function

        Private Sub frmNetcon_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            ' A view marked as the default opens in place of the fitted one; windows never shown
            ' (report pictures, template thumbnails) keep the fitted view.
            ViewManager.LoadDefaultView(NetconDataTransyt.Camera)
        End Sub

        Private Sub ShowHelpClick(sender As Object, e As EventArgs) Handles DMousekeyboardControlsToolStripMenuItem.Click

            ' A new help window is created on every click. It is shown owned by this form and
            ' centred on it.
            Dim newHelp As New TRANSYTNetcon.Netcon.frmBelvozo_TRANSYT_3D_help()
            newHelp.StartPosition = FormStartPosition.CenterParent
            newHelp.Show(Me)

        End Sub

        ''' <summary>
        ''' Opens the list of stored views, owned by the main form like the flythroughs window.
        ''' </summary>
        Private Sub ManageViewsClick(sender As Object, e As EventArgs) Handles mnuManageViews.Click
            ' Unlike the flythroughs window, a new view manager form is created on every click.
            Dim viewManagerForm As New App.Controls.frmNetConViewManager(dataFile)
            viewManagerForm.SetViewsManager(ViewManager)
            ' Cleared so the form opens as a top-level window owned by the main form, not inside
            ' the MDI area.
            viewManagerForm.MdiParent = Nothing
            viewManagerForm.StartPosition = FormStartPosition.CenterParent
            viewManagerForm.Show(AppManagers.MainForm)
        End Sub

        Private Sub ShowFlythroughsClick(sender As Object, e As EventArgs) Handles mnuFlythroughs.Click

            ' The flythroughs window is created only when none exists or the last one was
            ' disposed. Otherwise the open one is reused.
            If (_netconFlythroughsForm Is Nothing OrElse _netconFlythroughsForm.IsDisposed) Then

                _netconFlythroughsForm = New FlowOverlay.frmNetconFlythroughs(dataFile, NetconDataTransyt.Camera)
                _netconFlythroughsForm.StartPosition = FormStartPosition.CenterParent
                _netconFlythroughsForm.MdiParent = Nothing
                _netconFlythroughsForm.Owner = AppManagers.MainForm

                _netconFlythroughsForm.Show(AppManagers.MainForm)
            End If

            ' Runs in both cases, so a second click brings the existing window forward.
            _netconFlythroughsForm.Focus()

        End Sub

        Private Sub ToggleAlwaysSyncClick(sender As Object, e As EventArgs) Handles cmdFollowDataOutline.Click

            ' Flips the camera setting. RefreshCheckedStates then updates the button's checked
            ' state to match.
            NetconDataTransyt.Camera.AlwaysSyncWithSelectedDataItem = Not NetconDataTransyt.Camera.AlwaysSyncWithSelectedDataItem
            Me.RefreshCheckedStates()

        End Sub

        Public Sub UpdateTrafficStreamControlMenu(trafficStream As TrafficStream)

            Dim hasRestrictedFlowTs As Boolean = trafficStream.HasRestrictedFlow.Value
            Dim isGiveWayTs As Boolean = trafficStream.IsGiveWay.Value
            Dim isSignalisedTs As Boolean = trafficStream.IsSignalControlled.Value

            ' Controlling phases can be chosen only for a signal-controlled stream.
            mnuTrafficStreamControllingPhases.Enabled = trafficStream.IsSignalControlled.Value

            ' Every menu item is unticked first, skipping separators, so at most one item ends up
            ' ticked.
            For Each item In From i In mnuTrafficStreamControlType.DropDownItems.Cast(Of Object)() Where TypeOf (i) Is ToolStripMenuItem
                DirectCast(item, ToolStripMenuItem).Checked = False
            Next

            ' The three flags pick one item, the same combinations TrafficStreamControlTypeChanged
            ' writes. Example: restricted, give-way and not signalised ticks Giveway-Bottleneck.
            If hasRestrictedFlowTs Then

                If isGiveWayTs Then

                    If isSignalisedTs Then
                        mnuTrafficStreamSignalisedGiveway.Checked = True
                    Else
                        mnuTrafficStreamGivewayBottleneck.Checked = True
                    End If

                Else

                    If isSignalisedTs Then
                        mnuTrafficStreamSignalised.Checked = True
                    Else
                        mnuTrafficStreamBottleneck.Checked = True
                    End If

                End If
            Else

                If isGiveWayTs Then

                    ' Without restricted flow, a signalised stream matches no item, so nothing
                    ' stays ticked.
                    If Not isSignalisedTs Then
                        mnuTrafficStreamGiveway.Checked = True
                    End If

                Else

                    If Not isSignalisedTs Then
                        mnuTrafficStreamUnrestricted.Checked = True
                    End If

                End If

            End If

        End Sub

        Public Sub UpdateLinkControlMenu(link As Link)

            Dim hasRestrictedFlowLink As Boolean = link.HasRestrictedFlow.Value
            Dim isGiveWayLink As Boolean = link.IsGiveWay.Value
            Dim isSignalisedLink As Boolean = link.IsSignalControlled.Value

            ' Same rules as UpdateTrafficStreamControlMenu, applied to a link and the link menu.
            mnuLinkControllingPhases.Enabled = link.IsSignalControlled.Value

            For Each item In From i In mnuLinkControlType.DropDownItems.Cast(Of Object)() Where TypeOf (i) Is ToolStripMenuItem
                DirectCast(item, ToolStripMenuItem).Checked = False
            Next

            ' Restricted flow with neither flag set ticks Bottleneck. With none of the three set,
            ' Unrestricted is ticked.
            If hasRestrictedFlowLink Then

                If isGiveWayLink Then


                    If isSignalisedLink Then
                        mnuLinkSignalisedGiveway.Checked = True
                    Else
                        mnuLinkGivewayBottleneck.Checked = True
                    End If


                Else

                    If isSignalisedLink Then
                        mnuLinkSignalised.Checked = True
                    Else
                        mnuLinkBottleneck.Checked = True
                    End If
                End If
            Else

                ' As for streams, a link that is signalised but not restricted leaves every item
                ' unticked.
                If isGiveWayLink Then

                    If Not isSignalisedLink Then
                        mnuLinkGiveway.Checked = True
                    End If

                Else

                    If Not isSignalisedLink Then
                        mnuLinkUnrestricted.Checked = True
                    End If

                End If
            End If


        End Sub

        ''' <summary>
        ''' Every branch assigns all three flags, so no value from the previous control type is
        ''' kept. The event is logged with the link's UniqueID before the flags change. A sender
        ''' matching none of the items still logs and calls RaiseRefresh.
        ''' </summary>
        Private Sub ControlTypeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuLinkSignalised.Click, mnuLinkSignalisedGiveway.Click, mnuLinkGivewayBottleneck.Click, mnuLinkGiveway.Click, mnuLinkBottleneck.Click, mnuLinkUnrestricted.Click

            ' The link comes from the link segment context menu's Tag. The same link is changed by
            ' every branch below.
            Dim vWLink As ViewDataNS.ViewObjectLink = ViewDataNS.ViewObjectLink.GetViewObjectLink(Me.ctxLinkSegment.Tag)
            EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Control type changed"), vWLink.link.xDataNodeItemLink.UniqueID.Value, EnumEventType.None)

            If sender Is mnuLinkSignalised Then

                vWLink.link.xDataNodeItemLink.IsSignalControlled.Value = True
                vWLink.link.xDataNodeItemLink.HasRestrictedFlow.Value = True
                vWLink.link.xDataNodeItemLink.IsGiveWay.Value = False
            ElseIf sender Is mnuLinkSignalisedGiveway Then

                vWLink.link.xDataNodeItemLink.IsSignalControlled.Value = True
                vWLink.link.xDataNodeItemLink.HasRestrictedFlow.Value = True

                vWLink.link.xDataNodeItemLink.IsGiveWay.Value = True
            ElseIf sender Is mnuLinkGivewayBottleneck Then

                vWLink.link.xDataNodeItemLink.IsSignalControlled.Value = False
                vWLink.link.xDataNodeItemLink.HasRestrictedFlow.Value = True

                vWLink.link.xDataNodeItemLink.IsGiveWay.Value = True
            ElseIf sender Is mnuLinkGiveway Then

                vWLink.link.xDataNodeItemLink.IsSignalControlled.Value = False
                vWLink.link.xDataNodeItemLink.HasRestrictedFlow.Value = False
                vWLink.link.xDataNodeItemLink.IsGiveWay.Value = True
            ElseIf sender Is mnuLinkBottleneck Then

                vWLink.link.xDataNodeItemLink.IsSignalControlled.Value = False
                vWLink.link.xDataNodeItemLink.HasRestrictedFlow.Value = True
                vWLink.link.xDataNodeItemLink.IsGiveWay.Value = False
            ElseIf sender Is mnuLinkUnrestricted Then

                vWLink.link.xDataNodeItemLink.IsSignalControlled.Value = False
                vWLink.link.xDataNodeItemLink.HasRestrictedFlow.Value = False
                vWLink.link.xDataNodeItemLink.IsGiveWay.Value = False
            End If

            ' Refresh is raised once, after all three flags have been written.
            Me.dataFile.RaiseRefresh(False, Me)

        End Sub

        ''' <summary>
        ''' The traffic stream menu's control types, written as ControlTypeChanged writes a link's, so
        ''' UpdateTrafficStreamControlMenu ticks the item chosen.
        ''' </summary>
        Private Sub TrafficStreamControlTypeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTrafficStreamSignalised.Click, mnuTrafficStreamSignalisedGiveway.Click, mnuTrafficStreamGivewayBottleneck.Click, mnuTrafficStreamGiveway.Click, mnuTrafficStreamBottleneck.Click, mnuTrafficStreamUnrestricted.Click

            ' The stream comes from the arm segment context menu's Tag. Unlike the link handler,
            ' the log entry uses the stream's DisplayID.
            Dim stream As TrafficStream = ViewDataNS.ViewObjectTrafficStream.FindFromObject(Me.ctxArmSegment.Tag).Trafficstream.xDataNodeItemTrafficstream
            EventLogHelper.LogEvent(NetconData.DataFile, Translator.Translate("Control type changed"), stream.DisplayID.ToString(), EnumEventType.None)

            If sender Is mnuTrafficStreamSignalised Then
                stream.IsSignalControlled.Value = True
                stream.HasRestrictedFlow.Value = True
                stream.IsGiveWay.Value = False
            ElseIf sender Is mnuTrafficStreamSignalisedGiveway Then
                stream.IsSignalControlled.Value = True
                stream.HasRestrictedFlow.Value = True
                stream.IsGiveWay.Value = True
            ElseIf sender Is mnuTrafficStreamGivewayBottleneck Then
                stream.IsSignalControlled.Value = False
                stream.HasRestrictedFlow.Value = True
                stream.IsGiveWay.Value = True
            ElseIf sender Is mnuTrafficStreamGiveway Then
                stream.IsSignalControlled.Value = False
                stream.HasRestrictedFlow.Value = False
                stream.IsGiveWay.Value = True
            ElseIf sender Is mnuTrafficStreamBottleneck Then
                stream.IsSignalControlled.Value = False
                stream.HasRestrictedFlow.Value = True
                stream.IsGiveWay.Value = False
            ElseIf sender Is mnuTrafficStreamUnrestricted Then
                stream.IsSignalControlled.Value = False
                stream.HasRestrictedFlow.Value = False
                stream.IsGiveWay.Value = False
            End If

            ' Raised once after the three flags, as in ControlTypeChanged.
            Me.dataFile.RaiseRefresh(False, Me)

        End Sub

        Private Sub RefreshMainFormClick(sender As Object, e As EventArgs) Handles cmdAnimation.Click
            ' The animation button calls the main form's file-opened routine.
            AppManagers.MainForm.OnFileOpened()
        End Sub

        ''' <summary>
        ''' Fills "Add to existing collection" with one item per stored collection, captioned with
        ''' the collection's ID (the name ApplyCollectionClick looks it up by). The menu shows
        ''' only when the file holds at least one collection.
        ''' </summary>
        Private Sub RebuildAddToCollectionMenu()
            ' Handlers are detached before the items are cleared, so the dropped items no longer
            ' hold ApplyCollectionClick.
            For Each item As ToolStripItem In Me.mnuAddToExistingCollection.DropDownItems
                RemoveHandler item.Click, AddressOf ApplyCollectionClick
            Next
            Me.mnuAddToExistingCollection.DropDownItems.Clear()
            Dim collections As TransytResults.NetworkCollections = DataFileTransyt.TransytData.Network.Collections
            For Each collection As TRANSYTDataModel.TRANSYTData.Collection In collections.Collections
                Dim item As New ToolStripMenuItem(collection.UniqueID.Value)
                AddHandler item.Click, AddressOf ApplyCollectionClick
                Me.mnuAddToExistingCollection.DropDownItems.Add(item)
            Next
            ' With no collections the submenu is hidden instead of opening empty.
            Me.mnuAddToExistingCollection.Visible = Me.mnuAddToExistingCollection.DropDownItems.Count > 0
        End Sub

        Private Sub ApplyCollectionClick(ByVal sender As Object, ByVal e As EventArgs)

            ' The caption set in RebuildAddToCollectionMenu is the collection's UniqueID. It is
            ' passed on to name the collection that the current selection is added to.
            Dim tsMenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
            RouteCreator.AddSelectionToCollection(DataFileTransyt, tsMenuItem.Text)

        End Sub

    End Class

End Namespace
