' Base class for importers that build a network inside a loaded data file. Derived classes
' implement LoadDataFile, and the protected and friend helpers fill the model. Most helpers follow
' one get-or-add pattern: look an item up by its key in its parent list, and if it is absent,
' create it with that key, append it, refresh the data file's cache and return it. Calling a
' helper again with the same key therefore returns the existing item instead of adding another, as
' long as the lookup finds what was added. The remaining methods translate imported integer codes
' such as weightings, dispersal and scaling factors into model settings.
Namespace TransytImport
    Friend MustInherit Class ModelImporterBase
        Implements IDataFileLoader

        ''' <summary>
        ''' Every helper reads and changes this data file. It starts as Nothing, so a derived class
        ''' must assign it before any helper is called, or the first member access throws
        ''' NullReferenceException.
        ''' </summary>
        Protected _dataFile As TRANSYT.DataFileNS.DataFileTransyt = Nothing
        Protected _importSettings As CardFileReader

        ''' <summary>
        ''' Each derived class shown forwards fileName and silent to TableImport.ImportFile, passing
        ''' its own converter or options object.
        ''' </summary>
        Public MustOverride Function LoadDataFile(fileName As String, silent As Boolean) As Framework.DataFileNS.DataFile Implements IDataFileLoader.LoadDataFile

        ''' <summary>
        ''' Protected, so only derived importers can be constructed; no state is set here.
        ''' </summary>
        Protected Sub New()

        End Sub

        ''' <summary>
        ''' Empties the optimisation order and the link, arm, controller stream and traffic node
        ''' lists so a network can be imported again from nothing. It then refreshes the cache, as
        ''' every helper here does after changing a list.
        ''' </summary>
        Friend Sub ClearImportedNetwork()
            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = New List(Of String)
            _dataFile.TransytData.Network.Links.Links.Clear()
            _dataFile.TransytData.Network.Arms.Arms.Clear()
            _dataFile.TransytData.Network.ControllerStreams.ControllerStreams.Clear()
            _dataFile.TransytData.Network.TrafficNodes.TrafficNodes.Clear()
            _dataFile.TransytData.RefreshCache()
        End Sub

        ''' <summary>
        ''' Finds the link with FindLink. If it is missing, the helper creates the link with the
        ''' given ID and neutral defaults: not signal-controlled, not give-way, no restricted flow,
        ''' zero length, and the placeholder traffic node name "&lt;&lt;ReplaceMe&gt;&gt;".
        ''' </summary>
        Friend Function GetOrAddLink(linkId As String) As TRANSYTDataModel.TRANSYTData.Link
            Dim link As TRANSYTDataModel.TRANSYTData.Link = _dataFile.TransytData.Network.FindLink(linkId)
            If link IsNot Nothing Then
                Return link
            Else
                Dim workingLinks As TransytResults.LinkCollection = _dataFile.TransytData.Network.Links
                Dim newLink As New TRANSYTDataModel.TRANSYTData.Link(workingLinks)
                newLink.UniqueID.Value = linkId
                ' The link joins the list before its fields are set. The cache refresh comes last,
                ' after every field is filled in.
                workingLinks.Links.Add(newLink)

                newLink.TrafficNode.Value = "<<ReplaceMe>>"
                newLink.HasRestrictedFlow.Value = False
                newLink.IsSignalControlled.Value = False
                newLink.IsGiveWay.Value = False
                newLink.Length.Value = FrameworkModelUnits.UnitDistance.Zero

                _dataFile.TransytData.RefreshCache()

                Return newLink
            End If
        End Function

        Friend Function GetOrAddCollection(collectionId As String) As TRANSYTDataModel.TRANSYTData.Collection
            ' The collection list is indexed directly by ID, and a Nothing result means the
            ' collection has to be created.
            Dim collection As TRANSYTDataModel.TRANSYTData.Collection = _dataFile.TransytData.Network.Collections.Collections(collectionId)
            If collection IsNot Nothing Then
                Return collection
            Else
                Dim workingCollections As TransytResults.NetworkCollections = _dataFile.TransytData.Network.Collections
                Dim newCollection As New TRANSYTDataModel.TRANSYTData.Collection(workingCollections)
                newCollection.UniqueID.Value = collectionId
                ' The items read are appended to none (a list field's default is "0", which names none).
                newCollection.CollectionItems.Value = ""
                workingCollections.Collections.Add(newCollection)

                _dataFile.TransytData.RefreshCache()

                Return newCollection
            End If
        End Function

        ''' <summary>
        ''' Uses the same pattern keyed by node ID. The new node gets only its UniqueID, and every
        ''' other field keeps its constructor default.
        ''' </summary>
        Friend Function GetOrAddTrafficNode(trafficNodeId As String) As TRANSYTDataModel.TRANSYTData.TrafficNode
            Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = _dataFile.TransytData.Network.GetTrafficNode(trafficNodeId)
            If trafficNode IsNot Nothing Then
                Return trafficNode
            Else
                Dim workingNodes As TransytResults.TrafficNodeCopier = _dataFile.TransytData.Network.TrafficNodes
                Dim newNode As New TRANSYTDataModel.TRANSYTData.TrafficNode(workingNodes)
                newNode.UniqueID.Value = trafficNodeId
                workingNodes.TrafficNodes.Add(newNode)

                _dataFile.TransytData.RefreshCache()

                Return newNode
            End If
        End Function

        ''' <summary>
        ''' Sources are keyed by source link ID within this link's own source list, so the same
        ''' source link ID under two links gives two separate entries. After the add, SetIndexes
        ''' runs over the whole source list with argument 0, and then the cache is refreshed.
        ''' </summary>
        Friend Function GetOrAddLinkSource(link As TRANSYTDataModel.TRANSYTData.Link, sourceLinkId As String) As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
            Dim source As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = link.Sources(sourceLinkId)
            If source IsNot Nothing Then
                Return source
            Else
                Dim workingSources As TRANSYTDataModel.TRANSYTData.LinkSources = link.Sources
                Dim newSource As New TRANSYTDataModel.TRANSYTData.LinkSourcesSource(workingSources)
                newSource.SourceLink.Value = sourceLinkId
                workingSources.Sources.Add(newSource)

                Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes _
                    (workingSources.Sources, 0)

                _dataFile.TransytData.RefreshCache()

                Return newSource
            End If
        End Function

        ''' <summary>
        ''' Unlike GetOrAddLinkSource, this returns the first source whose type is Uniform, whatever
        ''' its source link. If there is none, it adds one with type Uniform and no source link set,
        ''' so this helper never gives a link a second Uniform source.
        ''' </summary>
        Friend Function GetOrAddSourceByType(link As TRANSYTDataModel.TRANSYTData.Link) As TRANSYTDataModel.TRANSYTData.LinkSourcesSource
            For Each source In link.Sources.Sources
                If source.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Uniform Then
                    Return source
                End If
            Next

            'actually add the new source
            Dim workingSources As TRANSYTDataModel.TRANSYTData.LinkSources = link.Sources
            Dim newSource As New TRANSYTDataModel.TRANSYTData.LinkSourcesSource(workingSources)
            newSource.SourceType.Value = TransytResults.SourceTypeProperty.SourceTypeKind.Uniform
            workingSources.Sources.Add(newSource)
            Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes(workingSources.Sources, 0)

            _dataFile.TransytData.RefreshCache()

            Return newSource
        End Function

        ''' <summary>
        ''' Adds a flow entry for the time segment when none exists. Unlike the other helpers, it
        ''' does no cache refresh. It also returns whatever getFlowsObj finds after the add, not
        ''' newFlows itself, so the caller gets Nothing if that lookup does not see the new entry.
        ''' </summary>
        Friend Function GetOrAddFlow(link As TRANSYTDataModel.TRANSYTData.Link, timeSegment As Integer) As TransytResults.LinkFlow
            If link.Flows.getFlowsObj(timeSegment) IsNot Nothing Then
                Return link.Flows.getFlowsObj(timeSegment)
            Else
                Dim newFlows As New TransytResults.LinkFlow(link.Flows)
                newFlows.AttTimesegment.Value = timeSegment
                link.Flows.Flowss.Add(newFlows)

                Return link.Flows.getFlowsObj(timeSegment)
            End If
        End Function

        ''' <summary>
        ''' Works like GetOrAddFlow but on the source's own flows, looked up through the source's
        ''' default indexer by time segment. Again there is no cache refresh, and the result is read
        ''' back through that indexer.
        ''' </summary>
        Friend Function GetOrAddSourceFlow(source As TRANSYTDataModel.TRANSYTData.LinkSourcesSource, timeSegment As Integer) As TransytResults.FlowsElement
            If source(timeSegment) IsNot Nothing Then
                Return source(timeSegment)
            Else
                Dim newFlows As New TransytResults.FlowsElement(source)
                newFlows.AttTimesegment.Value = timeSegment
                source.Flowss.Add(newFlows)

                Return source(timeSegment)
            End If
        End Function

        ''' <summary>
        ''' Conflicts are keyed by their Index value. A new conflict gets the requested index, and
        ''' then SetIndexes runs over the whole conflict list with argument 0.
        ''' </summary>
        Friend Function GetOrAddGiveWayConflict(link As TRANSYTDataModel.TRANSYTData.Link, index As Integer) As TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict
            Dim conflict As TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict = link.GiveWayData.GetConflict(index)
            If conflict IsNot Nothing Then
                Return conflict
            Else
                Dim workingConflicts As TRANSYTDataModel.TRANSYTData.LinkGiveWayData = link.GiveWayData
                Dim newConflict As New TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict(workingConflicts)
                newConflict.Index.Value = index
                workingConflicts.Conflicts.Add(newConflict)

                Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes(workingConflicts.Conflicts, 0)

                _dataFile.TransytData.RefreshCache()

                Return newConflict
            End If
        End Function

        ''' <summary>
        ''' Flares are keyed by index through link.GetFlare. As with conflicts, SetIndexes runs over
        ''' the flare list after the add.
        ''' </summary>
        Friend Function GetOrAddFlare(link As TRANSYTDataModel.TRANSYTData.Link, index As Integer) As TRANSYTDataModel.TRANSYTData.LinkFlaresFlare
            Dim flare As TRANSYTDataModel.TRANSYTData.LinkFlaresFlare = link.GetFlare(index)
            If flare IsNot Nothing Then
                Return flare
            Else
                Dim workingFlares As TransytResults.LinkFlaresCollection = link.Flares
                Dim newFlare As New TRANSYTDataModel.TRANSYTData.LinkFlaresFlare(workingFlares)
                newFlare.Index.Value = index
                workingFlares.Flares.Add(newFlare)

                Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes _
                    (workingFlares.Flares, 0)

                _dataFile.TransytData.RefreshCache()

                Return newFlare
            End If
        End Function

        ''' <summary>
        ''' Streams are keyed by ID across the whole network through GetControllerStream.
        ''' </summary>
        Friend Function GetOrAddControllerStream(streamId As String) As TRANSYTDataModel.TRANSYTData.ControllerStream
            Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = _dataFile.TransytData.Network.GetControllerStream(streamId)
            If controllerStream IsNot Nothing Then
                Return controllerStream
            Else
                Dim workingStreams As TransytResults.ControllerStreamContainer = _dataFile.TransytData.Network.ControllerStreams
                Dim newStream As New TRANSYTDataModel.TRANSYTData.ControllerStream(workingStreams)
                newStream.UniqueID.Value = streamId
                workingStreams.ControllerStreams.Add(newStream)

                _dataFile.TransytData.RefreshCache()

                Return newStream
            End If
        End Function

        ''' <summary>
        ''' Phases are looked up per stream through the stream's default indexer, so equal phase IDs
        ''' in different streams are different phases.
        ''' </summary>
        Friend Function GetOrAddSignalPhase(controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, phaseId As String) As TRANSYTDataModel.TRANSYTData.SignalPhase
            Dim signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase = controllerStream(phaseId)

            If signalPhase IsNot Nothing Then
                Return signalPhase
            Else
                Dim workingPhases As TransytResults.ControllerPhases = controllerStream.Phases
                Dim newPhase As New TRANSYTDataModel.TRANSYTData.SignalPhase(workingPhases)

                newPhase.UniqueID.Value = phaseId
                workingPhases.Phases.Add(newPhase)

                _dataFile.TransytData.RefreshCache()

                Return newPhase
            End If
        End Function

        ''' <summary>
        ''' Library stages, and the stage sequences below, are keyed by ID within one controller
        ''' stream. No SetIndexes call follows these adds.
        ''' </summary>
        Friend Function GetOrAddLibraryStage(controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, stageId As String) As TRANSYTDataModel.TRANSYTData.LibraryStage
            Dim libStage As TRANSYTDataModel.TRANSYTData.LibraryStage = controllerStream.getLibraryStageObjByID(stageId)

            If libStage IsNot Nothing Then
                Return libStage
            Else
                Dim workingStageLibrary As TransytResults.StageLibraryCollection = controllerStream.StageLibrary
                Dim newStage As New TRANSYTDataModel.TRANSYTData.LibraryStage(workingStageLibrary)

                newStage.UniqueID.Value = stageId
                workingStageLibrary.LibraryStages.Add(newStage)

                _dataFile.TransytData.RefreshCache()

                Return newStage
            End If
        End Function

        Friend Function GetOrAddStageSequence(controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, sequenceId As String) As TRANSYTDataModel.TRANSYTData.StageSequence
            Dim stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence = controllerStream.getStageSequenceObjByID(sequenceId)

            If stageSequence IsNot Nothing Then
                Return stageSequence
            Else
                Dim workingStageSequences As TransytResults.StageSequenceSet = controllerStream.StageSequences
                Dim newSequence As New TRANSYTDataModel.TRANSYTData.StageSequence(workingStageSequences)

                newSequence.UniqueID.Value = sequenceId
                workingStageSequences.StageSequences.Add(newSequence)

                _dataFile.TransytData.RefreshCache()

                Return newSequence
            End If
        End Function

        ''' <summary>
        ''' Delays are keyed by integer index within the stream. Unlike the conflict and flare
        ''' helpers, no SetIndexes call follows the add.
        ''' </summary>
        Friend Function GetOrAddPhaseDelay(controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, index As Integer) As TRANSYTDataModel.TRANSYTData.PhaseDelay
            Dim delay As TRANSYTDataModel.TRANSYTData.PhaseDelay = controllerStream.getDelayObjByIndex(index)

            If delay IsNot Nothing Then
                Return delay
            Else
                Dim workingDelays As TransytResults.PhaseDelayCollection = controllerStream.Delays
                Dim newDelay As New TRANSYTDataModel.TRANSYTData.PhaseDelay(workingDelays)

                newDelay.Index.Value = index
                workingDelays.Delays.Add(newDelay)

                _dataFile.TransytData.RefreshCache()

                Return newDelay
            End If
        End Function

        ''' <summary>
        ''' Green periods belong to a phase and are found through the phase's default indexer by
        ''' index. After the add, SetIndexes runs over that phase's green period list.
        ''' </summary>
        Friend Function GetOrAddGreenPeriod(signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase, index As Integer) As TRANSYTDataModel.TRANSYTData.GreenPeriod
            Dim greenPeriod As TRANSYTDataModel.TRANSYTData.GreenPeriod = signalPhase(index)

            If greenPeriod IsNot Nothing Then
                Return greenPeriod
            Else
                Dim workingGreenPeriods As TransytResults.GreenPeriodCollection = signalPhase.GreenPeriods
                Dim newPeriod As New TRANSYTDataModel.TRANSYTData.GreenPeriod(workingGreenPeriods)

                newPeriod.Index.Value = index
                workingGreenPeriods.GreenPeriods.Add(newPeriod)

                Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes _
                    (workingGreenPeriods.GreenPeriods, 0)

                _dataFile.TransytData.RefreshCache()

                Return newPeriod
            End If
        End Function

        ''' <summary>
        ''' Intergreen elements are keyed by an ordered pair of phases, so "A" to "B" and "B" to "A"
        ''' are separate elements.
        ''' </summary>
        Friend Function GetOrAddIntergreen(controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream, fromPhase As String, toPhase As String) As TRANSYTDataModel.TRANSYTData.IGelement
            Dim ige As TRANSYTDataModel.TRANSYTData.IGelement = controllerStream.IntergreenMatrix.FromToElement(fromPhase, toPhase)

            If ige IsNot Nothing Then
                Return ige
            Else
                Dim workingIGelements As TransytResults.IgPhaseRecord = controllerStream.IntergreenMatrix
                Dim newElement As New TRANSYTDataModel.TRANSYTData.IGelement(workingIGelements)

                newElement.FromPhase.Value = fromPhase
                newElement.ToPhase.Value = toPhase
                workingIGelements.IGelements.Add(newElement)

                _dataFile.TransytData.RefreshCache()

                Return newElement
            End If
        End Function

        ''' <summary>
        ''' CFP graphs live under the reporting options, not the network, so ClearImportedNetwork
        ''' leaves them in place. The index is set through the IHasIndex interface before the add.
        ''' </summary>
        Friend Function GetOrAddCfpGraph(index As Integer) As TRANSYTDataModel.TRANSYTData.CFPGraph
            Dim graph As TRANSYTDataModel.TRANSYTData.CFPGraph = _dataFile.TransytData.Options.Reporting.CFPGraphs.GetGraph(index)
            If graph IsNot Nothing Then
                Return graph
            Else
                Dim workingGraphs As TransytResults.CfpGraphCollection = _dataFile.TransytData.Options.Reporting.CFPGraphs
                Dim newGraph As New TRANSYTDataModel.TRANSYTData.CFPGraph(workingGraphs)
                DirectCast(newGraph, Framework.DataModel.IHasIndex).Index.Value = index
                workingGraphs.CFPGraphs.Add(newGraph)

                Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes(workingGraphs.CFPGraphs, 0)

                _dataFile.TransytData.RefreshCache()

                Return newGraph
            End If
        End Function

        ''' <summary>
        ''' Labels live under Netcon, also outside the lists that ClearImportedNetwork empties.
        ''' </summary>
        Friend Function GetOrAddLabel(index As Integer) As TransytResults.NetconLabelItem
            Dim label As TransytResults.NetconLabelItem = _dataFile.TransytData.Netcon.Labels.GetLabel(index)
            If label IsNot Nothing Then
                Return label
            Else
                Dim workingLabels As TransytResults.LabelList = _dataFile.TransytData.Netcon.Labels
                Dim newLabel As New TransytResults.NetconLabelItem(workingLabels)
                newLabel.Index.Value = index
                workingLabels.Labels.Add(newLabel)

                Utilities.DataModelUtilities.UtilDataModelGenericModification.SetIndexes(workingLabels.Labels, 0)

                _dataFile.TransytData.RefreshCache()

                Return newLabel
            End If
        End Function

        ''' <summary>
        ''' Normalises a give-way link's first two conflicts and starts PercentageOpposed at 100.
        ''' Both conflicts are fetched through GetOrAddGiveWayConflict, so they are created first if
        ''' the link had fewer than two.
        ''' </summary>
        Protected Sub FixGiveWayConflicts(link As TRANSYTDataModel.TRANSYTData.Link, silent As Boolean)
            Dim numConflicts As Integer = link.GiveWayData.Conflicts.Count
            link.GiveWayData.PercentageOpposed.Value = 100

            Dim conflict1 As TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict = Me.GetOrAddGiveWayConflict(link, 1)
            Dim conflict2 As TRANSYTDataModel.TRANSYTData.LinkGiveWayDataConflict = Me.GetOrAddGiveWayConflict(link, 2)

            'Checks where the controlling link (#1) is set to zero...
            If conflict1.ControllingLink.Value = "0" Then

                Dim linkName As String = link.UniqueID.Value

                'If controlling link one is set to zero, move all other setting 
                'to following conflict, roll back the array for all conflicts.

                conflict1.ControllingLink.Value = conflict2.ControllingLink.Value
                conflict2.ControllingLink.Value = ""

                ' Example: slot 1 holds "0", slot 2 holds "L7", and OpposedByConflict1Only is 30.
                ' After the shift, slot 1 holds "L7", slot 2 is empty, PercentageOpposed is 70 and
                ' OpposedByConflict1Only is 0.
                link.GiveWayData.PercentageOpposed.Value = 100 - link.GiveWayData.OpposedByConflict1Only.Value
                link.GiveWayData.OpposedByConflict1Only.Value = 0

                'The slope coefficients need to get swapped as the arms have been swapped
                Dim slopeTemp As Double = conflict1.SlopeCoefficient.Value
                Dim slopeTemp2 As Double = conflict2.SlopeCoefficient.Value
                conflict1.SlopeCoefficient.Value = slopeTemp2
                conflict2.SlopeCoefficient.Value = slopeTemp

                ' The message is shown only when not silent; the conversion above happens either
                ' way.
                If Not silent Then
                    MsgBox(String.Format(
                           Localisation.Translator.Translate("Link {0} is a give-way link with its first controlling link set to zero.  This has been converted to use equivalent data; please check this link's give-way data."),
                           linkName), MsgBoxStyle.Information)
                End If
            End If

            ' Any conflict whose controlling link is empty at this point is removed from its
            ' parent list. After the shift above, this always removes conflict 2. Removal goes
            ' through each conflict's Parent, not through link.GiveWayData.
            If conflict1.ControllingLink.Value = "" Then
                conflict1.Parent.Conflicts.Remove(conflict1)
            End If

            If conflict2.ControllingLink.Value = "" Then
                conflict2.Parent.Conflicts.Remove(conflict2)
            End If
        End Sub

        ''' <summary>
        ''' A code of 0 becomes 100 and -9999 becomes 0; any other value, including other negatives,
        ''' is stored unchanged. The 0 test runs before the -9999 test, so a -9999 turned into 0 is
        ''' not then turned into 100. Example: stop 0 and delay -9999 store 100 and 0.
        ''' </summary>
        Protected Sub SetWeighting(
            link As TRANSYTDataModel.TRANSYTData.Link, stopWeighting As Integer, delayWeighting As Integer)
            If stopWeighting = 0 Then stopWeighting = 100
            If stopWeighting = -9999 Then stopWeighting = 0
            If delayWeighting = 0 Then delayWeighting = 100
            If delayWeighting = -9999 Then delayWeighting = 0

            link.Modelling.StopWeighting.Value = stopWeighting
            link.Modelling.DelayWeighting.Value = delayWeighting
        End Sub

        ''' <summary>
        ''' Chooses the dispersal type from the coefficient's sign: 0 means network default, a
        ''' negative value means none, and a positive value means custom. The raw coefficient is
        ''' stored in every case, even when it is 0 or negative.
        ''' </summary>
        Protected Sub SetNormalDispersal(link As TRANSYTDataModel.TRANSYTData.Link, dispersalCoefficient As Integer)
            If dispersalCoefficient = 0 Then
                link.Modelling.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.NetworkDefault
            ElseIf dispersalCoefficient < 0 Then
                link.Modelling.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.None
            Else
                link.Modelling.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom

            End If
            link.Modelling.Advanced.NormalDispersalCoefficient.Value = dispersalCoefficient

            ' Only custom dispersal gets a travel time coefficient, 100 / (d / 100 + 1), where
            ' VB's "/" divides in floating point. Because d is positive here, the divisor is above
            ' 1 and the result is below 100. Example: d = 35 gives 100 / 1.35, about 74.07.
            If link.Modelling.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom Then
                link.Modelling.Advanced.NormalTravelTimeCoefficient.Value = (100 * (1 / (dispersalCoefficient / 100 + 1)))
            End If
        End Sub

        ''' <summary>
        ''' A factor of 0 becomes 100 for either input. The single flow factor is written to both
        ''' the vehicle and pedestrian scaling factors.
        ''' </summary>
        Protected Sub SetScalingFactors(trafficOptions As TransytResults.TrafficOptionsSection, flowScalingFactor As Integer, cruiseScalingFactor As Integer)
            If flowScalingFactor = 0 Then flowScalingFactor = 100
            If cruiseScalingFactor = 0 Then cruiseScalingFactor = 100
            trafficOptions.VehicleFlowScalingFactor.Value = flowScalingFactor
            trafficOptions.PedestrianFlowScalingFactor.Value = flowScalingFactor
            trafficOptions.Advanced.CruiseScalingFactor.Value = cruiseScalingFactor
        End Sub

        ''' <summary>
        ''' Expresses value as a percentage of baseValue. Zero or negative gives 100, a base of 100
        ''' passes value through, and otherwise value / baseValue * 100 is rounded. When not silent,
        ''' the user confirms through ConfirmSuppressable keyed by settingKey, and declining returns
        ''' value unscaled. Example: value 50 with base 200 gives 25.
        ''' </summary>
        Private Function RescaleValue(messageFormat As String, settingKey As String, itemName As String, silent As Boolean, baseValue As Integer, value As Integer) As Integer
            If value <= 0 Then
                Return 100

            ElseIf baseValue = 100 Then
                Return value

            Else
                If silent = False Then
                    ' The format string receives the item name as {0}, the value as {1} and the
                    ' base as {2}.
                    Dim message As String = String.Format(messageFormat, (itemName), value, baseValue)
                    Dim results As Boolean = ImportUtilityHolder.UtilImport.ConfirmSuppressable(settingKey, Localisation.Translator.Translate("TRANSYT 12 Import"), message)

                    If results Then
                        ' Math.Round rounds halves to the even neighbour. So value 5 with base 200
                        ' gives 2.5, which rounds to 2, while 7 with base 200 gives 3.5, which
                        ' rounds to 4.
                        value = Math.Round(value / baseValue * 100)
                    End If

                Else
                    ' Silent imports always rescale, without asking.
                    value = Math.Round(value / baseValue * 100)

                End If
                Return value

            End If
        End Function

        ''' <summary>
        ''' Shows its notice every time it is called. It takes no silent flag, so callers must check
        ''' silent before calling it.
        ''' </summary>
        Protected Sub ShowEquisatWarning()
            MsgBox(String.Format(Localisation.Translator.Translate("EQUISAT is no longer the default option for generating initial timings, therefore the EQUISAT setting in your file is ignored.  You may wish to use the new Auto-Redistribute option (the replacement for EQUISAT) or run EQUISAT from the Timings Diagram."), vbCrLf & vbCrLf), MsgBoxStyle.Information)
        End Sub

    End Class

End Namespace
