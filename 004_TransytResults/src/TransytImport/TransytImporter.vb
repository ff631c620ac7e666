' Converts a fixed-column TRANSYT 7F card file into a new TRANSYT data file and then prepares that
' file's network diagram. LoadDataFile creates the data file, and ReadFromTransyt stores the first
' line as the title. Each later line is dispatched by its record code to a Process handler. Some
' handlers write straight into the data model, while others, mainly stage cards 11–17 and 21–27,
' only fill per-controller dictionaries that BuildControllerStreams turns into phases, stages, a
' sequence, phase delays and stage minimums once every card has been read. Card order matters
' because handlers read state left by earlier cards (units, cruise mode, dispersion coefficient,
' stage cards). Each card's exception is collected as a warning, and after reading the file is
' range-checked, renamed and laid out.
Imports System.Xml
Imports App.Common
Imports App.Serialization
Imports App.SignalDefaults
Imports Framework.DataModel.Types
Imports Framework.GenericClasses.Geometry
Imports Localisation
Imports SignalModel
Imports TransytSignals.Model


Namespace TransytImport
    ''' <summary>
    ''' Card handlers share state only through the private fields below, and each one reads its
    ''' values from _importSettings' current line.
    ''' </summary>
    Friend Class TransytImporter
        Inherits ModelImporterBase

        ''' <summary>
        ''' Runs the whole import in a fixed order: create the file, read all cards, build
        ''' controllers, range-check, separate traffic nodes, rename, then lay out the diagram. The
        ''' returned file is _dataFile, which is also the object every handler writes into.
        ''' </summary>
        Public Overrides Function LoadDataFile(ByVal importPath As String, ByVal flag As Boolean) As Framework.DataFileNS.DataFile
            ' Import TRANSYT File
            AppState.StatusManager.ShowStatus(Translator.Translate("Importing TRANSYT 7F File..."), True)

            ' Create a new DataFileTransyt
            Try
                ' Any failure while creating or naming the new file is replaced by one generic
                ' exception, so the inner message is not passed on to the caller.
                _dataFile = New TRANSYT.DataFileNS.DataFileTransyt(False)
                _dataFile.FileName.FileName = importPath
                Dim fileName As String = String.Format(Translator.Translate("Import of {0}{1}"), _dataFile.FileName.FileNameNoExtensionOrPath, AppHost.ElvitroApplication.FileExtension)
                ' The new file name is "Import of <source name><app extension>" placed in the
                ' source file's folder, and GetAFileName is given that path so it can return the
                ' name actually used.
                fileName = AppState.FileManager.GetAFileName(System.IO.Path.Combine(_dataFile.FileName.Path, fileName))
                _dataFile.FileName.FileName = fileName
                ' Marked dirty because the file only exists in memory at this point.
                _dataFile.SetDirty()
                _dataFile.Data.AttFileOrigin.Value = "Import from T7F"

            Catch
                Throw New Exception("Template file could not be created")
            End Try

            AppState.StatusManager.ShowStatus(Translator.Translate("Importing TRANSYT 7F File..."), True)

            ' The imported network is cleared before any card is read, so handlers start from an
            ' empty set of links and nodes.
            ClearImportedNetwork()
            _dataFile.TransytData.Mode.AdvancedMode.Value = True
            ' Created here rather than at the field, so each LoadDataFile starts with no stage
            ' cards; cards 18 and 21–27 look up entries added by cards 11–17.
            _stageCards = New Dictionary(Of Integer, CardNode)()

            ' Read Data
            ReadFromTransyt(importPath)
            ' Refreshes after reading so that the range check and the traversal helpers below see
            ' the new links and nodes.
            _dataFile.RaiseRefresh(True, Nothing)

            'Fix data that is out of bounds
            Try
                ' Out-of-range values are passed to CheckMinMax with True. A failure here is only
                ' reported in a message box, and the import continues with whatever data it has.
                Utilities.DataModelUtilities.UtilDataModelValidation.CheckMinMax(_dataFile, True)
            Catch ex As Exception
                MsgBox(String.Format(Translator.Translate("Error while range checking data: {0}"), ex.Message), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
            End Try

            ' The three traversal helpers run as a group: placeholders are assigned, self-fed
            ' nodes are separated, and the placeholders are then cleared again.
            LinkTraversalHelper.AssignPlaceholderTrafficNodes(_dataFile)
            LinkTraversalHelper.SeparateSelfFedTrafficNodes(_dataFile)
            LinkTraversalHelper.ClearPlaceholderTrafficNodes(_dataFile)

            ' Runs after the controllers are built. Renaming comes before layout so that the names
            ' from Inter and Linkn lines are on the nodes and links before the diagram is placed.
            ReportSneakers()
            RenameNodesAndLinks()
            ' Uses _layoutOrientation from card 10, so the layout choice depends on that card
            ' having been read.
            ApplyDiagramLayout()

            MsgBox(Translator.Translate("TRANSYT 7F import completed.  Please review the new network carefully before running the file."), MsgBoxStyle.Information, Translator.Translate("File Import"))

            _dataFile.RaiseRefresh(True, Nothing)
            Return _dataFile
        End Function
        ''' <summary>
        ''' Scales every link's stop weighting by _stopWeightingFactor after all weighting cards
        ''' have run. The factor stays 1.0 unless card 1 has the value -2 in its field at 41, which
        ''' sets it to 0 and so zeroes every stop weighting. CInt rounds the product to the nearest
        ''' integer, with halves going to the even neighbour.
        ''' </summary>
        Private Sub ApplyStopWeightingFactor()
            For Each Link As TRANSYTDataModel.TRANSYTData.Link In _dataFile.TransytData.Network.Links.Links
                Dim db As Double = Link.Modelling.StopWeighting.Value
                db *= _stopWeightingFactor
                Link.Modelling.StopWeighting.Value = CInt(db)
            Next
        End Sub
        ''' <summary>
        ''' Renames the existing nodes that were previously generated
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub RenameNodesAndLinks()
            ' Names are matched by node ID. A name whose ID has no traffic node is skipped without
            ' any warning.
            For Each nodeId As String In _intersectionNames.Keys
                Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = _dataFile.TransytData.Network.GetTrafficNode(nodeId)
                If trafficNode IsNot Nothing Then
                    trafficNode.Name.Value = _intersectionNames(nodeId)
                End If
            Next

            ' For every start/end pair named by a Linkname line, all diagram links with those two
            ' node IDs are scanned. Every link that matches gets the name, and links missing
            ' either end node are passed over.
            For Each startNodeId As String In _linkNames.Keys
                For Each endNodeId As String In _linkNames(startNodeId).Keys
                    For Each Link As TransytDiagram.DiagramLink In _dataFile.DiagramDataTransyt.WorldTransyt.Links
                        If Link.StartTrafficNode IsNot Nothing AndAlso Link.EndTrafficNode IsNot Nothing Then
                            If Link.StartTrafficNode.ID = startNodeId And Link.EndTrafficNode.ID = endNodeId Then
                                Link.xDataNodeItemLink.Name.Value = _linkNames(startNodeId)(endNodeId)
                            End If
                        End If
                    Next
                Next
            Next
        End Sub
        ''' <summary>
        ''' Used if the nodes are presisted, instead of being regenerated each time the diagram has been imported
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub EstimateTrafficNodePositions()
            ' Positions are estimated only for diagram traffic nodes that have no controller
            ' stream with the same ID in the diagram world. Each such node is placed at the plain
            ' average of its neighbours: the start nodes of its upstream links and the end nodes
            ' of its downstream links.
            For Each diagramWorldNode As TransytDiagram.TrafficNodeDiagram In _dataFile.DiagramDataTransyt.WorldTransyt.TrafficNodes
                If _dataFile.DiagramDataTransyt.WorldTransyt.FindControllerStream(diagramWorldNode.ID) Is Nothing Then
                    ' traffic node was not presisted, must attempt estimation of location
                    Dim average As New Vector3D(0, 0, 0)
                    Dim values As Integer = 0
                    For Each diagramWorldLink As TransytDiagram.DiagramLink In diagramWorldNode.UpstreamLinks
                        If diagramWorldLink.StartTrafficNode IsNot Nothing Then
                            average = average + diagramWorldLink.StartTrafficNode.Position.RawValue
                            values += 1
                        End If
                    Next
                    For Each diagramWorldLink As TransytDiagram.DiagramLink In diagramWorldNode.DownstreamLinks
                        If diagramWorldLink.EndTrafficNode IsNot Nothing Then
                            average = average + diagramWorldLink.EndTrafficNode.Position.RawValue
                            values += 1
                        End If
                    Next
                    ' For example, neighbours at (0,0) and (100,200) put the node at (50,100)
                    ' before the position is snapped and committed.
                    diagramWorldNode.Position.RawValue = average / values
                    diagramWorldNode.Position.SnapAndCommit()
                End If
            Next
        End Sub
        ''' <summary>
        ''' Chooses a layout from the card 10 orientation value, places the links with it, and then
        ''' sets each link's left, ahead and right user-movement flags from the direction that same
        ''' layout reports.
        ''' </summary>
        Private Sub ApplyDiagramLayout()

            Dim layout As TransytDiagram.LayoutBase

            ' Values 10 to 14 select StandardLayout with orientations 0 to 4; for example, 12
            ' gives orientation 2.
            If _layoutOrientation >= 10 And _layoutOrientation <= 14 Then
                Dim standard As New TransytDiagram.StandardLayout(_dataFile)
                standard.orientation = Math.Max(Math.Min(_layoutOrientation - 10, 4), 0)
                layout = standard
            Else
                Dim alternate As New TransytDiagram.AlternateLayout(_dataFile)
                ' Every other value, including the default 0 when there is no card 10, uses
                ' AlternateLayout with value-1 clamped to 0..4. For example, 0 gives 0, 3 gives 2
                ' and 20 gives 4.
                alternate.orientation = Math.Max(Math.Min(_layoutOrientation - 1, 4), 0)
                layout = alternate
            End If

            ' Estimated positions are set before PlaceLinks, so links are placed between nodes
            ' that already have coordinates.
            EstimateTrafficNodePositions()
            TransytDiagram.DiagramStateHelper.PlaceLinks(_dataFile.DiagramDataTransyt, layout)
            TransytDiagram.DiagramStateHelper.AutolinkAllElements(_dataFile.DiagramDataTransyt)

            For Each Link As TransytDiagram.DiagramLink In _dataFile.DiagramDataTransyt.WorldTransyt.Links
                Dim direction As TransytDiagram.MovementDirection = layout.GetMovementDirection(Link)
                ' Each flag is the result of a comparison, so at most one of the three movements
                ' is True for a link, and all three are False for any other direction.
                Link.xDataNodeItemLink.Netcon.LeftUserMovement.Value = direction = TransytDiagram.MovementDirection.Left
                Link.xDataNodeItemLink.Netcon.AheadUserMovement.Value = direction = TransytDiagram.MovementDirection.Ahead
                Link.xDataNodeItemLink.Netcon.RightUserMovement.Value = direction = TransytDiagram.MovementDirection.Right
            Next

        End Sub

        ''' <summary>
        ''' Reads the card file from start to end through a CardFileReader kept in _importSettings,
        ''' which the handlers read their fields from and add warnings to. An exception in any
        ''' handler becomes a card error, and reading goes on with the next line. This means a card
        ''' that depends on an earlier one, such as card 18 needing its card 11–17, only loses that
        ''' card.
        ''' </summary>
        Private Sub ReadFromTransyt(ByVal ImportPath As String)
            _importSettings = New CardFileReader(ImportPath)
            Dim firstLine As Boolean = True
            Do
                Try
                    ' The first line is never dispatched by code; all of its text becomes the file
                    ' title.
                    If firstLine Then
                        _dataFile.TransytData.FileDescription.Title.Value = _importSettings.ToString()
                        firstLine = False
                    Else
                        Dim value As String = _importSettings.GetCurrentRecordCode().Trim
                        Select Case value
                            Case "Inter"
                                ProcessIntersection()
                            Case "Linkn"
                                ProcessLinkName()
                            ' Cards 1 and -1 set the units and cruise mode used by cards 10, 28
                            ' and the source entries. Until one has been read, _speedUnits and
                            ' _distanceUnits are Nothing and those cards fail into card errors.
                            Case "-1", "1"
                                ProcessNetworkOptions()
                            Case "2"
                                ProcessOptimisationOrder()
                            Case "7"
                                ProcessSharedLinks()
                            Case "10"
                                ProcessSignalOperatingConditions()
                            ' Negative and positive card codes are treated alike here;
                            ' ProcessStageInformation sees the same current line either way.
                            Case "11", "12", "13", "14", "15", "16", "17", "-12", "-13", "-14", "-15", "-16", "-17"
                                ProcessStageInformation()
                            Case "18"
                                ProcessStageTimings()
                            ' Cards 21–27 take two forms: the first line of a run is stage data
                            ' and a repeat of the same code is a phase list. ProcessLinkParameters
                            ' tells them apart by comparing with the previous record code.
                            Case "21", "22", "23", "24", "25", "26", "27"
                                ProcessLinkParameters()
                            Case "28", "-28"
                                ProcessLinkData()
                            Case "29", "-29"
                                ProcessGiveWayParameters()
                            Case "30"
                                ProcessWeightings()
                            Case "34"
                                ProcessQueueStorage()
                            Case "35"
                                ProcessIgnoredCard35()
                            Case "36"
                                ProcessIgnoredCard36()
                            Case "37"
                                ProcessDelayWeightings()
                            Case "38"
                                ProcessStopWeightings()
                            Case "39"
                                ProcessNormalDispersal()
                            Case "40"
                                ProcessCfpGraphs()
                            Case "42"
                                ProcessLinkSequences()
                            Case "61"
                                ProcessSequenceComments()
                            Case "70"
                                ProcessNodeCoordinate()
                            ' Once a 90–93 card is reached, this inner loop consumes every
                            ' remaining line. It acts only on Inter and Linkn lines, so any other
                            ' card code later in the file is not processed.
                            Case "90", "91", "92", "93"
                                Do
                                    Dim commentCode As String = _importSettings.GetCurrentRecordCode().Trim
                                    If commentCode = "Inter" Then
                                        ProcessIntersection()
                                    ElseIf commentCode = "Linkn" Then
                                        ProcessLinkName()
                                    End If
                                Loop While _importSettings.AdvanceLine()
                            Case "291"
                                ProcessFlares()
                        End Select
                    End If

                Catch ex As Exception
                    ' The exception message is kept as a warning and the rest of the failing card
                    ' is skipped.
                    _importSettings.AddCardError(ex.Message)
                End Try
            Loop While _importSettings.AdvanceLine()
            _importSettings.CloseReader()

            ' Random delay mode is always set to Improved, whatever the file contained.
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = TransytResults.RandomDelayModeSetting.RandomDelayMode.Improved
            ' Runs only after the loop, because it needs the stage, phase and timing dictionaries
            ' filled from every card 11–29.
            BuildControllerStreams()
            ApplyStopWeightingFactor()

            ' This note is always added, so CardErrors is never empty and the warning list below
            ' is always shown.
            _importSettings.AddCardError(Translator.Translate("Note. Yellow change and All-red clearances have been ignored."))

            ' Display any errors in a message box.
            If _importSettings.CardErrors.Count <> 0 Then
                ImportUtilityHolder.UtilImport.ShowMessageList(Translator.Translate("TRANSYT 7F - Import Warnings"), Translator.Translate("The above items were discovered during importing the TRANSYT 7F File."), _importSettings.CardErrors)
            End If
        End Sub
        ''' <summary>
        ''' Adds a warning for each link whose card 29 sneaker value is above zero; links with a
        ''' value of zero get no warning.
        ''' </summary>
        Private Sub ReportSneakers()
            For Each num As Integer In (Me._sneakerValues.Keys)
                If (Me._sneakerValues(num) > 0) Then
                    _importSettings.AddCardError(String.Format(Translator.Translate("Warning, Link {0} Sneakers have not been imported, these should be modelled using Storage in front of the Stopline."), num))
                End If
            Next
        End Sub
        ''' <summary>
        ''' Parses a line such as "Intersection 3: High St" into node ID "3" and name "High St" by
        ''' removing the word and splitting on colons. A line with no colon throws on strArray(1)
        ''' and becomes a card error. If the name itself holds a colon, only the text before it is
        ''' kept.
        ''' </summary>
        Private Sub ProcessIntersection()
            Dim input As String = _importSettings.ToString
            input = input.Replace("Intersection", "")
            Dim strArray As New List(Of String)(input.Split(":"c))
            Dim nodeId As String = strArray(0).Trim
            Dim intersectionName As String = strArray(1).Trim

            If Not Me._intersectionNames.ContainsKey(nodeId) Then
                Me._intersectionNames.Add(nodeId, "")
            End If
            ' A later line for the same node ID overwrites the earlier name.
            Me._intersectionNames(nodeId) = intersectionName

        End Sub

        ''' <summary>
        ''' Parses a line such as "Linkname 3,4: Main" into start node "3", end node "4" and name
        ''' "Main". The comma is turned into a colon first so that one split yields all three parts.
        ''' </summary>
        Private Sub ProcessLinkName()
            Dim input As String = _importSettings.ToString
            input = input.Replace("Linkname", "")
            input = input.Replace(",", ":")
            Dim strArray As New List(Of String)(input.Split(":"c))
            Dim nodeId1 As String = strArray(0).Trim
            Dim nodeId2 As String = strArray(1).Trim
            Dim linkName As String = strArray(2).Trim

            If Not Me._linkNames.ContainsKey(nodeId1) Then
                Me._linkNames.Add(nodeId1, New Dictionary(Of String, String))
            End If

            If Not Me._linkNames(nodeId1).ContainsKey(nodeId2) Then
                Me._linkNames(nodeId1).Add(nodeId2, "")
            End If
            ' Names are kept as start ID, then end ID, then name, and a repeated pair overwrites
            ' the earlier name.
            Me._linkNames(nodeId1)(nodeId2) = linkName

        End Sub
        ''' <summary>
        ''' Runs once, after every card has been read, because it consumes the per-controller
        ''' dictionaries filled by cards 11–17, 21–27 and 29. Each stream is looked up by its
        ''' UniqueID in _controllerPhases, _controllerStages, _stagePhases, _stageOrder,
        ''' _stageStartTimes and _stageRedTimes with the indexer. A stream missing from
        ''' _controllerPhases (no cards 21–27 for its node) is left as its card 11–17 made it; one
        ''' missing from any of the others throws, and that exception is not caught inside
        ''' ReadFromTransyt.
        ''' </summary>
        Private Sub BuildControllerStreams()
            For Each controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In _dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                Dim controllerKey As String = controllerStream.UniqueID.Value
                ' Only streams with phases recorded by cards 21–27 are rebuilt; the rest keep what
                ' card 11–17 gave them.
                If Not _controllerPhases.ContainsKey(controllerKey) Then Continue For

                'we need to start by modeling the green stages and the clearances.
                controllerStream.Phases.Phases.Clear()
                ' Phase keys are link IDs, because each card 21–27 phase entry is also used as a
                ' link ID. The card 29 displacements are keyed by link ID too, so they match
                ' phases one for one.
                For Each phaseKey As String In _controllerPhases(controllerKey)
                    ' ensure that the phases minimum green is at least one
                    Dim phase As TRANSYTDataModel.TRANSYTData.SignalPhase = GetOrAddSignalPhase(controllerStream, phaseKey)
                    phase.MinimumGreen.Value = 1
                    ' add the relative start and end displacments
                    If _startDisplacements.ContainsKey(phaseKey) Then
                        phase.RelativeStartDisplacement.Value = _startDisplacements(phaseKey)
                    End If
                    If _endDisplacements.ContainsKey(phaseKey) Then
                        phase.RelativeEndDisplacement.Value = _endDisplacements(phaseKey)
                    End If

                Next

                ' add the library stages 
                controllerStream.StageLibrary.LibraryStages.Clear()

                ' Add in the stages first so the controller streams have a minimum green, then add in the stages that form part of the optimisation 
                '    so the resultant stages have the correct number of red time.
                For Each value As String In _controllerStages(controllerKey)
                    ' All stages seen on cards 21–27 are created first. The phase lists in
                    ' _stagePhases are then assigned, including for stages that only appeared on
                    ' phase-list continuation cards.
                    GetOrAddLibraryStage(controllerStream, value.ToString)
                Next

                For Each stage As String In _stagePhases(controllerKey).Keys
                    'set the user stages here
                    Dim phaseInStage As List(Of String) = _stagePhases(controllerKey)(stage)
                    Dim libraryStage As TRANSYTDataModel.TRANSYTData.LibraryStage = GetOrAddLibraryStage(controllerStream, stage.ToString)
                    libraryStage.PhasesInStage.ValueCsv = phaseInStage
                Next

                ' Intergreens can be evaluated as the difference in the phases
                Dim sequence As TRANSYTDataModel.TRANSYTData.StageSequence = GetOrAddStageSequence(controllerStream, "1")
                Dim stages As New List(Of String)
                Dim timings As New List(Of String)
                ' _stageOrder and _stageStartTimes are appended together in ProcessLinkStageData,
                ' so both lists normally have the same length.
                Dim MaxIdx As Integer = Math.Max(_stageOrder(controllerKey).Count, _stageStartTimes(controllerKey).Count)
                For idx As Integer = 0 To MaxIdx - 1
                    Dim stageName As String = _stageOrder(controllerKey)(idx)
                    stages.Add(stageName)

                    ' A stage ends at the next stage's start time, and the last stage wraps round
                    ' to the first stage's start.
                    Dim stageEnd As Integer = -1
                    If idx = MaxIdx - 1 Then
                        stageEnd = _stageStartTimes(controllerKey)(0)
                    Else
                        stageEnd = _stageStartTimes(controllerKey)(idx + 1)
                    End If

                    ' The stage's red time (FirstShare plus SecondShare) is taken off its end. For
                    ' example, stages 1 and 2 starting at 10 and 50 with red times 5 and 4 end at
                    ' 45 and 6.
                    Dim stageRedCutbacks As Integer = _stageRedTimes(controllerKey)(stageName)
                    stageEnd = stageEnd - stageRedCutbacks

                    timings.Add(XmlHelpers.UtilXmlIO.WriteInteger(stageEnd))

                Next
                ' set the timings and stages
                sequence.StageIDs.ValueCsv = stages
                sequence.StageEnds.ValueCsv = timings
                ' A new sequence's cycling lists hold the csv default ("0"); the imported sequence has no
                ' cycling stages, and the pass below looks up every stage it finds among the imported ones.
                sequence.MultipleCyclingStageIDs.ValueCsv = New List(Of String)
                sequence.MultipleCyclingStageEnds.ValueCsv = New List(Of String)

            Next

            ' The second pass covers every controller stream, with no ContainsKey guard. Any
            ' stream that has a phase gaining right of way between stages must have _stageRedTimes
            ' entries for those stages.
            For Each controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream In _dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                Dim controllerKey As String = controllerStream.UniqueID.Value

                'rewrite the intergreen table to set the minimum gap
                Dim controllerModel As SignalControllerModel = New SignalControllerModel(_dataFile, controllerStream)
                ' The model is built from the sequence just written, so ResultantStages follows
                ' the imported stage order.
                controllerModel.ApplyFirstStageSequence()

                For Each phaseA As PlanPhase In controllerModel.Phases.Values
                    For Each resultantStageA As GuiResultantStage In controllerModel.ResultantStages
                        Dim resultantStageB As GuiResultantStage = resultantStageA.FindNextStage(controllerModel.ResultantStages)
                        ' A phase counts as gaining when it is absent from stage A but present in
                        ' the stage that follows A.
                        If Not resultantStageA.LibraryStage.PhaseIds.Contains(phaseA.Id) And resultantStageB.LibraryStage.PhaseIds.Contains(phaseA.Id) Then
                            ' The delay on a gaining phase is the red time of the stage it leaves,
                            ' A; it is written as both the relative and the absolute delay.
                            Dim delay As Integer = _stageRedTimes(controllerKey)(resultantStageA.LibraryStage.Id)
                            Dim delays As TransytResults.PhaseDelayCollection = controllerStream.Delays
                            Dim phaseDelayInWork As TRANSYTDataModel.TRANSYTData.PhaseDelay = Utilities.DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(_dataFile, delays, True, False)
                            phaseDelayInWork.Type.Value = BendContracts.LaneGainLoss.LaneGainLossValue.Gaining

                            phaseDelayInWork.FromStage.Value = resultantStageA.LibraryStage.Id
                            phaseDelayInWork.ToStage.Value = resultantStageB.LibraryStage.Id

                            phaseDelayInWork.Phase.Value = phaseA.Id
                            phaseDelayInWork.RelativeDelay.Value = delay
                            phaseDelayInWork.AbsoluteDelay.Value = delay
                        End If
                    Next
                Next

                ' now add individual stage minimums using our new cutbacks.
                If _stageCutbacks.ContainsKey(controllerKey) Then
                    For Each resultantStage As GuiResultantStage In controllerModel.ResultantStages
                        ' does this stage have a cutback?
                        If _stageCutbacks(controllerKey).ContainsKey(resultantStage.LibraryStage.Id) Then
                            Dim resultantStageB As GuiResultantStage = resultantStage.FindPreviousStage(controllerModel.ResultantStages)
                            Dim cutBack As Integer = _stageCutbacks(controllerKey)(resultantStage.LibraryStage.Id)
                            ' Uses the interstage time from the previous stage into this one, as
                            ' calculated by DelayCalculator.
                            Dim oldValue As Integer = DelayCalculator.CalculateInterstageTime(controllerModel, resultantStageB.LibraryStage, resultantStage.LibraryStage)
                            ' The card's cutback is reduced by that interstage time, with a floor
                            ' of 1. For example, a cutback of 12 with an interstage of 5 gives a
                            ' minimum of 7, and a cutback of 4 with an interstage of 6 gives 1.
                            Dim newStageMin As Integer = Math.Max(cutBack - oldValue, 1)
                            resultantStage.LibraryStage.XLibraryStage.UserStageMinimum.Value = newStageMin

                        End If
                    Next
                End If

            Next

        End Sub
        Private Function MergeGreenPeriods(ByVal signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase) As Boolean
            'simplfy any greens that are linked by other greens
            Dim greensToRemove As New List(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)
            For Each green1 As TRANSYTDataModel.TRANSYTData.GreenPeriod In signalPhase.GreenPeriods.GreenPeriods
                For Each green2 As TRANSYTDataModel.TRANSYTData.GreenPeriod In signalPhase.GreenPeriods.GreenPeriods
                    If Not (greensToRemove.Contains(green2)) Then
                        If green1.TRANSYTEndingStage.Value = green2.TRANSYTStartingStage.Value Then
                            green1.TRANSYTEndingStage.Value = green2.TRANSYTEndingStage.Value
                            greensToRemove.Add(green2)
                        End If
                    End If
                Next
            Next

            If greensToRemove.Count = 0 Then
                Return True
            End If

            For Each greenToRemove As TRANSYTDataModel.TRANSYTData.GreenPeriod In greensToRemove
                signalPhase.GreenPeriods.GreenPeriods.Remove(greenToRemove)
            Next
            Return False
        End Function

        ''' <summary>
        ''' reads in the general options from the fle and sets them as data model properties
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ProcessNetworkOptions()

            ' Card 1 holds five-wide integer fields starting at 6, 11, 16 and so on. The field at
            ' 6 is the cycle time as written on the card.
            Dim networkCycleTime As Integer = _importSettings.GetIntField(6, 5)


            Dim drivingSide As TransytResults.DrivingSideSetting.DrivingSide = TransytResults.DrivingSideSetting.DrivingSide.Left
            ' A zero in the field at 21 means right-hand driving; any other value leaves the
            ' default of left.
            If _importSettings.GetIntField(21, 5) = 0 Then
                drivingSide = TransytResults.DrivingSideSetting.DrivingSide.Right
            End If

            ' The raw cycle value is kept in Resolution before it is divided by the field at 26.
            Dim Resolution As Integer = networkCycleTime
            Dim timesFactor As Integer = _importSettings.GetIntField(26, 5)
            If timesFactor > 0 Then
                networkCycleTime = CInt(networkCycleTime / timesFactor)
            End If

            If (Resolution = 0) Then
                Resolution = 1
            End If
            ' The resolution is the ratio of the raw cycle to the divided cycle, with a minimum of
            ' 1. For example, a raw 900 with a factor of 10 gives a cycle of 90 and a resolution
            ' of 10; a factor of 0 or less leaves the cycle unchanged and gives 1.
            Dim GappedByTenth As Integer = Math.Max(CInt(Resolution / networkCycleTime), 1)

            Dim startDisplacement As Integer = _importSettings.GetIntField(31, 5)
            ' Values above 5 are taken as tenths and divided by 10 with CInt rounding, halves
            ' going to the even neighbour. For example, 25 becomes 2 and 35 becomes 4, while 4 is
            ' kept as 4.
            If startDisplacement > 5 Then
                startDisplacement = CInt(startDisplacement / 10)
            End If
            Dim endDisplacement As Integer = _importSettings.GetIntField(36, 5)
            If endDisplacement > 5 Then
                endDisplacement = CInt(endDisplacement / 10)
            End If
            Dim DispMed As Integer = _importSettings.GetIntField(41, 5)
            ' The value -2 zeroes every stop weighting at the end of reading, and positive values
            ' become the monetary value of stops divided by 100.
            If DispMed = -2 Then
                _stopWeightingFactor = 0
            End If

            ' AutoRedistribute and EnableOptimisation are both taken from the same field at 51,
            ' and a zero turns both off.
            Dim AutoDistribution As Boolean = True
            If _importSettings.GetIntField(51, 5) = 0 Then
                AutoDistribution = False
            End If
            Dim OptimisationLevel As TransytResults.OptimisationLevelSetting.OptimisationLevel = TransytResults.OptimisationLevelSetting.OptimisationLevel.Full
            Dim Advanced As TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType = TRANSYTDataModel.TRANSYTData.MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb

            Dim Enable As Boolean = True
            If _importSettings.GetIntField(51, 5) = 0 Then
                Enable = False
            End If

            Dim timeSegmentLength As Integer = _importSettings.GetIntField(56, 5)
            ' Zero and negative values are negated, so -5 becomes 5 and 0 stays 0.
            If timeSegmentLength < 1 Then
                timeSegmentLength = 0 - timeSegmentLength
            End If

            If _importSettings.GetIntField(61, 5) <> 0 Then
                _cycleTimeFactor = networkCycleTime / 100
            End If

            _cruiseMode = CruiseMode.Time
            ' A zero in the field at 66 means cruise speeds; anything else means cruise times.
            ' This choice also sets how ReadSourceEntry and ApplySource treat each source's cruise
            ' value.
            If _importSettings.GetIntField(66, 5) = 0 Then
                _cruiseMode = CruiseMode.Speed
            End If

            ' A zero in the field at 71 selects mph and feet, and anything else selects km/h and
            ' metres. The unit objects are kept so that later cards convert through them.
            If _importSettings.GetIntField(71, 5) = 0 Then
                _speedUnits = New SpeedUnits.MilesPerHourUnits
                _distanceUnits = New Units.Distance.FeetUnit
                _dataFile.TransytData.Options.Units.SpeedUnits.Value = TransytResults.SpeedUnitsSetting.SpeedUnit.Mph
                _dataFile.TransytData.Options.Units.DistanceUnits.Value = TransytResults.DistanceUnitsSetting.DistanceUnit.Feet
            Else
                _speedUnits = New SpeedUnits.KilometresPerHourUnits
                _distanceUnits = New Units.Distance.MetreUnit
                _dataFile.TransytData.Options.Units.SpeedUnits.Value = TransytResults.SpeedUnitsSetting.SpeedUnit.Kph
                _dataFile.TransytData.Options.Units.DistanceUnits.Value = TransytResults.DistanceUnitsSetting.DistanceUnit.Meters
            End If

            _dataFile.TransytData.FileDescription.DrivingSide.Value = drivingSide

            Dim networkOptions As TransytResults.NetworkOptionsSection = _dataFile.TransytData.Network.NetworkOptions
            networkOptions.NetworkTimings.NetworkCycleTime.Value = networkCycleTime
            networkOptions.TrafficOptions.Advanced.Resolution.Value = GappedByTenth
            networkOptions.SignalsOptions.StartDisplacement.Value = startDisplacement
            networkOptions.SignalsOptions.EndDisplacement.Value = endDisplacement

            networkOptions.OptimisationOptions.AutoRedistribute.Value = AutoDistribution
            networkOptions.OptimisationOptions.EnableOptimisation.Value = Enable
            networkOptions.OptimisationOptions.Advanced.OptimisationType.Value = Advanced
            networkOptions.OptimisationOptions.OptimisationLevel.Value = OptimisationLevel
            networkOptions.NetworkTimings.TimeSegmentLength.Value = timeSegmentLength
            If DispMed > 0 Then
                networkOptions.Economics.VehicleMonetaryValueOfStops.Value = CDbl(DispMed / 100)
            End If

            If _cruiseMode = CruiseMode.Speed Then
                networkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Speeds
            Else
                networkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = TransytResults.CruiseModeSetting.CruiseMode.Times
            End If

        End Sub

        Private Sub ProcessSignalOperatingConditions()
            ' Sets fields for the later cards: _dispersionCoefficient is copied onto every card 28
            ' link read after this card, and _layoutOrientation picks the diagram layout.
            _cruiseSpeed = _speedUnits.ToDisplayValue(_importSettings.GetIntField(26, 5))
            _dispersionCoefficient = _importSettings.GetIntField(31, 5)
            _layoutOrientation = _importSettings.GetIntField(46, 5)

        End Sub

        ''' <summary>
        ''' Card 2 holds up to 15 five-wide fields, from 6 to 76, and each positive value is
        ''' appended to the existing optimisation-order list. Repeated card 2 lines therefore add to
        ''' the order rather than replacing it.
        ''' </summary>
        Private Sub ProcessOptimisationOrder()
            Dim toAdd As New List(Of String)
            Dim fieldId As Integer = 0
            Do While fieldId <= 14
                Dim field As Integer = 6 + fieldId * 5
                Dim optimisationOrder As Integer = _importSettings.GetIntField(field, 5)
                If optimisationOrder > 0 Then
                    toAdd.Add(optimisationOrder)
                End If
                fieldId += 1
            Loop

            Dim metaCollection As MetaCSV = _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder
            Dim stageOrder As List(Of String) = metaCollection.ValueCsv
            For Each addItem As String In toAdd
                stageOrder.Add(addItem)
            Next

            metaCollection.ValueCsv = stageOrder

        End Sub


#Region "Import Stage Information"


        ''' <summary>
        ''' Registers the stage card for its node, because card 18 and cards 21–27 later find it by
        ''' node number. It also sets up the controller stream and traffic node, and seeds library
        ''' stages 1..Level.
        ''' </summary>
        Private Sub ProcessStageInformation()


            Dim thisStage As CardNode = New CardNode(_importSettings)

            ' A second card 11–17 for the same node number throws here. That becomes a card error,
            ' and nothing further from the duplicate card is applied.
            _stageCards.Add(thisStage.NodeNumber, thisStage)

            ' set up the controller stream , phases and library stages need adding 
            Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = GetOrAddControllerStream(thisStage.NodeID)

            GetOrAddTrafficNode(thisStage.NodeID)

            ' Enabled cards switch the controller to double cycling.
            If thisStage.IsEnabled Then
                controllerStream.UseSequenceObj.MultipleCycling.Value = BendContracts.CyclingMultiplicity.CyclingMultiplicityValue.[Double]
            End If


            ' add the library stages 
            controllerStream.StageLibrary.LibraryStages.Clear()

            ' These seed stages are replaced by BuildControllerStreams for any controller that
            ' later gets phases from cards 21–27.
            For idx As Integer = 1 To thisStage.Level
                GetOrAddLibraryStage(controllerStream, XmlHelpers.UtilXmlIO.WriteInteger(idx))
            Next

        End Sub

        ''' <summary>
        ''' Card 18's field at 6 selects the node's stage card, which must already exist from a card
        ''' 11–17.
        ''' </summary>
        Private Sub ProcessStageTimings()
            Me._stageCards(_importSettings.GetIntField(6, 5)).ReadSamples(_importSettings)
        End Sub

        ''' <summary>
        ''' Card 70 holds up to five node, x and y triples, starting at fields 6, 21, 36, 51 and 66.
        ''' The controller stream and the traffic node for each node are then placed from the scaled
        ''' coordinates.
        ''' </summary>
        Private Sub ProcessNodeCoordinate()
            Dim positions As New Dictionary(Of Integer, Vector3D)

            'Read all information
            For i As Integer = 0 To 4
                Dim offset As Integer = 6 + i * 3 * 5
                Dim nodeId As Integer = _importSettings.GetIntField(offset, 5)
                ' Within one card only the first triple for a node ID is kept.
                If Not positions.ContainsKey(nodeId) Then
                    positions.Add(nodeId, New Vector3D(_importSettings.GetIntField(offset + 5, 5), _importSettings.GetIntField(offset + 10, 5)))
                End If
            Next

            'Set nodes in TRANSYT
            Dim scale As Double = 2500
            For Each nodeId As Integer In positions.Keys
                Dim controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream = _dataFile.TransytData.Network.GetControllerStream(nodeId)
                If controllerStream IsNot Nothing Then
                    ' Coordinates are multiplied by 2500, so x = 3 becomes 7500.
                    Dim netconPosition As Vector3D = New Vector3D(CInt(positions(nodeId).x * scale), CInt(positions(nodeId).y * scale))
                    controllerStream.Netcon.Position.Value = netconPosition
                End If

                Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = _dataFile.TransytData.Network.GetTrafficNode(nodeId)
                If trafficNode IsNot Nothing Then
                    ' The traffic node is placed 50 units further in x and y than its controller,
                    ' for example 7550 for x = 3.
                    Dim trafficNodePosition As Vector3D = New Vector3D(CInt(positions(nodeId).x * scale + 50), CInt(positions(nodeId).y * scale + 50))
                    trafficNode.Netcon.Position.Value = trafficNodePosition
                End If
            Next
        End Sub
        Private Function GetValidStageIndex(ByVal stagesNode As XmlNode, ByVal stageIndex As Integer) As Integer
            If stageIndex <= 0 Then
                stageIndex = stagesNode.SelectNodes("Stage").Count
            End If
            If (stageIndex > stagesNode.SelectNodes("Stage").Count) Then
                stageIndex = 1
            End If
            Return stageIndex
        End Function

#End Region

#Region "Import Link Tags"

        Private Sub ProcessLinkParameters()
            ' A card whose code repeats the previous line's code is a phase-list continuation;
            ' otherwise it is the stage's main line.
            If _importSettings.GetPreviousRecordCode() = _importSettings.GetCurrentRecordCode() Then

                ProcessLinkStagePhases()

            Else
                ProcessLinkStageData()
            End If
        End Sub

        ''' <summary>
        ''' Records one stage of a controller from its main card 21–27 line. The data goes into the
        ''' per-node dictionaries that BuildControllerStreams reads: the stage list, cutback, order,
        ''' start time, red time and phases. Each phase's link is also tied to the controller and
        ''' traffic node.
        ''' </summary>
        Private Sub ProcessLinkStageData()
            Dim thisStage As CardNode = _stageCards(_importSettings.GetIntField(6, 5))
            thisStage.ReadEntries(_importSettings)
            ' The stage number is the card code minus 20, so card 23 is stage 3.
            Dim stageId As Integer = _importSettings.GetIntField(1, 5) - 20

            Dim controllerName As String = thisStage.NodeID

            ' if the controller does not currently exist, create it
            GetOrAddControllerStream(controllerName)
            ' if stage not recorded, add it.
            If Not _controllerStages.ContainsKey(thisStage.NodeID) Then
                _controllerStages.Add(thisStage.NodeID, New List(Of String))
            End If

            ' Integer stage IDs are converted to strings as they enter these string-keyed
            ' collections.
            If Not _controllerStages(thisStage.NodeID).Contains(stageId) Then
                _controllerStages(thisStage.NodeID).Add(stageId)
            End If

            If Not _stageCutbacks.ContainsKey(thisStage.NodeID) Then
                _stageCutbacks.Add(thisStage.NodeID, New Dictionary(Of String, Integer))
            End If

            ' The cutback and the red time are kept from the first line for a stage only. Order
            ' and start time, by contrast, are appended on every such line.
            If Not _stageCutbacks(thisStage.NodeID).ContainsKey(stageId) Then
                _stageCutbacks(thisStage.NodeID).Add(stageId, CInt(thisStage.Nodes(stageId).Remainder))
            End If


            ' add the stage to the controller stream

            If Not _stageOrder.ContainsKey(thisStage.NodeID) Then
                _stageOrder.Add(thisStage.NodeID, New List(Of String))
            End If
            _stageOrder(thisStage.NodeID).Add(stageId)

            If Not _stageStartTimes.ContainsKey(thisStage.NodeID) Then
                _stageStartTimes.Add(thisStage.NodeID, New List(Of Integer))
            End If
            ' The start times appended here are the values that BuildControllerStreams later turns
            ' into stage ends.
            _stageStartTimes(thisStage.NodeID).Add(CInt(thisStage.Nodes(stageId).Difference))

            If Not _stageRedTimes.ContainsKey(thisStage.NodeID) Then
                _stageRedTimes.Add(thisStage.NodeID, New Dictionary(Of String, Integer))
            End If
            If Not _stageRedTimes(thisStage.NodeID).ContainsKey(stageId) Then
                _stageRedTimes(thisStage.NodeID).Add(stageId, CInt(thisStage.Nodes(stageId).FirstShare + thisStage.Nodes(stageId).SecondShare))
            End If


            ' Positive phase values become controller phases. The link with the same ID is also
            ' assigned to this controller and traffic node.
            For Each phaseId As Integer In thisStage.Nodes(stageId).NonZeroValues
                If Not _controllerPhases.ContainsKey(thisStage.NodeID) Then
                    _controllerPhases.Add(thisStage.NodeID, New List(Of String))
                End If
                If Not _controllerPhases(thisStage.NodeID).Contains(phaseId) Then
                    _controllerPhases(thisStage.NodeID).Add(phaseId)
                End If


                Dim link As TRANSYTDataModel.TRANSYTData.Link = GetOrAddLink(phaseId.ToString())
                link.Signals.ControllerStream.Value = thisStage.NodeID
                link.TrafficNode.Value = thisStage.NodeID

            Next
            For Each phaseId As Integer In thisStage.Nodes(stageId).NonZeroValues

                If Not _stagePhases.ContainsKey(thisStage.NodeID) Then
                    _stagePhases.Add(thisStage.NodeID, New Dictionary(Of String, List(Of String)))
                End If
                If Not _stagePhases(thisStage.NodeID).ContainsKey(stageId) Then
                    _stagePhases(thisStage.NodeID).Add(stageId, New List(Of String))
                End If
                If Not _stagePhases(thisStage.NodeID)(stageId).Contains(phaseId) Then
                    _stagePhases(thisStage.NodeID)(stageId).Add(phaseId)
                End If

            Next


            ' Phases in NegativeValues only mark their links as give-way. They are not added to the
            ' controller's phases.
            For Each minorPhase As Integer In thisStage.Nodes(stageId).NegativeValues
                Dim link As TRANSYTDataModel.TRANSYTData.Link = GetOrAddLink(minorPhase.ToString())
                link.IsGiveWay.Value = True
            Next

        End Sub

        ''' <summary>
        ''' Reads a phase-list continuation card from 13 five-wide fields, at 11 through 71, and
        ''' adds the phases to the stage given by the card code minus 20. Unlike
        ''' ProcessLinkStageData, a negative value here both becomes a controller phase (by its
        ''' absolute value) and marks its link as give-way.
        ''' </summary>
        Private Sub ProcessLinkStagePhases()

            Dim nodeId As Integer = _importSettings.GetIntField(6, 5)

            Dim stageId As Integer = _importSettings.GetIntField(1, 5) - 20

            'add stages to nodes.
            Dim liveStages As New List(Of Integer)
            Dim deadStages As New List(Of Integer)

            For idx As Integer = 0 To 12

                Dim position As Integer = 11 + idx * 1 * 5
                Dim phaseId As Integer = _importSettings.GetIntField(position, 5)
                If phaseId < 0 Then
                    deadStages.Add(Math.Abs(phaseId))
                End If
                If Not phaseId = 0 Then
                    liveStages.Add(Math.Abs(phaseId))
                End If
            Next

            Dim controllerName As String = nodeId.ToString()


            GetOrAddControllerStream(controllerName)


            For Each phaseId As Integer In liveStages
                ' Integer node IDs are used as keys in these string-keyed dictionaries by implicit
                ' conversion.
                If Not _controllerPhases.ContainsKey(nodeId) Then
                    _controllerPhases.Add(nodeId, New List(Of String))
                End If
                If Not _controllerPhases(nodeId).Contains(phaseId) Then
                    _controllerPhases(nodeId).Add(phaseId)
                End If

                Dim link As TRANSYTDataModel.TRANSYTData.Link = GetOrAddLink(phaseId.ToString())
                link.Signals.ControllerStream.Value = nodeId
                link.TrafficNode.Value = nodeId
            Next

            For Each phaseId As Integer In liveStages

                If Not _stagePhases.ContainsKey(nodeId.ToString()) Then
                    _stagePhases.Add(nodeId.ToString(), New Dictionary(Of String, List(Of String)))
                End If
                If Not _stagePhases(nodeId.ToString()).ContainsKey(stageId) Then
                    _stagePhases(nodeId.ToString()).Add(stageId, New List(Of String))
                End If
                If Not _stagePhases(nodeId.ToString())(stageId).Contains(phaseId) Then
                    _stagePhases(nodeId.ToString())(stageId).Add(phaseId)
                End If

            Next


            For Each phaseId As Integer In deadStages
                Dim link As TRANSYTDataModel.TRANSYTData.Link = GetOrAddLink(phaseId.ToString())
                link.IsGiveWay.Value = True
            Next
        End Sub


        Private Function GetStageOffset(ByVal nodeNumber As Integer, ByVal stageNumber As Integer) As Integer
            Return Me.SumStageDurations(nodeNumber, stageNumber) + 0
        End Function
        Private Function SumStageDurations(ByVal nodeNumber As Integer, ByVal stageNumber As Integer) As Integer

            Dim value As Integer = 0
            For idx As Integer = 1 To stageNumber - 1
                value = CInt((value + _stageCards(nodeNumber).Samples(stageNumber - 1)))
            Next
            Return value
        End Function

        ''' <summary>
        ''' Card 28 gives one link its length, saturation flow, flow, up to three sources and
        ''' storage. Because the phase chosen depends on IsMinorShared, card 7 must come before card
        ''' 28 for shared links to take their major link's phase.
        ''' </summary>
        Private Sub ProcessLinkData()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)
            Dim hasRestrictedFlow As Boolean = False
            Dim isSignalControlled As Boolean = False
            ' A positive card code marks the link as signal controlled. Restricted flow is set in
            ' both branches.
            If _importSettings.GetIntField(1, 5) > 0 Then
                isSignalControlled = True
                hasRestrictedFlow = True
            Else
                hasRestrictedFlow = True
            End If
            ' Length is converted through the distance unit chosen by card 1, which must already
            ' have been read.
            Dim length As Double = _distanceUnits.ToDisplayUnit(_importSettings.GetIntField(11, 5))
            Dim capacity As Integer = _importSettings.GetIntField(16, 5)
            Dim flow As Integer = _importSettings.GetIntField(21, 5)
            Dim greenSpacing As Integer = _importSettings.GetIntField(26, 5)
            ' The three source entries start at fields 31, 46 and 61, each holding link, flow and
            ' cruise in five-wide fields.
            Dim source1 As SourceLinkEntry = Me.ReadSourceEntry(31)
            Dim source2 As SourceLinkEntry = Me.ReadSourceEntry(46)
            Dim source3 As SourceLinkEntry = Me.ReadSourceEntry(61)
            ' A value above zero turns on the queue limit. The limit itself is written even when
            ' it is zero.
            Dim maxStoreage As Integer = _importSettings.GetIntField(76, 5)
            Dim hasStorage As Boolean = (maxStoreage > 0)
            Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(linkId.ToString)
            link.Length.Value = New FrameworkModelUnits.UnitDistance(length, Cpdm.Units.Phase.Metre)
            link.HasRestrictedFlow.Value = hasRestrictedFlow
            link.IsSignalControlled.Value = isSignalControlled
            link.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(CDbl(capacity), Cpdm.Units.Kind.Hours)
            link.CellSaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(CDbl(capacity), Cpdm.Units.Kind.Hours)
            link.Flows.getFlowsObj(1).TotalFlow.Value = New Cpdm.Units.FlowValue(CDbl(flow), Cpdm.Units.Kind.Hours)
            link.Modelling.QueueLimit.Value = New MeasureModel.Occupancy(maxStoreage)
            link.Modelling.HasQueueLimit.Value = hasStorage
            link.Modelling.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom
            ' Uses the card 10 coefficient as it stands when this card is read, and a later card
            ' 39 can override it.
            link.Modelling.Advanced.NormalDispersalCoefficient.Value = _dispersionCoefficient
            If Not link.IsMinorShared.Value Then
                link.Signals.Phase.Value = link.UniqueID.Value
            Else
                link.Signals.Phase.Value = link.MajorLink.Value
            End If
            ' Only the first source may set the link's own cruise value when its source link is 0.
            Me.ApplySource(link, source1, True)
            Me.ApplySource(link, source2, False)
            Me.ApplySource(link, source3, False)
        End Sub

        ''' <summary>
        ''' Card 29 reads give-way data for one link. It also stores start and end displacements and
        ''' sneakers, which BuildControllerStreams and ReportSneakers use later.
        ''' </summary>
        Private Sub ProcessGiveWayParameters()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)
            Dim hasRestrictedFlow As Boolean = False
            Dim isSignalControlled As Boolean = False
            If _importSettings.GetIntField(1, 5) > 0 Then
                isSignalControlled = True
                hasRestrictedFlow = True
            Else
                hasRestrictedFlow = True
            End If
            ' Displacements are given in tenths and rounded by CInt, so 25 becomes 2.
            Dim startDisplacement As Integer = CInt((_importSettings.GetIntField(11, 5) / 10))
            Dim endDisplacement As Integer = CInt((_importSettings.GetIntField(16, 5) / 10))
            Dim flow As New FrameworkModelUnits.Flow.UnitFlowPCU(CDbl(_importSettings.GetIntField(21, 5)), Cpdm.Units.Kind.Hours)
            ' Sneakers are also given in tenths, so 15 becomes 1.5.
            Dim sneakers As Double = (CDbl(_importSettings.GetIntField(26, 5)) / 10)
            Dim source1 As SourceLinkEntry = Me.ReadSourceEntry(31)
            Dim sharedFlow As Integer = _importSettings.GetIntField(46, 5)
            Dim thirdFlow As Integer = _importSettings.GetIntField(56, 5)
            Dim fourthFlow As Integer = _importSettings.GetIntField(66, 5)

            Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(linkId.ToString)
            link.HasRestrictedFlow.Value = hasRestrictedFlow
            link.IsSignalControlled.Value = isSignalControlled

            If (flow.hour > 0) Then
                link.GiveWayData.MaxFlowAtGiveWay.Value = flow
            End If

            ' Each positive flow field at 46, 56 and 66 adds give-way conflict 1, 2 or 3
            ' respectively.
            If (sharedFlow > 0) Then
                Me.GetOrAddGiveWayConflict(link, 1)
            End If

            If (thirdFlow > 0) Then
                Me.GetOrAddGiveWayConflict(link, 2)
            End If

            If (fourthFlow > 0) Then
                Me.GetOrAddGiveWayConflict(link, 3)
            End If

            ' Only the fields at 46 and 56 trigger the warning; the field at 66 alone does not.
            If ((sharedFlow > 0) Or (thirdFlow > 0)) Then
                _importSettings.AddCardError(String.Format(Translator.Translate("Warning, Link {0} Requires the giveway parameters to be configured."), linkId))

            End If

            ' The first displacements for a link are kept, while the sneaker value is overwritten
            ' by each later card.
            If Not _startDisplacements.ContainsKey(linkId) Then
                _startDisplacements.Add(linkId, startDisplacement)
            End If
            If Not _endDisplacements.ContainsKey(linkId) Then
                _endDisplacements.Add(linkId, endDisplacement)
            End If

            If Not Me._sneakerValues.ContainsKey(linkId) Then
                Me._sneakerValues.Add(linkId, 0)
            End If

            Me._sneakerValues(linkId) = sneakers
            ' The source is applied as a non-first source, so a source link of 0 changes nothing.
            Me.ApplySource(link, source1, False)
        End Sub

        ''' <summary>
        ''' Card 291 adds flare 1 to the link given at field 6 only when the field at 51 equals 1.
        ''' </summary>
        Private Sub ProcessFlares()
            Dim nodeId As Integer = _importSettings.GetIntField(6, 5)
            Dim sourceUsage As Integer = _importSettings.GetIntField(51, 5)

            Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(nodeId.ToString)
            If sourceUsage = 1 Then
                Me.GetOrAddFlare(link, 1)
            End If


        End Sub

        ''' <summary>
        ''' Reads one source from three consecutive five-wide fields: link, flow and cruise. The
        ''' cruise value is converted through card 1's speed units only in speed mode; in time mode
        ''' it is kept as read.
        ''' </summary>
        Private Function ReadSourceEntry(ByVal fieldStart As Integer) As SourceLinkEntry
            Dim sourceLink As Integer = _importSettings.GetIntField(fieldStart, 5)
            Dim sourceFlow As Integer = _importSettings.GetIntField(fieldStart + 5, 5)
            Dim sourceCruise As Double = _importSettings.GetIntField(fieldStart + 10, 5)
            If _cruiseMode = CruiseMode.Speed Then
                sourceCruise = _speedUnits.ToDisplayValue(sourceCruise)
            End If
            Return New SourceLinkEntry(sourceLink, sourceFlow, sourceCruise)
        End Function
        Private Sub ApplySource(ByVal link As TRANSYTDataModel.TRANSYTData.Link, ByVal source As SourceLinkEntry, ByVal isFirstSource As Boolean)
            ' A source link of 0 means no upstream link, and then only a first source sets the
            ' link's own cruise time or speed.
            If (source.SourceLink = 0) Then
                If isFirstSource Then
                    If _cruiseMode = CruiseMode.Time Then
                        link.Sources.Entry.CruiseTime.Value = source.SourceCruise
                    Else
                        link.Sources.Entry.CruiseSpeed.Value = New Cpdm.Units.Speed(source.SourceCruise, Cpdm.Units.SpeedUnit.KilometresPerHour)
                    End If
                End If
            Else
                ' The flow of the source with index 1 receives the card's source flow in vehicles
                ' per hour.
                Dim toUpdate As TRANSYTDataModel.TRANSYTData.LinkSourcesSource = GetOrAddLinkSource(link, source.SourceLink)
                toUpdate(1).TotalFlow.Value = New Cpdm.Units.FlowValue(CDbl(source.SourceFlow), Cpdm.Units.Kind.Hours)
                If _cruiseMode = CruiseMode.Time Then
                    toUpdate.CruiseTime.Value = source.SourceCruise
                Else
                    toUpdate.CruiseSpeed.Value = New Cpdm.Units.Speed(source.SourceCruise, Cpdm.Units.SpeedUnit.KilometresPerHour)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Card 7 lists up to three groups of five fields, at 6, 31 and 56. Each group holds a
        ''' major link followed by up to four minor links, and each minor is marked as shared with
        ''' its major.
        ''' </summary>
        Private Sub ProcessSharedLinks()
            Dim sharedLinks As New Dictionary(Of Integer, List(Of Integer))
            For idx As Integer = 0 To 2
                Dim offset As Integer = 6 + idx * 5 * 5
                Dim majorId As Integer = _importSettings.GetIntField(offset, 5)
                If majorId <> 0 Then
                    ' The same major link twice on one card throws here. Because the whole card is
                    ' parsed before anything is applied, none of that card's links are changed.
                    sharedLinks.Add(majorId, New List(Of Integer))
                    For minorIdx As Integer = 0 To 3
                        Dim position As Integer = offset + 5 + minorIdx * 1 * 5
                        Dim minorId As Integer = _importSettings.GetIntField(position, 5)
                        If minorId <> 0 Then
                            sharedLinks(majorId).Add(minorId)
                        End If
                    Next
                End If
            Next

            For Each majorId As Integer In sharedLinks.Keys
                Me.GetOrAddLink(majorId.ToString)
                For Each minorId As Integer In sharedLinks(majorId)
                    Dim minorLink As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(minorId.ToString)
                    minorLink.IsMinorShared.Value = True
                    minorLink.MajorLink.Value = majorId
                Next
            Next
        End Sub

        ''' <summary>
        ''' Card 30 scales both delay and stop weighting by a percentage for up to 14 listed links,
        ''' given in fields 11 to 76. For example, a weighting of 10 at 150 percent becomes 15.
        ''' </summary>
        Private Sub ProcessWeightings()
            Dim percentage As Integer = _importSettings.GetIntField(6, 5)

            Dim elements As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    elements.Add(linkId)
                End If
            Next
            ' An empty list means every link that exists at that point; links created by later
            ' cards are not included.
            If (elements.Count = 0) Then
                elements = Me.GetAllLinkIds
            End If

            For Each str As String In elements
                Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(str)
                Dim delayWeighting As Integer = link.Modelling.DelayWeighting.Value
                link.Modelling.DelayWeighting.Value = CInt(((delayWeighting * percentage) / 100.0))
                Dim stopWeighting As Integer = link.Modelling.StopWeighting.Value
                link.Modelling.StopWeighting.Value = CInt(((stopWeighting * percentage) / 100.0))
            Next
        End Sub


        Private Sub ProcessQueueStorage()
            Dim storageFactor As Integer = _importSettings.GetIntField(6, 5)

            Dim objs As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    objs.Add(linkId)
                End If
            Next
            If (objs.Count = 0) Then
                objs = Me.GetAllLinkIds
            End If

            For Each str As String In objs
                Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(str)
                Dim linkLength As Double = link.Length.Value.metre
                Dim saturationFlow As Double = link.SaturationFlow.Value.hour
                ' Storage is the card's factor times a value that grows linearly with both length
                ' and saturation flow, truncated by CInt. It therefore depends on card 28 having
                ' set those two values first.
                Dim storagePerUnit As Double = Me.QueueStorageFactor(linkLength, saturationFlow)
                link.Modelling.MaxQueueStorage.Value = New MeasureModel.Occupancy(CInt(storageFactor * storagePerUnit))
            Next
        End Sub


        Private Sub ProcessIgnoredCard35()
            Dim value As Integer = _importSettings.GetIntField(6, 5)

            Dim objs As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    objs.Add(linkId)
                End If
            Next
            If (objs.Count = 0) Then
                objs = Me.GetAllLinkIds

            End If
        End Sub

        Private Sub ProcessIgnoredCard36()
            Dim value As Integer = _importSettings.GetIntField(6, 5)
            Dim objs As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    objs.Add(linkId)
                End If
            Next
            If (objs.Count = 0) Then
                objs = Me.GetAllLinkIds
            End If
        End Sub

        ''' <summary>
        ''' Card 37 multiplies the delay weighting of the listed links by its field at 6 divided by
        ''' 100, so 200 doubles it. With no links listed, every link existing at that point is used.
        ''' </summary>
        Private Sub ProcessDelayWeightings()
            Dim num As Double = (CDbl(_importSettings.GetIntField(6, 5)) / 100)
            Dim targets As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    targets.Add(linkId)
                End If
            Next
            If (targets.Count = 0) Then
                targets = Me.GetAllLinkIds
            End If
            For Each str As String In targets
                Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(str)
                Dim delayWeighting As Double = link.Modelling.DelayWeighting.Value
                link.Modelling.DelayWeighting.Value = CInt((delayWeighting * num))

            Next
        End Sub

        ''' <summary>
        ''' Returns the link length times a fixed constant times the saturation flow, so doubling
        ''' either input doubles the result.
        ''' </summary>
        Private Function QueueStorageFactor(ByVal linkLength As Double, ByVal saturationFlow As Double) As Double
            Dim unitFactor As Double = 9.400705052878966E-05
            Return linkLength * unitFactor * saturationFlow
        End Function

        ''' <summary>
        ''' Card 38 scales stop weightings in the same way as card 37. The result is multiplied
        ''' again at the end by _stopWeightingFactor.
        ''' </summary>
        Private Sub ProcessStopWeightings()
            Dim num As Double = (CDbl(_importSettings.GetIntField(6, 5)) / 100)
            Dim targets As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    targets.Add(linkId)
                End If
            Next
            If (targets.Count = 0) Then
                targets = Me.GetAllLinkIds
            End If
            For Each str As String In targets
                Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(str)
                Dim stopWeighting As Double = link.Modelling.StopWeighting.Value
                link.Modelling.StopWeighting.Value = CInt((stopWeighting * num))
            Next
        End Sub

        ''' <summary>
        ''' Card 39 overrides the card 10 dispersal coefficient for the listed links, or for every
        ''' link existing at that point when none are listed.
        ''' </summary>
        Private Sub ProcessNormalDispersal()
            Dim coefficient As Integer = _importSettings.GetIntField(6, 5)
            Dim links As New List(Of String)
            For idx As Integer = 0 To 13
                Dim position As Integer = 11 + idx * 5
                Dim linkId As Integer = _importSettings.GetIntField(position, 5)
                If linkId <> 0 Then
                    links.Add(linkId)
                End If
            Next
            If (links.Count = 0) Then
                links = Me.GetAllLinkIds
            End If

            For Each linkIdentity As String In links
                Dim link As TRANSYTDataModel.TRANSYTData.Link = Me.GetOrAddLink(linkIdentity)
                link.Modelling.Advanced.NormalDispersalType.Value = TransytResults.DispersionTypeNode.DispersionKind.Custom
                link.Modelling.Advanced.NormalDispersalCoefficient.Value = coefficient
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Returns a snapshot of the link IDs present when it is called.
        ''' </summary>
        Private Function GetAllLinkIds() As List(Of String)
            Dim list As New List(Of String)
            For Each link As TRANSYTDataModel.TRANSYTData.Link In _dataFile.TransytData.Network.Links.Links
                list.Add(link.UniqueID.Value)
            Next
            Return list
        End Function

