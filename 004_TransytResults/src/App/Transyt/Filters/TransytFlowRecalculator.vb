' Recalculates a TRANSYT data file after an edit, as one DataFileUpdateBase pass. PreUpdate first
' gives every list of time segment items one entry per segment. ApplyUpdate then brings the
' matrix, intergreen and interstage tables in line with their current headings and rewrites stored
' flows in both PCU and vehicles according to the input unit setting. It also runs a fixed
' sequence of updaters, allocates OD and assignment flows with UpdatesEnabled off, and finally
' totals segment flows into each stream's summary. AfterSetUpdates upper-cases each analysis set's
' demand set name, and the constructor and key getter pairs tell the list synchronisers how to
' build and recognise table elements.
Imports Framework.DataFileNS
Imports Framework.DataModel.Types
Imports TRANSYT.DataFileNS
Imports TRANSYT.Updating.Updaters
Imports TransytFlowAllocation
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation
Imports TransytResults
Imports Cpdm.Units
Imports App.Traffic
Imports App.Common
Imports App.Managers
Imports DataFileRules
Imports SignalModel
Imports Transyt.CycleTiming

Namespace App.Transyt.Filters

''' <summary>
''' Holds no fields of its own. All state of a pass lives in the DataFileTransyt, which each step
''' reads and writes in turn, so every step sees what the steps before it wrote.
''' </summary>
Class TransytFlowRecalculator
   Inherits DataFileUpdateBase

   ''' <summary>
   ''' Target of DiagramRefreshDelegate, so that the diagram notification can be run on the main
   ''' form's thread through Invoke; hard is forwarded unchanged.
   ''' </summary>
   Private Shared Sub RefreshDiagram(dataFileTransyt As DataFileTransyt, hard As Boolean)
      dataFileTransyt.DiagramData.NotifyChanged(hard, Nothing)
   End Sub

   ''' <summary>
   ''' Casts to DataFileTransyt, so any other kind of DataFile throws InvalidCastException. Although
   ''' hard is ByRef, it is only read here and passed on to the diagram notification.
   ''' </summary>
   Protected Overrides Sub ApplyUpdate(dataFile As DataFile, ByRef hard As Boolean)
      Dim dataFileTransyt As DataFileTransyt = CType(dataFile, DataFileTransyt)
      ' The steps below read the connections between links, streams and their sources.
      dataFileTransyt.TransytData.RefreshCache()

      ' The connection index is rebuilt for the edited network before the steps below read it.
      dataFileTransyt.TransytData.RefreshCache()

      ' Each matrix holds one element per ordered pair of its locations or phases.
      For Each m As ODMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
         ' Keys OD flow elements by the (from, to) tuple that the key getter returns, with one
         ' heading pair per element. Any element the synchroniser has to create is built by
         ' ODMatrixFlowMatrixFlowelementConstructor with both locations filled in.
         Global.Utilities.ListSynchronizer(Of FlowMatrix, ODMatrixFlowMatrixFlowelement).SynchronizeStringPairs(FlowAllocation.MatrixHeadings.GetMatrixFlowHeaders(m), m.FlowMatrix, m.FlowMatrix.Flowelements, AddressOf ODMatrixFlowMatrixFlowelementConstructor, AddressOf ODMatrixFlowMatrixFlowelementKeyGetter)
         ' Elements made here for new locations come after PreUpdate, so they get their time segments here.
         SyncTimeSegmentItems(m.FlowMatrix, dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments)
      Next
      ' Assignment matrices are synchronised the same way, but with GetFlowHeaders instead of
      ' GetMatrixFlowHeaders, and their elements are not passed through SyncTimeSegmentItems here.
      For Each m As AssignmentMatrix In dataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
         Global.Utilities.ListSynchronizer(Of AssignmentFlowMatrix, FlowElement).SynchronizeStringPairs(FlowAllocation.MatrixHeadings.GetFlowHeaders(m), m.FlowMatrix, m.FlowMatrix.Flowelements, AddressOf AssignmentMatrixFlowMatrixFlowelementConstructor, AddressOf AssignmentMatrixFlowMatrixFlowelementKeyGetter)
      Next
      For Each cs As ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
         ' The intergreen headings are the UniqueIDs of the stream's phases, so adding or renaming
         ' a phase changes which IGelements the table keys on.
         Global.Utilities.ListSynchronizer(Of IgPhaseRecord, IGelement).SynchronizeStringPairs((From phase In cs.Phases.Phases Select phase.UniqueID.Value).ToList(), cs.IntergreenMatrix, cs.IntergreenMatrix.IGelements, AddressOf IGtableElementConstructor, AddressOf IGtableKeyGetter)
      Next

      ' Runs once the intergreen tables match the current phases of every controller stream.
      DisplaySettingsApplier.ApplyClearanceAndAmberTimes(dataFileTransyt)

      ' Invoke needs a created window handle. When there is no main form, or its handle does not
      ' exist yet, the notification is raised directly on the calling thread instead.
      If Not AppManagers.MainForm Is Nothing AndAlso AppManagers.MainForm.IsHandleCreated Then
         Dim d As DiagramRefreshDelegate = New DiagramRefreshDelegate(AddressOf RefreshDiagram)
         ' Control.Invoke waits until RefreshDiagram has run on the form's thread, so the steps
         ' after this start only once the diagram has been notified.
         AppManagers.MainForm.Invoke(d, New Object() {dataFileTransyt, hard})
      Else
         dataFileTransyt.DiagramData.NotifyChanged(hard, Nothing)
      End If

      DisplaySettingsApplier.ApplyUserSettings(dataFileTransyt)

      ' The input unit setting decides whether the stored totals are read as vehicles or PCU. Both
      ' branches write the same PCU and vehicle fields.
      Dim fta As TransytResults.TrafficUnitsSetting.TrafficUnit = dataFileTransyt.UnitManager.TrafficInput.FlowType

      ' Only the getter differs between the two cases: GetVehFlow in vehicles mode and GetPcuFlow
      ' in PCU mode. Each value is paired with the flow's own PCUFactor to make the FlowRate. Any
      ' unit setting other than these two leaves the stored totals as they were.
      Select Case fta
         Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
            For Each l As Link In dataFileTransyt.TransytData.Network.Links.Links
               For Each iFlow As LinkFlow In l.Flows.Flowss
                  Dim Total As FlowRate = New FlowRate(iFlow.TotalFlow.GetVehFlow(dataFile), iFlow.PCUFactor.Value)

                  iFlow.TotalFlowPCU.Value = Total.pcu
                  iFlow.TotalFlowVeh.Value = Total.veh
               Next

               ' Flows held on each source of a link are converted like the link's own flows, each
               ' with its own PCUFactor.
               For Each s As LinkSourcesSource In l.Sources.Sources
                  For Each iFlow As FlowsElement In s.Flowss
                     Dim Total As FlowRate = New FlowRate(iFlow.TotalFlow.GetVehFlow(dataFile), iFlow.PCUFactor.Value)

                     iFlow.TotalFlowPCU.Value = Total.pcu
                     iFlow.TotalFlowVeh.Value = Total.veh
                  Next
               Next
            Next

         Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
            For Each l As Link In dataFileTransyt.TransytData.Network.Links.Links
               For Each iFlow As LinkFlow In l.Flows.Flowss
                  Dim Total As FlowRate = New FlowRate(iFlow.TotalFlow.GetPcuFlow(dataFile), iFlow.PCUFactor.Value)

                  iFlow.TotalFlowPCU.Value = Total.pcu
                  iFlow.TotalFlowVeh.Value = Total.veh
               Next

               For Each s As LinkSourcesSource In l.Sources.Sources
                  For Each iFlow As FlowsElement In s.Flowss
                     Dim Total As FlowRate = New FlowRate(iFlow.TotalFlow.GetPcuFlow(dataFile), iFlow.PCUFactor.Value)

                     iFlow.TotalFlowPCU.Value = Total.pcu
                     iFlow.TotalFlowVeh.Value = Total.veh
                  Next
               Next
            Next
      End Select

      ' Maps each traffic type index to its PCU factor. Dictionary.Add throws if two traffic types
      ' share an index, and a normal flow whose Type is not a key here throws KeyNotFoundException
      ' in the lookups below.
      Dim PCUs As Dictionary(Of Integer, Double) = New Dictionary(Of Integer, Double)

      For Each tt As TrafficTypeItem In dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.NormalParameters.TrafficTypes
         PCUs.Add(tt.Index.Value, tt.PCUFactor.Value)
      Next

      ' Bus and tram flows each use a single network-wide factor, not per-type factors.
      Dim busPCU As Double = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.PCUFactor.Value,
         tramPCU As Double = dataFileTransyt.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.PCUFactor.Value

      ' Gathers the flow-and-result records of both OD and assignment matrices behind one
      ' interface, so the unit pass below handles both kinds in a single loop.
      Dim iMatrices As List(Of IFlowMatrixFlowAndResult) = New List(Of IFlowMatrixFlowAndResult)
      ' Each flow holds one normal flow per traffic type.
      Dim trafficTypes As List(Of String) = PCUs.Keys.Select(Function(index) CStr(index)).ToList()

      For Each m As ODMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
         For Each f As ODMatrixFlowMatrixFlowelement In m.FlowMatrix.Flowelements
            For Each fr As OdMatrixFlowResult In f.FlowsAndResultss
               ' Normal flows are keyed by CStr of their Type; for example, traffic type indices 1
               ' and 3 give the keys "1" and "3". A newly built normal flow gets its Type back
               ' through CInt in the constructor.
               Global.Utilities.SimpleListSynchronizer(Of OdMatrixFlowResult, ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows).SynchronizeStrings(trafficTypes, fr, fr.NormalFlowss, AddressOf ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsConstructor, AddressOf ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsKeyGetter)
               ' Each record is queued only after its normal flows have been synchronised with the
               ' traffic types.
               iMatrices.Add(fr)
            Next
         Next
      Next

      For Each m As AssignmentMatrix In dataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
         For Each f As FlowElement In m.FlowMatrix.Flowelements
            For Each fr As AssignmentFlowResult In f.FlowsAndResultss
               Global.Utilities.SimpleListSynchronizer(Of AssignmentFlowResult, AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows).SynchronizeStrings(trafficTypes, fr, fr.NormalFlowss, AddressOf AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsConstructor, AddressOf AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsKeyGetter)
               iMatrices.Add(fr)
            Next
         Next
      Next

      fta = dataFileTransyt.UnitManager.TrafficInput.FlowType

      Select Case fta
         Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
            For Each m As IFlowMatrixFlowAndResult In iMatrices
               ' NewNormalStorage marks records whose normal flow is already kept per traffic
               ' type. On the first pass, the old single NormalFlow value is moved into the first
               ' per-type entry, so it survives when the total is rebuilt from the per-type
               ' entries; the flag makes this happen only once per record.
               If Not m.NewNormalStorage.Value Then
                  m.NormalFlows.First.NormalFlow.SetVehFlow(dataFile, m.NormalFlow.GetVehFlow(dataFile))
                  m.NewNormalStorage.Value = True
               End If

               ' NormalFlow is rebuilt as the sum of the per-type flows, each paired with its own
               ' type's PCU factor. NormalFlow and its PCU and vehicle copies are therefore
               ' derived values, overwritten on every pass.
               Dim Total As FlowRate = FlowRate.Zero

               For Each f As INormalFlowType In m.NormalFlows
                  Total = FlowRate.Add(Total, New FlowRate(f.NormalFlow.GetVehFlow(dataFile), PCUs(f.Type.Value)))
               Next

               m.NormalFlow.SetFlow(dataFile, Total)
               m.NormalFlowPCU.Value = Total.pcu
               m.NormalFlowVeh.Value = Total.veh

               ' Bus and tram flows are converted with the network-wide factors read above.
               Dim bF As FlowRate = New FlowRate(m.BusFlow.GetVehFlow(dataFile), busPCU)

               m.BusFlowPCU.Value = bF.pcu
               m.BusFlowVeh.Value = bF.veh

               Dim tF As FlowRate = New FlowRate(m.TramFlow.GetVehFlow(dataFile), tramPCU)

               m.TramFlowPCU.Value = tF.pcu
               m.TramFlowVeh.Value = tF.veh
            Next

         Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
            ' Same steps as in vehicles mode, but every flow is read and written through the PCU
            ' getter and setter.
            For Each m As IFlowMatrixFlowAndResult In iMatrices
               If Not m.NewNormalStorage.Value Then
                  m.NormalFlows.First.NormalFlow.SetPcuFlow(dataFile, m.NormalFlow.GetPcuFlow(dataFile))
                  m.NewNormalStorage.Value = True
               End If

               Dim Total As FlowRate = FlowRate.Zero

               For Each f As INormalFlowType In m.NormalFlows
                  Total = FlowRate.Add(Total, New FlowRate(f.NormalFlow.GetPcuFlow(dataFile), PCUs(f.Type.Value)))
               Next

               m.NormalFlow.SetFlow(dataFile, Total)
               m.NormalFlowPCU.Value = Total.pcu
               m.NormalFlowVeh.Value = Total.veh

               Dim bF As FlowRate = New FlowRate(m.BusFlow.GetPcuFlow(dataFile), busPCU)

               m.BusFlowPCU.Value = bF.pcu
               m.BusFlowVeh.Value = bF.veh

               Dim tF As FlowRate = New FlowRate(m.TramFlow.GetPcuFlow(dataFile), tramPCU)

               m.TramFlowPCU.Value = tF.pcu
               m.TramFlowVeh.Value = tF.veh
            Next
      End Select

      ' Pairs each path with the flow matrix of its own matrix, so that a path's fixed normal flow
      ' can be matched to the element with the same from and to locations.
      Dim pMatrices As New List(Of Tuple(Of IAssignmentPath, IFlowMatrix))

      For Each m As ODMatrix In dataFileTransyt.TransytData.Network.ODMatrices.ODMatrixs
         For Each mp As ODMatrixPathsPath In m.Paths.Paths
            pMatrices.Add(New Tuple(Of IAssignmentPath, IFlowMatrix)(mp, m.FlowMatrix))
         Next
      Next

      For Each m As AssignmentMatrix In dataFileTransyt.TransytData.Network.AssignmentMatrices.AssignmentMatrixs
         For Each mp As AssignmentMatrixPathsPath In m.Paths.Paths
            pMatrices.Add(New Tuple(Of IAssignmentPath, IFlowMatrix)(mp, m.FlowMatrix))
         Next
      Next

      fta = dataFileTransyt.UnitManager.TrafficInput.FlowType

      Select Case fta
         Case TransytResults.TrafficUnitsSetting.TrafficUnit.Vehicles
            For Each t As Tuple(Of IAssignmentPath, IFlowMatrix) In pMatrices
               Dim p As IAssignmentPath = t.Item1, m As IFlowMatrix = t.Item2

               Dim TNFT As FlowRate = FlowRate.Zero, TBF As FlowRate, TTF As FlowRate

               ' Only paths that permit normal flow get a normal fixed flow. Otherwise, or when no
               ' element matches, TNFT stays FlowRate.Zero, and a Fixed normal allocation is
               ' written as zero.
               If p.NormalFlows.PermittedFlowType.Value Then
                  Dim frompath As String = p.FromLocation.Value, topath As String = p.ToLocation.Value

                  ' And evaluates both conditions without short-circuiting. FirstOrDefault takes
                  ' the first element with this location pair, or Nothing when there is none.
                  Dim el As IFlowElement = (From fe As IFlowElement In m.Flowelement Where fe.FromLocation.Value = frompath And fe.ToLocation.Value = topath).FirstOrDefault

                  Dim totallinkflow As FlowRate = FlowRate.Zero

                  If Not el Is Nothing Then
                     For Each frl As IFlowMatrixFlowAndResult In el.FlowsAndResults
                        ' Sums the element's NormalFlowPCU and NormalFlowVeh values written by the
                        ' unit pass above. The resulting PcuFactor is then used for the path's
                        ' fixed normal flow, so the path takes on the element's overall factor.
                        totallinkflow = FlowRate.Add(totallinkflow, New FlowRate(frl.NormalFlowPCU.Value, frl.NormalFlowVeh.Value))
                     Next

                     TNFT = New FlowRate(p.NormalFlows.FixedFlow.GetVehFlow(dataFile), totallinkflow.PcuFactor)
                  End If
               End If

               ' Bus and tram fixed flows are computed for every path, whether or not normal flow
               ' is permitted.
               TBF = New FlowRate(p.BusFlows.FixedFlow.GetVehFlow(dataFile), busPCU)

               TTF = New FlowRate(p.TramFlows.FixedFlow.GetVehFlow(dataFile), tramPCU)

               ' Each of the three flows is written back only where its allocation type is Fixed;
               ' paths with other allocation types keep their stored values.
               If p.NormalFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                  p.NormalFlows.FixedFlowPCU.Value = TNFT.pcu
                  p.NormalFlows.FixedFlowVeh.Value = TNFT.veh
               End If

               If p.BusFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                  p.BusFlows.FixedFlowPCU.Value = TBF.pcu
                  p.BusFlows.FixedFlowVeh.Value = TBF.veh
               End If

               If p.TramFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                  p.TramFlows.FixedFlowPCU.Value = TTF.pcu
                  p.TramFlows.FixedFlowVeh.Value = TTF.veh
               End If
            Next

         Case TransytResults.TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
            For Each t As Tuple(Of IAssignmentPath, IFlowMatrix) In pMatrices
               Dim p As IAssignmentPath = t.Item1, m As IFlowMatrix = t.Item2

               Dim TNFT As FlowRate = FlowRate.Zero, TBF As FlowRate, TTF As FlowRate

               If p.NormalFlows.PermittedFlowType.Value Then
                  Dim frompath As String = p.FromLocation.Value, topath As String = p.ToLocation.Value

                  Dim el As IFlowElement = (From fe As IFlowElement In m.Flowelement Where fe.FromLocation.Value = frompath And fe.ToLocation.Value = topath).FirstOrDefault

                  Dim totallinkflow As FlowRate = FlowRate.Zero

                  If Not el Is Nothing Then
                     For Each frl As IFlowMatrixFlowAndResult In el.FlowsAndResults
                        totallinkflow = FlowRate.Add(totallinkflow, New FlowRate(frl.NormalFlowPCU.Value, frl.NormalFlowVeh.Value))
                     Next

                     TNFT = New FlowRate(p.NormalFlows.FixedFlow.GetPcuFlow(dataFile), totallinkflow.PcuFactor)
                  End If
               End If

               TBF = New FlowRate(p.BusFlows.FixedFlow.GetPcuFlow(dataFile), busPCU)

               TTF = New FlowRate(p.TramFlows.FixedFlow.GetPcuFlow(dataFile), tramPCU)

               If p.NormalFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                  p.NormalFlows.FixedFlowPCU.Value = TNFT.pcu
                  p.NormalFlows.FixedFlowVeh.Value = TNFT.veh
               End If

               If p.BusFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                  p.BusFlows.FixedFlowPCU.Value = TBF.pcu
                  p.BusFlows.FixedFlowVeh.Value = TBF.veh
               End If

               If p.TramFlows.AllocationType.Value = MetaEnumerationAllocationType.MetaEnumAllocationType.Fixed Then
                  p.TramFlows.FixedFlowPCU.Value = TTF.pcu
                  p.TramFlows.FixedFlowVeh.Value = TTF.veh
               End If
            Next
      End Select

      ' From here, a fixed sequence of updaters runs, each taking the whole data file. Their order
      ' decides which values each one sees; for example, saturation flows are set after stream
      ' lengths, and turning radii after both.
      FuelConsumptionDefaults.ApplyFuelDefaults(dataFileTransyt)

      OptimisationPresets.ApplyOptimisationPresets(dataFileTransyt)

      SourceTrafficTypeUpdater.ApplySourceTrafficTypes(dataFileTransyt)

      SourceDestinationLinker.LinkSourcesToDestinations(dataFileTransyt)

      StreamLengthCalculator.ApplyAutoLengths(dataFileTransyt)

      SaturationFlowUpdater.SetCellSaturationFlows(dataFileTransyt)

      TurningRadiusCalculator.ApplyTurningRadii(dataFileTransyt)

      PedestrianCrossingMapper.ApplyPedestrianCrossings(dataFileTransyt)

      DispersalDefaults.ApplyDispersalDefaults(dataFileTransyt)

      TrafficRandomnessUpdater.ApplyRandomnessToAll(dataFileTransyt)

      For Each controllerStream As ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
         ' Interstage tables are keyed by pairs of library stage UniqueIDs. Unlike the intergreen
         ' constructor, CMTableGelementConstructor sets no value on the diagonal.
         Global.Utilities.ListSynchronizer(Of InterstageMatrixTable, InterstageElement).SynchronizeStringPairs(controllerStream.StageLibrary.LibraryStages.Select(Function(stage) stage.UniqueID.Value).ToList(), controllerStream.InterstageMatrix, controllerStream.InterstageMatrix.ISelements, AddressOf CMTableGelementConstructor, AddressOf CMTableKeyGetter)
      Next

      CruiseSpeedConverter.ConvertAllCruiseValues(dataFileTransyt)

      CycleTimeCalculator.CalculateCycleTimes(dataFileTransyt)

      RoundaboutGiveWayBuilder.Update(dataFileTransyt)

      GiveWayMovementPruner.RemoveOpposedGiveWayMovements(dataFileTransyt)

      OdMatrixReferenceCleaner.RemoveDanglingOdReferences(dataFileTransyt)

      ' Both allocation passes, with their copy and link steps, run while UpdatesEnabled is False;
      ' it is set back to True only after the assignment pass.
      dataFile.UpdatesEnabled = False
      Call FlowAllocationPathCalculation.CalculateODFlows(dataFileTransyt, dataFileTransyt.TransytData)
      ' Segments are numbered from 1. For example, with three segments, CopyFlows and
      ' ProcessOdMatrices run for 1, 2 and 3 here and again after the assignment allocation, and
      ' never for the summary (0).
      For i As Integer = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
         Updater_CopyODFlows.CopyFlows(dataFileTransyt, i)

         OdMatrixLinker.ProcessOdMatrices(dataFileTransyt, i)
      Next

      ' Assignment flows are allocated only after the OD flows have been copied and linked for
      ' every segment; the same copy and link steps then run again for them.
      Call FlowAllocationPathCalculation.CalculateAssignmentFlows(dataFileTransyt, dataFileTransyt.TransytData)
      For i As Integer = 1 To dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments
         Updater_CopyODFlows.CopyFlows(dataFileTransyt, i)

         OdMatrixLinker.ProcessOdMatrices(dataFileTransyt, i)
      Next

      dataFile.UpdatesEnabled = True

      ' Connector and give-way radii are set only after the path allocation, whereas
      ' ApplyTurningRadii ran before it.
      TurningRadiusCalculator.SetConnectorTurningRadii(dataFileTransyt)

      TurningRadiusCalculator.SetGiveWayRadius(dataFileTransyt)

      ' Runs again after the path allocation.
      CycleTimeCalculator.CalculateCycleTimes(dataFileTransyt)

      ProfileFlowBuilder.ApplyProfileFlows(dataFileTransyt)

      GiveWayFlowUpdater.UpdateMaxFlowUnopposed(dataFileTransyt)

      QueueFlareUpdater.UpdateQueueFlareStorage(dataFileTransyt)

      LinkDataCopier.CopyMajorLinkData(dataFileTransyt)

      CollectionResultantUpdater.UpdateResultantItems(dataFileTransyt)

      For Each cs As ControllerStream In dataFileTransyt.TransytData.Network.ControllerStreams.ControllerStreams
         ' A fresh SignalControllerModel is built and rebuilt for each controller stream.
         Dim tfs As SignalControllerModel = New SignalControllerModel(dataFileTransyt, cs)

         tfs.Rebuild()

         For Each p As SignalPhase In cs.Phases.Phases
            ' Every phase takes the network's global StartingRedWithAmber value, overwriting any
            ' value set on the phase itself.
            p.StartingRedWithAmber.Value = dataFileTransyt.TransytData.Network.NetworkOptions.SignalsOptions.Advanced.StartingRedWithAmberGlobalValue.Value
         Next
      Next

      StageOffsetApplier.ApplyStageOffsets(dataFileTransyt)

      LocationColourAssigner.AssignLocationColours(dataFileTransyt)

      ExcelDemandSheets.Update(dataFileTransyt)

      If AppHost.ElvitroApplication.Demo Then
         RandomFlowGenerator.FillRandomFlows(dataFileTransyt)
      End If

      ' With several time segments each stream's summary (0) holds its flows over the modelled
      ' period, combined from its segments' flows as they stand (random ones too) by the schema's
      ' time aggregate for flows, as ResultsCalculator combines the results.
      If dataFileTransyt.TimeSegmentManager.NumberOfTimeSegments > 1 Then
         ' UpdatesEnabled is off while the summaries are written, and on again once every stream
         ' is done.
         dataFile.UpdatesEnabled = False
         For Each stream As TrafficStream In dataFileTransyt.TransytData.Network.GetAllTrafficStreams()
            ' Only flows with AttTimesegment above 0 are passed as children, and GetFlowAt(0) is
            ' the target. For example, with three segments, flows 1, 2 and 3 are combined into
            ' flow 0 in Time mode.
            Totalling.TotaliserHolder.DataTotaliser.TotalChildren(dataFileTransyt, stream.Flowss.Where(Function(flows) flows.AttTimesegment.Value > 0).Cast(Of Core.IModelObject)().ToList(), stream.GetFlowAt(0), Totalling.Totaliser.TotallingMode.Time)
         Next
         dataFile.UpdatesEnabled = True
      End If

      ' The status bar follows the lane analysis runner only when one exists; with none, the
      ' status is left as it was.
      If Not CType(dataFile, DataFileTransyt).LaneAnalysisRunner Is Nothing Then
         If CType(dataFile, DataFileTransyt).LaneAnalysisRunner.Running Then
            AppState.StatusManager.ShowStatus(Translator.Translate("Running simulation..."), True)
         Else
            AppState.StatusManager.ShowStatus(Translator.Translate("Ready"), False)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Before the recalculation, every list of time segment items (flows, results) holds one item
   ''' for each time segment of the network, and the summary (0) when there are several.
   ''' </summary>
   Public Overrides Sub PreUpdate(dataFile As DataFile, ByRef changesMade As Boolean)
      ' Starts at dataFile.Data, the model root, so every time segment item list reachable from it
      ' is visited.
      SyncTimeSegmentItems(dataFile.Data, dataFile.TimeSegmentManager.NumberOfTimeSegments)
   End Sub

   ''' <summary>
   ''' Recurses into each child that is not a time segment item, so time segment items are never
   ''' descended into. For each object, it collects the distinct runtime types of its direct time
   ''' segment item children. Each collected type is then aligned once for this parent through the
   ''' generic TimeSegmentAligner.SyncTimeSegmentItems, which is called by reflection because the
   ''' type is only known at run time.
   ''' </summary>
   Private Shared Sub SyncTimeSegmentItems(modelObject As Core.IModelObject, numberOfTimeSegments As Integer)
      Dim itemTypes As New List(Of Type)
      For Each child As Core.IModelObject In Global.Utilities.DataModelUtilities.UtilDataModelExploring.GetChildObjects(modelObject)
         If Not TypeOf child Is Core.ITimeSegmentItem Then
            SyncTimeSegmentItems(child, numberOfTimeSegments)
         ElseIf Not itemTypes.Contains(child.GetType()) Then
            itemTypes.Add(child.GetType())
         End If
      Next
      For Each itemType As Type In itemTypes
         ' GetMethod looks the method up by name alone, so a second public overload of that name
         ' would make it throw AmbiguousMatchException. Invoke with Nothing as target needs a
         ' Shared method, and the arguments are, in order, the parent, the segment count, True and
         ' False.
         GetType(Animation.TimeSegmentAligner).GetMethod("SyncTimeSegmentItems").MakeGenericMethod(itemType).Invoke(Nothing, New Object() {modelObject, numberOfTimeSegments, True, False})
      Next
   End Sub

   ''' <summary>
   ''' Upper-cases each analysis set's DemandSetToOptimise; for example, "ab" becomes "AB". A
   ''' Nothing value would throw on ToUpper.
   ''' </summary>
   Protected Overrides Sub AfterSetUpdates(dataFile As DataFile)
      For Each analysisSet As AnalysisSet In CType(dataFile, DataFileTransyt).TransytData.AnalysisSets.AnalysisSets
         analysisSet.DemandSetToOptimise.Value = analysisSet.DemandSetToOptimise.Value.ToUpper()
      Next
   End Sub

#Region "GUI Data Structure Conversion Functions"
   ''' <summary>
   ''' Passed to SynchronizeStringPairs to build an OD flow element from the parent matrix and a
   ''' heading pair. The key getter below must return the same pair for the synchroniser to
   ''' recognise the element.
   ''' </summary>
   Private Function ODMatrixFlowMatrixFlowelementConstructor(parent As FlowMatrix, FromLocation As String, ToLocation As String) As ODMatrixFlowMatrixFlowelement
      Dim element As New ODMatrixFlowMatrixFlowelement(parent)
      element.FromLocation.Value = FromLocation
      element.ToLocation.Value = ToLocation
      Return element
   End Function

   ''' <summary>
   ''' Identifies an OD flow element by its (FromLocation, ToLocation) tuple.
   ''' </summary>
   Private Function ODMatrixFlowMatrixFlowelementKeyGetter(RowHeading As ODMatrixFlowMatrixFlowelement) As Tuple(Of String, String)
      Return New Tuple(Of String, String)(RowHeading.FromLocation.Value, RowHeading.ToLocation.Value)
   End Function

   ''' <summary>
   ''' typeText is one of the keys made with CStr of a traffic type index, so CInt turns it back
   ''' into that index; a non-numeric key would throw InvalidCastException.
   ''' </summary>
   Private Function ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsConstructor(parent As OdMatrixFlowResult, typeText As String) As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows
      Dim element As New ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows(parent)
      element.Type.Value = CInt(typeText)
      Return element
   End Function

   ''' <summary>
   ''' Must return text equal to the key list entries; for example, Type 2 gives "2", which matches
   ''' the key made from index 2.
   ''' </summary>
   Private Function ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsKeyGetter(rowHeading As ODMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows) As String
      Return CStr(rowHeading.Type.Value)
   End Function

   ''' <summary>
   ''' Builds an assignment flow element with the heading pair as its locations, mirroring the OD
   ''' constructor.
   ''' </summary>
   Private Function AssignmentMatrixFlowMatrixFlowelementConstructor(parent As AssignmentFlowMatrix, FromLocation As String, ToLocation As String) As FlowElement
      Dim element As New FlowElement(parent)
      element.FromLocation.Value = FromLocation
      element.ToLocation.Value = ToLocation
      Return element
   End Function

   ''' <summary>
   ''' Identifies an assignment flow element by its (FromLocation, ToLocation) tuple.
   ''' </summary>
   Private Function AssignmentMatrixFlowMatrixFlowelementKeyGetter(RowHeading As FlowElement) As Tuple(Of String, String)
      Return New Tuple(Of String, String)(RowHeading.FromLocation.Value, RowHeading.ToLocation.Value)
   End Function

   ''' <summary>
   ''' Rebuilds the traffic type index from its text key with CInt, as for OD flows.
   ''' </summary>
   Private Function AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsConstructor(parent As AssignmentFlowResult, typeText As String) As AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows
      Dim element As New AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows(parent)
      element.Type.Value = CInt(typeText)
      Return element
   End Function

   ''' <summary>
   ''' Returns CStr of Type, so the result compares equal to the keys built from traffic type
   ''' indices.
   ''' </summary>
   Private Function AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlowsKeyGetter(rowHeading As AssignmentMatrixFlowMatrixFlowelementFlowsAndResultsNormalFlows) As String
      Return CStr(rowHeading.Type.Value)
   End Function

   ''' <summary>
   ''' FromPhase and ToPhase are phase UniqueIDs. Off-diagonal elements keep the IGelement's default
   ''' Value until it is set elsewhere.
   ''' </summary>
   Private Function IGtableElementConstructor(parent As IgPhaseRecord, FromPhase As String, ToPhase As String) As IGelement
      Dim element As New IGelement(parent)
      element.FromPhase.Value = FromPhase
      element.ToPhase.Value = ToPhase
      ' A phase has no intergreen to itself (-1: no constraint).
      If FromPhase = ToPhase Then element.Value.Value = -1
      Return element
   End Function

   ''' <summary>
   ''' Identifies an intergreen element by its (FromPhase, ToPhase) tuple.
   ''' </summary>
   Private Function IGtableKeyGetter(RowHeading As IGelement) As Tuple(Of String, String)
      Return New Tuple(Of String, String)(RowHeading.FromPhase.Value, RowHeading.ToPhase.Value)
   End Function

   ''' <summary>
   ''' Builds an interstage element from two stage UniqueIDs and leaves its value at the element's
   ''' default, diagonal included.
   ''' </summary>
   Private Function CMTableGelementConstructor(parent As InterstageMatrixTable, FromStage As String, ToStage As String) As InterstageElement
      Dim element As New InterstageElement(parent)
      element.FromStage.Value = FromStage
      element.ToStage.Value = ToStage
      Return element
   End Function

   ''' <summary>
   ''' Identifies an interstage element by its (FromStage, ToStage) tuple.
   ''' </summary>
   Private Function CMTableKeyGetter(RowHeading As InterstageElement) As Tuple(Of String, String)
      Return New Tuple(Of String, String)(RowHeading.FromStage.Value, RowHeading.ToStage.Value)
   End Function
#End Region

#Region "Link Name Conversion Functions Temp"

   ''' <summary>
   ''' Its signature matches RefreshDiagram, so it can be passed to Control.Invoke with an object
   ''' array of the data file and hard.
   ''' </summary>
   Public Delegate Sub DiagramRefreshDelegate(datafilejunctions As DataFileTransyt, hard As Boolean)

   ''' <summary>
   ''' Renames each link whose UniqueID is a negative number to the text after its first character.
   ''' Such a link becomes pedestrian when CheckForExcludeFromOptimisation holds for it; otherwise
   ''' it is excluded from results calculation.
   ''' </summary>
   Private Sub CheckLinks(dataFileTransyt As DataFileTransyt)
      For Each l As Link In dataFileTransyt.TransytData.Network.Links.Links
         Dim s0 As String = l.UniqueID.Value

         ' IsNumeric guards Val. For example, "A1" is skipped, while "-3.5" passes, and Mid then
         ' gives "3.5".
         If IsNumeric(s0) Then
            If Val(s0) < 0 Then
               Dim OldName As String = s0, NewName As String = Mid(s0, 2)

               If CheckForExcludeFromOptimisation(dataFileTransyt.TransytData, l) Then
                  l.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian
               Else
                  l.Modelling.ExcludeFromResultsCalculation.Value = True
               End If

               Dim mo As MetaString = l.UniqueID

               ' The value-change rules are called around the assignment, so OnBeforeChange sees
               ' the old name still in place and OnAfterChange sees the new one.
               RuleRegistry.OnValueChange.OnBeforeChange(dataFileTransyt, mo, OldName, NewName, False)

               mo.Value = NewName

               RuleRegistry.OnValueChange.OnAfterChange(dataFileTransyt, mo, OldName, NewName, False)

               ' MajorLink references holding the old name are updated by a separate scan over
               ' every link, the renamed link included.
               For Each l2 As Link In dataFileTransyt.TransytData.Network.Links.Links
                  If l2.MajorLink.Value = OldName Then l2.MajorLink.Value = NewName
               Next
            End If
         End If
      Next
   End Sub

   ''' <summary>
   ''' Starts the recursive check with an empty list of visited links.
   ''' </summary>
   Private Function CheckForExcludeFromOptimisation(TRANSYT As TRANSYTDATA, l0 As Link) As Boolean
      Return CheckForExcludeFromOptimisation(TRANSYT, New List(Of Link), l0)
   End Function

   ''' <summary>
   ''' Walks the links connected to l0, upstream and downstream. It returns True only when every
   ''' link reached through non-pedestrian links with numeric IDs of 0 or below ends in a pedestrian
   ''' link or one already visited. Any non-pedestrian link with a positive or non-numeric ID makes
   ''' it False. For example, link "-5" whose only neighbour is pedestrian link "7" gives True.
   ''' </summary>
   Private Function CheckForExcludeFromOptimisation(TRANSYT As TRANSYTDATA, LL As List(Of Link), l0 As Link) As Boolean
      ' The visited list stops cycles: a link met a second time counts as True, so it cannot turn
      ' the result False.
      If LL.Contains(l0) Then
         Return True
      Else
         LL.Add(l0)
      End If

      If l0.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian Then Return True

      If IsNumeric(l0.UniqueID.Value) Then
         If Val(l0.UniqueID.Value) > 0 AndAlso l0.TrafficType.Value <> LinkTrafficTypeSetting.TrafficType.Pedestrian Then
            Return False
         End If
      Else
         If l0.TrafficType.Value <> LinkTrafficTypeSetting.TrafficType.Pedestrian Then
            Return False
         End If
      End If

      ' Sources with no upstream object are skipped. Any other upstream object is cast to Link
      ' with CType before the check recurses into it.
      For Each s As LinkSourcesSource In l0.UpstreamLinkObj
         If Not s.UpstreamObj Is Nothing Then
            If Not CheckForExcludeFromOptimisation(TRANSYT, LL, CType(s.UpstreamObj, Link)) Then Return False
         End If
      Next

      ' Downstream objects are checked the same way, and the first False found ends the walk.
      For Each dl As LinkSourcesSource In l0.DownstreamLinkObjs
         If Not dl.DownstreamObj Is Nothing Then
            If Not CheckForExcludeFromOptimisation(TRANSYT, LL, dl.DownstreamObj) Then Return False
         End If
      Next

      Return True
   End Function
#End Region
End Class

End Namespace
