' Holds one signal controller stream as an editable plan of library stages, resultant stages (base
' ones plus multiple-cycling repeats), phases, delays, and phase-to-phase intergreen and clearance
' matrices, and writes that plan back into the stream. Rebuild drives the full path: it expands
' each sequence's cycling lists, loads the plan from the first stage sequence through
' ApplyStageLists, marks which stage transitions occur in any sequence, computes controller
' minimums, saves, and then syncs. ApplyStageLists creates the dictionaries that the Init, Load,
' Save and Compute members index, so it must run before them. All times are integers brought into
' the range 0 to cycle time minus one by WrapToCycle. Saving matches model objects to stream
' nodes, reusing, creating or removing nodes, and then renumbers their indexes from 1.
Namespace SignalModel
    ''' <summary>
    ''' Every collection below is replaced rather than cleared when reloaded, so lists or
    ''' dictionaries a caller got from a property earlier keep the old contents.
    ''' </summary>
    Public Class SignalControllerModel

#Region "Properties"

        Private _dataFile As Framework.DataFileNS.DataFile
        Public ReadOnly Property DataFile As Framework.DataFileNS.DataFile
            Get
                Return _dataFile
            End Get
        End Property

        Private _controllerStream As TRANSYTDataModel.TRANSYTData.ControllerStream
        ''' <summary>
        ''' XSignalController and FrameworkSignalController return the same stored stream object,
        ''' seen through two different types.
        ''' </summary>
        Public ReadOnly Property XSignalController As TRANSYTDataModel.TRANSYTData.ControllerStream
            Get
                Return _controllerStream
            End Get
        End Property
        Public ReadOnly Property FrameworkSignalController As BendContracts.IIntersection
            Get
                Return _controllerStream
            End Get
        End Property

        Private _stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence
        Public ReadOnly Property XSequence As TRANSYTDataModel.TRANSYTData.StageSequence
            Get
                Return _stageSequence
            End Get
        End Property
        Public ReadOnly Property FrameworkSequence As BendContracts.IStageSequence
            Get
                Return _stageSequence
            End Get
        End Property

        ''' <summary>
        ''' Copied from the stream in the constructor. SetCycleTime later changes only this field,
        ''' and WrapToCycle divides by it.
        ''' </summary>
        Private _cycleTime As Integer
        Public ReadOnly Property Cycletime As Integer
            Get
                Return _cycleTime
            End Get
        End Property

        ''' <summary>
        ''' Keyed by library stage id. LoadBaseStages and LoadMultipleCyclingStages also add
        ''' placeholder entries for ids that the stream library does not contain.
        ''' </summary>
        Private _libraryStages As Dictionary(Of String, PlanLibraryStage)
        Public ReadOnly Property LibraryStages As IDictionary(Of String, PlanLibraryStage)
            Get
                Return _libraryStages
            End Get
        End Property

        ''' <summary>
        ''' Holds base stages first, in sequence order, followed by multiple-cycling stages. The
        ''' Save and Compute steps walk it in this order.
        ''' </summary>
        Private _resultantStages As List(Of TransytSignals.Model.GuiResultantStage)
        Public ReadOnly Property ResultantStages As IList(Of TransytSignals.Model.GuiResultantStage)
            Get
                Return _resultantStages
            End Get
        End Property

        Private _delays As List(Of PhaseDelayBase)
        Public ReadOnly Property Delays As IList(Of PhaseDelayBase)
            Get
                Return _delays
            End Get
        End Property

        Private _phases As Dictionary(Of String, PlanPhase)
        Public ReadOnly Property Phases As IDictionary(Of String, PlanPhase)
            Get
                Return _phases
            End Get
        End Property
        ''' <summary>
        ''' Builds and sorts a new list on each call, so sorting or editing the result does not
        ''' change Phases.
        ''' </summary>
        Public ReadOnly Property PhasesSorted As List(Of PlanPhase)
            Get
                Dim list As New List(Of PlanPhase)(_phases.Values)
                list.Sort(New PhaseIdComparer)
                Return list
            End Get
        End Property

        ''' <summary>
        ''' Keyed by from-phase, then to-phase, including each phase paired with itself. The value
        ''' -1 means that no intergreen is set for the pair.
        ''' </summary>
        Private _intergreens As Dictionary(Of PlanPhase, Dictionary(Of PlanPhase, Integer))
        Public ReadOnly Property Intergreens As Dictionary(Of PlanPhase, Dictionary(Of PlanPhase, Integer))
            Get
                Return _intergreens
            End Get
        End Property

        ''' <summary>
        ''' Has the same shape and the same -1 convention as Intergreens. It is filled from
        ''' ClearanceTime, or derived by DeriveClearance, and written back by SaveClearanceTimes.
        ''' </summary>
        Private _clearanceTimes As Dictionary(Of PlanPhase, Dictionary(Of PlanPhase, Integer))

        ''' <summary>
        ''' Keyed by from-stage, then to-stage. It starts False for every pair, and only interstage
        ''' matrix elements can set a pair to True.
        ''' </summary>
        Private _bannedStageChanges As Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Boolean))
        Public ReadOnly Property BannedStageChanges As Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Boolean))
            Get
                Return _bannedStageChanges
            End Get
        End Property

        ''' <summary>
        ''' Does not rewrap existing stage or green times, and does not write the new value to the
        ''' stream's CycleTime.
        ''' </summary>
        Public Sub SetCycleTime(ByVal newCycleTime As Integer)
            _cycleTime = newCycleTime
        End Sub

        Private _manipulationMode As App.SignalDefaults.StreamSettingsConverter.ManipulationMode
        Public ReadOnly Property SignalsManipulationMode As App.SignalDefaults.StreamSettingsConverter.ManipulationMode
            Get
                Return _manipulationMode
            End Get
        End Property

        Private _signalControllerId As String = ""
        Public ReadOnly Property SignalControllerId As String
            Get
                Return _signalControllerId
            End Get
        End Property

        ''' <summary>
        ''' Both displacements stay -1 until the constructor stores the data file's data set count
        ''' and result set count.
        ''' </summary>
        Private _startDisplacement As Integer = -1
        Public ReadOnly Property StartDisplacement As Integer
            Get
                Return _startDisplacement
            End Get
        End Property

        Private _endDisplacement As Integer = -1
        Public ReadOnly Property EndDisplacement As Integer
            Get
                Return _endDisplacement
            End Get
        End Property

        Private _gainingDelayType As Flag = Flag.Absolute
        Public ReadOnly Property GainingDelayType As Flag
            Get
                Return _gainingDelayType
            End Get
        End Property

        ''' <summary>
        ''' Stays -1 until ApplyStageLists sets it, either to the first resultant stage's StageStart
        ''' or to 0.
        ''' </summary>
        Private _firstStageStart As Integer = -1
        Public ReadOnly Property FirstStageStart As Integer
            Get
                Return _firstStageStart
            End Get
        End Property

        ''' <summary>
        ''' Each schema is looked up once, by name, in the constructor.
        ''' </summary>
        Private _phaseSchema As SchemaModel.SchemaElement

        Private _greenPeriodSchema As SchemaModel.SchemaElement

        Private _stageSchema As SchemaModel.SchemaElement

        Private _delaySchema As SchemaModel.SchemaElement

        Private _libraryStageSchema As SchemaModel.SchemaElement
        Public ReadOnly Property PhaseSchema As SchemaModel.SchemaElement
            Get
                Return _phaseSchema
            End Get
        End Property
        Public ReadOnly Property GreenPeriodSchema As SchemaModel.SchemaElement
            Get
                Return _greenPeriodSchema
            End Get
        End Property
        Public ReadOnly Property StageSchema As SchemaModel.SchemaElement
            Get
                Return _stageSchema
            End Get
        End Property
        Public ReadOnly Property LibraryStageSchema As SchemaModel.SchemaElement
            Get
                Return _libraryStageSchema
            End Get
        End Property

        ''' <summary>
        ''' Read from the data file's schema root in the constructor. If it is Nothing,
        ''' ComputeControllerMinimums does not skip any missing transitions.
        ''' </summary>
        Private _missingStageTransitionOptions As BendContracts.StageTransitionSetting
        Public ReadOnly Property MissingStageTransitionOptions As BendContracts.StageTransitionSetting
            Get
                Return _missingStageTransitionOptions
            End Get
        End Property

        ''' <summary>
        ''' True means the from-to pair never appears as consecutive stages, counted cyclically, in
        ''' any stage sequence. Rebuild creates and fills it.
        ''' </summary>
        Private _missingStageTransitions As Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Boolean))
        Public ReadOnly Property MissingStageTransitions As Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Boolean))
            Get
                Return _missingStageTransitions
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Stores the stream and reads its settings but loads no stages, phases or delays. Rebuild
        ''' or ApplyStageLists must run before the collection properties are used.
        ''' </summary>
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal xSignalControllerIn As TRANSYTDataModel.TRANSYTData.ControllerStream)
            _dataFile = dataFileIn
            _controllerStream = xSignalControllerIn
            _signalControllerId = _controllerStream.UniqueID.Value

            ' WrapToCycle takes the result Mod the cycle time, which throws for 0. A zero cycle
            ' time is therefore replaced by 1, and the 1 is written into the stream itself.
            If _controllerStream.CycleTime.Value = 0 Then
                _controllerStream.CycleTime.Value = 1
            End If

            _cycleTime = _controllerStream.CycleTime.Value

            _manipulationMode = App.SignalDefaults.StreamSettingsConverter.GetSignalsManipulationMode(_controllerStream)


            _gainingDelayType = App.SignalDefaults.StreamSettingsConverter.GetGainingDelayType(_controllerStream)

            _startDisplacement = _dataFile.GetDataSetCount()
            _endDisplacement = _dataFile.GetResultSetCount()

            _phaseSchema = _dataFile.GetNamedSetting("Phase")
            _greenPeriodSchema = _dataFile.GetNamedSetting("GreenPeriod")
            _stageSchema = _dataFile.GetNamedSetting("Stage")
            _delaySchema = _dataFile.GetNamedSetting("Delay")
            _libraryStageSchema = _dataFile.GetNamedSetting("LibraryStage")

            _missingStageTransitionOptions = _dataFile.GetSchemaRoot()
        End Sub

        Public Sub Rebuild()
            ' Expansion runs on every sequence first, so the sequence that ApplyFirstStageSequence
            ' picks already has cycling ids and ends that match its cycle count.
            For Each stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence In XSignalController.StageSequences.StageSequences
                Me.ExpandMultipleCycling(stageSequence)
            Next

            Me.ApplyFirstStageSequence()

            ' Built after ApplyFirstStageSequence because _libraryStages only exists from that
            ' point, placeholder stages included. Every pair starts True, meaning missing, until
            ' MarkSequenceTransitions clears it.
            _missingStageTransitions = New Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Boolean))
            For Each fromStage As PlanLibraryStage In _libraryStages.Values
                _missingStageTransitions.Add(fromStage, New Dictionary(Of PlanLibraryStage, Boolean))

                For Each toStage As PlanLibraryStage In _libraryStages.Values
                    _missingStageTransitions(fromStage).Add(toStage, True)
                Next
            Next

            ' All sequences are marked, not only the applied one, so a transition counts as
            ' present if any sequence uses it.
            For Each stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence In XSignalController.StageSequences.StageSequences
                Me.MarkSequenceTransitions(stageSequence)
            Next


            ' Must follow both the banned matrix, which ApplyStageLists builds, and the
            ' missing-transition marking, because ComputeControllerMinimums reads both.
            Me.ComputeControllerMinimums()

            Me.SaveToModel()

            ' The sync runs only after SaveToModel, so it sees the stream with every node
            ' reconciled and renumbered.
            Signals.Timing.Merge.TransytSync.SyncTransytData(Me)
        End Sub

#Region "Set signal controller"

        Public Sub ApplyFirstStageSequence()
            Me.ApplyStageSequence(App.SignalDefaults.StreamSettingsConverter.GetStageSequence(XSignalController))
        End Sub

        ''' <summary>
        ''' _stageSequence is assigned only after loading, and SaveStageSequence later writes the
        ''' collected stage lists back into this same sequence.
        ''' </summary>
        Public Sub ApplyStageSequence(ByVal stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence)
            Dim stageIds As IList(Of String) = stageSequence.StageIDs.ValueCsv
            Dim stageEnds As IList(Of String) = stageSequence.StageEnds.ValueCsv
            Dim cyclingStageIds As IList(Of String) = stageSequence.MultipleCyclingStageIDs.ValueCsv
            Dim cyclingStageEnds As IList(Of String) = stageSequence.MultipleCyclingStageEnds.ValueCsv

            Me.ApplyStageLists(stageIds, stageEnds, cyclingStageIds, cyclingStageEnds)
            _stageSequence = stageSequence
        End Sub

        ''' <summary>
        ''' Reloads the whole plan. Library stages come first so that the stage loaders can look ids
        ''' up in them and add placeholders.
        ''' </summary>
        Public Sub ApplyStageLists(ByVal stageIds As IList(Of String), ByVal stageEnds As IList(Of String), ByVal cyclingStageIds As IList(Of String), ByVal cyclingStageEnds As IList(Of String))
            Me.LoadLibraryStages()

            ' Captured before loading so that cycling stages take resultant stage indexes after
            ' the base ones. For example, with 3 base stages the first cycling stage uses index 4.
            Dim baseStageCount As Integer = stageIds.Count

            Me.LoadBaseStages(stageIds, stageEnds)
            Me.LoadMultipleCyclingStages(cyclingStageIds, cyclingStageEnds, baseStageCount)

            ' Uses the first stage's StageStart only when ends exist and that stage already has a
            ' stream node. Otherwise the first stage start is 0.
            If stageEnds.Count > 0 AndAlso Me.ResultantStages.First().XResultantStage IsNot Nothing Then
                _firstStageStart = Me.ResultantStages.First().XResultantStage.StageStart.Value
            Else
                _firstStageStart = 0
            End If

            ' Phases must exist before the intergreen and clearance matrices are sized, and
            ' library stages, placeholders included, before the banned matrix is sized.
            Me.LoadDelays()
            Me.LoadPhases()
            Me.InitIntergreens()
            Me.InitClearanceTimes()
            Me.LoadIntergreens()
            Me.InitBannedStageChanges()
            Me.LoadBannedStageChanges()


            ' The derived steps run in dependency order: start times come from end times and lost
            ' time, green periods then sync to the stages, stage minimums read those green
            ' periods, and gaining delay lengths come last.
            Me.UpdateStartTimes()
            Me.UpdatePhaseGreenPeriods()
            Me.ComputeStageMinimums()
            Me.UpdateDelayLengths()
        End Sub

        ''' <summary>
        ''' Creates an n by n matrix for n phases, with every entry -1. For example, 3 phases give 9
        ''' entries, including the 3 self pairs.
        ''' </summary>
        Private Sub InitIntergreens()
            _intergreens = New Dictionary(Of PlanPhase, Dictionary(Of PlanPhase, Integer))
            For Each fromPhase As PlanPhase In _phases.Values
                Intergreens.Add(fromPhase, New Dictionary(Of PlanPhase, Integer))
                For Each toPhase As PlanPhase In _phases.Values
                    Intergreens(fromPhase).Add(toPhase, -1)
                Next
            Next
        End Sub

        Private Sub InitClearanceTimes()
            _clearanceTimes = New Dictionary(Of PlanPhase, Dictionary(Of PlanPhase, Integer))
            For Each fromPhase As PlanPhase In _phases.Values
                _clearanceTimes.Add(fromPhase, New Dictionary(Of PlanPhase, Integer))
                For Each toPhase As PlanPhase In _phases.Values
                    _clearanceTimes(fromPhase).Add(toPhase, -1)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Skips elements that name an unknown phase, and does not store negative stream values.
        ''' DeriveClearance then overwrites one of the two matrix entries from the value it treats
        ''' as primary.
        ''' </summary>
        Private Sub LoadIntergreens()
            For Each igElement As TRANSYTDataModel.TRANSYTData.IGelement In XSignalController.IntergreenMatrix.IGelements
                Dim fromPhaseId = igElement.FromPhase.Value
                Dim toPhaseId = igElement.ToPhase.Value

                If Me.Phases.ContainsKey(fromPhaseId) AndAlso Me.Phases.ContainsKey(toPhaseId) Then
                    Dim fromPhase = Me.Phases(fromPhaseId)
                    Dim toPhase = Me.Phases(toPhaseId)

                    Dim singleClearanceInt = igElement.Value.Value
                    If singleClearanceInt >= 0 Then
                        Me.Intergreens(fromPhase)(toPhase) = singleClearanceInt
                    End If

                    Dim singleAllRedInt = igElement.ClearanceTime.Value
                    If singleAllRedInt >= 0 Then
                        Me._clearanceTimes(fromPhase)(toPhase) = singleAllRedInt
                    End If

                    ' Receives the raw stream values, negatives included, because DeriveClearance
                    ' uses a negative primary value to mark the pair as unset.
                    Me.DeriveClearance(fromPhase, toPhase, singleClearanceInt, singleAllRedInt)
                End If

            Next
        End Sub

        Private Sub InitBannedStageChanges()
            _bannedStageChanges = New Dictionary(Of PlanLibraryStage, Dictionary(Of PlanLibraryStage, Boolean))
            For Each fromStage As PlanLibraryStage In _libraryStages.Values
                _bannedStageChanges.Add(fromStage, New Dictionary(Of PlanLibraryStage, Boolean))
                For Each toStage As PlanLibraryStage In _libraryStages.Values
                    _bannedStageChanges(fromStage).Add(toStage, False)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Only pairs listed in the interstage matrix with both stages known can change. Every
        ''' other pair keeps the False set by InitBannedStageChanges.
        ''' </summary>
        Private Sub LoadBannedStageChanges()
            For Each interstageElement As TransytResults.InterstageElement In XSignalController.InterstageMatrix.ISelements
                Dim fromStageId As String = interstageElement.FromStage.Value
                Dim toStageId As String = interstageElement.ToStage.Value


                If LibraryStages.ContainsKey(fromStageId) AndAlso LibraryStages.ContainsKey(toStageId) Then
                    Dim fromStage = LibraryStages(fromStageId)
                    Dim toStage = LibraryStages(toStageId)

                    Dim banned As Boolean = interstageElement.Banned.Value
                    _bannedStageChanges(fromStage)(toStage) = banned
                End If
            Next
        End Sub

        ''' <summary>
        ''' Dictionary.Add throws ArgumentException if two stream phases give the same Id.
        ''' </summary>
        Private Sub LoadPhases()
            _phases = New Dictionary(Of String, PlanPhase)
            For Each signalPhase As TRANSYTDataModel.TRANSYTData.SignalPhase In XSignalController.Phases.Phases
                Dim phase As PlanPhase = New PlanPhase(Me, signalPhase)
                _phases.Add(phase.Id, phase)
            Next
        End Sub

        ''' <summary>
        ''' A delay whose kind is neither Losing nor Gaining is left out of _delays. SaveDelays
        ''' later removes stream delays that no model delay owns.
        ''' </summary>
        Private Sub LoadDelays()
            _delays = New List(Of PhaseDelayBase)
            For Each phaseDelay As TRANSYTDataModel.TRANSYTData.PhaseDelay In XSignalController.Delays.Delays
                Select Case PhaseDelayBase.GetDelayKind(phaseDelay)
                    Case Rank.Losing
                        Dim delay As LosingDelay = New LosingDelay(phaseDelay)
                        Me._delays.Add(delay)
                    Case Rank.Gaining
                        Dim delay As GainingDelay = New GainingDelay(phaseDelay)
                        Me._delays.Add(delay)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Rebuilt from the stream library on every ApplyStageLists call, which drops placeholders
        ''' added by earlier loads.
        ''' </summary>
        Private Sub LoadLibraryStages()
            _libraryStages = New Dictionary(Of String, PlanLibraryStage)
            For Each libraryStage As TRANSYTDataModel.TRANSYTData.LibraryStage In XSignalController.StageLibrary.LibraryStages
                Dim planStage As PlanLibraryStage = New PlanLibraryStage(Me, libraryStage)
                _libraryStages.Add(planStage.Id, planStage)
            Next
        End Sub

        ''' <summary>
        ''' Ids are read with a 1-based counter. A stage without a matching end gets end 0. An
        ''' unknown id gets a new PlanLibraryStage built with default arguments and is added to the
        ''' library, so later lookups by id succeed.
        ''' </summary>
        Private Sub LoadBaseStages(ByVal stageIds As IList(Of String), ByVal stageEnds As IList(Of String))
            _resultantStages = New List(Of TransytSignals.Model.GuiResultantStage)
            For intStageId As Integer = 1 To stageIds.Count
                Dim libraryStageID As String = stageIds(intStageId - 1)
                Dim originalEnd As Integer = 0
                If intStageId <= stageEnds.Count Then
                    originalEnd = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(stageEnds(intStageId - 1))
                End If
                ' Brings the end into the cycle. For example, with a 60 cycle an end of 75 becomes
                ' 15 and an end of -5 becomes 55.
                originalEnd = Me.WrapToCycle(originalEnd)
                Dim resultantStageObj As TRANSYTDataModel.TRANSYTData.ResultantStage = XSignalController.getResultantStageObjByIndex(intStageId)
                Dim planStage As PlanLibraryStage = Nothing
                If _libraryStages.ContainsKey(libraryStageID) Then
                    planStage = _libraryStages(libraryStageID)
                Else
                    planStage = New PlanLibraryStage(Me, libraryStageID, 1, New List(Of String), True)
                    _libraryStages.Add(libraryStageID, planStage)
                End If

                ' The last argument is True here and False in LoadMultipleCyclingStages.
                ' CollectStageLists later splits stages back into the two lists by IsBaseStage.
                Me._resultantStages.Add(New TransytSignals.Model.GuiResultantStage(Me, resultantStageObj, planStage, originalEnd, True))
            Next

        End Sub

        ''' <summary>
        ''' When the manipulation mode is On, no cycling stages are loaded, and SaveToModel then
        ''' writes empty cycling id and end lists into the sequence.
        ''' </summary>
        Private Sub LoadMultipleCyclingStages(ByVal stageIds As IList(Of String), ByVal stageEnds As IList(Of String), ByVal baseStageCount As Integer)
            If Me.SignalsManipulationMode <> App.SignalDefaults.StreamSettingsConverter.ManipulationMode.On Then
                For intStageId As Integer = 1 To stageIds.Count
                    Dim libraryStageID As String = stageIds(intStageId - 1)
                    Dim originalEnd As Integer = 0
                    If intStageId <= stageEnds.Count Then
                        originalEnd = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(stageEnds(intStageId - 1))
                    End If
                    originalEnd = Me.WrapToCycle(originalEnd)
                    ' The stream node index is offset by the base stage count, so cycling stages
                    ' take the resultant stage slots after the base ones.
                    Dim resultantStageObj As TRANSYTDataModel.TRANSYTData.ResultantStage = XSignalController.getResultantStageObjByIndex(intStageId + baseStageCount)
                    Dim planStage As PlanLibraryStage = Nothing
                    If _libraryStages.ContainsKey(libraryStageID) Then
                        planStage = _libraryStages(libraryStageID)
                    Else
                        planStage = New PlanLibraryStage(Me, libraryStageID, 1, New List(Of String), True)
                        _libraryStages.Add(libraryStageID, planStage)
                    End If

                    Me._resultantStages.Add(New TransytSignals.Model.GuiResultantStage(Me, resultantStageObj, planStage, originalEnd, False))
                Next
            End If
        End Sub

