' Imports a fixed-column card file into a new signal network data file, one flowgroup at a time.
' The file is read twice. The first pass collects the flowgroup names so the user can pick one,
' and the second pass copies every card except those of other flowgroups into an in-memory reader.
' A main loop then hands each record code to a reader method. Most reader methods write straight
' into the data model, while signal timing cards go into dictionaries keyed by controller id.
' After the last card those dictionaries become controllers, phases, stages and sequences, empty
' flares are dropped, and card exceptions are gathered into a warning list instead of ending the
' import.
Imports System.IO
Imports Framework.GenericClasses.Geometry
Imports FrameworkModelUnits
Imports FrameworkModelUnits.Flow
Imports Localisation
Imports App.Common
Imports App.Serialization
Imports App.SignalDefaults
Imports App.Utilities
Imports BendContracts
Imports MeasureModel
Imports SignalModel
Imports TransytDiagram
Imports TransytResults
Imports TransytSignals.Model
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Utilities

Namespace TransytImport
    ''' <summary>
    ''' Reader methods share the current line through the inherited reader field. Methods that own
    ''' follow-on cards peek at the next record code and consume those cards themselves, leaving the
    ''' reader on their last card so the main loop's single advance reaches the next top-level card.
    ''' </summary>
    Friend Class TranedImporter
        Inherits ModelImporterBase

        ''' <summary>
        ''' Raw card coordinates are multiplied by this and y is also negated on use, so a raw point
        ''' at 1500, 1200 lands at 150, -120.
        ''' </summary>
        Private _coordinateScale As Double = 0.1 'Default coordinates are 10x this in TRANED
        'Dirty hacks:
        Private _signalledNodes As New List(Of String)
        Private _nodePositions As New Dictionary(Of String, Vector3D)
        ''' <summary>
        ''' Maps controller id to phase id to the minimum green from SGCTL cards. The first value
        ''' seen for a phase is kept and later ones are dropped.
        ''' </summary>
        Private _phaseMinimumGreens As New Dictionary(Of String, Dictionary(Of String, Integer))
        ''' <summary>
        ''' Maps controller id to the link ids flagged signal-controlled on MLINK cards, each link
        ''' serving as a phase. A link id is added only once.
        ''' </summary>
        Private _controllerPhases As New Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Maps controller id to phase id to every LBNGR displacement read, kept as a list so
        ''' BuildControllers can average them over the phase's green periods.
        ''' </summary>
        Private _phaseEndDisplacements As New Dictionary(Of String, Dictionary(Of String, List(Of Integer)))
        ''' <summary>
        ''' Set by the network card and read by later LFG and LCFG cards, so it only affects cards
        ''' after the network card. Until then cruise times are assumed.
        ''' </summary>
        Private _useCruiseSpeeds As Boolean = False
        ''' <summary>
        ''' Maps controller id to stage id to the stage minimum from STAGE cards, keeping the first
        ''' value. It becomes a user stage minimum net of the interstage once the controller model
        ''' exists.
        ''' </summary>
        Private _stageMinimums As New Dictionary(Of String, Dictionary(Of String, Integer))
        ''' <summary>
        ''' Maps controller id to stage id to the phase ids on its STAGE card. It is used both to
        ''' fill library stages and to decide whether a phase delay is gaining or losing.
        ''' </summary>
        Private _stagePhases As New Dictionary(Of String, Dictionary(Of String, List(Of String)))
        ''' <summary>
        ''' Maps controller id to the text Double or Single, later parsed into the sequence's
        ''' cycling setting.
        ''' </summary>
        Private _sequenceCycling As New Dictionary(Of String, String)
        ''' <summary>
        ''' Maps controller id to stage ids in STAGE card order; the library stages are created from
        ''' this list.
        ''' </summary>
        Private _controllerStages As New Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Maps controller id to the stage order from its STSEQ card, paired index by index with
        ''' the ends below.
        ''' </summary>
        Private _sequenceStageIds As New Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Cumulative stage end times matching the ids above; only the first STSEQ per controller
        ''' is stored.
        ''' </summary>
        Private _sequenceStageEnds As New Dictionary(Of String, List(Of Integer))


        ''' <summary>
        ''' Decides whether the current card belongs to a flowgroup other than the wanted one,
        ''' counted from 1. Flowgroup cards come in consecutive runs, and the statics count the
        ''' position within the current run. With wanted 2 and a run LFG, LFG, LFG the counts are 1,
        ''' 2, 3, so only the second card is kept. Any non-flowgroup card ends the run and is kept.
        ''' The statics belong to this importer instance and persist between calls.
        ''' </summary>
        Private Function IsSkippedFlowgroupCard(ByVal wantedFlowgroup As Integer) As Boolean
            Static inFlowgroup As Boolean = False
            Static flowgroupCount As Integer = 1
            Static lastCode As String = ""

            ' A code change inside a run before the wanted position is reached means the wanted
            ' card is missing. With wanted 3, LFG then PRLFG gives count 1, and 1 + 1 < 3, so the
            ' user is warned and the run restarts so the new code counts from one.
            If inFlowgroup = True And _importSettings.GetCurrentRecordCode <> lastCode And flowgroupCount + 1 < wantedFlowgroup Then
                MsgBox(String.Format(Translator.Translate("Missing Flowgroup card, found {0} expected {1}"), _importSettings.GetCurrentRecordCode(), lastCode), MsgBoxStyle.Exclamation)
                inFlowgroup = False
            End If
            If Not IsFlowgroupCard() Then
                inFlowgroup = False
                Return False
            Else
                ' A new run starts here; the increment below brings the count to 1 on this card.
                If inFlowgroup = False Then
                    flowgroupCount = 0
                End If
                inFlowgroup = True
                lastCode = _importSettings.GetCurrentRecordCode()
                flowgroupCount += 1
                If flowgroupCount <> wantedFlowgroup Then Return True
                Return False
            End If
        End Function

        ''' <summary>
        ''' Lists the record codes that repeat once per flowgroup. Only these codes can be filtered
        ''' out by IsSkippedFlowgroupCard.
        ''' </summary>
        Private Function IsFlowgroupCard() As Boolean
            'Returns true if the line contains the wanted cards.
            If _importSettings.GetCurrentRecordCode = "NETFG" Or _importSettings.GetCurrentRecordCode = "LFG" Or _importSettings.GetCurrentRecordCode = "PRLFG" _
            Or _importSettings.GetCurrentRecordCode = "LCFG" Or _importSettings.GetCurrentRecordCode = "STSEQ" Or _importSettings.GetCurrentRecordCode = "FLLFG" Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Copies every line from the current one to the end into memory, leaving out other
        ''' flowgroups' cards, and then swaps the reader for one over that copy. The Do...Loop While
        ''' form handles the current line before advancing, so the reader must already sit on the
        ''' first line.
        ''' </summary>
        Private Sub FilterFlowgroup(ByVal wantedFlowgroup As Integer)
            'Filters the .dat file into managable chunks then feeds it back into the reader
            Dim filteredStream As New MemoryStream
            Dim filteredWriter As New StreamWriter(filteredStream)

            Do
                If Not IsSkippedFlowgroupCard(wantedFlowgroup) Then
                    filteredWriter.WriteLine(_importSettings.ToString)
                End If
            Loop While _importSettings.AdvanceLine
            ' The original reader is done once every line has been copied; all later reader
            ' methods see only the filtered text.
            _importSettings.CloseReader()

            ' The flush pushes buffered text into the memory stream and the rewind lets the new
            ' reader start at the first line. Without both, the new reader would miss text.
            filteredWriter.Flush()
            filteredStream.Position = 0
            _importSettings = New CardFileReader(filteredStream)
        End Sub

        ''' <summary>
        ''' Builds an empty data file named after the source file with the application's extension,
        ''' fills it from the card file and returns it. A failure while creating the template is
        ''' rethrown as a plain exception. Range-check failures after the import are only shown to
        ''' the user, and the file is still returned.
        ''' </summary>
        Public Overrides Function LoadDataFile(ByVal fileName As String, ByVal interactive As Boolean) As Framework.DataFileNS.DataFile
            AppState.StatusManager.ShowStatus(Translator.Translate("Importing TRANED 2 File..."), True)

            Try
                _dataFile = New DataFileTransyt(False)
                _dataFile.FileName.FileName = fileName
                ' The name is built from the source file's bare name and placed in the same
                ' folder. A source called net.dat gives Import of net followed by the
                ' application's extension, before GetAFileName adjusts it.
                Dim newFileName As String = String.Format(Translator.Translate("Import of {0}{1}"), _dataFile.FileName.FileNameNoExtensionOrPath, AppHost.ElvitroApplication.FileExtension)
                newFileName = AppState.FileManager.GetAFileName(System.IO.Path.Combine(_dataFile.FileName.Path, newFileName))
                _dataFile.FileName.FileName = newFileName
                ' Marked dirty so the imported network counts as unsaved work.
                _dataFile.SetDirty()

                _dataFile.Data.AttFileOrigin.Value = "Import from TRANED"
            Catch ex As Exception
                Throw New Exception("Template file could not be created")
            End Try
            AppState.StatusManager.ShowStatus(Translator.Translate("Importing TRANED 2 File..."), True)
            ClearImportedNetwork()
            ImportFile(fileName)

            _dataFile.RaiseRefresh(True, Nothing)
            Try
                DataModelUtilities.UtilDataModelValidation.CheckMinMax(_dataFile, True)
            Catch ex As Exception
                MsgBox(String.Format(Translator.Translate("Error while range checking data: {0}"), ex.Message), MsgBoxStyle.Exclamation)
            End Try
            MsgBox(Translator.Translate("TRANED 2 import completed.  Please review the new network carefully before running the file."), MsgBoxStyle.Information, Translator.Translate("File Import"))
            _dataFile.RaiseRefresh(True, Nothing)

            Return _dataFile
        End Function

        ''' <summary>
        ''' Scans from the current line to the end and returns the FLOWG names in file order, each
        ''' taken from column 21 onward. It leaves the reader at the end, which is why ImportFile
        ''' opens the file again afterwards.
        ''' </summary>
        Private Function ReadFlowgroupNames() As List(Of String)
            'Used to get names
            Dim names As New List(Of String)

            Do
                If _importSettings.GetCurrentRecordCode = "FLOWG" Then
                    names.Add(_importSettings.GetStringField(21, 255))
                End If
            Loop While _importSettings.AdvanceLine
            Return names
        End Function
        ''' <summary>
        ''' Runs the whole import in a fixed order: choose a flowgroup, filter, handle every card,
        ''' then build controllers and tidy the network. BuildControllers must come after the loop
        ''' because it needs every TNODE, MLINK, STAGE and STSEQ card already collected, whatever
        ''' order they had in the file.
        ''' </summary>
        Private Sub ImportFile(ByVal fileName As String)
            _importSettings = New CardFileReader(fileName)
            Dim names As List(Of String) = ReadFlowgroupNames()
            Dim flowgroupIndex As Integer = 0
            ' The selected index is treated as zero-based while FilterFlowgroup counts from one,
            ' hence the + 1 below. A file without FLOWG cards keeps flowgroup 1.
            If names.Count > 0 Then flowgroupIndex = ImportUtilityHolder.UtilImport.SelectFlowGroup(names)

            _importSettings.CloseReader()
            _importSettings = New CardFileReader(fileName)
            FilterFlowgroup(flowgroupIndex + 1)

            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianLinks.Value = False
            _dataFile.TransytData.Mode.AdvancedMode.Value = True

            Do
                Try

                    ' Codes listed without a call are recognised and ignored, as are unknown codes
                    ' reaching Case Else. TRANR ends the loop even when cards follow it.
                    Select Case _importSettings.GetCurrentRecordCode
                        Case "TVERS"
                        Case "PPAGE"
                        Case "FLOGD"
                        Case "NLIST" 'List of Names
                            ReadOptimisationOrder()
                        Case "STAGE"
                            ReadStageCard()
                        Case "LBNGR"
                            ReadPhaseEndDisplacementCard()
                        Case "RFIGT"
                        Case "SELEC"
                        Case "SCHEM"
                        Case "PHIG"
                        Case "LIG"
                            ReadIntergreenCard()
                        Case "LDEL"
                            ReadPhaseDelayCard()
                        Case "RFSTM"
                        Case "ROUTE"
                            ReadRouteCard()
                        Case "RFNET"
                        Case "GRAPH"
                            ReadGraphCard()
                        Case "GPAUS"
                        Case "FITGR"
                        Case "STSEQ"
                            ReadStageSequenceCard()
                        Case "RFSRS"
                        Case "RFSSQ"
                        Case "TNET2" 'Covers TNETP as they are renamed many times when a new simulation area is created.
                            ReadNetworkCard()
                        Case "NETFG"
                            ReadNetworkFlowgroupCard()
                        Case "NET"
                        Case "TNETP"
                        Case "TRANR"
                            Exit Do
                        Case "PHRLI"
                        Case "HILCL"
                            ReadHillClimbCard()
                        Case "REPDS"
                        Case "RFTGP"
                        Case "GPSCA"
                        Case "GPFLP"
                        Case "GPUEG"
                        Case "GPSTO"
                        Case "REPD"
                        Case "REPF"
                        Case "TENV"
                        Case "TEXT"
                            ReadTextCard()
                        Case "NODE"
                            ReadNodeCards()
                        Case "LCONN"
                            ReadLinkConnectionCards()
                        Case "LINK"
                            ReadLinkCards()
                        Case "LTKEY"
                        Case "FLOWG"
                        Case "VWPOS"
                        Case "LABEL"
                            ReadLabelCard()
                        Case Else

                    End Select
                Catch ex As Exception
                    _importSettings.AddCardError(ex.Message)
                End Try
                ' Multi-card readers leave the reader on their last consumed card, so this single
                ' advance lands on the next unread card.
                If Not _importSettings.AdvanceLine Then Exit Do
            Loop

            _importSettings.CloseReader()

            BuildControllers()
            RemoveEmptyFlares()

            _dataFile.RaiseRefresh(True, Me)

            ClearSelfLoopTrafficNodes()
            ' The warning list is shown only when at least one card raised an exception during the
            ' loop.
            If Not _importSettings.CardErrors.Count = 0 Then ImportUtilityHolder.UtilImport.ShowMessageList(Translator.Translate("TRANED 2 - Import Warnings"), Translator.Translate("The above items were discovered during importing the TRANED 2 File."), _importSettings.CardErrors)
        End Sub

        ''' <summary>
        ''' Reads the network options card from five-column fields starting at column 11. It also
        ''' decides whether later link and source cards read cruise speeds or cruise times.
        ''' </summary>
        Private Sub ReadNetworkCard()
            'Book, Network osLhd
            _dataFile.TransytData.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value = _importSettings.GetIntField(11, 5)
            _dataFile.TransytData.Network.NetworkOptions.SignalsOptions.StartDisplacement.Value = _importSettings.GetIntField(16, 5)
            _dataFile.TransytData.Network.NetworkOptions.SignalsOptions.EndDisplacement.Value = _importSettings.GetIntField(21, 5)

            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.AutoRedistribute.Value = False

            If _importSettings.GetIntField(26, 5) = 1 Then
                'Actually need to delete selected stages and add force end displacements...
                'Delete stages if possible
                ShowEquisatWarning()
            End If

            SetScalingFactors(_dataFile.TransytData.Network.NetworkOptions.TrafficOptions, _importSettings.GetIntField(36, 5), _importSettings.GetIntField(41, 5))

            ' Only 1 selects cruise speeds; any other value selects times.
            Select Case _importSettings.GetIntField(46, 5)
                Case 1
                    _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Speeds
                    _useCruiseSpeeds = True
                Case Else
                    _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Times
                    _useCruiseSpeeds = False
            End Select

            Dim enableOptimisation As Boolean = True
            Dim optimisationLevel As OptimisationLevelSetting.OptimisationLevel = OptimisationLevelSetting.OptimisationLevel.Full
            Dim optimisationType As MetaEnumerationOptimisationType.MetaEnumOptimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb

            ' 0 turns optimisation off, 1 optimises offsets only and 2 optimises fully. Any other
            ' value keeps the defaults above, which is enabled full hill climb.
            Select Case _importSettings.GetIntField(51, 5)
                Case 0
                    enableOptimisation = False
                    optimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                    optimisationLevel = OptimisationLevelSetting.OptimisationLevel.Full
                Case 1
                    enableOptimisation = True
                    optimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                    optimisationLevel = OptimisationLevelSetting.OptimisationLevel.OffsetsOnly
                Case 2
                    enableOptimisation = True
                    optimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                    optimisationLevel = OptimisationLevelSetting.OptimisationLevel.Full
            End Select
            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.EnableOptimisation.Value = enableOptimisation
            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationType.Value = optimisationType
            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel.Value = optimisationLevel

            ' Values are stored in hundredths, so 1250 becomes 12.5. The / operator gives a
            ' Double, so the fraction is kept.
            _dataFile.TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfDelay.Value = _importSettings.GetIntField(56, 5) / 100
            _dataFile.TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfStops.Value = _importSettings.GetIntField(61, 5) / 100

            ' A 0 in field 66 or 71 switches the matching per-link weighting on; any non-zero
            ' value switches it off.
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkStopWeightings.Value = (_importSettings.GetIntField(66, 5) = 0)
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkDelayWeightings.Value = (_importSettings.GetIntField(71, 5) = 0)
        End Sub

        ''' <summary>
        ''' Field 11 is divided by the cycle time to give the resolution, rounded by CInt and
        ''' floored at 1. For example, 180 over 90 gives 2, and 20 over 60 rounds to 0 and becomes
        ''' 1. A zero cycle time makes the quotient infinite or NaN, so CInt throws and the card is
        ''' logged before anything is set.
        ''' </summary>
        Private Sub ReadNetworkFlowgroupCard()
            'Card 1, Network Flowgroup Definition
            Dim cycleTime As Integer = _importSettings.GetIntField(6, 5)
            Dim resolution As Integer = Math.Max(CInt(_importSettings.GetIntField(11, 5) / cycleTime), 1)

            _dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value = cycleTime
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.Resolution.Value = resolution
        End Sub
        ''' <summary>
        ''' Field 6 holds the entry count, and each entry takes ten columns. The id sits at 11, 21,
        ''' 31 and so on, with a flag five columns later that negates it when it is 1. Entries (3,
        ''' 0) and (7, 1) give the list 3, -7.
        ''' </summary>
        Private Sub ReadOptimisationOrder()
            Dim list As New List(Of String)

            For letter As Integer = 1 To _importSettings.GetIntField(6, 5)
                Dim itemId As Integer = _importSettings.GetIntField((letter - 1) * 10 + 11, 5)
                If _importSettings.GetIntField((letter - 1) * 10 + 16, 5) = 1 Then
                    itemId = 0 - itemId
                End If
                list.Add(itemId)
            Next

            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv = list
        End Sub
        Private Sub ReadHillClimbCard()

            ' Any value other than 1 switches the optimisation level to Custom, overriding the
            ' network card's choice when this card comes later.
            If _importSettings.GetIntField(6, 5) = 1 Then
                'Interstage optimisation is disabled
            Else
                _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel.Value = OptimisationLevelSetting.OptimisationLevel.Custom
            End If
            Dim hillClimbMode As Integer = _importSettings.GetIntField(11, 5) 'Hill climb only = 0, HC & EO = 1

            Dim increments As New List(Of String)
            Dim accuracies As New List(Of String)
            ' Pairs are ten columns apart: the increment is at 21, 31 and so on, with the accuracy
            ' five columns after each.
            For index As Integer = 1 To _importSettings.GetIntField(16, 5)
                Dim increment As Integer = _importSettings.GetIntField((index - 1) * 10 + 21, 5)
                Dim accuracy As Integer = _importSettings.GetIntField((index - 1) * 10 + 26, 5)

                ' In mode 1 each accuracy is forced to 1 and the card's value is ignored, while
                ' the increment is always taken.
                If hillClimbMode = 1 Then
                    accuracies.Add(1)
                Else
                    accuracies.Add(accuracy)
                End If

                increments.Add(increment)
            Next

            ' Both lists go through ConvertAndClampIntegers before being written, with bounds -1
            ' and 50 for increments and 1 and 2000 for accuracies.
            increments = CommaSeparatedList.ConvertAndClampIntegers(increments, True, -1, True, 50)
            accuracies = CommaSeparatedList.ConvertAndClampIntegers(accuracies, True, 1, True, 2000)

            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.HillClimbIncrements.ValueCsv = increments
            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = accuracies

        End Sub

        ''' <summary>
        ''' TEXT cards are placed by their position among all TEXT cards read. The second is the
        ''' location, the fourth the title, the fifth the description and the sixth the enumerator,
        ''' and the seventh is appended to the enumerator after a dash. The first, third and any
        ''' after the seventh are dropped. The counter is a static of the importer instance and is
        ''' never reset.
        ''' </summary>
        Private Sub ReadTextCard()
            'Description of network on one line. 5 - 254 ascii text
            Static textCardIndex As Integer = 0
            Dim cardText As String = _importSettings.GetStringField(5, 255)
            cardText = cardText.Replace("�", vbCrLf)
            If textCardIndex = 1 Then _dataFile.TransytData.FileDescription.Location.Value = cardText
            If textCardIndex = 3 Then _dataFile.TransytData.FileDescription.Title.Value = cardText
            If textCardIndex = 4 Then _dataFile.TransytData.FileDescription.Description.Value = cardText
            If textCardIndex = 5 Then _dataFile.TransytData.FileDescription.Enumerator.Value = cardText
            If textCardIndex = 6 Then _dataFile.TransytData.FileDescription.Enumerator.Value = _dataFile.TransytData.FileDescription.Enumerator.Value & " - " & cardText

            textCardIndex += 1
        End Sub

        ''' <summary>
        ''' Reads a NODE card and then consumes its POINT and TNODE follow-on cards. It peeks at the
        ''' next code so the first unrelated card is left for the main loop. The node is looked up
        ''' by its id, so a repeated NODE card writes to the same node.
        ''' </summary>
        Private Sub ReadNodeCards()
            'Skips the LOOP card. Finds in POINT if it is a node or just a point on a link
            Dim nodeId As Integer = _importSettings.GetIntField(6, 5)
            Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = GetOrAddTrafficNode(nodeId.ToString)

            Do
                Dim nextCode As String = _importSettings.GetNextRecordCode()
                If nextCode <> "POINT" And nextCode <> "TNODE" Then Exit Do
                _importSettings.AdvanceLine()
                Select Case _importSettings.GetCurrentRecordCode
                    Case "POINT"
                        ' Coordinates sit in ten-column fields starting at columns 20 and 30 and
                        ' are scaled like every other position.
                        Dim position As New Vector3D(_importSettings.GetIntField(20, 10) * _coordinateScale, _importSettings.GetIntField(30, 10) * -_coordinateScale, 0.0)
                        trafficNode.Netcon.Position.Value = New Vector3D(position.x, position.y, 0.0)
                    Case "TNODE"
                        Dim isSignalled As Integer = _importSettings.GetIntField(21, 5)
                        If isSignalled = 1 Then 'Is this field set properly?
                            ' The node id is recorded so BuildControllers creates a controller of
                            ' the same id. A TNODE card with any other value leaves the node
                            ' unsignalled.
                            _signalledNodes.Add(nodeId)
                        End If
                End Select
                If _importSettings.IsAtEnd Then Exit Do
            Loop

        End Sub
        ''' <summary>
        ''' Reads a LINK card and every follow-on card in the list below, stopping at the first code
        ''' outside it. The controller stream and traffic node both take the id from field 11, and
        ''' the phase takes the link's own id. As a result, a signal-controlled link acts as its own
        ''' phase of the controller named after its node.
        ''' </summary>
        Private Sub ReadLinkCards()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)
            Dim trafficNodeId As Integer = _importSettings.GetIntField(11, 5) 'Corresponding Tnode

            Dim link As TRANSYTDataModel.TRANSYTData.Link = GetOrAddLink(linkId.ToString)
            link.TrafficNode.Value = XmlHelpers.UtilXmlIO.WriteInteger(trafficNodeId)
            link.Signals.ControllerStream.Value = XmlHelpers.UtilXmlIO.WriteInteger(trafficNodeId)
            link.Signals.Phase.Value = XmlHelpers.UtilXmlIO.WriteInteger(linkId)
            link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.BySource

            Do
                ' The next code is peeked first so the card that ends this link is not consumed.
                Select Case _importSettings.GetNextRecordCode()
                    Case "TLINK", "VECT", "MLINK", "PRCTL", "SGCTL", "CLINK", "LFG", "PRLFG", "FLLFG", "TLKDS", "FLCTL"
                    Case Else
                        Exit Do
                End Select
                _importSettings.AdvanceLine()

                Select Case _importSettings.GetCurrentRecordCode()
                    Case "TLINK"
                        '2KX,
                        link.Length.Value = New UnitDistance(CDbl(_importSettings.GetIntField(6, 5)), Cpdm.Units.Phase.Metre)
                        ' Fields 11 and 16 are the weightings and field 21 the dispersal. A queue
                        ' limit applies only when field 26 is above zero, and then field 31 gives
                        ' the penalty in hundredths, so 250 becomes 2.5.
                        SetWeighting(link, _importSettings.GetIntField(11, 5), _importSettings.GetIntField(16, 5))
                        SetNormalDispersal(link, _importSettings.GetIntField(21, 5))
                        Dim queueLimit As Occupancy = New Occupancy(_importSettings.GetIntField(26, 5))
                        If (queueLimit.value > 0.0) Then
                            link.Modelling.HasQueueLimit.Value = True
                            link.Modelling.QueueLimit.Value = queueLimit
                            link.Modelling.ExcessQueuePenalty.Value = _importSettings.GetIntField(31, 5) / 100
                        End If
                        ' A 1 in field 36 excludes the link from results; any other value includes
                        ' it.
                        link.Modelling.ExcludeFromResultsCalculation.Value = (_importSettings.GetIntField(36, 5) = 1)

                    Case "VECT"

                        'Set the bends
                        Dim startBend As New Vector3D(_importSettings.GetIntField(20, 10) * _coordinateScale, _importSettings.GetIntField(30, 10) * -_coordinateScale, 0.0)
                        Dim endBend As New Vector3D(_importSettings.GetIntField(40, 10) * _coordinateScale, _importSettings.GetIntField(50, 10) * -_coordinateScale, 0.0)

                        ' The end point goes to bend 0 and the start point to bend 1. The link
                        ' must already hold at least two bends, otherwise Item throws and the card
                        ' is logged as an error.
                        link.Netcon.Bends.Bends.Item(0).Position.Value = endBend
                        link.Netcon.Bends.Bends.Item(1).Position.Value = startBend

                    Case "MLINK"
                        '4KX,
                        link.SaturationFlow.Value = New UnitFlowPCU(CDbl(_importSettings.GetIntField(6, 5)), Cpdm.Units.Kind.Hours)
                        link.CellSaturationFlow.Value = New UnitFlowPCU(CDbl(_importSettings.GetIntField(6, 5)), Cpdm.Units.Kind.Hours)
                        link.IsGiveWay.Value = (_importSettings.GetIntField(16, 5) = 1)
                        ' A 1 in field 26 signals the link and adds its id once as a phase of the
                        ' controller named by the traffic node id. Field 31 is applied afterwards,
                        ' so when both are 1 the link ends with restricted flow but not signal
                        ' controlled, while still listed as a phase.
                        If _importSettings.GetIntField(26, 5) = 1 Then
                            link.HasRestrictedFlow.Value = True
                            link.IsSignalControlled.Value = True
                            If Not _controllerPhases.ContainsKey(trafficNodeId) Then
                                _controllerPhases.Add(trafficNodeId, New List(Of String)())
                            End If
                            If Not _controllerPhases.Item(trafficNodeId).Contains(linkId) Then
                                _controllerPhases.Item(trafficNodeId).Add(linkId)
                            End If
                        End If
                        If _importSettings.GetIntField(31, 5) = 1 Then
                            link.HasRestrictedFlow.Value = True
                            link.IsSignalControlled.Value = False
                        End If

                        '	Encountered a dagenham roundabout that is one way and thus has no ability to give way. Link should just be
                        ' 	set to grade seperated so it does not interrupt everything else.
                        If _importSettings.GetIntField(36, 5) = 1 Then link.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.Pedestrian

                    ' Builds up to two give-way conflicts, and conflict 2 is made only when field
                    ' 11 is non-zero. Slopes are in hundredths, so 45 becomes 0.45, and the link
                    ' is set as fully opposed.
                    Case "PRCTL"
                        Dim controllingLink1 As Integer = _importSettings.GetIntField(6, 5)
                        Dim controllingLink2 As Integer = _importSettings.GetIntField(11, 5)
                        Dim slope1 As Integer = _importSettings.GetIntField(21, 5)
                        Dim slope2 As Integer = _importSettings.GetIntField(26, 5)
                        Dim maxFlow As Integer = _importSettings.GetIntField(31, 5)
                        Dim conflict1 As LinkGiveWayDataConflict = GetOrAddGiveWayConflict(link, 1)
                        conflict1.ControllingType.Value = ControllingTypeNode.ControllingKind.LinkShare
                        conflict1.ControllingLink.Value = XmlHelpers.UtilXmlIO.WriteInteger(controllingLink1)
                        conflict1.SlopeCoefficient.Value = slope1 / 100
                        If controllingLink2 <> 0 Then
                            Dim conflict2 As LinkGiveWayDataConflict = GetOrAddGiveWayConflict(link, 2)
                            conflict2.ControllingType.Value = ControllingTypeNode.ControllingKind.LinkShare
                            conflict2.ControllingLink.Value = XmlHelpers.UtilXmlIO.WriteInteger(controllingLink2)
                            conflict2.SlopeCoefficient.Value = slope2 / 100
                        End If
                        link.GiveWayData.PercentageOpposed.Value = 100
                        link.GiveWayData.MaxFlowAtGiveWay.Value = New UnitFlowPCU(CDbl(maxFlow), Cpdm.Units.Kind.Hours)

                    Case "SGCTL"
                        ' Only the first SGCTL per link and controller is kept; BuildControllers
                        ' later copies it onto the plan phase with the same id.
                        Dim minimumGreen As Integer = _importSettings.GetIntField(6, 5)
                        If Not _phaseMinimumGreens.ContainsKey(trafficNodeId) Then
                            _phaseMinimumGreens.Add(trafficNodeId, New Dictionary(Of String, Integer))
                        End If
                        If Not _phaseMinimumGreens.Item(trafficNodeId).ContainsKey(linkId) Then
                            _phaseMinimumGreens.Item(trafficNodeId).Add(linkId, minimumGreen)
                        End If
                    Case "CLINK"
                        '2CX,
                        link.MajorLink.Value = XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(6, 5))
                        link.IsMinorShared.Value = True
                    Case "LFG" 'Link flowgroup. Must be last card.
                        '3DX,
                        link.Flows.getFlowsObj(1).TotalFlow.Value = New Cpdm.Units.FlowValue(CDbl(_importSettings.GetIntField(6, 5)), Cpdm.Units.Kind.Hours)
                        ' A 1 in field 16 makes the entry a bus source, with free-running speed in
                        ' field 26 and stationary time in field 31. Otherwise field 21 is read as
                        ' a cruise speed or a cruise time, depending on the network card's
                        ' setting.
                        If _importSettings.GetIntField(16, 5) = 1 Then
                            link.Sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                            link.Sources.Entry.FreeRunningSpeed.Value = New Cpdm.Units.Speed(CDbl(_importSettings.GetIntField(26, 5)), Cpdm.Units.SpeedUnit.KilometresPerHour)
                            link.Sources.Entry.StationaryTime.Value = _importSettings.GetIntField(31, 5)
                        Else
                            If _useCruiseSpeeds Then
                                link.Sources.Entry.CruiseSpeed.Value = New Cpdm.Units.Speed(CDbl(_importSettings.GetIntField(21, 5)), Cpdm.Units.SpeedUnit.KilometresPerHour)
                            Else
                                link.Sources.Entry.CruiseTime.Value = _importSettings.GetIntField(21, 5)
                            End If
                        End If
                        Dim percentageA As Integer = _importSettings.GetIntField(36, 5)
                        Dim percentageB As Integer = _importSettings.GetIntField(41, 5)
                        If percentageA = 100 Then percentageA = 0
                        If percentageB = 100 Then percentageB = 0
                    Case "PRLFG" 'Conflict Flowgroup.
                        '2BX,
                        link.GiveWayData.OpposedByConflict1Only.Value = _importSettings.GetIntField(6, 5)

                    Case "FLLFG" 'Flowless flowgroup
                        '-------------------------------------------------------------------------------------------------------
                        '-			Purpose of this is not defined in traned2 manual. Discovered while playing around with flows.
                        '-------------------------------------------------------------------------------------------------------
                        For flareIndex As Integer = 1 To 3
                            ' Fields 6, 11 and 16 give the effective storage of flares 1 to 3.
                            link.GetFlare(flareIndex).EffectiveStorage.Value = New Occupancy(_importSettings.GetIntField((6 + ((flareIndex - 1) * 5)), 5))
                        Next

                    Case "TLKDS" 'Turn names and desciptions (Some go over 2 lines or'll break it)
                        link.Name.Value = _importSettings.GetStringField(6, 60)

                    Case "FLCTL" 'Flare storages redefines the saturation flow along with how far it can be from the centre of the link.
                        Dim flares As LinkFlaresCollection = Nothing
                        ' Each FLCTL card adds three new flares, with saturation flows at 6, 11
                        ' and 16 and storages at 21, 26 and 31. Flares whose saturation field is 0
                        ' are removed afterwards by RemoveEmptyFlares.
                        For flareIndex As Integer = 1 To 3
                            flares = link.Flares

                            'Object containing data defining flare.
                            Dim flare As LinkFlaresFlare = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of LinkFlaresFlare)(_dataFile, flares, True, False)
                            'saturation flow is negative change from current saturation flow
                            flare.SaturationFlow.Value = New UnitFlowPCU(CDbl(_importSettings.GetIntField(6 + ((flareIndex - 1) * 5), 5)), Cpdm.Units.Kind.Hours)
                            'effective storage is positive change from it's centre.
                            flare.EffectiveStorage.Value = New Occupancy(_importSettings.GetIntField(21 + ((flareIndex - 1) * 5), 5))
                        Next

                End Select

                If _importSettings.IsAtEnd Then
                    Exit Do
                End If
            Loop

            ' Applied once after every follow-on card has been read, so it sees the conflicts
            ' created by PRCTL.
            FixGiveWayConflicts(link, True)

        End Sub

        ''' <summary>
        ''' Reads an LCONN card that links a source id in field 6 to a link id in field 11, then
        ''' consumes each LCFG card that immediately follows.
        ''' </summary>
        Private Sub ReadLinkConnectionCards()
            'Incoming links: maybe can be radically simplified.

            Dim sourceId As Integer = _importSettings.GetIntField(6, 5)
            Dim linkId As Integer = _importSettings.GetIntField(11, 5) 'Corresponding Tnode
            Dim link As TRANSYTDataModel.TRANSYTData.Link = GetOrAddLink(linkId.ToString)
            Dim source As LinkSourcesSource = GetOrAddLinkSource(link, sourceId.ToString)

            Do While _importSettings.GetNextRecordCode() = "LCFG"
                _importSettings.AdvanceLine()

                Select Case _importSettings.GetCurrentRecordCode()
                    Case "LCFG" 'Link flowgroup. Must be last card.
                        ' The layout differs from the link's LFG card: bus flag at 6, cruise value
                        ' at 11, free-running speed at 16, stationary time at 21 and flow at 26.
                        If _importSettings.GetIntField(6, 5) = 1 Then
                            source.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                            source.FreeRunningSpeed.Value = New Cpdm.Units.Speed(CDbl(_importSettings.GetIntField(16, 5)), Cpdm.Units.SpeedUnit.KilometresPerHour)
                            source.StationaryTime.Value = _importSettings.GetIntField(21, 5)
                        Else
                            If _useCruiseSpeeds Then
                                source.CruiseSpeed.Value = New Cpdm.Units.Speed(CDbl(_importSettings.GetIntField(11, 5)), Cpdm.Units.SpeedUnit.KilometresPerHour)
                            Else
                                source.CruiseTime.Value = _importSettings.GetIntField(11, 5)
                            End If
                        End If
                        source(1).TotalFlow.Value = New Cpdm.Units.FlowValue(CDbl(_importSettings.GetIntField(26, 5)), Cpdm.Units.Kind.Hours)

                End Select

                If _importSettings.IsAtEnd Then
                    Exit Do
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Link ids are five-column fields from column 16, with their count in field 11, and the
        ''' description starts right after the last id. Three links put the ids at 16, 21 and 26 and
        ''' the description at 31.
        ''' </summary>
        Private Sub ReadRouteCard()
            Dim routeId As Integer = _importSettings.GetIntField(6, 5)
            Dim collection As TRANSYTDataModel.TRANSYTData.Collection = GetOrAddCollection(routeId.ToString)

            Dim links As New List(Of String)
            For index As Integer = 1 To _importSettings.GetIntField(11, 5)
                Dim routeLinkId As Integer = _importSettings.GetIntField((index - 1) * 5 + 16, 5)
                links.Add(routeLinkId)
            Next

            collection.CollectionItems.ValueCsv = links
            collection.Description.Value = _importSettings.GetStringField(_importSettings.GetIntField(11, 5) * 5 + 16, 255)

        End Sub
        ''' <summary>
        ''' A GRAPH card with at least one positive id appends a new 2x2 graph at the next free
        ''' index. All four ids are stored, zeros included, while a card of all zeros or negatives
        ''' adds nothing.
        ''' </summary>
        Private Sub ReadGraphCard()
            Dim firstItemId As Integer = _importSettings.GetIntField(6, 5)
            Dim secondItemId As Integer = _importSettings.GetIntField(11, 5)
            Dim thirdItemId As Integer = _importSettings.GetIntField(16, 5)
            Dim fourthItemId As Integer = _importSettings.GetIntField(21, 5)

            If firstItemId > 0 Or secondItemId > 0 Or thirdItemId > 0 Or fourthItemId > 0 Then
                'Make new graph
                Dim graphIndex As Integer = _dataFile.TransytData.Options.Reporting.CFPGraphs.CFPGraphs.Count
                Dim graph As CFPGraph = GetOrAddCfpGraph(graphIndex)
                graph.LayoutType.Value = LayoutTypeSetting.LayoutType.TwoByTwo
                Dim items As New List(Of String)
                items.Add(firstItemId)
                items.Add(secondItemId)
                items.Add(thirdItemId)
                items.Add(fourthItemId)
                graph.LinksAndTrafficStreams.ValueCsv = items
            End If
        End Sub

        ''' <summary>
        ''' Records a STAGE card into the controller's stage list, stage minimum and phase list. For
        ''' a stage repeated on the same controller, the first minimum and phases are kept. Phase
        ''' ids follow the count in field 21 as five-column fields from column 26.
        ''' </summary>
        Private Sub ReadStageCard()
            Dim stage As Integer = _importSettings.GetIntField(6, 5)
            Dim controller As Integer = _importSettings.GetIntField(11, 5)
            If Not _controllerStages.ContainsKey(controller) Then
                _controllerStages.Add(controller, New List(Of String))
            End If
            If Not _controllerStages.Item(controller).Contains(stage) Then
                _controllerStages.Item(controller).Add(stage)
            End If

            If Not _stageMinimums.ContainsKey(controller) Then
                _stageMinimums.Add(controller, New Dictionary(Of String, Integer))
            End If
            If Not _stageMinimums.Item(controller).ContainsKey(stage) Then
                _stageMinimums.Item(controller).Add(stage, _importSettings.GetIntField(16, 5))
            End If

            'Logical table array
            Dim phaseList As New CommaSeparatedList(False)
            For index As Integer = 1 To _importSettings.GetIntField(21, 5)
                Dim phaseId As Integer = _importSettings.GetIntField(26 + ((index - 1) * 5), 5)
                phaseList.Add(phaseId)
            Next

            If Not _stagePhases.ContainsKey(controller) Then
                _stagePhases.Add(controller, New Dictionary(Of String, List(Of String)))
            End If
            If Not _stagePhases.Item(controller).ContainsKey(stage) Then
                _stagePhases.Item(controller).Add(stage, phaseList.ListItems)
            End If
        End Sub
        ''' <summary>
        ''' Field 21 is the starting offset, and each stage's duration is added to it to give
        ''' cumulative ends. A start of 5 with durations 20 and 30 gives ends 25 and 55. Stage and
        ''' duration pairs are ten columns apart, from columns 26 and 31.
        ''' </summary>
        Private Sub ReadStageSequenceCard()
            'Sequence of stages and their durations. Probably simpler to wipe everything than to bother altering.
            Dim controller As Integer = _importSettings.GetIntField(6, 5)
            ' Add throws when the controller already has a cycling entry, so the rest of a
            ' repeated STSEQ card is never stored and the card is logged as an error.
            If _importSettings.GetIntField(16, 5) = 1 Then
                _sequenceCycling.Add(controller, "Double")
            Else
                _sequenceCycling.Add(controller, "Single")
            End If

            Dim stageEnd As Integer = _importSettings.GetIntField(21, 5)

            Dim stageIds As New List(Of String)
            Dim stageEnds As New List(Of Integer)
            For index As Integer = 1 To _importSettings.GetIntField(11, 5)
                Dim stageId As Integer = _importSettings.GetIntField(26 + ((index - 1) * 10), 5)
                Dim duration As Integer = _importSettings.GetIntField(31 + ((index - 1) * 10), 5)
                stageEnd = stageEnd + duration
                stageIds.Add(stageId)
                stageEnds.Add(stageEnd)
            Next

            If Not _sequenceStageIds.ContainsKey(controller) Then
                _sequenceStageIds.Add(controller, stageIds)
            End If
            If Not _sequenceStageEnds.ContainsKey(controller) Then
                _sequenceStageEnds.Add(controller, stageEnds)
            End If
        End Sub

        ''' <summary>
        ''' Reads one intergreen between two phases of a controller. Negative values are skipped, so
        ''' they leave any existing value as it is.
        ''' </summary>
        Private Sub ReadIntergreenCard()
            'Set intergreen in data model
            Dim controller As Integer = _importSettings.GetIntField(6, 5)
            Dim trafficSignalStream As ControllerStream = GetOrAddControllerStream(controller.ToString()) 'lookup data model based on Controller ID
            Dim intergreenMatrix As TransytResults.IgPhaseRecord = trafficSignalStream.IntergreenMatrix
            Dim fromPhase As Integer = _importSettings.GetIntField(11, 5)
            Dim toPhase As Integer = _importSettings.GetIntField(16, 5)
            Dim intergreen As Integer = _importSettings.GetIntField(21, 5)
            If intergreen >= 0 Then
                GetOrAddIntergreen(trafficSignalStream, fromPhase, toPhase).Value.Value = intergreen
            End If

        End Sub
        ''' <summary>
        ''' Appends a new delay at the next index for each card, first marked Losing.
        ''' BuildControllers later re-marks it from whether the phase belongs to the from stage and
        ''' the to stage. Field 26 fills both delay values.
        ''' </summary>
        Private Sub ReadPhaseDelayCard()
            'Gaining Phases - Stage To, Phase, Relative delay, absolute delay
            Dim controller As Integer = _importSettings.GetIntField(6, 5)
            Dim trafficSignalStream As ControllerStream = GetOrAddControllerStream(controller.ToString())
            Dim delayIndex As Integer = trafficSignalStream.Delays.Delays.Count
            Dim phaseDelay As PhaseDelay = GetOrAddPhaseDelay(trafficSignalStream, delayIndex)
            phaseDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Losing
            phaseDelay.FromStage.Value = XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(11, 5))
            phaseDelay.ToStage.Value = XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(16, 5))
            phaseDelay.Phase.Value = XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(21, 5))
            phaseDelay.RelativeDelay.Value = _importSettings.GetIntField(26, 5)
            phaseDelay.AbsoluteDelay.Value = _importSettings.GetIntField(26, 5)
        End Sub
        ''' <summary>
        ''' Displacements for the same controller and phase accumulate, one per LBNGR card, and are
        ''' averaged later in BuildControllers.
        ''' </summary>
        Private Sub ReadPhaseEndDisplacementCard()
            Dim controller As Integer = _importSettings.GetIntField(6, 5)
            Dim phaseId As String = XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(21, 5))
            Dim displacement As Integer = _importSettings.GetIntField(26, 5)

            If Not _phaseEndDisplacements.ContainsKey(controller) Then
                _phaseEndDisplacements.Add(controller, New Dictionary(Of String, List(Of Integer)))
            End If
            If Not _phaseEndDisplacements.Item(controller).ContainsKey(phaseId) Then
                _phaseEndDisplacements.Item(controller).Add(phaseId, New List(Of Integer))
            End If
            _phaseEndDisplacements.Item(controller).Item(phaseId).Add(displacement)
        End Sub

        ''' <summary>
        ''' Appends a label at count + 1, keeping only the midpoint and direction of the two card
        ''' points. The ends are moved 100/6 either side of the centre, so each label comes out
        ''' about 33.3 units long. Points (0,0) and (10,0) become (-11.67,0) and (21.67,0).
        ''' </summary>
        Private Sub ReadLabelCard()
            Dim labelIndex As Integer = _dataFile.TransytData.Netcon.Labels.Labels.Count + 1
            Dim label As NetconLabelItem = GetOrAddLabel(labelIndex)

            ' These fields are five columns wide at 16, 26, 36 and 46, unlike the ten-column POINT
            ' and VECT fields.
            Dim pointA As New Vector3D(_importSettings.GetIntField(16, 5) * _coordinateScale, _importSettings.GetIntField(26, 5) * -_coordinateScale)
            Dim pointB As New Vector3D(_importSettings.GetIntField(36, 5) * _coordinateScale, _importSettings.GetIntField(46, 5) * -_coordinateScale)

            Dim direction As Vector3D = pointB - pointA
            Dim centre As Vector3D = pointA + direction / 2

            direction.Length()
            direction = direction.Normalized()
            direction = direction * 100 / 6

            pointA = centre - direction
            pointB = centre + direction


            label.A.Value = pointA
            label.B.Value = pointB
            label.Description.Value = _importSettings.GetStringField(66, 30) 'Label text will be a description
        End Sub

        ''' <summary>
        ''' Removes every flare whose saturation flow hour value is 0 from its link. Removal happens
        ''' after the scan so the flare collections are not changed while they are being enumerated.
        ''' </summary>
        Private Sub RemoveEmptyFlares()
            'Sometimes flares have no seperation distance. This is a dirty fix to rectify that.
            Dim flaresToRemove As New List(Of LinkFlaresFlare)
            For Each link In _dataFile.TransytData.Network.Links.Links
                For Each flare In link.Flares.Flares
                    Dim saturation As UnitFlowPCU = flare.SaturationFlow.Value
                    If saturation.hour = 0 Then
                        flaresToRemove.Add(flare)
                    End If
                Next
            Next
            For Each flare In flaresToRemove
                flare.Parent.Flares.Remove(flare)
            Next
        End Sub

        ''' <summary>
        ''' Turns the collected signal data into controller streams, one per signalled node, in two
        ''' passes. The first pass rebuilds phases, library stages and stage sequence "1" and sets
        ''' delay types. The second pass builds a SignalControllerModel over the finished stream to
        ''' set minimum greens, end displacements and stage minimums. Phases, stages, stage phases
        ''' and sequences are read with Item and no key check, so a signalled node lacking any of
        ''' them throws outside the per-card error handling.
        ''' </summary>
        Private Sub BuildControllers()
            For Each item As String In Me._signalledNodes
                Dim trafficSignalStream As ControllerStream = Me.GetOrAddControllerStream(item.ToString())
                Dim stageSequence As StageSequence = Me.GetOrAddStageSequence(trafficSignalStream, "1")
                trafficSignalStream.Properties.GainingDelayType.Value = GainingDelaySetting.GainingDelayType.Absolute
                If (Me._sequenceCycling.ContainsKey(item)) Then
                    stageSequence.MultipleCycling.Value = CyclingMultiplicity.ParseCyclingMultiplicity(Me._sequenceCycling.Item(item))
                End If
                ' Phases and library stages are cleared first so only the ids found in the cards
                ' remain.
                trafficSignalStream.Phases.Phases.Clear()
                For Each value As String In Me._controllerPhases.Item(item)
                    Me.GetOrAddSignalPhase(trafficSignalStream, value.ToString())
                Next
                trafficSignalStream.StageLibrary.LibraryStages.Clear()
                For Each [string] As String In Me._controllerStages.Item(item)
                    Me.GetOrAddLibraryStage(trafficSignalStream, [string].ToString())
                Next
                For Each stageKey As String In Me._stagePhases.Item(item).Keys
                    Dim strings As List(Of String) = Me._stagePhases.Item(item).Item(stageKey)
                    Me.GetOrAddLibraryStage(trafficSignalStream, stageKey.ToString()).PhasesInStage.ValueCsv = strings
                Next
                Dim stageIds As New List(Of String)
                Dim stageEnds As New List(Of String)
                ' Both lists come from the same STSEQ loop, so their counts match.
                Dim num As Integer = Math.Max(Me._sequenceStageIds.Item(item).Count, Me._sequenceStageEnds.Item(item).Count)
                For index As Integer = 0 To num - 1
                    stageIds.Add(Me._sequenceStageIds.Item(item).Item(index))
                    stageEnds.Add(XmlHelpers.UtilXmlIO.WriteInteger(Me._sequenceStageEnds.Item(item).Item(index)))
                Next
                stageSequence.StageIDs.ValueCsv = stageIds
                stageSequence.StageEnds.ValueCsv = stageEnds
                ' For double cycling, each end is shifted by half the cycle and wrapped. A cycle
                ' of 90 with ends 25 and 55 gives 70 and 10. An odd cycle's half is rounded by
                ' CInt, so 37.5 becomes 38.
                If (stageSequence.MultipleCycling.Value = CyclingMultiplicity.CyclingMultiplicityValue.Double) Then
                    Dim doubleCycleEnds As New List(Of String)
                    Dim cycleTime As Integer = CInt(Me._dataFile.TransytData.Network.NetworkOptions.NetworkTimings.NetworkCycleTime.Value)
                    For k As Integer = 0 To num - 1
                        Dim shiftedEnd As Integer = (Me._sequenceStageEnds.Item(item).Item(k) + CInt((cycleTime / 2.0))) Mod (cycleTime)
                        doubleCycleEnds.Add(XmlHelpers.UtilXmlIO.WriteInteger(shiftedEnd))
                    Next
                    stageSequence.MultipleCyclingStageIDs.ValueCsv = stageIds
                    stageSequence.MultipleCyclingStageEnds.ValueCsv = doubleCycleEnds
                End If
                ' A phase absent from the from stage and present in the to stage becomes Gaining,
                ' and one present then absent becomes Losing. Any other case keeps the Losing set
                ' when the card was read.
                For Each phaseDelay As PhaseDelay In trafficSignalStream.Delays.Delays
                    Dim fromStage As String = phaseDelay.FromStage.Value
                    Dim toStage As String = phaseDelay.ToStage.Value
                    Dim phaseId As String = phaseDelay.Phase.Value
                    Dim inFromStage As Boolean = False
                    Dim inToStage As Boolean = False
                    If _stagePhases.ContainsKey(item) AndAlso Me._stagePhases.Item(item).ContainsKey(fromStage) Then
                        inFromStage = Me._stagePhases.Item(item).Item(fromStage).Contains(phaseId)
                    End If
                    If _stagePhases.ContainsKey(item) AndAlso Me._stagePhases.Item(item).ContainsKey(toStage) Then
                        inToStage = Me._stagePhases.Item(item).Item(toStage).Contains(phaseId)
                    End If
                    If Not inFromStage And inToStage Then phaseDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Gaining
                    If inFromStage And Not inToStage Then phaseDelay.Type.Value = LaneGainLoss.LaneGainLossValue.Losing
                Next
                ' The controller takes the node's position and the node is moved by 20, 20, so the
                ' two do not share one point.
                Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = Me._dataFile.TransytData.Network.GetTrafficNode(item)
                If trafficNode IsNot Nothing Then
                    trafficSignalStream.Netcon.Position.Value = trafficNode.Netcon.Position.Value
                    trafficNode.Netcon.Position.Value = trafficNode.Netcon.Position.Value + New Vector3D(20.0, 20.0, 0.0)
                End If
            Next
            ' This second pass needs the phases, stages and sequence written in the first pass.
            ' ApplyFirstStageSequence runs before green periods and resultant stages are read from
            ' the model.
            For Each item As String In Me._signalledNodes
                Dim trafficSignalStream As ControllerStream = Me.GetOrAddControllerStream(item.ToString())
                Dim controllerModel As SignalControllerModel = New SignalControllerModel(Me._dataFile, trafficSignalStream)
                controllerModel.ApplyFirstStageSequence()
                If Me._phaseMinimumGreens.ContainsKey(item) Then
                    For Each planPhase As PlanPhase In controllerModel.Phases.Values
                        If Me._phaseMinimumGreens.Item(item).ContainsKey(planPhase.Id) Then
                            planPhase.XPhase.MinimumGreen.Value = Me._phaseMinimumGreens.Item(item).Item(planPhase.Id)
                        End If
                    Next
                End If
                If (Me._phaseEndDisplacements.ContainsKey(item)) Then
                    For Each planPhase As PlanPhase In controllerModel.Phases.Values
                        If (Me._phaseEndDisplacements.Item(item).ContainsKey(planPhase.Id)) Then
                            Dim displacementSum As Integer = 0
                            For Each displacement As Integer In Me._phaseEndDisplacements.Item(item).Item(planPhase.Id)
                                displacementSum += displacement
                            Next
                            ' The sum is divided by the phase's green period count and rounded by
                            ' CInt, so displacements 2 and 4 over two green periods give 3.
                            Dim averageDisplacement As Integer = CInt(displacementSum / planPhase.GreenPeriods.Count)
                            planPhase.XPhase.RelativeEndDisplacement.Value = averageDisplacement
                        End If
                    Next
                End If
                If Me._stageMinimums.ContainsKey(item) Then
                    For Each guiResultantStage As GuiResultantStage In controllerModel.ResultantStages
                        If Me._stageMinimums.Item(item).ContainsKey(guiResultantStage.LibraryStage.Id) Then
                            Dim previousStage As GuiResultantStage = guiResultantStage.FindPreviousStage(controllerModel.ResultantStages)
                            Dim stageMinimum As Integer = Me._stageMinimums.Item(item).Item(guiResultantStage.LibraryStage.Id)
                            Dim interstage As Integer = DelayCalculator.CalculateInterstageTime(controllerModel, previousStage.LibraryStage, guiResultantStage.LibraryStage)
                            ' The interstage from the previous stage is taken off the card's
                            ' minimum and the result is floored at 1. A minimum of 10 with
                            ' interstage 6 gives 4, and a minimum of 5 with interstage 7 gives 1.
                            Dim userStageMinimum As Integer = Math.Max(stageMinimum - interstage, 1)
                            guiResultantStage.LibraryStage.XLibraryStage.UserStageMinimum.Value = userStageMinimum
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Clears the traffic node of each diagram link that starts and ends at the same node, has
        ''' no downstream connections and is not signal-controlled. Links missing either end node
        ''' are left alone.
        ''' </summary>
        Private Sub ClearSelfLoopTrafficNodes()
            For Each diagramLink As DiagramLink In _dataFile.DiagramDataTransyt.WorldTransyt.Links
                If diagramLink.StartTrafficNode Is Nothing Or diagramLink.EndTrafficNode Is Nothing Then
                    'Do nothing
                Else
                    If diagramLink.StartTrafficNode.ID = diagramLink.EndTrafficNode.ID Then
                        If diagramLink.DownstreamConnections.Count = 0 Then
                            If diagramLink.xDataNodeItemLink.IsSignalControlled.Value = False Then
                                diagramLink.xDataNodeItemLink.TrafficNode.Value = ""
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

    End Class
End Namespace
