' Imports a network and its fixed-time signals from a running Aimsun session into a TRANSYT data
' file, and sends edited timings back. Connect and ReconnectAimsun both lead into
' AimsunImportAllFiles. It opens the link, lets the user pick a control plan, experiment and
' controllers, and resets network and display options. It then imports the road overlay and then
' the signals. The overlay step stores the centre of the road extent in ms_vector, and the signal
' step subtracts that centre from signal head positions, so the overlay must come first. On
' reconnect, existing controller streams and phases are matched by ID so their other settings
' survive. ExportSignals builds a signal plan from the data and sends it through the connector
' kept on the data file.
Imports Aimsun.Session
Imports App.Common
Imports App.Serialization
Imports AppGlobals
Imports BendContracts
Imports Framework.GenericClasses.Geometry
Imports Localisation
Imports RouteDrawing
Imports SignalControl
Imports SignalModel
Imports TRANSYT
Imports TRANSYTDataModel
Imports GARMEVEL
Imports TransytDiagram
Imports TransytResults
Imports Utilities

Namespace Aimsun
Friend Class AimsunImporter

    ''' <summary>
    ''' Shared centre offset for all drawn coordinates. AimsunImportOverlay sets it and
    ''' AimsunImportSignals reads it. Being shared, it keeps the value from the most recent import
    ''' across data files.
    ''' </summary>
    Private Shared ms_vector As New Vector3D(0, 0, 0)

    ''' <summary>
    ''' Fresh import: the empty dictionary means every controller stream is created new, and signal
    ''' timings are always imported. A user cancel or any import failure reaches the caller as an
    ''' exception instead of a return value.
    ''' </summary>
    Public Shared Function Connect() As DataFileNS.DataFileTransyt
        Dim dataFileTransyt = New DataFileNS.DataFileTransyt(False)
        AppState.StatusManager.ShowStatus(Translator.Translate("Connecting to Aimsun..."), True)

        Dim dctOldControllerStreams As Dictionary(Of String, TRANSYTData.ControllerStream) = New Dictionary(Of String, TRANSYTData.ControllerStream)
        Dim bImportSignals As Boolean = True

        AimsunImportAllFiles(dataFileTransyt, dctOldControllerStreams, bImportSignals)

        dataFileTransyt.RaiseRefresh(True, Nothing)

        Return dataFileTransyt
    End Function

    ''' <summary>
    ''' Import All Files from Aimsun. Also used for reconnecting a datafile to an Aimsun file
    ''' </summary>
    Private Shared Sub AimsunImportAllFiles(ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal dctOldControllerStreams As Dictionary(Of String, TRANSYTData.ControllerStream), ByVal bImportSignals As Boolean)

        ' Cancelling here throws before any connection is made. The connection is used by both
        ' Connect and ReconnectAimsun when no live link exists.
        If MessageBox.Show(String.Format(Translator.Translate("Connecting to Aimsun will place TRANSYT in control of the file. If you wish to backup the Aimsun file it is best to do so before importing as signals will be updated by TRANSYT. {0}{1}If you wish to save the Aimsun file after optimising or editing signals, you must save the file from Aimsun."), vbCrLf, vbCrLf, vbCrLf, vbCrLf), Translator.Translate("TRANSYT-Aimsun"), MessageBoxButtons.OKCancel, MessageBoxIcon.Asterisk) = DialogResult.Cancel Then
            Throw New Exception(Translator.Translate("Aimsun Connect Aborted."))
        End If

        ' A new connector is created on each call. The inner overload stores it on the data file
        ' only after the signals import succeeds.
        Dim aimsunConnector = New AimsunController()

        Try
            ' Connects to the local machine on the port from global settings.
            aimsunConnector.ConnectToAimsun("127.0.0.1", GlobalSettings.settings.Port_number.ToString)
            AimsunImportAllFiles(dataFileTransyt, aimsunConnector, dctOldControllerStreams, bImportSignals)

            aimsunConnector.RunVisualised(dataFileTransyt.TransytData)
        Catch ex As Exception
            ' Any failure after connecting, including a cancelled selection dialog, closes the
            ' connection before the exception is passed on.
            aimsunConnector.Disconnect()
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Does the import over an already open connection. ReconnectAimsun calls this directly when
    ''' the stored connector's link is still active.
    ''' </summary>
    Private Shared Sub AimsunImportAllFiles(ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal aimsunConnector As AimsunController, ByVal dctOldControllerStreams As Dictionary(Of String, TRANSYTData.ControllerStream), ByVal bImportSignals As Boolean)

        AppState.StatusManager.ShowStatus(Translator.Translate("Connecting to Aimsun..."), True)

        Dim aimsunHandShake As TRANSYT_Aimsun_Handshake = aimsunConnector.RequestHandshake()

        ' Both a fixed-time control plan and an experiment must exist before the selection dialog
        ' is shown.
        If (aimsunHandShake.controlplans.Count = 0) Then
            Throw New Exception(Translator.Translate("There are no fixed time control plans to optimise"))
        End If

        If (aimsunHandShake.experiments.Count = 0) Then
            Throw New Exception(Translator.Translate("There are no experiments to optimise"))
        End If

        Dim experimentSelector As AimsunExperimentSelect = New AimsunExperimentSelect(aimsunHandShake, aimsunConnector.GetAllControlPlanSignals())

        If (experimentSelector.ShowDialog() <> DialogResult.OK) Then
            Throw New Exception(Translator.Translate("Import Aimsun File Aborted."))
        End If

        ' The dialog's choices are copied onto the connector, so it holds the chosen plan,
        ' experiment and controllers when GetSelectedSignals is called later. The dialog is then
        ' disposed.
        aimsunConnector.Transyt_Aimsun_ControlPlan = experimentSelector.ControlPlan
        aimsunConnector.Transyt_Aimsun_Experiment = experimentSelector.Experiment
        aimsunConnector._useSignalGroupNames = experimentSelector.UseSignalGroupNames
        aimsunConnector._selectedNodeIds = experimentSelector.SelectedControllers
        experimentSelector.Dispose()
        experimentSelector = Nothing

        ' Links and streams are rebuilt from Aimsun. On reconnect the old streams were collected
        ' into the dictionary beforehand so they can be matched by ID.
        ' The streams are taken out without being disposed (Clear disposes), so that a reconnect
        ' can put the old ones back.
        For Each crs In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams.ToList()
            DirectCast(dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams, Global.Core.UniqueIdCollection(Of TRANSYTData.ControllerStream)).Remove(crs)
        Next
        dataFileTransyt.TransytData.Network.Links.Links.Clear()

        ' Optimisation and flow redistribution are switched off, and the traffic model is set to
        ' AIMSUN, for the imported network.
        dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value = False
        dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.AutoRedistribute.Value = False
        dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.TrafficModel.Value = TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.AIMSUN

        'set to one time segment only to avoid problems with timing unconnected links
        dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NumberOfTimeSegments.Value = 1

        Dim netcon As NetconRoot = dataFileTransyt.TransytData.Netcon

        ' Link text labels, queue displays, CTM cell boxes, flow arrows and sources are all
        ' hidden, and signal cones are shown on nodes.
        Dim linkText As LinkTextSettings = netcon.Settings.Texts.LinkText

        linkText.LinkTextAShow.Value = False
        linkText.LinkTextBShow.Value = False
        linkText.LinkTextCShow.Value = False
        linkText.LinkTextDShow.Value = False
        linkText.LinkTextEShow.Value = False

        Dim nodes As NodeItem = netcon.Settings.Nodes
        nodes.NodeSize.Value = 14
        nodes.NodeSignalsCone.Value = True
        nodes.NodeTrafficCone.Value = False
        netcon.Settings.OverlayBoxes.OverlayBox.Value = OverlayBoxOption.OverlayBoxType.None

        Dim links As LinkSettings = netcon.Settings.Links

        links.LinkStoplineTextShow.Value = False
        links.LinkLengths.Value = False

        links.LinkMMQ2D.Value = False
        links.LinkMMQ3D.Value = False

        links.LinkUniformQ2D.Value = False
        links.LinkUniformQ3D.Value = False

        links.LinkCTMCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
        links.LinkCTMCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None

        links.LinkCTMFlowArrows.Value = False
        links.LinkCTMSources.Value = False

        dataFileTransyt.TransytData.Options.Sorting.IgnorePrefixesWhenSorting.Value = True
        AppState.StatusManager.ShowStatus(Translator.Translate("Importing Aimsun Network..."), True)

        AppState.StatusManager.ShowStatus(Translator.Translate("Importing Network Background Image..."), True)
        ' Order matters: the overlay sets ms_vector, which AimsunImportSignals uses to place
        ' links.
        AimsunImportOverlay(aimsunConnector, dataFileTransyt)
        AppState.StatusManager.ShowStatus(Translator.Translate("Importing Network Signals Data..."), True)
        AimsunImportSignals(aimsunConnector, dataFileTransyt, dctOldControllerStreams, bImportSignals)
        ' Kept on the data file so ImportSignals and ReconnectAimsun can reuse this connection.
        dataFileTransyt.AimsunConnector = aimsunConnector

        dataFileTransyt.RaiseRefresh(True, Nothing)

        AppState.StatusManager.ShowStatus(Translator.Translate("Importing Aimsun Network..."), True)

        ' The optimisation order is set to the controller stream IDs in their collection order
        ' after import.
        Dim list_of_crs_ids As New List(Of String)
        For Each controller In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            list_of_crs_ids.Add(controller.UniqueID.Value)
        Next

        dataFileTransyt.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = list_of_crs_ids
        ' Done after links exist, because wheel positions are averaged from the signal-controlled
        ' links' end points.
        AutoRepositionAimsunWheels(dataFileTransyt)

        ' Start and end displacements are zeroed both network-wide and on every phase of every
        ' stream.
        dataFileTransyt.TransytData.Network.NetworkOptions.SignalsOptions.StartDisplacement.Value = 0
        dataFileTransyt.TransytData.Network.NetworkOptions.SignalsOptions.EndDisplacement.Value = 0

        For Each crs In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            For Each sp In crs.Phases.Phases
                sp.RelativeStartDisplacement.Value = 0
                sp.RelativeEndDisplacement.Value = 0
            Next
        Next

        aimsunConnector.RunVisualised(dataFileTransyt.TransytData)
        dataFileTransyt.Data.Mode.AdvancedMode.Value = True
    End Sub

    ''' <summary>
    ''' Reuses the stored connector when its link is still active. Otherwise it goes through the
    ''' full connect path, including the warning dialog. Signal timings are imported only if the
    ''' user answers Yes, apart from the per-node override for new signal groups.
    ''' </summary>
    Public Shared Sub ReconnectAimsun(ByVal dataFileTransyt As DataFileNS.DataFileTransyt)

        Dim aimsunConnector As AimsunController = Nothing
        Dim bImportSignals As Boolean = False
        AppState.StatusManager.ShowStatus(Translator.Translate("Reconnecting to Aimsun File..."), True)

        If Not (dataFileTransyt.AimsunConnector Is Nothing) Then
            aimsunConnector = dataFileTransyt.AimsunConnector
        End If

        If MsgBox(Translator.Translate("Network structure will be imported from Aimsun. Would you also like to import signal timings?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Translator.Translate("Import Signal Timings")) = MsgBoxResult.Yes Then
            bImportSignals = True
        End If

        ' Collected before the import removes the streams, so AimsunImportSignals can put matching
        ' ones back by ID. Add would throw if two streams shared an ID.
        Dim dctOldControllerStreams As New Dictionary(Of String, TRANSYTData.ControllerStream)
        For Each crs In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
            dctOldControllerStreams.Add(crs.UniqueID.Value, crs)
        Next

        If Not (aimsunConnector Is Nothing) AndAlso (aimsunConnector.IsLinkActive()) Then
            AimsunImportAllFiles(dataFileTransyt, aimsunConnector, dctOldControllerStreams, bImportSignals)
        Else
            AimsunImportAllFiles(dataFileTransyt, dctOldControllerStreams, bImportSignals)
        End If

        dataFileTransyt.RaiseRefresh(True, Nothing)

    End Sub

    ''' <summary>
    ''' Finds the bounding box of every road point, stores its centre in ms_vector, and redraws each
    ''' road as a strip centred on that point. For example, points (100,50) and (300,250) give a
    ''' centre of (200,150), so (100,50) is drawn at (-100,-100).
    ''' </summary>
    Private Shared Sub AimsunImportOverlay(ByVal aimsunConnector As AimsunController, ByVal dataFileTransyt As DataFileNS.DataFileTransyt)
        Dim transyt_aimsun_overlay As TRANSYT_Aimsun_Overlay = aimsunConnector.RequestOverlay()
        Dim overlayOrigin As New Vector3D(Integer.MaxValue, Integer.MaxValue, 0)
        Dim overlayOppositeCorner As New Vector3D(-Integer.MaxValue, -Integer.MaxValue, 0)

        For Each road As TRANSYT_Aimsun_Road In transyt_aimsun_overlay.roads
            For Each vector As TRANSYT_Aimsun_Vector In road.points
                overlayOrigin = New Vector3D(Math.Min(vector.x, overlayOrigin.x), Math.Min(vector.y, overlayOrigin.y), 0)
                overlayOppositeCorner = New Vector3D(Math.Max(vector.x, overlayOppositeCorner.x), Math.Max(vector.y, overlayOppositeCorner.y), 0)
            Next
        Next

        ms_vector = overlayOrigin + (overlayOppositeCorner - overlayOrigin) / 2

        ' Existing shapes are removed so a reconnect does not draw roads twice.
        dataFileTransyt.DiagramData.ShapesManager.Clear()

        For Each road As TRANSYT_Aimsun_Road In transyt_aimsun_overlay.roads
            Dim linePoints As List(Of Vector3D) = New List(Of Vector3D)

            For Each vector As TRANSYT_Aimsun_Vector In road.points
                linePoints.Add(New Vector3D(vector.x - ms_vector.x, vector.y - ms_vector.y, 0))
            Next

            ' Each road becomes one strip with its own width and its shifted points.
            Dim l As New RouteStrip(road.width, linePoints)
            dataFileTransyt.DiagramData.ShapesManager.AddStrip(l)
        Next

    End Sub

    ''' <summary>
    ''' Places each controller node at the average end point of its signal-controlled links, with
    ''' its timing wheel 10 units to the right. For example, links ending at (0,0) and (20,10) put
    ''' the node at (10,5) and the wheel at (20,5).
    ''' </summary>
    Private Shared Sub AutoRepositionAimsunWheels(ByVal dataFileTransyt As DataFileNS.DataFileTransyt)

        For Each crs As SignalControllerNode In dataFileTransyt.DiagramDataTransyt.WorldTransyt.ControllerStreams
            Dim position As New Vector3D(0.0, 0.0, 0.0)

            For Each conlink As DiagramLink In crs.SignalControlledLinks
                position = position + conlink.line.EndBend.Position.Value
            Next

            position = position / crs.SignalControlledLinks.Count
            crs.Position.RawValue = position
            crs.TimingWheel.position.RawValue = position + New Vector3D(10, 0, 0)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds controller streams, phases and links from the selected Aimsun signals. Streams and
    ''' phases whose IDs match earlier ones are reused rather than created.
    ''' </summary>
    Private Shared Sub AimsunImportSignals(ByVal aimsunConnector As AimsunController, ByVal dataFileTransyt As DataFileNS.DataFileTransyt, ByVal dctOldControlStreams As Dictionary(Of String, TRANSYTData.ControllerStream), ByVal bImportSignals As Boolean)

        'we currently only allow short uniqueids in aimsun so this should do
        Dim maxIDLength As Integer = 10

        Dim controllerStreamManager As ControllerStreamContainer = dataFileTransyt.TransytData.Network.ControllerStreams
        Dim linkManager As LinkCollection = dataFileTransyt.TransytData.Network.Links
        linkManager.Links.Clear()

        Dim linkCount As Integer = 0
        Dim bImportedCycleTime = False

        ' The network cycle time comes from the first signals set only. A later set with a
        ' different cycle time gives its streams a manual cycle time. For example, sets of 90 and
        ' 120 leave the network at 90 and the second set's streams at a manual 120.
        For Each transyt_aimsun_signals As TRANSYT_Aimsun_Signals In aimsunConnector.GetSelectedSignals()

            If Not (bImportedCycleTime) Then
                dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value = transyt_aimsun_signals.cycletime
                bImportedCycleTime = True
            End If

            For Each transyt_aimsun_node As TRANSYT_Aimsun_Node In transyt_aimsun_signals.nodes
                ' The node's integer ID, written as a string, becomes the controller stream ID.
                ' Links below refer to the stream in the same form.
                Dim controllerID As String = XmlHelpers.UtilXmlIO.WriteInteger(transyt_aimsun_node.id)

                If (controllerID.Length > maxIDLength) Then
                    Throw New Exception(String.Format(Translator.Translate("Controller Stream ID {0} is longer than maximum length of {1} characters."), controllerID, maxIDLength))
                End If

                Dim controllerStream As TRANSYTData.ControllerStream = Nothing

                ' An old stream keeps its settings. A new one gets the set's cycle time and starts
                ' with no phases.
                If dctOldControlStreams.ContainsKey(controllerID) Then
                    controllerStream = dctOldControlStreams(controllerID)
                Else
                    controllerStream = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTData.ControllerStream)(controllerStreamManager)
                    controllerStream.CycleTime.Value = transyt_aimsun_signals.cycletime
                    controllerStream.Phases.Phases.Clear()
                End If

                ' Puts the stream, old or new, back into the network's collection.
                DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTData.ControllerStream)(dataFileTransyt, controllerStream, True, False, False, True)

                controllerStream.UniqueID.Value = controllerID
                controllerStream.Name.Value = transyt_aimsun_node.name

                If transyt_aimsun_signals.cycletime <> dataFileTransyt.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value Then
                    controllerStream.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.Manual
                    controllerStream.CycleTime.Value = transyt_aimsun_signals.cycletime
                End If

                ' The user's choice, unless this node has a new signal group (see below).
                Dim bImportNodeSignals As Boolean = bImportSignals
                ' Existing phases are indexed by ID before they are removed, so matching signal
                ' groups can reuse them.
                Dim dctPhases As New Dictionary(Of String, TRANSYTData.SignalPhase)

                For Each sp In controllerStream.Phases.Phases
                    dctPhases.Add(sp.UniqueID.Value, sp)
                Next
                ' Existing phases are indexed by ID and then removed. Only groups still present in
                ' Aimsun are put back, and matching ones keep their other settings (so they are
                ' taken out without being disposed).
                For Each sp In controllerStream.Phases.Phases.ToList()
                    DirectCast(controllerStream.Phases.Phases, Global.Core.UniqueIdCollection(Of TRANSYTData.SignalPhase)).Remove(sp)
                Next

                For Each transyt_aimsun_signal_group As TRANSYT_Aimsun_SignalGroup In transyt_aimsun_node.signal_groups
                    Dim spID As String = transyt_aimsun_signal_group.id

                    If (spID.Length > maxIDLength) Then
                        Throw New Exception(String.Format(Translator.Translate("Generated Phase ID {0} is longer than maximum length of {1} characters."), spID, maxIDLength))
                    End If

                    Dim signalPhase As TRANSYTData.SignalPhase = Nothing
                    ' A reused phase keeps its settings. Only its ID and name are overwritten
                    ' below.
                    If dctPhases.ContainsKey(spID) Then
                        signalPhase = dctPhases(spID)
                    Else
                        signalPhase = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTData.SignalPhase)(controllerStream.Phases)
                        ' A signal group with no matching phase forces timing import for this node
                        ' even when the user declined it. Later nodes keep the user's choice.
                        bImportNodeSignals = True
                    End If

                    DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTData.SignalPhase)(dataFileTransyt, signalPhase, True, False, False, True)

                    signalPhase.UniqueID.Value = spID
                    signalPhase.Name.Value = transyt_aimsun_signal_group.name
                Next

                ' The timing import runs through a signal controller model. The first stage
                ' sequence is applied, then each group's minimum green is set to 1 and its green
                ' periods are replaced with Aimsun's start and end times. Each group has a phase
                ' by this point, so the lookup by ID finds one.
                If bImportNodeSignals Then
                    Dim sgcpc As New SignalControllerModel(dataFileTransyt, controllerStream)
                    sgcpc.ApplyFirstStageSequence()

                    For Each transyt_aimsun_signal_group As TRANSYT_Aimsun_SignalGroup In transyt_aimsun_node.signal_groups
                        Dim spID As String = transyt_aimsun_signal_group.id
                        Dim phaseController As PlanPhase = sgcpc.Phases(spID)
                        phaseController.XPhase.MinimumGreen.Value = 1
                        phaseController.GreenPeriods.Clear()

                        For Each greenPeriod As TRANSYT_Aimsun_GreenPeriod In transyt_aimsun_signal_group.green_periods
                            phaseController.GreenPeriods.Add(New SignalModel.PhaseGreenPeriod(sgcpc, phaseController.Id, greenPeriod.str, greenPeriod.[end], True))
                        Next
                    Next

                    ' Banned stage changes are refreshed from the new greens. Edits made on the
                    ' model reach the data only through SaveToModel.
                    sgcpc.RefreshBannedStageChanges()
                    sgcpc.SaveToModel()
                End If
            Next

            'create default links based on the signal groups for each junction
            For Each transyt_aimsun_node As TRANSYT_Aimsun_Node In transyt_aimsun_signals.nodes
                For Each transyt_aimsun_signal_group As TRANSYT_Aimsun_SignalGroup In transyt_aimsun_node.signal_groups
                    For Each transyt_aimsun_signal_head As TRANSYT_Aimsun_SignalHead In transyt_aimsun_signal_group.SignalHeads
                        linkCount += 1
                        Dim link As TRANSYTData.Link = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTData.Link)(dataFileTransyt, linkManager, True, False)

                        link.UniqueID.Value = XmlHelpers.UtilXmlIO.WriteInteger(linkCount)
                        link.Name.Value = String.Format("{0}-{1}", transyt_aimsun_node.id, transyt_aimsun_signal_group.id)
                        link.IsSignalControlled.Value = True

                        link.Signals.ControllerStream.Value = XmlHelpers.UtilXmlIO.WriteInteger(transyt_aimsun_node.id)
                        link.Signals.Phase.Value = transyt_aimsun_signal_group.id
                        link.TrafficNode.Value = ""
                        link.IsGiveWay.Value = False
                        link.HasRestrictedFlow.Value = False

                        ' Head start and end points are shifted by the overlay centre and rounded
                        ' to whole numbers by CInt. They then become the link's first and second
                        ' bends.
                        Dim v1 As Vector3D = New Vector3D(CInt(transyt_aimsun_signal_head.StrLocation.x - ms_vector.x), CInt(transyt_aimsun_signal_head.StrLocation.y - ms_vector.y))
                        Dim v2 As Vector3D = New Vector3D(CInt(transyt_aimsun_signal_head.EndLocation.x - ms_vector.x), CInt(transyt_aimsun_signal_head.EndLocation.y - ms_vector.y))

                        link.Netcon.Bends.Bends.Item(0).Position.Value = v1
                        link.Netcon.Bends.Bends.Item(1).Position.Value = v2
                    Next
                Next
            Next
        Next

        ' Links were given no traffic node, and all traffic nodes are then removed.
        dataFileTransyt.TransytData.Network.TrafficNodes.TrafficNodes.Clear()
    End Sub

    ''' <summary>
    ''' Reports failures in a message box instead of passing them to the caller.
    ''' </summary>
    Public Shared Sub ExportSignals(ByVal dataFileTransyt As DataFileNS.DataFileTransyt)
        Try
            ImportSignals(dataFileTransyt)
        Catch ex As Exception
            MsgBox(String.Format(Translator.Translate("Error exporting signals: {0}{1}"), vbCrLf, ex.Message), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless a connector was stored by an import. Otherwise it builds a signal plan
    ''' from the current data, applies its green periods and sends it to Aimsun.
    ''' </summary>
    Private Shared Sub ImportSignals(ByVal dataFileTransyt As DataFileNS.DataFileTransyt)

        If Not (dataFileTransyt.AimsunConnector Is Nothing) Then

            Dim signalPlan As SignalPlan = TransytModelBuilder.BuildNetwork(dataFileTransyt.TransytData)

            signalPlan.ApplyGreenPeriods()

            dataFileTransyt.AimsunConnector.BuildAndSendSignals(signalPlan)

        End If
    End Sub

    ''' <summary>
    ''' Returns False when the licence check reports no licence or throws, and True otherwise.
    ''' </summary>
    Public Shared Function IsLicensed() As Boolean
        Dim EnableRedistributionOfFlows = True

        Try
            If Not AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-AIMSUN 2", False, True) Then
                Throw New Exception("TRANSYT-AIMSUN Not Licenced")
            End If
        Catch
            EnableRedistributionOfFlows = False
        End Try

        Return EnableRedistributionOfFlows
    End Function

End Class
End Namespace
