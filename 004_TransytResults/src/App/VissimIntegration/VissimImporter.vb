' Imports a VISSIM network into a TRANSYT data file, keeps it connected, and pushes signal timings
' back to it. CreateDataFileFromVissim and ReconnectToVissim get a filename or a live connector
' and hand it to one of the two ImportVissim overloads. The filename overload connects and derives
' the results filenames, then calls the connector overload. That overload picks controllers and
' the cycle time, resets options, and imports background geometry before signals and links. The
' order matters because the background import sets the shared origin used to offset link bends.
' Controller streams and phases from an earlier import are matched by unique ID through
' dictionaries so that a reconnect reuses them.
Imports Framework.DataFileNS
Imports Framework.GenericClasses.Geometry
Imports Localisation
Imports TRANSYT.DataFileNS
Imports App.Common
Imports App.Managers
Imports App.Serialization
Imports App.Utilities
Imports BendContracts
Imports RouteDrawing
Imports SignalControl
Imports SignalModel
Imports TransytResults
Imports TransytVissimLink
Imports Utilities
Imports Vissim.Results


Namespace App.VissimIntegration
''' <summary>
''' Every member is Shared, so the origin field is the only state carried from one call to the next,
''' from the background import to the link import.
''' </summary>
Friend Class VissimImporter


    ''' <summary>
    ''' Zero point for the origin of the diagram shapes data
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared origin As New Vector3D(0, 0, 0)


    ''' <summary>
    ''' Creates a new data file from a VISSIM file selected by the user.
    ''' </summary>
    Public Shared Function CreateDataFileFromVissim() As DataFile
        ' The import fills this object in place, and every abort path throws before the return, so
        ' callers get either a populated file or an exception.
        Dim result As New DataFileTransyt(False)

        AppState.StatusManager.ShowStatus(Translator.Translate("Importing VISSIM File..."), True)

        ' Show dialog box for user to select the INP file
        Dim openDialog As New OpenFileDialog
        ' The first filter entry is the default, so .inpx files are listed first; the reconnect
        ' dialog below filters on .inp instead.
        openDialog.Filter = "VISSIM Files (*.inpx)|*.inpx|All Files (*.*)|*.*"
        Dim dlgResult As DialogResult = openDialog.ShowDialog(AppManagers.MainForm)
        ' FileName is read before Dispose so the chosen path is captured while the dialog object
        ' is still valid.
        Dim vissimFilename As String = openDialog.FileName
        openDialog.Dispose()
        ' A cancel throws instead of returning Nothing, so callers must catch the exception to
        ' treat the import as aborted.
        If dlgResult <> DialogResult.OK Then
            Throw New Exception("VISSIM Import Aborted")
        Else

            ' On a fresh file this dictionary is empty, so every controller stream and phase is
            ' created new rather than reused.
            Dim dictControllerStreams = New Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream)

            ' True forces the signal timings to be imported, because a new file has no timings of
            ' its own to keep.
            Call ImportVissim(result, vissimFilename, dictControllerStreams, True)

        End If

        ' ImportVissim has already raised a refresh; this second one runs after the whole import
        ' has finished.
        result.RaiseRefresh(True, Nothing)

        Return result
    End Function

    ''' <summary>
    ''' Reconnects to the original VISSIM program, refreshing the data model with new network structure data
    ''' </summary>
    Public Shared Sub ReconnectToVissim(ByVal dataFile As DataFileTransyt)
        ' The connector stays Nothing unless a live one is kept, and Nothing sends the flow to the
        ' file dialog further down.
        Dim connector As VissimConnector = Nothing
        Dim importSignals As Boolean = False

        AppState.StatusManager.ShowStatus(Translator.Translate("Reconnecting to VISSIM File..."), True)

        ' Try and connect again
        If dataFile.VissimConnector IsNot Nothing Then
            connector = dataFile.VissimConnector
            ' Answering Yes leaves the connector in place (the Then branch is empty) so it is
            ' resynced; No disconnects it and clears it, which forces a new file to be chosen.
            If connector.IsConnected() Then
                If MsgBox(Translator.Translate("VISSIM appears to still be connected; would you like to resync the network rather than reconnect?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Resync") = MsgBoxResult.Yes Then
                Else
                    connector.Disconnect()
                    connector = Nothing
                End If
            End If
        End If
        ' The answer only governs phases that already exist, because a phase created during the
        ' import forces the timings import anyway.
        If MsgBox(Translator.Translate("Network structure will be imported from VISSIM. Would you also like to import signal timings?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, Translator.Translate("Import Signal Timings")) = MsgBoxResult.Yes Then
            importSignals = True
        End If

        ' Keyed by UniqueID so the import can put back existing streams by the same ID; duplicate
        ' IDs would make Add throw.
        Dim dictControllerStreams = New Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream)
        For Each cs In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            dictControllerStreams.Add(cs.UniqueID.Value, cs)
        Next

        ' A connector that is not Nothing but has dropped its connection is handled like no
        ' connector and goes through the file dialog.
        If connector IsNot Nothing AndAlso connector.IsConnected() Then
            Call ImportVissim(dataFile, connector, dictControllerStreams, importSignals)
        Else
            ' Show dialog box for user to select the INP file
            Dim openDialog As New OpenFileDialog
            openDialog.Filter = "VISSIM Files (*.INP)|*.inp|All Files (*.*)|*.*"
            Dim dlgResult As DialogResult = openDialog.ShowDialog(AppManagers.MainForm)
            Dim vissimFilename As String = openDialog.FileName
            openDialog.Dispose()
            If dlgResult <> DialogResult.OK Then
                Throw New Exception("VISSIM Reconnect Aborted")
            Else
                Call ImportVissim(dataFile, vissimFilename, dictControllerStreams, importSignals)
            End If
        End If

        Try
            ' This reads dataFile.VissimConnector, which the import has just set; a failure here
            ' only shows a warning and does not undo the import.
            dataFile.VissimConnector.ShowDiscoveredMessages(dataFile.TransytData)
        Catch ex As Exception
            MessageBox.Show(String.Format(Translator.Translate("VISSIM Reconnect Warning: {0}{1}"), vbCrLf, ex.Message), "TRANSYT-VISSIM", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        dataFile.RaiseRefresh(True, Nothing)

    End Sub

    Private Shared Sub ImportVissim(ByVal dataFile As DataFileTransyt, ByVal vissimFilename As String, dictControllerStreams As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream), ByVal importSignalTimings As Boolean)

        ' Cancel throws before any connection is made, so the data file is left untouched.
        If MessageBox.Show(String.Format(Translator.Translate("Connecting to a VISSIM file will place TRANSYT in control of the file. If you wish to backup the VISSIM file it is best to do so before importing as signals will be updated by TRANSYT. {0}{1}If you wish to save the VISSIM file after optimising or editing signals, you must save the file from VISSIM.{2}{3}If you change the VISSIM filename by saving from within VISSIM, you should reconnect to the new file in order to refresh filenames in TRANSYT."), vbCrLf, vbCrLf, vbCrLf, vbCrLf), "TRANSYT-VISSIM", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.Cancel Then
            Throw New Exception("VISSIM Import Aborted.")
        Else
            Dim connector As New VissimConnector
            ' The network must be connected and loaded before the results filenames are derived
            ' and the network is read.
            connector.ConnectAndLoadNetwork(vissimFilename)
            connector.EnableDataCollection()

            Dim tfn As New DocumentFile
            ' DocumentFile is used only to get FileNameNoExtension; each results name adds a
            ' suffix to it, e.g. a base of net gives net.err and net_Queue Results_001.att.
            tfn.FileName = vissimFilename

            Dim resultsSettings = dataFile.TransytData.Network.NetworkOptions.TrafficOptions.VISSIM.RunSettings.VResults
            resultsSettings.VErrorResults.ResultsFilename.Value = tfn.FileNameNoExtension + ".err"
            resultsSettings.VNetworkResults.ResultsFilename.Value = tfn.FileNameNoExtension + "_Vehicle Network Performance Evaluation Results_001.att"
            resultsSettings.VJourneyTimeResults.ResultsFilename.Value = tfn.FileNameNoExtension + "_Vehicle Travel Time Results_001.att"
            resultsSettings.VQueueResults.ResultsFilename.Value = tfn.FileNameNoExtension + "_Queue Results_001.att"
            resultsSettings.VDelayResults.ResultsFilename.Value = tfn.FileNameNoExtension + "_Delay Results_001.att"

            Call ImportVissim(dataFile, connector, dictControllerStreams, importSignalTimings)

        End If

    End Sub

    ''' <summary>
    ''' Imports the network from a connected VISSIM program into the data model
    ''' </summary>
    Private Shared Sub ImportVissim(ByVal dataFile As DataFileTransyt, ByVal connector As VissimConnector, dictControllerStreams As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream), ByVal importSignalTimings As Boolean)
        AppState.StatusManager.ShowStatus(Translator.Translate("Loading VISSIM..."), True)

        ' Only fixed-time signal plans are fetched, and an empty list aborts the import with an
        ' exception.
        Dim utcs As List(Of SignalController) = connector.GetFixedTimeSignalPlans()

        Dim cycleTime As Integer = -1
        Dim netOptions As NetworkOptionsSection
        If utcs.Count = 0 Then
            Throw New Exception(Translator.Translate("VISSIM File contains no fixed time signals."))
        Else

            ' The user picks the controllers here, and the selection is copied to the connector so
            ' that GetSelectedSignalPlans later returns only those.
            Dim form As New VissimCycletimeSelect(utcs)
            Dim x As DialogResult = form.ShowDialog()

            If x = DialogResult.OK Then
                connector.SelectedControllers = form.SelectedControllers
                ' The network cycle time comes from the first selected controller in utcs order,
                ' e.g. selected controllers with cycle times 90 and 120 give 90; an empty
                ' selection makes First throw.
                cycleTime = utcs.First(Function(controller) form.SelectedControllers.Contains(controller.Id)).ResultantCycleTime
            Else
                Throw New Exception(Translator.Translate("Import Abort !"))
            End If

            form.Dispose()
            form = Nothing

            ' Advanced mode is switched on before any streams or links are rebuilt.
            dataFile.Data.Mode.AdvancedMode.Value = True

            'Remove all controllers and links from previous import so they can be reimported with updated geometry
            ' (the streams without disposing them, as Clear would, so a resync can put them back)
            For Each existingStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams.ToList()
                ' ToList copies the collection so that removing items does not break the
                ' enumeration; the caller's dictionary still holds the removed streams so they can
                ' be reattached.
                DirectCast(dataFile.TransytData.Network.ControllerStreams.ControllerStreams, Global.Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.ControllerStream)).Remove(existingStream)
            Next

            ' Links are cleared outright because they are rebuilt from VISSIM stop bars; the
            ' signals import clears them again before rebuilding.
            dataFile.TransytData.Network.Links.Links.Clear()

            netOptions = dataFile.TransytData.Network.NetworkOptions
            ' Optimisation and auto-redistribution are left off after the import, so the imported
            ' timings stay as they are until the user turns these on again.
            netOptions.OptimisationOptions.EnableOptimisation.Value = False
            netOptions.OptimisationOptions.AutoRedistribute.Value = False

            netOptions.TrafficOptions.TrafficModel.Value = TRANSYTDataModel.TRANSYTData.MetaEnumerationTrafficModel.MetaEnumTrafficModel.VISSIM

            ' The whole network gets the cycle time of the chosen controller and one time segment.
            netOptions.NetworkTimings.NetworkCycleTime.Value = cycleTime
            netOptions.NetworkTimings.NumberOfTimeSegments.Value = 1

            Dim netcon = dataFile.TransytData.Netcon
            Dim linksDisplayOptions = netcon.Settings.Texts.LinkText
            ' Link text labels A to E are hidden, and the settings below set the node size and
            ' signal cones and hide link overlays on the imported diagram.
            linksDisplayOptions.LinkTextAShow.Value = False
            linksDisplayOptions.LinkTextBShow.Value = False
            linksDisplayOptions.LinkTextCShow.Value = False
            linksDisplayOptions.LinkTextDShow.Value = False
            linksDisplayOptions.LinkTextEShow.Value = False

            Dim nodeDisplayOptions = netcon.Settings.Nodes
            nodeDisplayOptions.NodeSize.Value = 14
            nodeDisplayOptions.NodeSignalsCone.Value = True
            nodeDisplayOptions.NodeTrafficCone.Value = False

            'hide overlay boxes
            netcon.Settings.OverlayBoxes.OverlayBox.Value = OverlayBoxOption.OverlayBoxType.None

            Dim zoneDisplayOptions = netcon.Settings.Links
            zoneDisplayOptions.LinkStoplineTextShow.Value = False
            zoneDisplayOptions.LinkLengths.Value = False
            zoneDisplayOptions.LinkMMQ2D.Value = False
            zoneDisplayOptions.LinkMMQ3D.Value = False
            zoneDisplayOptions.LinkUniformQ2D.Value = False
            zoneDisplayOptions.LinkUniformQ3D.Value = False
            zoneDisplayOptions.LinkCTMCellBoxes2D.Value = LinkDisplayOption.LinkDisplayMode.None
            zoneDisplayOptions.LinkCTMCellBoxes3D.Value = LinkDisplayOption.LinkDisplayMode.None
            zoneDisplayOptions.LinkCTMFlowArrows.Value = False
            zoneDisplayOptions.LinkCTMSources.Value = False

            ' Sorting is set to ignore prefixes when IDs are sorted.
            dataFile.TransytData.Options.Sorting.IgnorePrefixesWhenSorting.Value = True

            ' The simulation settings are written after the options above, so they are applied
            ' last.
            connector.ApplySimulationSettings(dataFile.TransytData)

        End If


        ' This status is replaced at once by the background-image status below.
        AppState.StatusManager.ShowStatus(Translator.Translate("Importing VISSIM Network..."), True)

        'Import shapes and store the origin
        AppState.StatusManager.ShowStatus(Translator.Translate("Importing Network Background Image..."), True)
        ' This must run before the signals import because it sets the shared origin that the link
        ' bend positions are offset by.
        Call ImportVISSIMNetworkBackgrounds(connector, dataFile)

        'Import controller streams, phases, groups etc and links (to controller streams/groups)
        AppState.StatusManager.ShowStatus(Translator.Translate("Importing Network Signals Data..."), True)
        Call ImportVISSIMNetworkSignals(connector, dataFile, dictControllerStreams, importSignalTimings, cycleTime)

        ' The connector is stored only after both imports succeed; an exception earlier leaves any
        ' previous connector on the file.
        dataFile.VissimConnector = connector

        'Save all changes for this data file
        dataFile.RaiseRefresh(True, Nothing)

        Dim CSIDs As New List(Of String)

        ' The optimisation order lists the streams in their collection order after the import.
        For Each cs As TRANSYTDataModel.TRANSYTData.ControllerStream In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            CSIDs.Add(cs.UniqueID.Value)
        Next

        ' netOptions is assigned only in the Else branch, but the If branch always throws, so it
        ' is set by the time this line runs.
        netOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = CSIDs

        ' This runs after the link bends are set, because the node positions are computed from
        ' them.
        Call PositionDataModelControllerStreamNodes(dataFile)

        ' Start and end displacements are zeroed for the network and then for every phase of every
        ' stream.
        netOptions.SignalsOptions.StartDisplacement.Value = 0
        netOptions.SignalsOptions.EndDisplacement.Value = 0

        For Each cs In dataFile.TransytData.Network.ControllerStreams.ControllerStreams
            For Each phase In cs.Phases.Phases
                phase.RelativeStartDisplacement.Value = 0
                phase.RelativeEndDisplacement.Value = 0
            Next
        Next

    End Sub

    ''' <summary>
    ''' Each stream node is moved to the mean of its signal-controlled links' end bends, e.g. ends
    ''' at (10,0) and (30,20) give (20,10).
    ''' </summary>
    Private Shared Sub PositionDataModelControllerStreamNodes(ByVal transytDataFile As DataFileTransyt)

        'Reposition controller streams to be in the center of attached signalised links

        For Each conStream In transytDataFile.DiagramDataTransyt.WorldTransyt.ControllerStreams
            Dim newPos As New Vector3D(0, 0, 0)

            'Sum all positions of signalised link bends
            For Each link In conStream.SignalControlledLinks
                newPos = newPos + link.line.EndBend.Position.Value
            Next

            'Then divide by the number of links
            newPos = newPos / conStream.SignalControlledLinks.Count
            conStream.Position.RawValue = newPos

        Next

    End Sub

    ''' <summary>Imports the network geometry lines, and sets the origin to the centre of the diagram.</summary>
    ''' <param name="connector">VISSIM connector object</param>
    ''' <param name="dataFile">DataFileTransyt object to store network data</param>
    Private Shared Sub ImportVISSIMNetworkBackgrounds(connector As VissimConnector,
                                                      dataFile As DataFileTransyt)

        ' Each tuple holds a link's list of points and a Double, which is passed unchanged to
        ' RouteStrip.
        Dim links As List(Of Tuple(Of List(Of Vector3D), Double)) = connector.GetLinkGeometries()

        ' The corners start at plus and minus Int32.MaxValue so any real point replaces them; with
        ' no points the origin works out to (0,0,0).
        Dim topLeftCorner As New Vector3D(2147483647, 2147483647, 0)
        Dim bottomRightCorner As New Vector3D(-2147483647, -2147483647, 0)

        For Each link In links

            For Each bend In link.Item1
                topLeftCorner = New Vector3D(Math.Min(bend.x, topLeftCorner.x), Math.Min(bend.y, topLeftCorner.y), 0)
                bottomRightCorner = New Vector3D(Math.Max(bend.x, bottomRightCorner.x), Math.Max(bend.y, bottomRightCorner.y), 0)
            Next
        Next

        ' The origin is the centre of the bounding box, e.g. x from 100 to 300 and y from 50 to
        ' 150 give (200,100), and it is kept for the link import.
        origin = topLeftCorner + (bottomRightCorner - topLeftCorner) / 2

        ' Existing shapes are cleared first so that repeated imports do not pile up strips.
        dataFile.DiagramData.ShapesManager.Clear()

        For Each link In links

            Dim newPoints As New List(Of Vector3D)

            For Each bend In link.Item1
                ' Each point is moved so the diagram is centred on zero, and the z value is
                ' dropped to 0.
                newPoints.Add(New Vector3D(bend.x - origin.x, bend.y - origin.y, 0))
            Next

            Dim shape As New RouteStrip(link.Item2, newPoints)

            dataFile.DiagramData.ShapesManager.AddStrip(shape)

        Next

    End Sub

    ''' <summary>Imports all controller streams, signal groups, and links</summary>
    ''' <param name="connector">VISSIM connector object</param>
    ''' <param name="dataFile">DataFileTransyt object to store network data</param>
    Private Shared Sub ImportVISSIMNetworkSignals(connector As VissimConnector,
                                                  dataFile As DataFileTransyt,
                                                  ByVal controllerStreamsExisting As Dictionary(Of String, TRANSYTDataModel.TRANSYTData.ControllerStream), ByVal importSignalTimings As Boolean,
                                                  ByVal cycleTime As Integer)

        ' Stream and phase IDs longer than this throw, and the whole import stops.
        Dim maxLengthUniqueID As Integer = 10
        Dim controllerStreamsData As ControllerStreamContainer = dataFile.TransytData.Network.ControllerStreams
        Dim csDt = controllerStreamsData.Schema.Children("ControllerStream")

        ' Keyed by VISSIM controller Id; the link import below uses it again to check stop bars.
        Dim dictControllerStreams As Dictionary(Of Integer, SignalController) = connector.GetSelectedSignalPlans()
        'Import every controller stream
        For Each ctlr In dictControllerStreams.Values
            ' The ID is written with WriteInteger, the same form stored in UniqueID, so a reimport
            ' finds earlier streams in the caller's dictionary.
            Dim csId As String = XmlHelpers.UtilXmlIO.WriteInteger(ctlr.Id)

            If csId.Length > maxLengthUniqueID Then
                Throw New Exception(String.Format("Controller Stream ID {0} is longer than maximum length of {1} characters.", csId, maxLengthUniqueID))
            End If

            'Create new controller stream
            Dim cs As TRANSYTDataModel.TRANSYTData.ControllerStream = Nothing

            ' A stream found by ID was removed from the collection earlier and is reattached
            ' below; a new one has its default phases cleared.
            If controllerStreamsExisting.ContainsKey(csId) Then
                'This Controller Stream Has been imported already
                cs = controllerStreamsExisting(csId)

            Else
                cs = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.ControllerStream)(controllerStreamsData)
                cs.Phases.Phases.Clear()

            End If

            ' The cycle time source is set to Manual, and the cycle time below is read from the
            ' VISSIM controller.
            cs.CycleTimeSource.Value = CycleTimeSetting.CycleTimeSource.Manual

            DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.ControllerStream)(dataFile, cs, True, False, False, True)

            cs.UniqueID.Value = csId
            'Set cycle time
            cs.CycleTime.Value = CInt(ctlr.cycletime / 1000)

            'Get dictionary of all existing phases and add to dictionary
            Dim phasesExisting As New Dictionary(Of String, TRANSYTDataModel.TRANSYTData.SignalPhase)

            ' This lookup is built before the phases are removed; duplicate phase IDs would make
            ' Add throw.
            For Each ph In cs.Phases.Phases
                phasesExisting.Add(ph.UniqueID.Value, ph)
            Next

            'Now remove all phases (without disposing them, so the ones kept can be put back)
            For Each ph In cs.Phases.Phases.ToList()
                DirectCast(cs.Phases.Phases, Global.Core.UniqueIdCollection(Of TRANSYTDataModel.TRANSYTData.SignalPhase)).Remove(ph)
            Next

            For Each sigGroup In ctlr.SignalGroups.Values
                Dim spId As String = XmlHelpers.UtilXmlIO.WriteInteger(sigGroup.Id)
                If spId.Length > maxLengthUniqueID Then
                    Throw New Exception(String.Format("Generated Phase ID {0} is longer than maximum length of {1} characters.", spId, maxLengthUniqueID))
                End If
                'Create a new phase object
                Dim sp As TRANSYTDataModel.TRANSYTData.SignalPhase = Nothing
                ' Phases are reused by ID, and an earlier phase with no matching VISSIM signal
                ' group is not reattached, so it drops out.
                If phasesExisting.ContainsKey(spId) Then

                    'Already created but removed above
                    sp = phasesExisting(spId)
                Else

                    sp = DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(cs.Phases)
                    ' A new phase switches importSignalTimings on for this controller and every
                    ' later one in the loop, because the parameter itself is overwritten.
                    importSignalTimings = True
                End If

                DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.SignalPhase)(dataFile, sp, True, False, False, True)

                sp.UniqueID.Value = spId

            Next


            'Edit actual signal timings as above it messes it up with defaults

            If importSignalTimings Then

                ' The controller model is built after the phases are reattached, and the first
                ' stage sequence is applied before the green periods are replaced.
                Dim scm As New SignalControllerModel(dataFile, cs)
                scm.ApplyFirstStageSequence()

                For Each sigGroup In ctlr.SignalGroups.Values
                    Dim spId As String = XmlHelpers.UtilXmlIO.WriteInteger(sigGroup.Id)
                    ' Phases are looked up by the same WriteInteger ID given to them above.
                    Dim phase As PlanPhase = scm.Phases(spId)

                    ' Minimum green is set to 1 for every imported phase.
                    phase.XPhase.MinimumGreen.Value = 1


                    phase.GreenPeriods.Clear()
                    For Each gp In sigGroup.GreenPeriods
                        ' Green start and end are converted from milliseconds to whole seconds,
                        ' e.g. 12000 to 45000 ms becomes 12 to 45.
                        phase.GreenPeriods.Add(New SignalModel.PhaseGreenPeriod(scm, phase.Id, CInt(gp.GreenStartMs / 1000), CInt(gp.GreenEndMs / 1000), True))
                    Next

                Next
                ' Banned stage changes are refreshed after all green periods are set, and
                ' SaveToModel then writes the result back to the stream.
                scm.RefreshBannedStageChanges()
                scm.SaveToModel()


            End If


        Next


        'Statistics
        Dim countLinksImported = 0

        'Import ALL links
        Dim lines As List(Of Tuple(Of Integer, Integer, Vector3D, Vector3D)) = connector.GetSignalStopBars()
        ' Every stop bar becomes a new link, and none of the links from before the import are
        ' kept.
        Dim linksData As LinkCollection = dataFile.TransytData.Network.Links
        linksData.Links.Clear()
        For Each line In lines
            Dim controllerStreamId As Integer = line.Item1
            Dim phaseId As Integer = line.Item2
            Dim zeroBend As Vector3D = line.Item3
            Dim oneBend As Vector3D = line.Item4

            'Add link if stream and phase are valid
            If dictControllerStreams.ContainsKey(controllerStreamId) AndAlso dictControllerStreams(controllerStreamId).SignalGroups.ContainsKey(phaseId) Then

                ' The counter is also the link ID, so IDs run 1, 2, 3 in stop-bar order; skipped
                ' stop bars do not use up a number.
                countLinksImported += 1

                'Create Transyt Link
                Dim newLink As TRANSYTDataModel.TRANSYTData.Link = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.Link)(dataFile, linksData, True, False)

                newLink.UniqueID.Value = CStr(countLinksImported)

                ' The name joins the stream and phase, e.g. stream 5 and phase 2 give "5-2".
                newLink.Name.Value = String.Format("{0}-{1}", XmlHelpers.UtilXmlIO.WriteInteger(controllerStreamId), XmlHelpers.UtilXmlIO.WriteInteger(phaseId))
                newLink.IsSignalControlled.Value = True
                newLink.Signals.ControllerStream.Value = CStr(controllerStreamId)
                newLink.Signals.Phase.Value = CStr(phaseId)
                newLink.TrafficNode.Value = ""
                newLink.IsGiveWay.Value = False
                newLink.HasRestrictedFlow.Value = False

                ' Setting bend positions relative to the diagram origin
                Dim Bend1 = New Vector3D(CInt(zeroBend.x - origin.x), CInt(zeroBend.y - origin.y), 0)
                Dim Bend2 = New Vector3D(CInt(oneBend.x - origin.x), CInt(oneBend.y - origin.y), 0)

                ' Bends 0 and 1 get the two stop-bar points, offset by the background origin and
                ' rounded by CInt, e.g. x 215.6 with origin x 200 becomes 16.
                newLink.Netcon.Bends.Bends.Item(0).Position.Value = Bend1
                newLink.Netcon.Bends.Bends.Item(1).Position.Value = Bend2

            End If
        Next


        'Clear all traffic nodes (not loading traffic nodes from VISSIM file)
        dataFile.TransytData.Network.TrafficNodes.TrafficNodes.Clear()

        ' The cache is refreshed after streams, phases, links and traffic nodes have all changed.
        dataFile.TransytData.RefreshCache()

    End Sub

    ''' <summary>
    ''' Every error is shown in a message box, so this never throws to its caller.
    ''' </summary>
    Public Shared Sub ExportSignalsToVissim(ByVal dataFile As DataFileTransyt)

        Try
            ExportSignalsNoCatch(dataFile)
            MsgBox(Translator.Translate("Signals exported."), MsgBoxStyle.Information)
        Catch ex As Exception
            MsgBox(String.Format(Translator.Translate("Error exporting signals: {0}{1}"), vbCrLf, ex.Message), MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Shared Sub ExportSignalsNoCatch(ByVal dataFile As DataFileTransyt)
        ' The plan is built from the current TRANSYT data and its green periods are applied before
        ' the push; with no stored connector the push fails and the wrapper reports it.
        Dim signals As SignalPlan = TransytModelBuilder.BuildNetwork(dataFile.TransytData)
        signals.ApplyGreenPeriods()
        dataFile.VissimConnector.PushSignalTimings(signals)
    End Sub

    Public Shared Function IsVissimLicensed() As Boolean
        ' The result starts True and only the Catch sets it False; a False from IsLicensed is
        ' turned into a throw so both failure paths end there.
        Dim result As Boolean = True

        ' Any exception, including one thrown by IsLicensed itself, makes the result False.
        Try
            If Not AppHost.ElvitroApplication.Licences.IsLicensed("TRANSYT-VISSIM", False, True) Then
                Throw New Exception("TRANSYT-VISSIM Not Licenced")
            End If
        Catch
            result = False
        End Try

        Return result
    End Function


End Class
End Namespace