#Region "Time Space diagrams"

        ''' <summary>
        ''' Card 40 holds five groups of four five-wide fields, at 6, 26, 46, 66 and 86. Each group
        ''' with any positive value becomes a new CFP graph.
        ''' </summary>
        Private Sub ProcessCfpGraphs()
            Dim index As Integer = 0
            Do While (index <= 4)

                Dim offset As Integer = 6 + (index * 20)
                Dim element1 As Integer = _importSettings.GetIntField(offset, 5)
                Dim element2 As Integer = _importSettings.GetIntField((offset + 5), 5)
                Dim element3 As Integer = _importSettings.GetIntField((offset + 10), 5)
                Dim element4 As Integer = _importSettings.GetIntField((offset + 15), 5)

                Dim graphs As TransytResults.CfpGraphCollection = _dataFile.TransytData.Options.Reporting.CFPGraphs
                If (((element1 > 0) Or (element2 > 0)) Or (element3 > 0)) Or (element4 > 0) Then

                    ' Graphs are numbered one past the current count. All four values, zeros
                    ' included, are stored in card order.
                    Dim graph As TRANSYTDataModel.TRANSYTData.CFPGraph = Me.GetOrAddCfpGraph(graphs.CFPGraphs.Count + 1)
                    graph.LayoutType.Value = TransytResults.LayoutTypeSetting.LayoutType.TwoByTwo
                    Dim linksAndStreams As New List(Of String)
                    linksAndStreams.Add(element1)
                    linksAndStreams.Add(element2)
                    linksAndStreams.Add(element3)
                    linksAndStreams.Add(element4)
                    graph.LinksAndTrafficStreams.ValueCsv = linksAndStreams

                End If

                index += 1
            Loop
        End Sub