#End Region

#Region "Restore all Signal Controller data"
        ''' <summary>
        ''' Green periods and resultant stages are saved first so that each model object owns a live
        ''' stream node. The stage lists are then collected from the current ResultantStages, and
        ''' interstage times are written last from the computed model.
        ''' </summary>
        Public Sub SaveToModel()
            Me.SaveGreenPeriods()
            Me.SaveResultantStages()

            Me.SaveDelays()

            ' These four lists start empty and are filled by CollectStageLists, in resultant stage
            ' order.
            Dim listIn As List(Of String) = New List(Of String)
            Dim listEnd As List(Of String) = New List(Of String)

            Dim listInMC As List(Of String) = New List(Of String)
            Dim listEndMC As List(Of String) = New List(Of String)

            Me.CollectStageLists(listIn, listEnd, listInMC, listEndMC)

            Me.SaveLibraryStages()
            Me.SaveStageSequence(listIn, listEnd, listInMC, listEndMC)
            Me.SaveIntergreens()
            Me.SaveClearanceTimes()
            Me.SaveInterstageTimes()
        End Sub

        ''' <summary>
        ''' Only elements whose two stages are in the library are updated. Each such value is
        ''' recomputed from the model by CalculateInterstageTime.
        ''' </summary>
        Private Sub SaveInterstageTimes()
            For Each interstageElement As TransytResults.InterstageElement In XSignalController.InterstageMatrix.ISelements
                Dim fromStageId As String = interstageElement.FromStage.Value
                Dim toStageId As String = interstageElement.ToStage.Value


                If _libraryStages.ContainsKey(fromStageId) AndAlso _libraryStages.ContainsKey(toStageId) Then
                    Dim fromStage = _libraryStages(fromStageId)
                    Dim toStage = _libraryStages(toStageId)

                    Dim num As Integer = App.SignalDefaults.DelayCalculator.CalculateInterstageTime(Me, fromStage, toStage)
                    interstageElement.Value.Value = num
                End If
            Next
        End Sub

        ''' <summary>
        ''' Pairs without an intergreen are written as -1.
        ''' </summary>
        Private Sub SaveIntergreens()
            For Each igElement As TRANSYTDataModel.TRANSYTData.IGelement In XSignalController.IntergreenMatrix.IGelements
                Dim fromPhaseId = igElement.FromPhase.Value
                Dim toPhaseId = igElement.ToPhase.Value

                If Me.Phases.ContainsKey(fromPhaseId) AndAlso Me.Phases.ContainsKey(toPhaseId) Then
                    Dim fromPhase = Me.Phases(fromPhaseId)
                    Dim toPhase = Me.Phases(toPhaseId)

                    igElement.Value.Value = Me.Intergreens(fromPhase)(toPhase)
                End If

            Next
        End Sub


        Private Sub SaveClearanceTimes()
            For Each igElement As TRANSYTDataModel.TRANSYTData.IGelement In XSignalController.IntergreenMatrix.IGelements
                Dim fromPhaseId = igElement.FromPhase.Value
                Dim toPhaseId = igElement.ToPhase.Value

                If Me.Phases.ContainsKey(fromPhaseId) AndAlso Me.Phases.ContainsKey(toPhaseId) Then
                    Dim fromPhase = Me.Phases(fromPhaseId)
                    Dim toPhase = Me.Phases(toPhaseId)

                    igElement.ClearanceTime.Value = Me._clearanceTimes(fromPhase)(toPhase)
                End If

            Next
        End Sub

        ''' <summary>
        ''' Nothing is written when ApplyStageLists was called directly and no sequence was applied.
        ''' </summary>
        Private Sub SaveStageSequence(ByVal stageIds As List(Of String), ByVal stageEnds As List(Of String), ByVal cyclingStageIds As List(Of String), ByVal cyclingStageEnds As List(Of String))
            If _stageSequence IsNot Nothing Then
                _stageSequence.StageIDs.ValueCsv = stageIds
                _stageSequence.MultipleCyclingStageIDs.ValueCsv = cyclingStageIds
                _stageSequence.StageEnds.ValueCsv = stageEnds
                _stageSequence.MultipleCyclingStageEnds.ValueCsv = cyclingStageEnds
            End If
        End Sub

        ''' <summary>
        ''' Stages whose Dummy flag is set are never written. Each other stage either gets a new
        ''' node or claims its existing one, and stream stages left unclaimed are then removed.
        ''' </summary>
        Private Sub SaveLibraryStages()
            Dim stageLibrary As TransytResults.StageLibraryCollection = _controllerStream.StageLibrary

            Dim nonDummyStages As List(Of PlanLibraryStage) = New List(Of PlanLibraryStage)

            For Each libraryStage As PlanLibraryStage In _libraryStages.Values
                If libraryStage.Dummy = False Then
                    nonDummyStages.Add(libraryStage)
                End If
            Next

            ' This copy starts with every stream library stage, and claimed stages are removed
            ' from it. A node attached only to a Dummy stage is never claimed, so it is deleted
            ' along with the truly unused ones.
            Dim unusedLibraryStages As List(Of TRANSYTDataModel.TRANSYTData.LibraryStage) = New List(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(stageLibrary.LibraryStages)

            For Each stage As PlanLibraryStage In nonDummyStages
                If stage.XLibraryStage Is Nothing Then
                    ' A stage without a node gets a new child node of the library, stamped with
                    ' the stage id and attached to the data file.
                    stage.AttachLibraryStage(Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(stageLibrary))

                    stage.XLibraryStage.UniqueID.Value = stage.Id
                    Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.LibraryStage)(Me.DataFile, stage.XLibraryStage, True, False, False, True)
                Else
                    unusedLibraryStages.Remove(stage.XLibraryStage)
                End If
            Next

            For Each libraryStage As TRANSYTDataModel.TRANSYTData.LibraryStage In unusedLibraryStages
                stageLibrary.LibraryStages.Remove(libraryStage)
            Next

            ' Stage contents are written only after the node set is final.
            For Each stage As PlanLibraryStage In nonDummyStages
                stage.SaveToLibraryStage()
            Next
        End Sub

        ''' <summary>
        ''' Keeps resultant stage order within each pair of lists. End times are formatted with
        ''' WriteInteger so that they match the CSV strings that were read.
        ''' </summary>
        Private Sub CollectStageLists(ByVal stageIds As List(Of String), ByVal stageEnds As List(Of String), ByVal cyclingStageIds As List(Of String), ByVal cyclingStageEnds As List(Of String))
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In ResultantStages
                If resultantStage.IsBaseStage = True Then
                    stageIds.Add(resultantStage.LibraryStageID)
                    stageEnds.Add(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(resultantStage.EndTime))
                Else
                    cyclingStageIds.Add(resultantStage.LibraryStageID)
                    cyclingStageEnds.Add(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(resultantStage.EndTime))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Three passes match delays to stream nodes. The first removes from the candidate list
        ''' each node a delay already owns and that is not disposed. The second gives each delay
        ''' without a live node the stream node at its 1-based position, if that node is still a
        ''' candidate, or else a new attached node. The third deletes the leftover candidates.
        ''' </summary>
        Private Sub SaveDelays()
            Dim delaysStream As TransytResults.PhaseDelayCollection = _controllerStream.Delays
            Dim phaseDelayList As List(Of TRANSYTDataModel.TRANSYTData.PhaseDelay) = New List(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(delaysStream.Delays)

            For Each delay As PhaseDelayBase In Me.Delays
                If Not delay.XDelay Is Nothing AndAlso delay.XDelay.IsDisposed = False Then
                    phaseDelayList.Remove(delay.XDelay)
                End If
            Next

            Dim num As Integer = 1
            For Each delay As PhaseDelayBase In Me.Delays
                If delay.XDelay Is Nothing OrElse (delay.XDelay.IsDisposed = True) Then
                    ' A node already owned by another delay is not in phaseDelayList, so it is
                    ' never shared. In that case a new node is created instead.
                    Dim delayX As TRANSYTDataModel.TRANSYTData.PhaseDelay = delaysStream.Delays(num)

                    If delayX IsNot Nothing AndAlso phaseDelayList.Contains(delayX) Then
                        delay.AttachDelay(delayX)
                        phaseDelayList.Remove(delayX)
                    Else
                        delay.AttachDelay(Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(delaysStream))
                        Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.PhaseDelay)(Me.DataFile, delay.XDelay, True, False, False, True)
                    End If
                End If

                num += 1
            Next

            For Each phaseDelay As TRANSYTDataModel.TRANSYTData.PhaseDelay In phaseDelayList
                delaysStream.Delays.Remove(phaseDelay)
            Next

            Dim list As List(Of Framework.DataModel.IHasIndex) = New List(Of Framework.DataModel.IHasIndex)

            For Each delay As PhaseDelayBase In Me.Delays
                list.Add(delay.XDelay)
            Next

            ' Runs after the leftovers are removed, so stream indexes follow the order of Delays,
            ' from 1 to the count.
            Me.RenumberIndexes(list)

            ' Apply runs last, when every delay has its final node and index.
            For Each delay As PhaseDelayBase In Me.Delays
                delay.Apply()
            Next


        End Sub

        ''' <summary>
        ''' Uses the same three-pass matching as SaveDelays: keep owned live nodes, reuse the
        ''' unclaimed node at the same position or create one, then delete the leftovers before
        ''' renumbering.
        ''' </summary>
        Private Sub SaveResultantStages()
            Dim stagesStream As TransytResults.StageGroup = _controllerStream.Stages
            Dim resultantStageList As List(Of TRANSYTDataModel.TRANSYTData.ResultantStage) = New List(Of TRANSYTDataModel.TRANSYTData.ResultantStage)(stagesStream.Stages)

            For Each resultantStage As TransytSignals.Model.GuiResultantStage In Me.ResultantStages
                If resultantStage.XResultantStage IsNot Nothing AndAlso Not resultantStage.XResultantStage.IsDisposed Then
                    resultantStageList.Remove(resultantStage.XResultantStage)
                End If
            Next

            Dim index As Integer = 1
            For Each resultantStage As TransytSignals.Model.GuiResultantStage In Me.ResultantStages
                If resultantStage.XResultantStage Is Nothing OrElse resultantStage.XResultantStage.IsDisposed Then
                    Dim resultantStageA As TRANSYTDataModel.TRANSYTData.ResultantStage = stagesStream.Stages(index)
                    If resultantStageA IsNot Nothing AndAlso resultantStageList.Contains(resultantStageA) Then
                        resultantStage.SetResultantStage(resultantStageA)
                        resultantStageList.Remove(resultantStageA)
                    Else
                        resultantStage.SetResultantStage(Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.ResultantStage)(stagesStream))

                        Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.ResultantStage)(Me.DataFile, resultantStage.XResultantStage, True, False, False, True)
                    End If
                End If

                index += 1
            Next

            For Each resultantStageB As TRANSYTDataModel.TRANSYTData.ResultantStage In resultantStageList
                stagesStream.Stages.Remove(resultantStageB)
            Next

            Dim list As List(Of Framework.DataModel.IHasIndex) = New List(Of Framework.DataModel.IHasIndex)

            For Each resultantStage As TransytSignals.Model.GuiResultantStage In Me.ResultantStages
                list.Add(resultantStage.XResultantStage)
            Next

            Me.RenumberIndexes(list)

            For Each resultantStage As TransytSignals.Model.GuiResultantStage In Me.ResultantStages
                resultantStage.SaveToResultantStage()
            Next


        End Sub

        ''' <summary>
        ''' Each phase is matched separately against its own green period collection, using the same
        ''' keep, reuse or create, and delete passes. The controller minimum is written once the
        ''' green periods are saved.
        ''' </summary>
        Private Sub SaveGreenPeriods()
            For Each phase As PlanPhase In _phases.Values
                Dim greenPeriodsStream As TransytResults.GreenPeriodCollection = phase.XPhase.GreenPeriods
                Dim unusedGreenPeriods As List(Of TRANSYTDataModel.TRANSYTData.GreenPeriod) = New List(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)(greenPeriodsStream.GreenPeriods)

                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    If greenPeriod.XGreenPeriod IsNot Nothing AndAlso Not greenPeriod.XGreenPeriod.IsDisposed Then
                        unusedGreenPeriods.Remove(greenPeriod.XGreenPeriod)
                    End If
                Next

                Dim index As Integer = 1
                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    If greenPeriod.XGreenPeriod Is Nothing OrElse greenPeriod.XGreenPeriod.IsDisposed Then
                        Dim greenPeriodA As TRANSYTDataModel.TRANSYTData.GreenPeriod = greenPeriodsStream.GreenPeriods(index)

                        If greenPeriodA IsNot Nothing AndAlso unusedGreenPeriods.Contains(greenPeriodA) Then
                            greenPeriod.AttachGreenPeriod(greenPeriodA)
                            unusedGreenPeriods.Remove(greenPeriodA)
                        Else
                            greenPeriod.AttachGreenPeriod(Utilities.DataModelUtilities.UtilDataModelModification.CreateChildNode(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)(greenPeriodsStream))

                            Utilities.DataModelUtilities.UtilDataModelModification.AttachNode(Of TRANSYTDataModel.TRANSYTData.GreenPeriod)(Me.DataFile, greenPeriod.XGreenPeriod, True, False, False, True)
                        End If
                    End If

                    index += 1
                Next

                For Each greenPeriodB As TRANSYTDataModel.TRANSYTData.GreenPeriod In unusedGreenPeriods
                    greenPeriodsStream.GreenPeriods.Remove(greenPeriodB)
                Next

                Dim indexedGreenPeriods As List(Of Framework.DataModel.IHasIndex) = New List(Of Framework.DataModel.IHasIndex)

                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    indexedGreenPeriods.Add(greenPeriod.XGreenPeriod)
                Next

                Me.RenumberIndexes(indexedGreenPeriods)

                For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                    greenPeriod.SaveToGreenPeriod()
                Next

                phase.SaveControllerMinimum()
            Next
        End Sub

        ''' <summary>
        ''' The first pass sets each item whose index is out of place to the negative of its target.
        ''' For example, items indexed 2,1 become -1,-2, and then 1,2 in the second pass. After the
        ''' first pass, no moved item still holds a positive index that another item is about to
        ''' take.
        ''' </summary>
        Private Sub RenumberIndexes(ByVal items As List(Of Framework.DataModel.IHasIndex))
            Dim num As Integer = 1
            For Each hasIndex As Framework.DataModel.IHasIndex In items
                If hasIndex.Index.Value <> num Then
                    hasIndex.Index.Value = -num
                End If

                num += 1
            Next

            num = 1
            For Each hasIndex As Framework.DataModel.IHasIndex In items
                hasIndex.Index.Value = num
                num += 1
            Next
        End Sub

#End Region

        ''' <summary>
        ''' Builds the cycling ids by repeating the base ids cycle count minus 1 times. For example,
        ''' ids A,B,C with a count of 3 give A,B,C,A,B,C, and a count of 1 or less gives an empty
        ''' list.
        ''' </summary>
        Private Sub ExpandMultipleCycling(ByVal stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence)
            Dim stageIds As IList(Of String) = stageSequence.StageIDs.ValueCsv
            Dim stageEnds As IList(Of String) = stageSequence.StageEnds.ValueCsv

            Dim cycleCount As Integer = App.SignalDefaults.StreamSettingsConverter.GetMultipleCyclingCount(stageSequence)

            Dim list As List(Of String) = New List(Of String)

            For cycle As Integer = 1 To cycleCount - 1
                For Each item As String In stageIds
                    list.Add(item)
                Next
            Next

            Dim cyclingStageEnds As IList(Of String) = stageSequence.MultipleCyclingStageEnds.ValueCsv

            ' Existing cycling ends are kept only when their count matches the new id list.
            ' Otherwise they are regenerated one time unit apart, starting after the last base
            ' end. For example, with a 60 cycle, a last end of 58 and 3 ids, the ends are 59, 0
            ' and 1.
            If cyclingStageEnds.Count <> list.Count Then
                cyclingStageEnds.Clear()

                Dim lastEnd As Integer = 0
                If stageEnds.Count > 0 Then
                    lastEnd = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(stageEnds(stageEnds.Count - 1))
                End If

                For stageIndex As Integer = 1 To list.Count
                    lastEnd += 1
                    Dim endTime As Integer = Me.WrapToCycle(lastEnd)
                    cyclingStageEnds.Add(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(endTime))
                Next
            End If

            ' Both lists are written back even when the ends were kept, so the ids always match
            ' the current base ids.
            stageSequence.MultipleCyclingStageIDs.ValueCsv = list
            stageSequence.MultipleCyclingStageEnds.ValueCsv = cyclingStageEnds
        End Sub


        Public Sub UpdatePhaseGreenPeriods()
            For Each phase As PlanPhase In _phases.Values
                phase.SyncGreenPeriods()
            Next
        End Sub

        ''' <summary>
        ''' Adds the cycle until the value is not negative, then takes Mod. For example, with a 60
        ''' cycle, -70 becomes -10 and then 50, and 125 becomes 5. The cycle time must be positive.
        ''' </summary>
        Public Function WrapToCycle(ByVal time As Integer) As Integer
            Dim result As Integer = time

            While result < 0
                result += _cycleTime
            End While
            Return result Mod _cycleTime
        End Function

        ''' <summary>
        ''' Replaces library stages, resultant stages and delays with the builder's plan. It then
        ''' adds a False banned entry for each new stage pair, keeping existing entries. The
        ''' intergreen, clearance and missing-transition matrices are not extended.
        ''' </summary>
        Public Sub RefreshBannedStageChanges()
            Dim plan As App.SignalStages.StagePlan = App.SignalStages.StagePlanBuilder.BuildPlan(Me, _libraryStages, _resultantStages)
            _libraryStages = plan.LibraryStages
            _resultantStages = plan.Stages
            _delays = plan.Delays

            For Each fromStage As PlanLibraryStage In _libraryStages.Values
                If _bannedStageChanges.ContainsKey(fromStage) = False Then
                    _bannedStageChanges.Add(fromStage, New Dictionary(Of PlanLibraryStage, Boolean))
                End If

                For Each toStage As PlanLibraryStage In _libraryStages.Values
                    If _bannedStageChanges(fromStage).ContainsKey(toStage) = False Then
                        _bannedStageChanges(fromStage).Add(toStage, False)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Each stage's minimum is the largest value, over green periods that start in this stage
        ''' and end in the next, of the phase minimum less the green before the stage start and
        ''' after the stage end. For example, with a 60 cycle, stage 20 to 30, green 18 to 33 and
        ''' phase minimum 10, the result is 10 - 2 - 3 = 5.
        ''' </summary>
        Public Sub ComputeStageMinimums()
            For Each stage As TransytSignals.Model.GuiResultantStage In Me.ResultantStages
                Dim nextStage As TransytSignals.Model.GuiResultantStage = stage.FindNextStage(Me.ResultantStages)

                Dim stageMinimum As Integer = 0

                For Each phase As PlanPhase In Me.Phases.Values
                    For Each greenPeriod As PhaseGreenPeriod In phase.GreenPeriods
                        If (greenPeriod.StartStage.Equals(stage)) And (greenPeriod.EndStage.Equals(nextStage)) Then
                            Dim greenBeforeStart As Integer = Me.WrapToCycle(stage.StartTime - greenPeriod.StartTime)
                            Dim greenAfterEnd As Integer = Me.WrapToCycle(greenPeriod.EndTime - stage.EndTime)
                            Dim number = (phase.Minimum - greenBeforeStart - greenAfterEnd)

                            stageMinimum = Math.Max(stageMinimum, number)
                        End If
                    Next
                Next


                'Artificial minimum if relative delays go into negative values for user-defined stages
                stageMinimum = Math.Max(stage.LibraryStage.UserStageMinimum, stageMinimum)
                ' The result is at least 0 and at least the library stage's user minimum.
                stage.SetStageMinimum(stageMinimum)

            Next


        End Sub

        ''' <summary>
        ''' Each start is the previous stage's end plus the lost time to the next stage, with the
        ''' lost time capped at the end-to-end gap minus 1. For example, with a 60 cycle, previous
        ''' end 10, this end 14 and lost time 6, the gap is 4, the lost time becomes 3, and the
        ''' start is 13.
        ''' </summary>
        Public Sub UpdateStartTimes()
            For Each stage As TransytSignals.Model.GuiResultantStage In Me.ResultantStages

                Dim previousStage As TransytSignals.Model.GuiResultantStage = stage.FindPreviousStage(Me.ResultantStages)
                Dim lostTime As Integer = App.SignalDefaults.DelayCalculator.GetLostTimeToNext(Me, stage)
                Dim endGap As Integer = Me.WrapToCycle(stage.EndTime - previousStage.EndTime)

                If lostTime >= endGap Then
                    lostTime = endGap - 1
                End If

                stage.StartTime = Me.WrapToCycle(previousStage.EndTime + lostTime)
            Next
        End Sub

        ''' <summary>
        ''' Only gaining delays whose from-stage, to-stage and phase are all known are updated. In
        ''' Absolute mode the relative length is derived, and in Relative mode the absolute length
        ''' is derived. For any other flag value, neither length changes.
        ''' </summary>
        Public Sub UpdateDelayLengths()
            For Each delay As PhaseDelayBase In Me.Delays
                If TypeOf delay Is GainingDelay AndAlso Me._libraryStages.ContainsKey(delay.FromStage) AndAlso Me._libraryStages.ContainsKey(delay.ToStage) AndAlso Me._phases.ContainsKey(delay.Phase) Then

                    Dim delaysGaining As GainingDelay = TryCast(delay, GainingDelay)

                    If Me._gainingDelayType = Flag.Absolute Then
                        Dim fromStage As PlanLibraryStage = _libraryStages(delay.FromStage)
                        Dim toStage As PlanLibraryStage = _libraryStages(delay.ToStage)
                        Dim phase As PlanPhase = _phases(delay.Phase)
                        Dim num As Integer = App.SignalDefaults.DelayCalculator.CalculatePhaseTransitionTime(Me, fromStage, toStage, phase, False)

                        ' Clamped at 0. For example, absolute 8 with transition 5 gives relative
                        ' 3, while absolute 4 gives 0.
                        delaysGaining.LengthRelative = Math.Max(delaysGaining.LengthAbsolute - num, 0)
                    End If


                    If Me.GainingDelayType = Flag.Relative Then
                        Dim fromStage As PlanLibraryStage = _libraryStages(delay.FromStage)
                        Dim toStage As PlanLibraryStage = _libraryStages(delay.ToStage)
                        Dim phase As PlanPhase = _phases(delay.Phase)

                        'relative = absolute - count
                        'absolute = count + relative

                        Dim num As Integer = App.SignalDefaults.DelayCalculator.CalculatePhaseTransitionTime(Me, fromStage, toStage, phase, False)

                        delaysGaining.LengthAbsolute = delaysGaining.LengthRelative + num
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Marks each consecutive pair as present, plus the pair from the last id back to the
        ''' first. For an unknown id, Continue For skips the update of previousStageId. For example,
        ''' with A, X, B and X unknown, the pair A to B is marked.
        ''' </summary>
        Private Sub MarkSequenceTransitions(ByVal stageSequence As TRANSYTDataModel.TRANSYTData.StageSequence)
            Dim stageIds As IList(Of String) = stageSequence.StageIDs.ValueCsv

            Dim previousStageId As String = Nothing

            For Each stageId As String In stageIds
                If previousStageId IsNot Nothing Then
                    If Not LibraryStages.ContainsKey(previousStageId) OrElse Not LibraryStages.ContainsKey(stageId) Then
                        Continue For
                    End If
                    _missingStageTransitions(LibraryStages(previousStageId))(LibraryStages(stageId)) = False
                Else
                    ' On the first id, the previous id is set to the last id, so that the
                    ' wrap-around transition from last to first is marked.
                    previousStageId = stageIds.Last()
                    If Not LibraryStages.ContainsKey(previousStageId) OrElse Not LibraryStages.ContainsKey(stageId) Then
                        Continue For
                    End If
                    _missingStageTransitions(LibraryStages(previousStageId))(LibraryStages(stageId)) = False
                End If

                previousStageId = stageId
            Next
        End Sub

        ''' <summary>
        ''' Finds, for each phase, the smallest losing clearance delay over the allowed transitions
        ''' leaving a stage that contains the phase, then sets the controller minimum to the phase
        ''' minimum less that delay, but not below 1. For example, with minimum 7 and delays 2 and
        ''' 4, the minimum becomes 5.
        ''' </summary>
        Public Sub ComputeControllerMinimums()
            Dim dictionary As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

            ' A sentinel that any found delay length, or 0 when no delay exists, replaces.
            Dim maxValue As Integer = 9999

            For Each phase As PlanPhase In _phases.Values
                dictionary.Add(phase.Id, maxValue)
            Next


            For Each interstageElement As TransytResults.InterstageElement In XSignalController.InterstageMatrix.ISelements
                'Only stages present in the stage library are taken into account
                Dim fromStageId = interstageElement.FromStage.Value
                Dim toStageId = interstageElement.ToStage.Value

                If LibraryStages.ContainsKey(fromStageId) AndAlso LibraryStages.ContainsKey(toStageId) Then
                    Dim fromStage = LibraryStages(fromStageId)
                    Dim toStage = LibraryStages(toStageId)

                    'toId should not be equals to from
                    If fromStage.Id <> toStage.Id Then
                        If _bannedStageChanges(fromStage)(toStage) = False Then
                            ' A transition is skipped only when the options exist, the pair is
                            ' marked missing, and the option is AssumeBanned. When the options are
                            ' Nothing, every non-banned pair is used.
                            If (_missingStageTransitionOptions Is Nothing) OrElse Not (_missingStageTransitions(fromStage)(toStage) And (_missingStageTransitionOptions.Value = BendContracts.StageTransitionSetting.StageTransitionOptions.AssumeBanned)) Then
                                For Each phaseId As String In fromStage.PhaseIds
                                    If Phases.Keys.Contains(phaseId) Then
                                        Dim mdmPhase = Phases(phaseId)
                                        'Those phases with no greenperiods are excluded
                                        If mdmPhase.GreenPeriods.Count <> 0 Then
                                            ' A phase with a single green period that spans the
                                            ' whole cycle is skipped, along with phases that have
                                            ' no green periods.
                                            If Not ((mdmPhase.GreenPeriods.Count = 1) And (mdmPhase.GreenPeriods.First.Length = _cycleTime)) Then
                                                Dim delayLength As Integer = 0

                                                Dim item As LosingDelay = App.SignalDefaults.DelayCalculator.FindClearanceDelay(Me, mdmPhase.Id, fromStage.Id, toStage.Id)

                                                If item IsNot Nothing Then
                                                    ' When no clearance delay is found, the length stays
                                                    ' 0, which drives this phase's minimum delay to 0.
                                                    delayLength = item.Length
                                                End If

                                                If dictionary(mdmPhase.Id) > delayLength Then
                                                    dictionary(mdmPhase.Id) = delayLength
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next

            For Each phase As PlanPhase In _phases.Values
                ' A value still at the sentinel means no transition was considered, so the delay
                ' counts as 0 and the controller minimum equals the phase minimum, but not less
                ' than 1.
                If dictionary(phase.Id) >= maxValue Then
                    dictionary(phase.Id) = 0
                End If

                phase.ControllerMinimum = Math.Max((phase.Minimum - dictionary(phase.Id)), 1)
            Next
        End Sub

        ''' <summary>
        ''' Sums each resultant stage's minimum plus its lost time to the next stage. For example,
        ''' minimums 7 and 10 with lost times 5 and 4 give 26.
        ''' </summary>
        Public Function TotalStageTime() As Integer
            Dim totalTime As Integer = 0

            For Each resultantStage As TransytSignals.Model.GuiResultantStage In ResultantStages
                Dim lostTime As Integer = App.SignalDefaults.DelayCalculator.GetLostTimeToNext(Me, resultantStage)
                totalTime += resultantStage.StageMinimum + lostTime
            Next

            Return totalTime
        End Function

        Public Overrides Function ToString() As String
            Return String.Format(Localisation.Translator.Translate("Cycletime: {0}"), Me.Cycletime)
        End Function

        ''' <summary>
        ''' When the debug setting is enabled, the clearance value drives the intergreen. Otherwise
        ''' the intergreen drives the clearance value. Either way, the stored stream value for the
        ''' derived matrix is overwritten. The reverse pair is filled only while it is still
        ''' negative, and the reverse pair's own element overwrites it later.
        ''' </summary>
        Private Sub DeriveClearance(ByVal fromPhase As PlanPhase, ByVal toPhase As PlanPhase, ByVal intergreen As Integer, ByVal clearanceTime As Integer)
            If App.SignalDefaults.SignalDefaultSettings._debugEnabled Then
                If clearanceTime >= 0 Then
                    Dim num As Integer = -1

                    If fromPhase.PhaseType = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                        ' Pedestrian phases add no amber. For a non-pedestrian phase with amber 3
                        ' and clearance 2, the intergreen is 5.
                        num = Math.Max(clearanceTime, 0)
                    Else
                        num = Math.Max(fromPhase.Amber + clearanceTime, 0)
                    End If

                    Intergreens(fromPhase)(toPhase) = num

                    ' The reverse entry is seeded from the reverse clearance, which may still be
                    ' -1. The clamp then gives 0, or amber minus 1 for a non-pedestrian phase.
                    If Intergreens(toPhase)(fromPhase) < 0 Then
                        If toPhase.PhaseType = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                            Intergreens(toPhase)(fromPhase) = Math.Max(_clearanceTimes(toPhase)(fromPhase), 0)
                        Else
                            Intergreens(toPhase)(fromPhase) = Math.Max(toPhase.Amber + _clearanceTimes(toPhase)(fromPhase), 0)
                        End If
                    End If
                Else
                    ' A negative clearance marks this intergreen as unset, even when the stream
                    ' gave a value for it.
                    Intergreens(fromPhase)(toPhase) = -1
                End If
            Else
                If intergreen >= 0 Then
                    Dim num As Integer = -1

                    If fromPhase.PhaseType = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                        num = Math.Max(Math.Max(intergreen, 0), 0)
                    Else
                        ' The amber is taken off for non-pedestrian phases and the result clamped
                        ' at 0. For example, with amber 3, intergreen 5 gives 2 and intergreen 2
                        ' gives 0.
                        num = Math.Max(Math.Max(intergreen, 0) - fromPhase.Amber, 0)
                    End If

                    Me._clearanceTimes(fromPhase)(toPhase) = num

                    ' Only a still-unset reverse clearance is seeded here. If the reverse
                    ' intergreen is also -1, the clamp gives 0.
                    If Me._clearanceTimes(toPhase)(fromPhase) < 0 Then
                        If toPhase.PhaseType = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                            Me._clearanceTimes(toPhase)(fromPhase) = Math.Max(Intergreens(toPhase)(fromPhase), 0)
                        Else
                            Me._clearanceTimes(toPhase)(fromPhase) = Math.Max(Intergreens(toPhase)(fromPhase) - toPhase.Amber, 0)
                        End If
                    End If
                Else
                    ' A negative intergreen marks the clearance as unset, which discards any
                    ' ClearanceTime that LoadIntergreens stored for this pair.
                    Me._clearanceTimes(fromPhase)(toPhase) = -1
                End If
            End If
        End Sub

    End Class
End Namespace
