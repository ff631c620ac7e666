' Imports a fixed-column card data file (.dat or .in) into a new data file, then places traffic
' nodes from a binary .nce layout file stored beside it. LoadDataFile drives everything.
' CheckImportFile classifies the file by extension and first line, and a template data file is
' created. ReadDataFile then walks the cards and dispatches each by its card number to a reader.
' Those readers write links, controllers, options and collections straight into _dataFile, but
' buffer signal timings per controller and per link in the dictionary fields. ConvertSignalsData
' turns those buffers into phases and stages, after which range checks, node placement and the
' .nce import run. The readers share the format flags, the timing dictionaries and per-instance
' Static flags, so checking must come before reading and reading before conversion.
Imports System.IO
Imports System.Math
Imports Framework.DataFileNS
Imports TRANSYT.DataFileNS
Imports TRANSYTDataModel.TRANSYTData
Imports Localisation
Imports App.Common
Imports App.Serialization
Imports App.SignalDefaults
Imports SignalModel
Imports TransytResults
Imports TransytDiagram
Imports Utilities
Imports BendContracts
Imports MeasureModel

Namespace TransytImport
    ''' <summary>
    ''' Import of TRANSYT 12 and TRANSYT/11 .dat or .in data files.
    ''' </summary>
    Partial Friend Class Transyt12CardImporter
        Inherits ModelImporterBase

        ''' <summary>
        ''' Cleared by CheckImportFile for any file without a 12.0 or 12.1 heading, so only those
        ''' files look for a .nce layout; LoadDataFile also skips the .nce step when silent.
        ''' </summary>
        Private _importNetconFile As Boolean = True
        ''' <summary>
        ''' Set from LoadDataFile's argument before anything else runs. When True, the equisat
        ''' warning, the older-format notice, the extra-set notice, the card-error list and the
        ''' whole .nce import are skipped.
        ''' </summary>
        Private _silent As Boolean = False
        ''' <summary>
        ''' Read by ReadDataFile for each card. When True, an exception from a card reader ends the
        ''' import; when False, its message is added to the reader's card errors and the next card
        ''' is read.
        ''' </summary>
        Private _strict As Boolean = True
        ''' <summary>
        ''' True for any file whose first line is not the 12.0 or 12.1 heading. It makes
        ''' ReadDataFile take the title from _olderFileTitle and read cards 11–18 and 21–23 as older
        ''' stage cards. It also makes ConvertSignalsData rewrite stage minimums afterwards.
        ''' </summary>
        Private _isOlderFormat As Boolean = False
        ''' <summary>
        ''' The first line of an older file, kept by CheckImportFile because such a file has no
        ''' heading line and its first line is used as the title.
        ''' </summary>
        Private _olderFileTitle As String = ""

        ''' <summary>
        ''' Set from the extension by CheckImportFile; it chooses the .in column layout over the
        ''' .dat one when card 1 is read.
        ''' </summary>
        Private _isInFile As Boolean = False
        ''' <summary>
        ''' Taken from card 1 by ApplyOptions and held here because the controller streams may not
        ''' all exist yet; ConvertSignalsData copies it to every stream.
        ''' </summary>
        Private _equalLengthCycling As Boolean = False

        ''' <summary>
        ''' Per controller ID, the stage minimums exactly as the older stage cards give them, before
        ''' the clamp to 7, with one entry appended per stage on each card. ConvertSignalsData reads
        ''' them by stage index to set user stage minimums.
        ''' </summary>
        Private _rawStageMinimums As New Dictionary(Of String, List(Of Integer))

        ''' <summary>
        ''' Set by the caller before LoadDataFile to decide whether a bad card stops the import or
        ''' becomes a warning; defaults to True.
        ''' </summary>
        Public Property Strict() As Boolean
            Get
                Return _strict
            End Get
            Set(ByVal value As Boolean)
                _strict = value
            End Set
        End Property

        ''' <summary>
        ''' Enumerates integer constants defining various values in the old TRANSYT 12 data files.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum ImportLimits
            ByteMax = 255
            StageLimit = 20
            SignalLimit = 10
        End Enum


        ''' <summary>
        ''' Header of the .nce file. ReadNetconFileState fills it in field order so that the stream
        ''' is left at the first link record.
        ''' </summary>
        Private Structure ImportFileState
            Public Title As String
            Public FlagOne As Boolean
            Public FlagTwo As Boolean
            Public FlagThree As Boolean
            Public FlagFour As Boolean
            Public FlagFive As Boolean
            Public ShortValues As Short()
            Public FirstTimestamp As Long
            Public SecondTimestamp As Long
        End Structure

        ''' <summary>
        ''' One link record of the .nce file, filled in field order by ReadNetconRecord.
        ''' ImportNetconFile uses RecordId to find the link and FloatsA and FloatsB for its points.
        ''' The other fields are read so that the next record starts where it should.
        ''' </summary>
        Public Structure TransytFileRecord
            Public RecordId As Integer
            Public RecordName As String
            Public RecordDescription As String
            Public RecordFlagOne As Boolean
            Public RecordFlagTwo As Boolean
            Public RecordFlagThree As Boolean
            Public RecordCountA As Integer
            Public RecordCountB As Integer
            Public RecordIndexesA As Integer()
            Public RecordIndexesB As Integer()
            Public RecordModeA As Integer
            Public RecordValuesA As Integer()
            Public RecordLimitA As Integer
            Public RecordLimitB As Integer
            Public RecordLimitC As Integer
            Public RecordCodeA As String
            Public RecordOffsetA As Integer
            Public RecordCodeB As String
            Public RecordOffsetB As Integer
            Public RecordOffsetC As Integer
            Public RecordFlagFour As Boolean
            Public RecordFlagFive As Boolean
            Public RecordTimingA As Integer
            Public RecordTimingB As Integer
            Public RecordTimingC As Integer
            Public RecordTimingD As Integer
            Public RecordTimingE As Integer
            Public RecordTimingF As Integer
            Public RecordTimingG As Integer
            Public RecordTimingH As Integer
            Public RecordTimingI As Integer
            Public RecordTimingJ As Integer
            Public RecordTimingK As Integer
            Public RecordTimingL As Integer
            Public RecordFlagSix As Boolean
            Public RecordFloatsA As Single()
            Public RecordFloatsB As Single()
            Public RecordCountC As Integer
            Public RecordCountD As Integer
            Public RecordCountE As Integer
            Public RecordShortsA As Short()
            Public RecordShortsB As Short()
            Public RecordShortsC As Short()
            Public RecordShortsD As Short()
            Public RecordFlagSeven As Boolean
            Public RecordFlagEight As Boolean
            Public RecordFlagNine As Boolean
            Public RecordFlagTen As Boolean
            Public RecordFlagEleven As Boolean
            Public RecordFlagTwelve As Boolean
            Public RecordFlagThirteen As Boolean
            Public RecordFlagFourteen As Boolean
            Public RecordFlagFifteen As Boolean
        End Structure


        ''' <summary>
        ''' Signal timings per link ID, created lazily by EnsureLinkSignalLists and filled by
        ''' ReadLinkData. Index 0 holds the first green's start and end stage with their offsets,
        ''' and index 1 holds a second green when the card gives one. ConvertSignalsData hands all
        ''' four dictionaries to SignalPlanBuilder.
        ''' </summary>
        Private _linkStartStages As Dictionary(Of String, List(Of String))
        Private _linkStartOffsets As Dictionary(Of String, List(Of Integer))
        Private _linkEndStages As Dictionary(Of String, List(Of String))
        Private _linkEndOffsets As Dictionary(Of String, List(Of Integer))

        ''' <summary>
        ''' Stage data per controller ID, where the list index is the stage number minus one; the
        ''' lists are created and padded by EnsureStageLists. Working cards fill minimums, storage
        ''' cards fill starts, and older stage cards fill starts, minimums and flags. All four
        ''' dictionaries go to SignalPlanBuilder together with the link timings.
        ''' </summary>
        Private _stageIds As Dictionary(Of String, List(Of String))
        Private _stageStarts As Dictionary(Of String, List(Of Integer))
        Private _stageMinimums As Dictionary(Of String, List(Of Integer))
        Private _stageFlags As Dictionary(Of String, List(Of Boolean))


        ''' <summary>
        ''' Builds the imported data file in a fixed order: check the file, create a template, read
        ''' every card, fix units and options, convert links and signals, range check, place nodes,
        ''' then read the .nce layout. Errors from the check, the template and card reading are
        ''' rethrown with a translated prefix. Range-check and .nce errors only show a message box,
        ''' so the file is still returned.
        ''' </summary>
        Public Overrides Function LoadDataFile(ByVal filePath As String, ByVal silent As Boolean) As DataFile
            _silent = silent

            AppState.StatusManager.ShowStatus(Translator.Translate("Importing TRANSYT 12 File..."), True)

            Try
                ' Must run before anything reads the format fields, since it sets _isInFile,
                ' _isOlderFormat, _olderFileTitle and _importNetconFile.
                CheckImportFile(filePath)
            Catch ex As Exception
                Throw New Exception(String.Format(Translator.Translate("Invalid TRANSYT12 import file{0}{1}"), ControlChars.NewLine, ex.Message))
            End Try


            'Create the DataFile object
            Try
                _dataFile = New DataFileTransyt(False)

                ' The source path is stored first so that FileNameNoExtensionOrPath and Path below
                ' are taken from it.
                _dataFile.FileName.FileName = filePath

                _dataFile.Data.AttFileOrigin.Value = "Import from TRANSYT 12"


                ' For survey.dat this gives "Import of survey" plus the application's extension.
                ' That name is placed in the source folder and passed through GetAFileName, whose
                ' result becomes the file name.
                Dim newFileName As String = String.Format(Translator.Translate("Import of {0}{1}"), _dataFile.FileName.FileNameNoExtensionOrPath,
                    AppHost.ElvitroApplication.FileExtension)
                newFileName = AppState.FileManager.GetAFileName(IO.Path.Combine(_dataFile.FileName.Path, newFileName))
                _dataFile.FileName.FileName = newFileName


                ' Marked dirty so that the new file counts as unsaved.
                _dataFile.SetDirty()
            Catch
                Throw New Exception("Template file could not be created")
            End Try

            ' Runs once the template exists and before the first card creates links or
            ' controllers.
            ClearImportedNetwork()


            'Read the .dat file and fill the DataFile
            Try
                ' In strict mode the first failing card aborts here, and none of the steps below
                ' run.
                ReadDataFile(filePath)
            Catch ex As Exception
                Throw New Exception(String.Format(Translator.Translate("T12 .dat file import failed: {0}"), ex.Message))
            End Try


            ' Set after reading, so these values replace whatever the cards or the template held.
            _dataFile.TransytData.Options.Units.TrafficUnitsInput.Value = TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
            _dataFile.TransytData.Options.Units.TrafficUnitsResults.Value = TrafficUnitsSetting.TrafficUnit.PassengerCarUnits
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.ExcludePedestrianLinks.Value = True
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.RandomDelayMode.Value = RandomDelayModeSetting.RandomDelayMode.Classic

            _dataFile.TransytData.Mode.AdvancedMode.Value = True
            ' Needs card 2's order list and the controller streams the cards created, so it runs
            ' after ReadDataFile.
            ApplyOptimisationOrder()


            ' Link traffic types are converted before ConvertSignalsData builds phases from the
            ' links.
            ImportUtilityHolder.UtilImport.ConvertLinkTrafficTypes(_dataFile)

            ConvertSignalsData()

            _dataFile.RaiseRefresh(True, Nothing)

            'Check that imported values are within range.
            Try
                ' The second argument is True when not silent; a failure here only raises a
                ' message box and the import goes on.
                DataModelUtilities.UtilDataModelValidation.CheckMinMax(_dataFile, Not silent)
            Catch ex As Exception
                MsgBox(String.Format(Translator.Translate("Error while range checking data: {0}"), ex.Message), MsgBoxStyle.Exclamation)
            End Try


            'Calculate and set priority node locations
            AppState.StatusManager.ShowStatus(Translator.Translate("Calculating Priority Node Locations"), True)

            ' The three node steps run in this order: placeholder nodes are assigned, self-fed
            ' nodes are separated, then the placeholders are cleared.
            LinkTraversalHelper.AssignPlaceholderTrafficNodes(_dataFile)

            LinkTraversalHelper.SeparateSelfFedTrafficNodes(_dataFile)

            LinkTraversalHelper.ClearPlaceholderTrafficNodes(_dataFile)

            ' Pedestrian delay takes the vehicle value that card 1 set in ApplyOptions, or the
            ' template's value when there was no card 1.
            _dataFile.TransytData.Network.NetworkOptions.Economics.PedestrianMonetaryValueOfDelay.Value = _dataFile.TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfDelay.Value

            'Read the .nce file
            AppState.StatusManager.ShowStatus(Translator.Translate("Importing TRANSYT 12 Network File..."), True)

            Dim netconImported As Boolean = False
            ' The .nce path replaces the last three characters of the card file's path, so net.dat
            ' becomes net.nce.
            If _silent = False And _importNetconFile = True Then
                Try
                    ' A failure here is only reported; the imported data stays in place.
                    If ImportNetconFile(Left(filePath, Len(filePath) - 3) & "nce") = True Then netconImported = True
                Catch ex As Exception
                    MsgBox(String.Format(Translator.Translate("T12 .nce Netcon file import failed: {0}"), ex.Message), MsgBoxStyle.Exclamation)
                End Try
            End If

            _dataFile.RaiseRefresh(True, Nothing)

            ' When no node got a position from a .nce file, the diagram is flagged to wait for the
            ' user to convert it.
            If netconImported = False Then
                DiagramStateHelper.SetWaitingForUserInteractionToConvertOLDFilesToNewFormat(_dataFile.DiagramDataTransyt)
            End If

            Return _dataFile
        End Function

        ''' <summary>
        ''' Applies card 2's optimisation order. When any entry begins with a minus sign, automatic
        ''' ordering is turned off and the stream flags are left alone. Otherwise a controller
        ''' stream may have its offset optimised only if its ID is in the list. With entries 1 and
        ''' 3, streams 1 and 3 are allowed and stream 2 is not; with no entries, no stream is.
        ''' </summary>
        Private Sub ApplyOptimisationOrder()
            Dim optimisationOrder As IList(Of String) = _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder.ValueCsv
            Dim autoOptimisation As Boolean = False

            For Each s As String In optimisationOrder
                If Trim(s).StartsWith("-") Then autoOptimisation = True
            Next
            If autoOptimisation Then
                _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.AutoOptimisationOrder.Value = False

            Else
                ' Walks a copy of the stream collection rather than the live one.
                For Each stream As ControllerStream In New List(Of ControllerStream)(_dataFile.TransytData.Network.ControllerStreams.ControllerStreams)
                    Dim allow As Boolean = False
                    For Each s As String In optimisationOrder
                        If Trim(s) = stream.UniqueID.Value Then allow = True
                    Next
                    stream.Optimisation.AllowOffsetOptimisation.Value = allow
                Next

            End If
        End Sub

        ''' <summary>
        ''' Opens the card reader, sets the title and status, then reads cards until AdvanceLine
        ''' returns False, dispatching each by its card number. Afterwards, unless silent, it shows
        ''' the extra-set notice and the list of card errors.
        ''' </summary>
        Private Sub ReadDataFile(ByVal filePath As String)

            Dim hasExtraSets As Boolean
            ' The reader is kept in _importSettings, the field every card reader below takes its
            ' columns from.
            _importSettings = New CardFileReader(filePath)

            If _isOlderFormat = True Then
                _dataFile.TransytData.FileDescription.Title.Value = _olderFileTitle
                _dataFile.TransytData.FileDescription.Status.Value = Translator.Translate("TRANSYT/11 import")

            Else
                ' The newer format has one line before the cards whose text becomes the title; the
                ' older format's title was already kept by CheckImportFile.
                _importSettings.AdvanceLine()
                _dataFile.TransytData.FileDescription.Title.Value = _importSettings.ToString

                _dataFile.TransytData.FileDescription.Status.Value = Translator.Translate("TRANSYT 12 import")

            End If


            ' Moves to the first card. The loop tests AdvanceLine only at its end, so this card is
            ' handled before the first test.
            _importSettings.AdvanceLine()
            Do
                AppState.StatusManager.ShowStatus(String.Format(Translator.Translate("Importing TRANSYT 12 file: CT{0}"), CStr(_importSettings.GetFirstIntField())), True)

                Try
                    If _isOlderFormat = True Then
                        ' Older stage cards carry their stage count in the card number: card 14
                        ' gives 4 stages, and card 22 gives 2 stages with double cycling. Continue
                        ' Do skips the dispatch below, so older cards 11 and 12 are not read as
                        ' newer stage sets.
                        If _importSettings.GetFirstIntField() > 10 And _importSettings.GetFirstIntField() <= 18 Then
                            ReadOlderStageData(_importSettings.GetFirstIntField() - 10, False)
                            Continue Do

                        ElseIf _importSettings.GetFirstIntField() >= 21 And _importSettings.GetFirstIntField() <= 23 Then
                            'TRANSYT 11
                            ReadOlderStageData(_importSettings.GetFirstIntField() - 20, True)
                            Continue Do

                        End If
                    End If

                    ' Cards 13 to 18 are only noted for the notice after the loop, and card 0 is
                    ' ignored. Any other unlisted number becomes an "Unprocessed card" error.
                    Select Case _importSettings.GetFirstIntField()
                        Case 1
                            ReadTitleAndOptions()
                        Case 2
                            ReadOptimisationOrder()
                        Case 4
                            ReadHillClimbIncrements()
                        Case 6
                            ReadProfileAccuracy()
                        Case 7
                            ReadSharedLinks()
                        Case 10
                            ReadWorkingStageSet()
                        Case 11
                            ReadOriginalStageSet()
                        Case 12
                            ReadStorageStageSet()
                        Case 13 To 18
                            hasExtraSets = True
                        Case 28
                            ReadCard28()
                        Case 29
                            ReadWeightingFlags()
                        Case 30
                            ReadGiveWayLink()
                        Case 31
                            ReadLinkData()
                        Case 32
                            ReadLinkSources()
                        Case 33
                            ReadFlares()
                        Case 35
                            ReadStopCards()
                        Case 36
                            ReadTrafficProfiles()
                        Case 37
                            ReadBusControl()
                        Case 38
                            ReadQueueLimits()
                        Case 40
                            ReadCfpGraphParameters()
                        Case 41
                            ReadCollectionDescription()
                        Case 42
                            ReadCollectionItems()
                        Case 0
                            'Nothing to read.
                        Case Else
                            _importSettings.AddCardError(Translator.Translate("Unprocessed card"))
                    End Select
                Catch ex As Exception
                    ' Strict mode rethrows to LoadDataFile; otherwise the message joins the card
                    ' errors and the loop moves on.
                    If Strict Then
                        Throw ex
                    Else
                        _importSettings.AddCardError(ex.Message)
                    End If
                End Try
            Loop While _importSettings.AdvanceLine()

            ' Closed before any message box is shown.
            _importSettings.CloseReader()

            If _silent = False Then
                ' Shown once, however many cards 13 to 18 there were.
                If hasExtraSets Then
                    ImportUtilityHolder.UtilImport.ShowMessage(Translator.Translate("TRANSYT 12 Import"), Translator.Translate("This file contains extra sets of signals data (ORIGINAL or STORAGE1 data on CT13/16/14/17/15/18).  This data will be ignored and only the WORKING set of data will be imported."))
                End If
            End If

            If _silent = False Then
                ' CardErrors holds both unprocessed cards and, when not strict, the readers'
                ' exception messages.
                If _importSettings.CardErrors.Count <> 0 Then
                    ImportUtilityHolder.UtilImport.ShowMessageList(Translator.Translate("TRANSYT 12 - Import Warnings"), Translator.Translate("The above items were discovered during importing the TRANSYT 12 File."), _importSettings.CardErrors)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Turns the buffered card timings into the data model's signals in this order: traffic
        ''' nodes per controller, one phase per signalled link, the equal length cycling option,
        ''' stages from the timing dictionaries, and, for older files, the user stage minimums.
        ''' </summary>
        Private Sub ConvertSignalsData()

            AppState.StatusManager.ShowStatus(Translator.Translate("Converting Signals Data to TRANSYT 14 Format..."), True)

            ' A traffic node is made for each controller ID first, because ReadLinkData points
            ' each signalled link's TrafficNode at its controller number.
            For Each stream As ControllerStream In _dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                Dim uniqueID As String = stream.UniqueID.Value
                GetOrAddTrafficNode(uniqueID)
            Next

            'Create a phase for each link.
            For Each stream As ControllerStream In _dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                Dim controllerId As String = stream.UniqueID.Value
                ' Existing phases are discarded. Each signalled link that is not a minor shared link
                ' gets one phase whose ID is the link ID, with a minimum green of 1. (A link with no
                ' controller on its card keeps the default controller stream, but has no timings.)
                stream.Phases.Phases.Clear()
                For Each streamLink As Link In _dataFile.TransytData.Network.GetLinksFromControllerStreamID(controllerId)
                    If streamLink.IsMinorShared.Value = False AndAlso streamLink.IsSignalControlled.Value Then
                        Dim phaseId As String = streamLink.UniqueID.Value
                        streamLink.Signals.Phase.Value = phaseId
                        GetOrAddSignalPhase(stream, phaseId).MinimumGreen.Value = 1
                    End If
                Next

            Next

            'Set the equal length multiple cycling option.
            For Each stream As ControllerStream In _dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                ' Every stream gets the single value read from card 1.
                stream.UseSequenceObj.EqualLengthMultipleCycling.Value = _equalLengthCycling
            Next

            'Create the stages - need to assign phases to stages.
            SignalPlanBuilder.ApplyTimingDictionaries(_dataFile, _dataFile.TransytData, _linkStartStages, _linkStartOffsets, _linkEndStages, _linkEndOffsets, _stageIds, _stageStarts, _stageMinimums, _stageFlags)

            'Set stage minimums from the older file's stage data.
            If _isOlderFormat = True Then

                ' Older files give each stage's raw minimum, and the stored user minimum is that
                ' value less the lost time to the next stage. For example, a raw minimum of 12
                ' with a lost time of 5 becomes 7.
                For Each stream As ControllerStream In _dataFile.TransytData.Network.ControllerStreams.ControllerStreams
                    Dim signalController As New SignalControllerModel(_dataFile, stream)
                    ' The first stage sequence is applied before ResultantStages is searched.
                    signalController.ApplyFirstStageSequence()


                    ' Lists in _rawStageMinimums grow by one entry per stage on each older stage
                    ' card, so stage indexes line up with the first card read for the controller.
                    ' A controller with no older stage card keeps the minimums it was given.
                    If Not _rawStageMinimums.ContainsKey(signalController.SignalControllerId) Then Continue For
                    Dim stageMinimums As IList(Of Integer) = _rawStageMinimums(signalController.SignalControllerId)

                    For Each baseStage As ResultantStage In stream.Stages.Stages

                        If baseStage.IsBaseStage.Value = True Then
                            Dim shiftedStage As TransytSignals.Model.GuiResultantStage = Nothing
                            Try
                                ' SingleOrDefault throws InvalidOperationException when more than
                                ' one resultant stage matches; that base stage is then skipped.
                                shiftedStage = signalController.ResultantStages.SingleOrDefault(Function(stage) stage.XResultantStage.Equals(baseStage))
                            Catch ex As InvalidOperationException
                                Continue For
                            End Try

                            ' A base stage with no matching resultant stage keeps its current
                            ' minimum.
                            If shiftedStage IsNot Nothing Then

                                Dim shift As Integer = DelayCalculator.GetLostTimeToNext(signalController, shiftedStage)

                                ' Stage indexes start at 1 and the raw list starts at 0, so stage
                                ' 3 reads entry 2.
                                Dim indexInt As Integer = baseStage.Index.Value - 1

                                ' Stage starts must exist for the controller. Every older stage
                                ' card adds them through EnsureStageLists; when they are absent,
                                ' the import stops with the controller ID.
                                If _stageStarts.ContainsKey(signalController.SignalControllerId) Then
                                    Dim libraryStageMin As Integer = stageMinimums(indexInt) - shift

                                    shiftedStage.LibraryStage.XLibraryStage.UserStageMinimum.Value = libraryStageMin
                                Else
                                    Throw New Exception("Missing set of transyt stage starts for controller: " & signalController.SignalControllerId)
                                End If

                            End If
                        End If


                    Next
                Next

            End If

        End Sub

        ''' <summary>
        ''' Card 1: reads the options in the .in or .dat column layout, then writes them into the
        ''' network options.
        ''' </summary>
        Private Sub ReadTitleAndOptions()

            Dim settings As ImportSettings
            If _isInFile = True Then
                settings = ReadInOptions()
            Else
                settings = ReadDatOptions()
            End If

            ApplyOptions(settings)

        End Sub

        ''' <summary>
        ''' Reads card 1 in the .dat layout, using 5-column fields at columns 6, 11, 16 and on up to
        ''' 76. In order they hold the cycle time, resolution numerator, segment length, start and
        ''' end displacement, cruise flag and equal length cycling. These are followed by cruise
        ''' time and speed, cruise units, optimisation mode, two limits, and the delay and stop
        ''' values.
        ''' </summary>
        Private Function ReadDatOptions() As ImportSettings

            Dim settings As New ImportSettings


            settings.NetworkCycleTime = _importSettings.GetIntField(6, 5)
            settings.ResolutionNumerator = _importSettings.GetIntField(11, 5)
            settings.TimeSegmentLength = _importSettings.GetIntField(16, 5)
            settings.StartDisplacement = _importSettings.GetIntField(21, 5)
            settings.EndDisplacement = _importSettings.GetIntField(26, 5)
            settings.CruiseUnitsFlag = _importSettings.GetIntField(31, 5)
            ' A cruise flag of 1 brings up the equisat warning unless silent; any other value is
            ' only kept in the settings.
            Select Case settings.CruiseUnitsFlag
                Case 1
                    If Not _silent Then ShowEquisatWarning()
            End Select


            ' Any nonzero field turns equal length cycling on.
            settings.UseEqualLengthCycling = CBool(_importSettings.GetIntField(36, 5))
            settings.CruiseTimeValue = _importSettings.GetIntField(41, 5)
            settings.CruiseSpeedValue = _importSettings.GetIntField(46, 5)

            ' Times is kept for an unknown value, after a message box.
            settings.CruiseUnits = CruiseModeSetting.CruiseMode.Times
            Select Case _importSettings.GetIntField(51, 5)
                Case 1
                    settings.CruiseUnits = CruiseModeSetting.CruiseMode.Speeds
                Case 0
                    settings.CruiseUnits = CruiseModeSetting.CruiseMode.Times
                Case Else
                    MsgBox(String.Format(Translator.Translate("Unknown 'Cruise units specified' in import data.{0}Cruise Time will be used settings"), ControlChars.NewLine),
                           MsgBoxStyle.Information)
            End Select

            ' Before the switch, optimisation is on with hill climb at full level. A field of 0
            ' turns it off, 1 limits it to offsets, 2 keeps full, and any other value keeps these
            ' defaults.
            settings.EnableOptimisation = True
            settings.OptimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
            settings.LevelOfOptimisation = OptimisationLevelSetting.OptimisationLevel.Full
            Select Case _importSettings.GetIntField(56, 5)
                Case 0
                    settings.EnableOptimisation = False
                    settings.OptimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                    settings.LevelOfOptimisation = OptimisationLevelSetting.OptimisationLevel.Full
                Case 1
                    settings.EnableOptimisation = True
                    settings.OptimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                    settings.LevelOfOptimisation = OptimisationLevelSetting.OptimisationLevel.OffsetsOnly
                Case 2
                    settings.EnableOptimisation = True
                    settings.OptimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
                    settings.LevelOfOptimisation = OptimisationLevelSetting.OptimisationLevel.Full
            End Select


            settings.IterationLimit = _importSettings.GetIntField(61, 5)
            settings.ImprovementLimit = _importSettings.GetIntField(66, 5)
            ' Both values are in hundredths: a field of 1250 gives 12.5.
            settings.VehicleDelayValue = _importSettings.GetDoubleField(71, 5) / 100
            settings.VehicleStopValue = _importSettings.GetDoubleField(76, 5) / 100


            Return settings

        End Function

        ''' <summary>
        ''' Reads card 1 in the .in layout, where the fields sit in different columns. Segment
        ''' length is at 21, displacements at 26 and 31, a 4-column weighting flag at 36, a 1-column
        ''' cruise flag at 39, cruise units at 41, cruise time at 71 and a stop figure at 16. This
        ''' layout has no equal length, cruise speed or optimisation fields, so those keep the
        ''' ImportSettings defaults.
        ''' </summary>
        Private Function ReadInOptions() As ImportSettings


            Dim settings As New ImportSettings

            settings.NetworkCycleTime = _importSettings.GetIntField(6, 5)
            settings.ResolutionNumerator = _importSettings.GetIntField(11, 5)
            settings.TimeSegmentLength = _importSettings.GetIntField(21, 5)
            settings.StartDisplacement = _importSettings.GetIntField(26, 5)
            settings.EndDisplacement = _importSettings.GetIntField(31, 5)
            ' The flag is inverted: 0 turns link delay weightings on, and any other value turns
            ' them off.
            settings.UseLinkDelayWeightings = Not Convert.ToBoolean(_importSettings.GetIntField(36, 4))

            settings.CruiseUnitsFlag = _importSettings.GetIntField(39, 1)
            Select Case settings.CruiseUnitsFlag
                Case 1
                    If Not _silent Then ShowEquisatWarning()
            End Select

            settings.CruiseTimeValue = _importSettings.GetIntField(71, 5)

            ' The card gives no delay value, so stops are priced at the file's own delay value.
            settings.VehicleDelayValue = _dataFile.TransytData.Network.NetworkOptions.Economics.VehicleMonetaryValueOfDelay.Value
            ' The stop value is the field times the delay value over 36: a field of 18 with a
            ' delay value of 10 gives 5.
            Dim field As Integer = _importSettings.GetIntField(16, 5)
            settings.VehicleStopValue = field * settings.VehicleDelayValue / 36

            ' An unknown value leaves CruiseUnits at the ImportSettings default of Times, after a
            ' message box.
            Select Case _importSettings.GetIntField(41, 5)
                Case 1
                    settings.CruiseUnits = CruiseModeSetting.CruiseMode.Speeds
                Case 0
                    settings.CruiseUnits = CruiseModeSetting.CruiseMode.Times
                Case Else
                    MsgBox(String.Format(Translator.Translate("Unknown 'Cruise units specified' in import data.{0}Cruise Time will be used settings"), ControlChars.NewLine),
                           MsgBoxStyle.Information)
            End Select

            Return settings

        End Function

        ''' <summary>
        ''' Writes the card 1 settings into the network options. The equal length option is only
        ''' kept in a field, for ConvertSignalsData.
        ''' </summary>
        Private Sub ApplyOptions(ByVal settings As ImportSettings)

            Dim options As NetworkOptionsSection = _dataFile.TransytData.Network.NetworkOptions
            Dim nt As NetworkTimings = options.NetworkTimings
            Dim signals As SignalsOptions = options.SignalsOptions
            Dim optimisation As OptimisationOptions = options.OptimisationOptions
            Dim traffic As TrafficOptionsSection = options.TrafficOptions
            Dim economics As EconomicsOptions = options.Economics


            ' SetScalingFactors gets the raw cruise time and speed values; for .in files the speed
            ' is still -1.
            SetScalingFactors(traffic, settings.CruiseTimeValue, settings.CruiseSpeedValue)


            With nt

                .NetworkCycleTime.Value = settings.NetworkCycleTime
                ' Resolution is the numerator over the cycle time, at least 1, rounded by CInt to
                ' even on halves. So 120 over 60 gives 2, 30 over 60 gives 1, and 150 over 60
                ' gives 2. A cycle time of 0 makes the quotient infinite or NaN, and CInt then
                ' throws OverflowException.
                traffic.Advanced.Resolution.Value = CInt(Max(settings.ResolutionNumerator / settings.NetworkCycleTime, 1))

                ' One time segment is used whatever the file holds.
                .NumberOfTimeSegments.Value = 1

                .TimeSegmentLength.Value = settings.TimeSegmentLength
            End With


            With signals
                .StartDisplacement.Value = settings.StartDisplacement
                .EndDisplacement.Value = settings.EndDisplacement
            End With


            _equalLengthCycling = settings.UseEqualLengthCycling


            With optimisation
                ' Auto redistribution is turned off on every import.
                .AutoRedistribute.Value = False
                .EnableOptimisation.Value = settings.EnableOptimisation
                .Advanced.OptimisationType.Value = settings.OptimisationType
                .OptimisationLevel.Value = settings.LevelOfOptimisation
            End With

            With traffic

                .CruiseTimesOrSpeeds.Value = settings.CruiseUnits
                ' For .dat files this is the ImportSettings default of True; a card 29 read after
                ' card 1 overwrites it.
                .Advanced.UseLinkDelayWeightings.Value = settings.UseLinkDelayWeightings

            End With


            ' These replace the template values; LoadDataFile later copies the vehicle delay value
            ' to the pedestrian one.
            economics.VehicleMonetaryValueOfDelay.Value = settings.VehicleDelayValue
            economics.VehicleMonetaryValueOfStops.Value = settings.VehicleStopValue


            _dataFile.TransytData.Options.Units.CostUnits.Value = Chr(163)

        End Sub

        Private Sub ReadOptimisationOrder()

            Dim metCSV As Framework.DataModel.Types.MetaCSV = _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OptimisationOrder
            Dim values As List(Of String) = metCSV.ValueCsv

            For i As Integer = 6 To _importSettings.GetLineLength() - 1 Step 5
                values.Add(XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(i, 5)))
            Next

            metCSV.ValueCsv = values

        End Sub

        ''' <summary>
        ''' Card 4: the first card this importer sees replaces the list and later ones append, since
        ''' the Static flag lasts for the instance. Each increment is clamped to -1..50, so 75
        ''' becomes 50 and -5 becomes -1. The optimisation level becomes Custom.
        ''' </summary>
        Private Sub ReadHillClimbIncrements()
            Static firstCall As Boolean = True
            Dim metCSV As Framework.DataModel.Types.MetaCSV = _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.HillClimbIncrements
            If firstCall = True Then
                metCSV.ValueCsv = New List(Of String)
                firstCall = False
            End If
            Dim values As List(Of String) = metCSV.ValueCsv

            For i As Integer = 6 To _importSettings.GetLineLength() - 1 Step 5

                Dim increment As Integer = _importSettings.GetIntField(i, 5)
                If increment > 50 Then increment = 50
                If increment < -1 Then increment = -1

                values.Add(XmlHelpers.UtilXmlIO.WriteInteger(increment))
            Next

            metCSV.ValueCsv = values

            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel.Value = OptimisationLevelSetting.OptimisationLevel.Custom

        End Sub

        ''' <summary>
        ''' Card 6: as with the hill climb card, the first call clears the profile accuracy list and
        ''' later calls append, here with no clamping. It also sets the level to Custom.
        ''' </summary>
        Private Sub ReadProfileAccuracy()
            Static firstCall As Boolean = True
            Dim values As List(Of String)
            If firstCall = True Then
                'Only assign the first time this method is called.
                _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = New List(Of String)
                firstCall = False
            End If
            values = _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv

            For i As Integer = 6 To _importSettings.GetLineLength() - 1 Step 5
                values.Add(XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(i, 5)))
            Next
            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.Advanced.OUTProfileAccuracy.ValueCsv = values

            _dataFile.TransytData.Network.NetworkOptions.OptimisationOptions.OptimisationLevel.Value = OptimisationLevelSetting.OptimisationLevel.Custom

        End Sub

        ''' <summary>
        ''' Card 7: groups of 25 columns from column 6, each holding a major link followed by up to
        ''' four minor links in the next four 5-column fields. The first group reads 6, then 11, 16,
        ''' 21 and 26; the next group starts at 31. Blank and "0" fields are skipped, and each minor
        ''' link is marked minor shared with the major link number.
        ''' </summary>
        Private Sub ReadSharedLinks()

            For i As Integer = 6 To _importSettings.GetLineLength() - 1 Step 25

                Dim shortRank As Integer = _importSettings.GetIntField(i, 5)
                For j As Integer = 1 To 4
                    Dim field As String = _importSettings.GetStringField(i + 5 * j, 5)
                    If field <> "" And field <> "0" Then
                        Dim sharedLink As Link = GetOrAddLink(field)
                        ' A link that GetOrAddLink returns as Nothing is passed over.
                        If sharedLink Is Nothing Then Continue For
                        sharedLink.IsMinorShared.Value = True
                        sharedLink.MajorLink.Value = XmlHelpers.UtilXmlIO.WriteInteger(shortRank)
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Older stage card with stageCount stages: the controller is at column 6, then each stage
        ''' has a start and a minimum, 10 columns per stage. So stage 3 has its start at 31 and its
        ''' minimum at 36. Minimums of 7 or more are stored as 7 in the stage lists, while the raw
        ''' value goes to _rawStageMinimums for ConvertSignalsData. Cards 21 to 23 also set double
        ''' cycling.
        ''' </summary>
        Private Sub ReadOlderStageData(ByVal stageCount As Integer, ByVal isSign As Boolean)
            Dim controllerId As Integer = _importSettings.GetIntField(6, 5)
            Dim uniqueID As String = XmlHelpers.UtilXmlIO.WriteInteger(controllerId)

            Dim stream As ControllerStream = GetOrAddControllerStream(uniqueID)
            'Set the SIGN
            If isSign = True Then
                stream.UseSequenceObj.MultipleCycling.Value = CyclingMultiplicity.CyclingMultiplicityValue.Double
            End If

            ' VB array sizes are upper bounds, so these hold stageCount + 1 entries; only the
            ' first stageCount are filled.
            Dim extendedMinimums(stageCount) As Integer
            Dim minimums(stageCount) As Integer

            Dim starts(stageCount) As Integer
            If Not _rawStageMinimums.ContainsKey(uniqueID) Then
                _rawStageMinimums.Add(uniqueID, New List(Of Integer))


            End If
            Dim values As List(Of Integer) = _rawStageMinimums.Item(uniqueID)

            For j As Integer = 0 To stageCount - 1

                starts(j) = _importSettings.GetIntField(11 + 10 * j, 5)

                Dim minimum As Integer = _importSettings.GetIntField(16 + 10 * j, 5)
                ' A minimum of 10 gives 7 here and 3 in extendedMinimums; a minimum of 5 is kept
                ' as it is.
                If minimum < 7 Then
                    extendedMinimums(j) = 0
                    minimums(j) = minimum

                Else
                    extendedMinimums(j) = minimum - 7
                    minimums(j) = 7
                End If

                ' Stored unclamped and appended, so a second card for the same controller adds
                ' more entries after the first card's.
                values.Add(minimum)

            Next
            ' Pads the controller's stage lists to stageCount so that the indexed writes below
            ' have entries to write to.
            EnsureStageLists(controllerId, stageCount)

            For m As Integer = 0 To stageCount - 1
                ' Stage IDs become "1" to stageCount, and each stage's flag is set True.
                _stageIds.Item(CStr(controllerId))(m) = CStr(m + 1)
                _stageStarts.Item(CStr(controllerId))(m) = (starts(m))
                _stageMinimums.Item(CStr(controllerId))(m) = (minimums(m))
                _stageFlags.Item(CStr(controllerId))(m) = (True)
            Next

        End Sub

        ''' <summary>
        ''' Creates the stage dictionaries and the controller's lists on first use, then pads each
        ''' list up to count with "0", 0 or True. The lists never shrink, so a shorter later card
        ''' leaves the earlier card's trailing stages in place.
        ''' </summary>
        Private Sub EnsureStageLists(ByVal controllerId As Integer, ByVal count As Integer)

            If _stageIds Is Nothing Then _stageIds = New Dictionary(Of String, List(Of String))
            If _stageStarts Is Nothing Then _stageStarts = New Dictionary(Of String, List(Of Integer))
            If _stageMinimums Is Nothing Then _stageMinimums = New Dictionary(Of String, List(Of Integer))
            If _stageFlags Is Nothing Then _stageFlags = New Dictionary(Of String, List(Of Boolean))

            If Not _stageIds.ContainsKey(CStr(controllerId)) Then _stageIds.Add(CStr(controllerId), New List(Of String))
            If Not _stageStarts.ContainsKey(CStr(controllerId)) Then _stageStarts.Add(CStr(controllerId), New List(Of Integer))
            If Not _stageMinimums.ContainsKey(CStr(controllerId)) Then _stageMinimums.Add(CStr(controllerId), New List(Of Integer))
            If Not _stageFlags.ContainsKey(CStr(controllerId)) Then _stageFlags.Add(CStr(controllerId), New List(Of Boolean))

            While _stageIds(CStr(controllerId)).Count < count
                _stageIds.Item(CStr(controllerId)).Add("0")
            End While
            While _stageStarts.Item(CStr(controllerId)).Count < count
                _stageStarts.Item(CStr(controllerId)).Add(0)
            End While
            While _stageMinimums.Item(CStr(controllerId)).Count < count
                _stageMinimums.Item(CStr(controllerId)).Add(0)
            End While
            While _stageFlags.Item(CStr(controllerId)).Count < count
                _stageFlags.Item(CStr(controllerId)).Add(True)
            End While
        End Sub

        ''' <summary>
        ''' Link counterpart of EnsureStageLists: creates the dictionaries and the link's four lists
        ''' on first use and pads them to count with "0" or 0. ReadLinkData asks for 1, then 2 when
        ''' a second green is given.
        ''' </summary>
        Private Sub EnsureLinkSignalLists(ByVal linkId As Integer, ByVal count As Integer)

            If _linkStartStages Is Nothing Then _linkStartStages = New Dictionary(Of String, List(Of String))
            If _linkStartOffsets Is Nothing Then _linkStartOffsets = New Dictionary(Of String, List(Of Integer))
            If _linkEndStages Is Nothing Then _linkEndStages = New Dictionary(Of String, List(Of String))
            If _linkEndOffsets Is Nothing Then _linkEndOffsets = New Dictionary(Of String, List(Of Integer))
            If _rawStageMinimums Is Nothing Then _rawStageMinimums = New Dictionary(Of String, List(Of Integer))

            If Not _linkStartStages.ContainsKey(CStr(linkId)) Then _linkStartStages.Add(CStr(linkId), New List(Of String))
            If Not _linkStartOffsets.ContainsKey(CStr(linkId)) Then _linkStartOffsets.Add(CStr(linkId), New List(Of Integer))
            If Not _linkEndStages.ContainsKey(CStr(linkId)) Then _linkEndStages.Add(CStr(linkId), New List(Of String))

            If Not _linkEndOffsets.ContainsKey(CStr(linkId)) Then _linkEndOffsets.Add(CStr(linkId), New List(Of Integer))

            While _linkStartStages(CStr(linkId)).Count < count
                _linkStartStages.Item(CStr(linkId)).Add("0")
            End While
            While _linkStartOffsets.Item(CStr(linkId)).Count < count
                _linkStartOffsets.Item(CStr(linkId)).Add(0)
            End While
            While _linkEndStages.Item(CStr(linkId)).Count < count
                _linkEndStages.Item(CStr(linkId)).Add("0")
            End While

            While _linkEndOffsets.Item(CStr(linkId)).Count < count
                _linkEndOffsets.Item(CStr(linkId)).Add(0)
            End While
        End Sub


        ''' <summary>
        ''' Card 10, the working set: the controller is at column 6, then one stage minimum per
        ''' 5-column field from column 16. The controller stream is created if missing, and stage
        ''' IDs 1 to n are stored with their minimums.
        ''' </summary>
        Private Sub ReadWorkingStageSet()
            Dim controllerId As Integer = _importSettings.GetIntField(6, 5)
            _importSettings.GetIntField(16, 5)

            GetOrAddControllerStream(XmlHelpers.UtilXmlIO.WriteInteger(controllerId))

            Dim count As Integer = (_importSettings.GetLineLength() - 15) \ 5
            If count > 0 Then
                Dim values(count - 1) As Integer
                For j As Integer = 0 To values.Length - 1
                    values(j) = _importSettings.GetIntField(16 + 5 * j, 5)
                Next
                EnsureStageLists(controllerId, count)
                For m As Integer = 0 To values.Length - 1
                    _stageIds.Item(CStr(controllerId))(m) = CStr(m + 1)
                    _stageMinimums.Item(CStr(controllerId))(m) = (values(m))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Card 11 in the newer format: creates the controller stream and sets stage IDs 1 to n,
        ''' with n found as for card 10; starts and minimums are left as they were.
        ''' </summary>
        Private Sub ReadOriginalStageSet()
            Dim controllerId As Integer = _importSettings.GetIntField(6, 5)

            GetOrAddControllerStream(XmlHelpers.UtilXmlIO.WriteInteger(controllerId))

            Dim count As Integer = (_importSettings.GetLineLength() - 15) \ 5
            If count > 0 Then
                Dim values(count - 1) As Integer
                For j As Integer = 0 To values.Length - 1
                    values(j) = _importSettings.GetIntField(16 + 5 * j, 5)
                Next
                EnsureStageLists(controllerId, count)
                For m As Integer = 0 To values.Length - 1
                    _stageIds.Item(CStr(controllerId))(m) = CStr(m + 1)
                Next
            End If

        End Sub


        ''' <summary>
        ''' Card 12: the controller is at column 6 and a cycling field at 11, where 1 means double
        ''' and anything else single. Stage starts follow from column 16, counted as for card 10.
        ''' </summary>
        Private Sub ReadStorageStageSet()
            Dim controllerId As Integer = _importSettings.GetIntField(6, 5)
            Dim cycling As Integer = _importSettings.GetIntField(11, 5)
            _importSettings.GetIntField(16, 5)

            GetOrAddControllerStream(XmlHelpers.UtilXmlIO.WriteInteger(controllerId)).UseSequenceObj.MultipleCycling.Value = If(cycling = 1, CyclingMultiplicity.CyclingMultiplicityValue.Double, CyclingMultiplicity.CyclingMultiplicityValue.Single)

            Dim count As Integer = (_importSettings.GetLineLength() - 15) \ 5
            If count > 0 Then
                Dim values(count - 1) As Integer
                For j As Integer = 0 To values.Length - 1
                    values(j) = _importSettings.GetIntField(16 + 5 * j, 5)
                Next
                EnsureStageLists(controllerId, count)
                For m As Integer = 0 To values.Length - 1
                    _stageIds.Item(CStr(controllerId))(m) = CStr(m + 1)
                    _stageStarts.Item(CStr(controllerId))(m) = (values(m))
                Next
            End If

        End Sub

        Private Sub ReadCard28()

        End Sub

        ''' <summary>
        ''' Card 29: a 0 in the stop field (column 10) or the delay field (column 15) turns that
        ''' link weighting on; any other value turns it off.
        ''' </summary>
        Private Sub ReadWeightingFlags()
            Dim stopFlag As Integer = _importSettings.GetIntField(10, 5)
            Dim delayFlag As Integer = _importSettings.GetIntField(15, 5)

            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkStopWeightings.Value = (stopFlag = 0)
            _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.UseLinkDelayWeightings.Value = (delayFlag = 0)

        End Sub

        ''' <summary>
        ''' Card 30, a give-way link: controlling links at 11 and 16, the opposed-by-first flag at
        ''' 21 and slopes at 26 and 31. Length, weightings, maximum flow and dispersal follow in the
        ''' same columns as card 31. The link is marked give-way and not signal controlled.
        ''' </summary>
        Private Sub ReadGiveWayLink()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)
            Dim firstControllingLink As Integer = _importSettings.GetIntField(11, 5)
            Dim secondControllingLink As Integer = _importSettings.GetIntField(16, 5)
            Dim opposedByFirstOnly As Integer = _importSettings.GetIntField(21, 5)
            Dim firstSlope As Integer = _importSettings.GetIntField(26, 5)
            Dim secondSlope As Integer = _importSettings.GetIntField(31, 5)
            Dim linkLength As Integer = _importSettings.GetIntField(56, 5)
            Dim firstWeighting As Integer = _importSettings.GetIntField(61, 5)
            Dim maxFlow As Integer = _importSettings.GetIntField(66, 5)
            Dim secondWeighting As Integer = _importSettings.GetIntField(71, 5)
            Dim dispersal As Integer = _importSettings.GetIntField(76, 5)


            Dim giveWayLink As Link = GetOrAddLink(XmlHelpers.UtilXmlIO.WriteInteger(linkId))

            giveWayLink.IsGiveWay.Value = True

            With giveWayLink
                .HasRestrictedFlow.Value = False
                .IsSignalControlled.Value = False


                Dim firstConflict As LinkGiveWayDataConflict = GetOrAddGiveWayConflict(giveWayLink, 1)
                firstConflict.ControllingType.Value = ControllingTypeNode.ControllingKind.LinkShare
                firstConflict.ControllingLink.Value = XmlHelpers.UtilXmlIO.WriteInteger(firstControllingLink)
                ' Slopes are in hundredths: 75 gives 0.75.
                firstConflict.SlopeCoefficient.Value = firstSlope / 100

                ' A second conflict is made only when a second controlling link is given.
                If secondControllingLink <> 0 Then
                    Dim secondConflict As LinkGiveWayDataConflict = GetOrAddGiveWayConflict(giveWayLink, 2)
                    secondConflict.ControllingType.Value = ControllingTypeNode.ControllingKind.LinkShare
                    secondConflict.ControllingLink.Value = XmlHelpers.UtilXmlIO.WriteInteger(secondControllingLink)
                    secondConflict.SlopeCoefficient.Value = secondSlope / 100
                End If

                ' The raw card value is stored as it is, and each give-way link read here is set
                ' fully opposed.
                giveWayLink.GiveWayData.OpposedByConflict1Only.Value = opposedByFirstOnly
                giveWayLink.GiveWayData.PercentageOpposed.Value = 100

                .GiveWayData.MaxFlowAtGiveWay.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(maxFlow, Cpdm.Units.Kind.Hours)


                ' Runs once both conflicts are set and before length, weighting and dispersal are
                ' applied.
                FixGiveWayConflicts(giveWayLink, _silent)

                ' A zero or negative length leaves the link's existing length.
                If linkLength > 0 Then
                    .Length.Value = New FrameworkModelUnits.UnitDistance(linkLength, Cpdm.Units.Phase.Metre)
                End If

                SetWeighting(giveWayLink, firstWeighting, secondWeighting)
                SetNormalDispersal(giveWayLink, dispersal)

            End With


        End Sub

        ''' <summary>
        ''' Card 31, link data: the controller is at column 11, where 0 means restricted flow
        ''' without signals and any other number makes the link signalled under that controller.
        ''' First-green stages and offsets are at 16 to 31 and a second green at 36 to 51. Length,
        ''' weightings, saturation flow and dispersal are at 56 to 76.
        ''' </summary>
        Private Sub ReadLinkData()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)
            Dim dataLink As Link = GetOrAddLink(XmlHelpers.UtilXmlIO.WriteInteger(linkId))

            Dim restrictedFlow As Boolean = False
            Dim signalControlled As Boolean = False

            Dim controllerType As Integer = _importSettings.GetIntField(11, 5)

            ' Both branches set restricted flow; only signal control depends on the controller
            ' field.
            If controllerType = 0 Then
                restrictedFlow = True
            Else
                signalControlled = True
                restrictedFlow = True
            End If

            If signalControlled = True Then
                ' Only signalled links put timings in the dictionaries, with the first green at
                ' index 0.
                EnsureLinkSignalLists(linkId, 1)

                Dim startStage As Integer = _importSettings.GetIntField(16, 5)
                Dim startOffset As Integer = _importSettings.GetIntField(21, 5)
                Dim endStage As Integer = _importSettings.GetIntField(26, 5)
                Dim endOffset As Integer = _importSettings.GetIntField(31, 5)
                _linkStartStages(CStr(linkId))(0) = CStr(startStage)
                _linkStartOffsets(CStr(linkId))(0) = (startOffset)
                _linkEndStages(CStr(linkId))(0) = CStr(endStage)
                _linkEndOffsets(CStr(linkId))(0) = (endOffset)

                Dim secondStartStage As Integer = _importSettings.GetIntField(36, 5)
                Dim secondStartOffset As Integer = _importSettings.GetIntField(41, 5)
                Dim secondEndStage As Integer = _importSettings.GetIntField(46, 5)
                Dim secondEndOffset As Integer = _importSettings.GetIntField(51, 5)


                ' The second green is kept only when any of its four fields is nonzero; a card
                ' with all four zero leaves the link with one green.
                If secondStartStage <> 0 Or secondStartOffset <> 0 Or secondEndStage <> 0 Or secondEndOffset <> 0 Then
                    EnsureLinkSignalLists(linkId, 2)

                    _linkStartStages(CStr(linkId))(1) = CStr(secondStartStage)
                    _linkStartOffsets(CStr(linkId))(1) = (secondStartOffset)
                    _linkEndStages(CStr(linkId))(1) = CStr(secondEndStage)
                    _linkEndOffsets(CStr(linkId))(1) = (secondEndOffset)

                End If
            End If


            Dim linkLength As Integer = _importSettings.GetIntField(56, 5)
            Dim firstWeighting As Integer = _importSettings.GetIntField(61, 5)
            Dim saturationFlow As Integer = _importSettings.GetIntField(66, 5)
            Dim secondWeighting As Integer = _importSettings.GetIntField(71, 5)
            Dim dispersal As Integer = _importSettings.GetIntField(76, 5)


            dataLink.HasRestrictedFlow.Value = restrictedFlow


            dataLink.IsSignalControlled.Value = signalControlled
            If controllerType <> 0 Then

                ' TrafficNode and ControllerStream both get the controller number, which matches
                ' the traffic nodes ConvertSignalsData makes for each controller.
                dataLink.TrafficNode.Value = XmlHelpers.UtilXmlIO.WriteInteger(controllerType)

                dataLink.Signals.ControllerStream.Value = XmlHelpers.UtilXmlIO.WriteInteger(controllerType)

            End If


            If linkLength > 0 Then
                dataLink.Length.Value = New FrameworkModelUnits.UnitDistance(linkLength, Cpdm.Units.Phase.Metre)
            End If

            ' Both saturation flows take the card value, per hour, when it is positive; otherwise
            ' the existing values stay.
            If saturationFlow > 0 Then
                dataLink.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(saturationFlow, Cpdm.Units.Kind.Hours)
                dataLink.CellSaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(saturationFlow, Cpdm.Units.Kind.Hours)
            End If

            SetWeighting(dataLink, firstWeighting, secondWeighting)
            SetNormalDispersal(dataLink, dispersal)
        End Sub

        ''' <summary>
        ''' Card 32, link sources: link at 6, total flow at 11, sink flow at 16, then 15-column
        ''' groups from 21. Each group has a source link, its flow and a 4-column cruise field at
        ''' 32. A single group with source link 0 describes the entry to the link; otherwise each
        ''' group with a link or a flow becomes a source.
        ''' </summary>
        Private Sub ReadLinkSources()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)

            Dim totalFlow As Integer = _importSettings.GetIntField(11, 5)

            Dim sinkFlow As New FrameworkModelUnits.Flow.UnitFlowPCU(_importSettings.GetIntField(16, 5), Cpdm.Units.Kind.Hours)

            Dim sourceLink As Link = GetOrAddLink(XmlHelpers.UtilXmlIO.WriteInteger(linkId))
            'Set source type
            sourceLink.TrafficType.Value = LinkTrafficTypeSetting.TrafficType.BySource
            ' The card's total flow becomes the link's first flow, per hour.
            GetOrAddFlow(sourceLink, 1).TotalFlow.Value = New Cpdm.Units.FlowValue(totalFlow, Cpdm.Units.Kind.Hours)

            Dim count As Integer = (_importSettings.GetLineLength() - 35) \ 15 + 1

            Dim sourceLinks(count - 1) As Integer
            Dim sourceFlows(count - 1) As FrameworkModelUnits.Flow.UnitFlowPCU
            Dim cruiseValues(count - 1) As Integer
            Dim freeSpeeds(count - 1) As Integer
            Dim stationaryTimes(count - 1) As Integer

            For j As Integer = 0 To count - 1
                Dim offset As Integer = j * 15 'Index start
                sourceLinks(j) = _importSettings.GetIntField(21 + offset, 5)
                sourceFlows(j) = New FrameworkModelUnits.Flow.UnitFlowPCU(_importSettings.GetIntField(26 + offset, 5), Cpdm.Units.Kind.Hours)
                ' Cruise values under 1000 are a time or a speed, depending on the network's
                ' cruise mode. From 1000 up they mark a bus source, and the same four columns are
                ' read again as two 2-digit fields. So 1234 gives a free running speed of 12 mph
                ' and a stationary time of 34.
                cruiseValues(j) = _importSettings.GetIntField(32 + offset, 4)
                freeSpeeds(j) = _importSettings.GetIntField(32 + offset, 2)
                stationaryTimes(j) = _importSettings.GetIntField(34 + offset, 2)
            Next

            ' An entry with no source link puts its cruise or bus values on the link's entry
            ' instead of making a source.
            If count = 1 AndAlso sourceLinks(0) = 0 Then
                'The profile is just a flow with no source link.
                Dim sources As LinkSources = sourceLink.Sources
                If cruiseValues(0) < 1000 Then
                    If _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Times Then
                        sources.Entry.CruiseTime.Value = cruiseValues(0)
                    Else
                        sources.Entry.CruiseSpeed.Value = New Cpdm.Units.Speed(cruiseValues(0), Cpdm.Units.SpeedUnit.MilesPerHour)
                    End If
                Else
                    sources.Entry.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                    sources.Entry.FreeRunningSpeed.Value = New Cpdm.Units.Speed(freeSpeeds(0), Cpdm.Units.SpeedUnit.MilesPerHour)
                    sources.Entry.StationaryTime.Value = stationaryTimes(0)
                End If
            Else

                For j As Integer = 1 To count
                    If sourceLinks(j - 1) <> 0 OrElse sourceFlows(j - 1).hour <> 0 Then 'Avoids sources that have no link and no flow

                        ' The source is keyed by the source link number as a string, which is "0"
                        ' when a flow has no link.
                        Dim source As LinkSourcesSource = GetOrAddLinkSource(sourceLink, sourceLinks(j - 1).ToString)
                        GetOrAddSourceFlow(source, 1).TotalFlow.Value = New Cpdm.Units.FlowValue(sourceFlows(j - 1).hour, Cpdm.Units.Kind.Hours)
                        If cruiseValues(j - 1) < 1000 Then
                            If _dataFile.TransytData.Network.NetworkOptions.TrafficOptions.CruiseTimesOrSpeeds.Value = CruiseModeSetting.CruiseMode.Times Then
                                source.CruiseTime.Value = cruiseValues(j - 1)
                            Else
                                source.CruiseSpeed.Value = New Cpdm.Units.Speed(cruiseValues(j - 1), Cpdm.Units.SpeedUnit.MilesPerHour)
                            End If
                        Else
                            source.SourceTrafficType.Value = MetaEnumerationSourceTrafficType.MetaEnumSourceTrafficType.Buses
                            source.FreeRunningSpeed.Value = New Cpdm.Units.Speed(freeSpeeds(j - 1), Cpdm.Units.SpeedUnit.MilesPerHour)
                            source.StationaryTime.Value = stationaryTimes(j - 1)
                        End If

                    End If
                Next
            End If

            'Create the sink source
            If sinkFlow.hour > 0 Then
                ' A positive sink flow adds a source found or made by GetOrAddSourceByType,
                ' carrying that flow.
                Dim sinkSource As LinkSourcesSource = GetOrAddSourceByType(sourceLink)
                GetOrAddSourceFlow(sinkSource, 1).TotalFlow.Value = New Cpdm.Units.FlowValue(sinkFlow.hour, Cpdm.Units.Kind.Hours)
            End If

        End Sub

        Private Sub ReadFlares()
            Dim linkId As Integer = _importSettings.GetIntField(6, 5)
            Dim count As Integer = (_importSettings.GetLineLength() - 20) \ 10

            Dim flareFlows(count) As Integer
            Dim flareStorages(count) As Integer
            For j As Integer = 0 To count
                flareFlows(j) = _importSettings.GetIntField(11 + 10 * j, 5)
                flareStorages(j) = _importSettings.GetIntField(16 + 10 * j, 5)
            Next

            Dim flareLink As Link = GetOrAddLink(XmlHelpers.UtilXmlIO.WriteInteger(linkId))

            'Extract flares
            For j As Integer = 0 To count
                If flareFlows(j) > 0 Then
                    Dim flare As LinkFlaresFlare = GetOrAddFlare(flareLink, j + 1)
                    flare.SaturationFlow.Value = New FrameworkModelUnits.Flow.UnitFlowPCU(flareFlows(j), Cpdm.Units.Kind.Hours)
                    flare.EffectiveStorage.Value = New Occupancy(flareStorages(j))

                End If
            Next
        End Sub

        ''' <summary>
        ''' Card 35: two groups of four link fields, 20 columns apart (6 to 21 and 26 to 41). A
        ''' group with any positive link adds a 2x2 graph numbered one past the current count,
        ''' listing all four links, zeros included.
        ''' </summary>
        Private Sub ReadStopCards()

            For j As Integer = 0 To 1

                Dim firstLink As Integer = _importSettings.GetIntField(6 + j * 20, 5)
                Dim secondLink As Integer = _importSettings.GetIntField(11 + j * 20, 5)
                Dim thirdLink As Integer = _importSettings.GetIntField(16 + j * 20, 5)
                Dim fourthLink As Integer = _importSettings.GetIntField(21 + j * 20, 5)

                If firstLink > 0 Or secondLink > 0 Or thirdLink > 0 Or fourthLink > 0 Then
                    Dim graph As CFPGraph = GetOrAddCfpGraph(_dataFile.TransytData.Options.Reporting.CFPGraphs.CFPGraphs.Count + 1)
                    graph.LayoutType.Value = LayoutTypeSetting.LayoutType.TwoByTwo
                    Dim values As New List(Of String)
                    values.Add(CStr(firstLink))
                    values.Add(CStr(secondLink))
                    values.Add(CStr(thirdLink))
                    values.Add(CStr(fourthLink))
                    graph.LinksAndTrafficStreams.ValueCsv = values
                End If

            Next

        End Sub

        Private Sub ReadTrafficProfiles()

            For j As Integer = 0 To 4

                _importSettings.GetIntField(6 + (j * 15), 5)
                _importSettings.GetIntField(11 + (j * 15), 5)
                _importSettings.GetIntField(16 + (j * 15), 5)

            Next

        End Sub

        Private Sub ReadBusControl()
        End Sub

        ''' <summary>
        ''' Card 38: triples of link, queue limit and penalty every 15 columns from 6, so the second
        ''' triple starts at 21. Each link gets a queue limit, and the penalty is in hundredths: 250
        ''' gives 2.5.
        ''' </summary>
        Private Sub ReadQueueLimits()

            For j As Integer = 6 To _importSettings.GetLineLength() - 1 Step 15

                Dim linkId As Integer = _importSettings.GetIntField(j, 5)
                Dim queueLimit As Integer = _importSettings.GetIntField(j + 5, 5)
                Dim penalty As Integer = _importSettings.GetIntField(j + 10, 5)

                Dim queueLink As Link = GetOrAddLink(XmlHelpers.UtilXmlIO.WriteInteger(linkId))
                queueLink.Modelling.HasQueueLimit.Value = True
                queueLink.Modelling.QueueLimit.Value = New Occupancy(queueLimit)
                queueLink.Modelling.ExcessQueuePenalty.Value = penalty / 100

            Next
        End Sub

        Private Sub ReadCfpGraphParameters()

        End Sub

        ''' <summary>
        ''' Card 41: the collection number is at 6 and a 70-column description starts at 11; it is
        ''' stored on the collection found or made for that number.
        ''' </summary>
        Private Sub ReadCollectionDescription()
            Dim collectionId As Integer = _importSettings.GetIntField(6, 5)
            Dim description As String = _importSettings.GetStringField(11, 70)
            GetOrAddCollection(XmlHelpers.UtilXmlIO.WriteInteger(collectionId)).Description.Value = description
        End Sub

        ''' <summary>
        ''' Card 42: appends each 5-column item from column 11 to the collection's list, so several
        ''' cards for one collection add up.
        ''' </summary>
        Private Sub ReadCollectionItems()
            Dim collectionId As Integer = _importSettings.GetIntField(6, 5)
            Dim itemCollection As TRANSYTDataModel.TRANSYTData.Collection = GetOrAddCollection(XmlHelpers.UtilXmlIO.WriteInteger(collectionId))
            Dim values As List(Of String) = itemCollection.CollectionItems.ValueCsv
            For j As Integer = 11 To _importSettings.GetLineLength() - 1 Step 5
                values.Add(XmlHelpers.UtilXmlIO.WriteInteger(_importSettings.GetIntField(j, 5)))
            Next
            itemCollection.CollectionItems.ValueCsv = values
        End Sub

        ''' <summary>
        ''' Checks that the file exists, sets _isInFile from the extension and the format flags from
        ''' the first line. It throws a translated message when the file is missing or has another
        ''' extension.
        ''' </summary>
        Private Sub CheckImportFile(ByVal filePath As String)
            Dim errorMessage As String = ""

            If Not My.Computer.FileSystem.FileExists(filePath) Then
                Throw New Exception(Translator.Translate("File not present"))
            End If

            ' ".IN" is compared with the last three characters and ".DAT" with the last four, both
            ' upper-cased, so case doesn't matter.
            Dim extension As String = UCase(Right(filePath, 3))

            If UCase(Right(filePath, 4)) = ".DAT" Then
                _isInFile = False
            ElseIf extension = ".IN" Then
                _isInFile = True

            Else
                Throw New Exception(Translator.Translate("Import file must have an extension of '.dat' or '.in'."))

            End If

            Using reader As StreamReader = My.Computer.FileSystem.OpenTextFileReader(filePath)

                Dim line As String
                line = reader.ReadLine
                ' Like with no wildcard is an exact match after trimming, so only the 12.0 and
                ' 12.1 headings count as newer. A heading starting with the version 11 text, or
                ' any other first line, makes the file older and turns off the .nce import. Only
                ' the last case shows the version 10 message, for .dat files when not silent.
                If Trim(line) Like "TRANSYT 12.0" Or Trim(line) Like "TRANSYT 12.1" Then
                    _isOlderFormat = False
                ElseIf Trim(line) Like "TRANSYT 11*" Then
                    _isOlderFormat = True
                    _importNetconFile = False
                Else
                    'Older file.
                    _isOlderFormat = True
                    _importNetconFile = False
                    If _silent = False And _isInFile = False Then
                        MsgBox(String.Format(Translator.Translate("File heading missing, assuming this is a TRANSYT 10 file.")), MsgBoxStyle.Information)
                    End If
                End If

                If _isOlderFormat = True Then
                    _olderFileTitle = line
                End If

                ' A newer file has a line after the heading, which is read past here so the next
                ' read reaches the first card.
                If _isOlderFormat = False Then
                    line = reader.ReadLine
                End If

                Dim cardCounts As New Dictionary(Of String, Integer)
                line = reader.ReadLine
                While reader.EndOfStream = False
                    Dim key As String = LTrim(Mid(line, 1, 5))
                    If cardCounts.ContainsKey(key) Then
                        cardCounts(key) += 1
                    Else
                        cardCounts.Add(key, 1)
                    End If
                    line = reader.ReadLine
                End While


                'Add keys which might not be present.
                If Not cardCounts.ContainsKey("10") Then cardCounts.Add("10", 0)
                If Not cardCounts.ContainsKey("11") Then cardCounts.Add("11", 0)
                If Not cardCounts.ContainsKey("12") Then cardCounts.Add("12", 0)

            End Using

            If errorMessage = "" Then
                Return
            Else
                Throw New Exception(errorMessage)
            End If

        End Sub

        ''' <summary>
        ''' Reads the Netcon layout file (.nce) that may stand beside the card file; when it is
        ''' missing the user may pick one, and an empty choice means none. The file is binary: a
        ''' header, then one record per link until the end, each record's points (FloatsA as x,
        ''' FloatsB as y, drawn downwards) running from the start of the link to its stop line. The
        ''' stop line's point places the link's traffic node. True when a node was placed.
        ''' </summary>
        Private Function ImportNetconFile(ByVal filePath As String) As Boolean
            If Not File.Exists(filePath) Then
                filePath = ImportUtilityHolder.UtilImport.BrowseNetconFile(filePath)
                If filePath = "" Then Return False
            End If

            Dim nodePlaced As Boolean = False
            ' Records are read until the stream position reaches its length. A record is skipped
            ' when its link isn't found, or when its point arrays are missing, empty or of
            ' different lengths.
            Using reader As New BinaryArrayReader(File.OpenRead(filePath))
                Dim fileState As ImportFileState = ReadNetconFileState(reader)
                While reader.BaseStream.Position < reader.BaseStream.Length
                    Dim record As TransytFileRecord = ReadNetconRecord(reader)
                    Dim recordLink As Link = _dataFile.TransytData.Network.FindLink(CStr(record.RecordId))
                    If recordLink Is Nothing OrElse record.RecordFloatsA Is Nothing OrElse record.RecordFloatsB Is Nothing _
                        OrElse record.RecordFloatsA.Length = 0 OrElse record.RecordFloatsB.Length <> record.RecordFloatsA.Length Then
                        Continue While
                    End If
                    ' A link with no downstream traffic node is skipped. When several links share
                    ' a node, the last record read sets its position.
                    Dim trafficNode As TRANSYTDataModel.TRANSYTData.TrafficNode = recordLink.DownstreamTrafficNodeObj
                    If trafficNode IsNot Nothing Then
                        Dim lastPoint As Integer = record.RecordFloatsA.Length - 1
                        trafficNode.Netcon.Position.Value = New Framework.GenericClasses.Geometry.Vector3D(record.RecordFloatsA(lastPoint), -record.RecordFloatsB(lastPoint), 0.0)
                        nodePlaced = True
                    End If
                End While
            End Using

            Return nodePlaced
        End Function

        ''' <summary>
        ''' Reads the header in the order the file stores it: a prefixed string, five flags, a
        ''' prefixed Int16 array and two Int64 values.
        ''' </summary>
        Private Function ReadNetconFileState(ByVal reader As BinaryArrayReader) As ImportFileState
            Dim fileState As New ImportFileState
            With fileState
                .Title = reader.ReadPrefixedString()
                .FlagOne = reader.ReadFlag()
                .FlagTwo = reader.ReadFlag()
                .FlagThree = reader.ReadFlag()
                .FlagFour = reader.ReadFlag()
                .FlagFive = reader.ReadFlag()
                .ShortValues = reader.ReadPrefixedInt16Array()
                .FirstTimestamp = reader.ReadInt64()
                .SecondTimestamp = reader.ReadInt64()
            End With
            Return fileState
        End Function

        ''' <summary>
        ''' Fields come in declaration order: numbers as Int32, flags as Int16, strings and arrays
        ''' with their prefixes, except IndexesA and IndexesB, whose lengths are CountA and CountB.
        ''' </summary>
        Private Function ReadNetconRecord(ByVal reader As BinaryArrayReader) As TransytFileRecord
            Dim record As New TransytFileRecord
            With record
                .RecordId = reader.ReadInt32()
                .RecordName = reader.ReadPrefixedString()
                .RecordDescription = reader.ReadPrefixedString()
                .RecordFlagOne = reader.ReadFlag()
                .RecordFlagTwo = reader.ReadFlag()
                .RecordFlagThree = reader.ReadFlag()
                .RecordCountA = reader.ReadInt32()
                .RecordCountB = reader.ReadInt32()
                ' CountA and CountB are read before these arrays because they give the arrays'
                ' lengths.
                .RecordIndexesA = reader.ReadInt32Array(.RecordCountA)
                .RecordIndexesB = reader.ReadInt32Array(.RecordCountB)
                .RecordModeA = reader.ReadInt32()
                .RecordValuesA = reader.ReadPrefixedInt32Array()
                .RecordLimitA = reader.ReadInt32()
                .RecordLimitB = reader.ReadInt32()
                .RecordLimitC = reader.ReadInt32()
                .RecordCodeA = reader.ReadPrefixedString()
                .RecordOffsetA = reader.ReadInt32()
                .RecordCodeB = reader.ReadPrefixedString()
                .RecordOffsetB = reader.ReadInt32()
                .RecordOffsetC = reader.ReadInt32()
                .RecordFlagFour = reader.ReadFlag()
                .RecordFlagFive = reader.ReadFlag()
                .RecordTimingA = reader.ReadInt32()
                .RecordTimingB = reader.ReadInt32()
                .RecordTimingC = reader.ReadInt32()
                .RecordTimingD = reader.ReadInt32()
                .RecordTimingE = reader.ReadInt32()
                .RecordTimingF = reader.ReadInt32()
                .RecordTimingG = reader.ReadInt32()
                .RecordTimingH = reader.ReadInt32()
                .RecordTimingI = reader.ReadInt32()
                .RecordTimingJ = reader.ReadInt32()
                .RecordTimingK = reader.ReadInt32()
                .RecordTimingL = reader.ReadInt32()
                .RecordFlagSix = reader.ReadFlag()
                .RecordFloatsA = reader.ReadPrefixedSingleArray()
                .RecordFloatsB = reader.ReadPrefixedSingleArray()
                .RecordCountC = reader.ReadInt32()
                .RecordCountD = reader.ReadInt32()
                .RecordCountE = reader.ReadInt32()
                .RecordShortsA = reader.ReadPrefixedInt16Array()
                .RecordShortsB = reader.ReadPrefixedInt16Array()
                .RecordShortsC = reader.ReadPrefixedInt16Array()
                .RecordShortsD = reader.ReadPrefixedInt16Array()
                .RecordFlagSeven = reader.ReadFlag()
                .RecordFlagEight = reader.ReadFlag()
                .RecordFlagNine = reader.ReadFlag()
                .RecordFlagTen = reader.ReadFlag()
                .RecordFlagEleven = reader.ReadFlag()
                .RecordFlagTwelve = reader.ReadFlag()
                .RecordFlagThirteen = reader.ReadFlag()
                .RecordFlagFourteen = reader.ReadFlag()
                .RecordFlagFifteen = reader.ReadFlag()
            End With
            Return record
        End Function

        ''' <summary>
        ''' Card 1 values passed from ReadDatOptions or ReadInOptions to ApplyOptions. A layout that
        ''' doesn't read a field leaves its default here. The .in reader leaves CruiseSpeedValue at
        ''' -1 and EnableOptimisation and UseEqualLengthCycling False, and ApplyOptions writes those
        ''' as they are.
        ''' </summary>
        Friend Class ImportSettings

            Friend NetworkCycleTime As Integer = -1
            Friend ResolutionNumerator As Integer = -1
            Friend TimeSegmentLength As Integer = -1
            Friend StartDisplacement As Integer = -1
            Friend EndDisplacement As Integer = -1
            Friend CruiseUnitsFlag As Integer = -1
            Friend UseEqualLengthCycling As Boolean = False


            Friend CruiseTimeValue As Integer = -1
            Friend CruiseSpeedValue As Integer = -1

            Friend CruiseUnits As CruiseModeSetting.CruiseMode = CruiseModeSetting.CruiseMode.Times
            Friend EnableOptimisation As Boolean = False
            Friend OptimisationType As MetaEnumerationOptimisationType.MetaEnumOptimisationType = MetaEnumerationOptimisationType.MetaEnumOptimisationType.HillClimb
            Friend LevelOfOptimisation As OptimisationLevelSetting.OptimisationLevel = OptimisationLevelSetting.OptimisationLevel.Full

            Friend IterationLimit As Integer = -1
            Friend ImprovementLimit As Integer = -1


            Friend VehicleDelayValue As Double = -1
            Friend VehicleStopValue As Double = -1

            ''' <summary>
            ''' Only the .in reader changes it; .dat files keep True.
            ''' </summary>
            Friend UseLinkDelayWeightings As Boolean = True

        End Class

    End Class
End Namespace