#End Region

#Region "Node Coordinates and Comments"
        ''' <summary>
        ''' Card 42 appends to two collections for its node, "&lt;node&gt;F" and "&lt;node&gt;R",
        ''' from seven pairs of fields starting at 11.
        ''' </summary>
        Private Sub ProcessLinkSequences()
            Dim nodeId As Integer = _importSettings.GetIntField(6, 5)

            Dim linksInA As TRANSYTDataModel.TRANSYTData.Collection = Me.GetOrAddCollection(nodeId.ToString & "F")

            Dim linksInB As TRANSYTDataModel.TRANSYTData.Collection = Me.GetOrAddCollection(nodeId.ToString & "R")

            Dim linksAndStreamsA As List(Of String) = linksInA.CollectionItems.ValueCsv
            Dim linksAndStreamsB As List(Of String) = linksInB.CollectionItems.ValueCsv

            For index1 As Integer = 0 To 6
                Dim offset As Integer = 11 + (index1 * 2 * 5)

                Dim linkId1 As Integer = _importSettings.GetIntField(offset, 5)
                Dim linkId2 As Integer = _importSettings.GetIntField((offset + 5), 5)

                If (linkId1 > 0) Then
                    ' The first value of each pair is added at the end of F, and the second is
                    ' inserted at the front of R, so R ends up reversed. For example, pairs (1,2)
                    ' and (3,4) give F "1,3" and R "4,2".
                    linksAndStreamsA.Insert(linksAndStreamsA.Count, linkId1)
                End If
                If (linkId2 > 0) Then
                    linksAndStreamsB.Insert(0, linkId2)
                End If
            Next

            linksInA.CollectionItems.ValueCsv = linksAndStreamsA
            linksInB.CollectionItems.ValueCsv = linksAndStreamsB
        End Sub

        ''' <summary>
        ''' Card 61 takes its description from the line before it. Without links, the description
        ''' goes on the node's F and R collections; with links, it goes on new collections named
        ''' after a running count.
        ''' </summary>
        Private Sub ProcessSequenceComments()
            ' The Static counter is kept between calls and is raised on every card 61, whichever
            ' branch that card takes.
            Static sequenceCounter As Integer = 0
            sequenceCounter += 1

            ' A card has links only if the field at 11 is non-empty and also reads as a non-zero
            ' integer.
            Dim hasLinks As Boolean = _importSettings.GetStringField(11, 5) <> "" And _importSettings.GetIntField(11, 5) <> 0

            If (Not hasLinks) Then
                Dim nodeId As Integer = _importSettings.GetIntField(6, 5)
                Dim linksInA As TRANSYTDataModel.TRANSYTData.Collection = Me.GetOrAddCollection(nodeId.ToString & "F")
                Dim linksInB As TRANSYTDataModel.TRANSYTData.Collection = Me.GetOrAddCollection(nodeId.ToString & "R")
                linksInA.Description.Value = _importSettings.GetPreviousLine()
                linksInB.Description.Value = _importSettings.GetPreviousLine()
            Else

                ' The IDs become "<count>RF" and "<count>RR". For example, the third card 61
                ' writes to "3RF" and "3RR".
                Dim id As String = sequenceCounter.ToString & "R"
                Dim linksInA As TRANSYTDataModel.TRANSYTData.Collection = Me.GetOrAddCollection(id & "F")
                Dim linksInB As TRANSYTDataModel.TRANSYTData.Collection = Me.GetOrAddCollection(id & "R")
                linksInA.Description.Value = _importSettings.GetPreviousLine()
                linksInB.Description.Value = _importSettings.GetPreviousLine()

                If (hasLinks) Then

                    Dim linksAndStreamsA As List(Of String) = linksInA.CollectionItems.ValueCsv
                    Dim linksAndStreamsB As List(Of String) = linksInB.CollectionItems.ValueCsv

                    For index1 As Integer = 0 To 6
                        ' Pairs here start at field 6, not 11 as on card 42, but the same
                        ' append-to-F and prepend-to-R rule applies.
                        Dim offset As Integer = 6 + (index1 * 2 * 5)

                        Dim linkId1 As Integer = _importSettings.GetIntField(offset, 5)
                        Dim linkId2 As Integer = _importSettings.GetIntField(offset + 5, 5)

                        If (linkId1 > 0) Then
                            linksAndStreamsA.Insert(linksAndStreamsA.Count, linkId1)
                        End If
                        If (linkId2 > 0) Then
                            linksAndStreamsB.Insert(0, linkId2)
                        End If
                    Next

                    linksInA.CollectionItems.ValueCsv = linksAndStreamsA
                    linksInB.CollectionItems.ValueCsv = linksAndStreamsB
                End If


            End If
        End Sub
#End Region

#Region "TransytFileReader"

        ''' <summary>
        ''' Sneaker values keyed by link ID, filled by card 29 and read by ReportSneakers.
        ''' </summary>
        Private _sneakerValues As New Dictionary(Of Integer, Double)
        ''' <summary>
        ''' Both unit objects stay Nothing until card 1 sets them.
        ''' </summary>
        Private _speedUnits As SpeedUnits.SpeedUnitsBase = Nothing
        Private _distanceUnits As Units.Distance.DistanceUnitBase = Nothing
        ''' <summary>
        ''' Overwritten by card 1; it decides whether source cruise values are converted as speeds.
        ''' </summary>
        Private _cruiseMode As CruiseMode = CruiseMode.Speed

        Private _cycleTimeFactor As Double = 1.0
        Private _cruiseSpeed As Double = -1.0
        Private _dispersionCoefficient As Integer = 0
        Private _layoutOrientation As Integer = 0

        ''' <summary>
        ''' Link names keyed by start node ID and then end node ID.
        ''' </summary>
        Private _linkNames As New Dictionary(Of String, Dictionary(Of String, String))
        Private _intersectionNames As New Dictionary(Of String, String)
        Private _stopWeightingFactor As Double = 1.0
        ''' <summary>
        ''' Stage cards keyed by node number, filled by cards 11–17 and read by cards 18 and 21–27.
        ''' </summary>
        Private _stageCards As Dictionary(Of Integer, CardNode)
        Private _linkIndex As New Dictionary(Of Integer, Integer)
        ''' <summary>
        ''' Per-controller phase (link) IDs from cards 21–27. Controllers with no entry here are not
        ''' rebuilt by BuildControllerStreams.
        ''' </summary>
        Private _controllerPhases As New Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Per-controller red time for each stage, kept from the first card for that stage.
        ''' </summary>
        Private _stageRedTimes As New Dictionary(Of String, Dictionary(Of String, Integer))
        ''' <summary>
        ''' Per-controller cutback for each stage, later turned into user stage minimums.
        ''' </summary>
        Private _stageCutbacks As New Dictionary(Of String, Dictionary(Of String, Integer))
        Private _controllerStages As New Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' _stageOrder and _stageStartTimes are appended in step, one item per main card 21–27
        ''' line.
        ''' </summary>
        Private _stageOrder As New Dictionary(Of String, List(Of String))
        Private _stageStartTimes As New Dictionary(Of String, List(Of Integer))
        ''' <summary>
        ''' Per controller, each stage's list of phases.
        ''' </summary>
        Private _stagePhases As New Dictionary(Of String, Dictionary(Of String, List(Of String)))
        ''' <summary>
        ''' Card 29 displacements keyed by link ID, and so also by phase ID.
        ''' </summary>
        Private _startDisplacements As New Dictionary(Of String, Integer)
        Private _endDisplacements As New Dictionary(Of String, Integer)

        ''' <summary>
        ''' Speed means source cruise values are speeds converted by card 1's units; Time means they
        ''' are used as read.
        ''' </summary>
        Private Enum CruiseMode
            Speed = 0
            Time = 1
        End Enum


        ''' <summary>
        ''' Read-only holder for one source triple from card 28 or 29: source link, flow and cruise.
        ''' </summary>
        Private Class SourceLinkEntry
            Private _sourceLink As Integer
            Private _sourceFlow As Integer
            Private _sourceCruise As Double

            Public ReadOnly Property SourceLink As Integer
                Get
                    Return _sourceLink
                End Get
            End Property

            Public ReadOnly Property SourceFlow As Integer
                Get
                    Return _sourceFlow
                End Get
            End Property

            Public ReadOnly Property SourceCruise As Double
                Get
                    Return _sourceCruise
                End Get
            End Property


            Public Sub New(ByVal sourceLinkIn As Integer, ByVal sourceFlowIn As Integer, ByVal sourceCruiseIn As Double)
                Me._sourceLink = sourceLinkIn
                Me._sourceFlow = sourceFlowIn
                Me._sourceCruise = sourceCruiseIn
            End Sub
        End Class

#End Region

    End Class

End Namespace
