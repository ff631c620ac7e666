Imports Localisation

Namespace SignalModel
    ''' <summary>
    ''' One green period of a phase, with times in seconds within the cycle. Cycle time and
    ''' displacements are read from the controller on every call, so they are never cached here.
    ''' </summary>
    Public Class PhaseGreenPeriod
        ''' <summary>
        ''' The phase id for which this green period relates to.
        ''' </summary>
        ''' <remarks></remarks>
        Private _phase As String
        ''' <summary>
        ''' The start time for this green period.
        ''' </summary>
        ''' <remarks></remarks>
        Private _startTime As Integer
        ''' <summary>
        ''' The end time for this green period.
        ''' </summary>
        ''' <remarks></remarks>
        Private _endTime As Integer
        ''' <summary>
        ''' The resultant stage causing this green period to begin.
        ''' </summary>
        ''' <remarks></remarks>
        Private _startStage As TransytSignals.Model.GuiResultantStage
        ''' <summary>
        ''' The resultant stage causing this green period to end.
        ''' </summary>
        ''' <remarks></remarks>
        Private _endStage As TransytSignals.Model.GuiResultantStage
        ''' <summary>
        ''' True if this is the base green period for this phase.
        ''' </summary>
        ''' <remarks></remarks>
        Private _isBaseGreenPeriod As Boolean
        ''' <summary>
        ''' The control plan green period which this relates to
        ''' </summary>
        ''' <remarks></remarks>
        Private _xGreenPeriod As TRANSYTDataModel.TRANSYTData.GreenPeriod
        ''' <summary>
        ''' The controller which <see cref="XGreenPeriod"/> was created from.
        ''' </summary>
        ''' <remarks>This object could be made plugin invariant by moving it to a controller service</remarks>
        Private _signals As SignalControllerModel

#Region "get/set objects"
        ''' <summary>
        ''' The phase id for which this green period relates to
        ''' </summary>
        Public ReadOnly Property Phase() As String
            Get
                Return _phase
            End Get
        End Property
        ''' <summary>
        ''' The start time for this green period (from the start of the resultant stage pair cycle time) - since gain/lose delays do 
        ''' not zero the start/end points of green periods, delay is considered for this.
        ''' </summary>
        Public Property StartTime() As Integer
            Get
                Return _startTime
            End Get
            Set(ByVal value As Integer)
                _startTime = value
            End Set
        End Property
        ''' <summary>
        ''' The end time for this green period (from the start of the resultant stage pair cycle time) - since gain/lose delays do
        ''' not zero the start/end points of green periods, delay is not considered for this.
        ''' </summary>
        Public Property EndTime() As Integer
            Get
                Return _endTime
            End Get
            Set(ByVal value As Integer)
                _endTime = value
            End Set
        End Property
        ''' <summary>
        ''' The duration of this green period (the whole cycle time if the start and end times are equal).
        ''' </summary>
        Public ReadOnly Property Length() As Integer
            Get
                ' Equal start and end means a whole-cycle green, not zero length. For example,
                ' start 10 and end 10 on a 60s cycle gives 60.
                If _startTime = _endTime Then
                    Return _signals.Cycletime
                Else
                    ' The difference goes through the controller's WrapToCycle so that a green
                    ' whose end is before its start still yields a length.
                    Return _signals.WrapToCycle(_endTime - _startTime)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Returns the actual duration of this green period, not considering the 
        ''' starting or ending displacement of stages.  This is different from (StartTime, StartTime+Length) 
        ''' when the green period is effectively zero (start and end displacement are such that 
        ''' there is no possible green time).
        ''' </summary>
        Public ReadOnly Property GetActualDuration() As App.Utilities.TextRange
            Get
                ' Raw times only: no displacement is added and nothing is wrapped.
                Return New App.Utilities.TextRange(StartTime, EndTime)
            End Get
        End Property
        ''' <summary>
        ''' Returns the effective duraiton of the green period (considering any gain/lose delays and the green start/end displacement).
        ''' </summary>
        Public ReadOnly Property GetEffectiveDuration() As App.Utilities.TextRange
            Get
                Return New App.Utilities.TextRange(StartTimeEffective, EndTimeEffective)
            End Get
        End Property
        ''' <summary>
        ''' The effective start time (=StartTime + StartDisplacement)
        ''' </summary>
        Public ReadOnly Property StartTimeEffective() As Integer
            Get
                ' Not wrapped, so this can reach past the cycle time or below zero.
                Return StartTime + StartDisplacement
            End Get
        End Property
        ''' <summary>
        ''' The effective end time (=EndTime + EndDisplacement)
        ''' </summary>
        Public ReadOnly Property EndTimeEffective() As Integer
            Get
                ' Not wrapped, so this can reach past the cycle time.
                Return EndTime + EndDisplacement
            End Get
        End Property
        ''' <summary>
        ''' Returns <see cref="EffectiveGreenState.Exists"/> if this green period has some effective green time but less than the cycle time.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property GetEffectiveGreenState() As EffectiveGreenState
            Get
                ' Effective length is EndDisplacement + Length - StartDisplacement. For example,
                ' Length 20, start displacement 2 and end displacement 3 give 21, which is Exists
                ' on a 60s cycle. Length 2, start 5 and end 1 gives 5 >= 3, which is Zero.
                Dim theGreenLength As Integer = Length
                If StartDisplacement >= EndDisplacement + theGreenLength Then
                    Return EffectiveGreenState.Zero
                ElseIf EndDisplacement + theGreenLength - StartDisplacement >= _signals.Cycletime Then
                    Return EffectiveGreenState.FullCycle
                Else
                    Return EffectiveGreenState.Exists
                End If
            End Get
        End Property
        ''' <summary>
        ''' The begin lag for this green period.
        ''' </summary>
        Public ReadOnly Property StartDisplacement() As Integer
            Get
                ' The phase must be present in the controller's Phases. The value is recomputed on
                ' every read, so it follows later changes to the phase or controller.
                Dim relatedPhase As PlanPhase = _signals.Phases(Phase)
                Dim aStartDisplacement As Integer = relatedPhase.RelativeStartDisplacement
                ' Pedestrian phases ignore the controller-wide start displacement and use only
                ' their own.
                If relatedPhase.PhaseType = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                    Return aStartDisplacement
                End If
                Return _signals.StartDisplacement + aStartDisplacement
            End Get
        End Property
        ''' <summary>
        ''' The end lag for this green period.
        ''' </summary>
        Public ReadOnly Property EndDisplacement() As Integer
            Get
                Dim relatedPhase As PlanPhase = _signals.Phases(Phase)
                Dim anEndDisplacement As Integer = relatedPhase.RelativeEndDisplacement
                If relatedPhase.PhaseType = Framework.FrameworkData.MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then
                    ' Pedestrian phases add their blackout time instead of the controller end
                    ' displacement. Non-pedestrian phases hold -1 as blackout, and it never
                    ' reaches this sum.
                    Return relatedPhase.BlackoutTime + relatedPhase.RelativeEndDisplacement
                End If
                Return _signals.EndDisplacement + relatedPhase.RelativeEndDisplacement
            End Get
        End Property
        ''' <summary>
        ''' The geometric stage causing the effective start stage
        ''' </summary>
        Public ReadOnly Property StartStage As TransytSignals.Model.GuiResultantStage
            Get
                Return _startStage
            End Get
        End Property
        ''' <summary>
        ''' The geometric stage causing the effective end stage
        ''' </summary>
        Public ReadOnly Property EndStage As TransytSignals.Model.GuiResultantStage
            Get
                Return _endStage
            End Get
        End Property
        ''' <summary>
        ''' True if this is the base green period for the phase.
        ''' </summary>
        Public ReadOnly Property IsBaseGreenPeriod() As Boolean
            Get
                Return _isBaseGreenPeriod
            End Get
        End Property
        ''' <summary>
        ''' The underlying xdata green period
        ''' </summary>
        Public ReadOnly Property XGreenPeriod() As TRANSYTDataModel.TRANSYTData.GreenPeriod
            Get
                Return _xGreenPeriod
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Constructor used when getting data
        ''' </summary>
        ''' <param name="signalsIn">The signal settings object</param>
        ''' <param name="phaseIn">The phase that this green period controls</param>
        ''' <param name="xGreenPeriodIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal signalsIn As SignalControllerModel, ByVal phaseIn As String, ByVal xGreenPeriodIn As TRANSYTDataModel.TRANSYTData.GreenPeriod)
            ' Start and end stages stay Nothing here and must be set before TransytSync uses this
            ' period. xGreenPeriodIn must not be Nothing.
            _signals = signalsIn
            _phase = phaseIn
            _xGreenPeriod = xGreenPeriodIn
            _startTime = XGreenPeriod.StartTime.Value
            _endTime = XGreenPeriod.EndTime.Value
            _isBaseGreenPeriod = XGreenPeriod.IsBaseGreenPeriod.Value
        End Sub
        ''' <summary>
        ''' Constructor used when settings data
        ''' </summary>
        ''' <param name="signalsIn">The signal settings object</param>
        ''' <param name="phaseIn">The phase that this green period controls</param>
        ''' <param name="startTimeIn">The green start time</param>
        ''' <param name="endTimeIn">the green end time</param>
        ''' <param name="isBaseGreenPeriodIn">True if this should be considered a base green period for the phase.  Only one 
        ''' base green period may be added for each phase.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal signalsIn As SignalControllerModel, ByVal phaseIn As String, ByVal startTimeIn As Integer, ByVal endTimeIn As Integer, ByVal isBaseGreenPeriodIn As Boolean)
            ' XGreenPeriod stays Nothing. AttachGreenPeriod must be called before
            ' SaveToGreenPeriod.
            _signals = signalsIn
            _phase = phaseIn
            _startTime = startTimeIn
            _endTime = endTimeIn
            _startStage = Nothing
            _endStage = Nothing
            _isBaseGreenPeriod = isBaseGreenPeriodIn
        End Sub
        ''' <summary>
        ''' Constructor used when creating the base green settings from <see cref="Signals.Timing.Merge.PhaseTimingMerger.MergeStages"/>.
        ''' </summary>
        ''' <param name="signalsIn">The signal settings object</param>
        ''' <param name="phaseIn">The phase that this green period controls</param>
        ''' <param name="startTimeIn">The green start time</param>
        ''' <param name="endTimeIn">the green end time</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal signalsIn As SignalControllerModel, ByVal phaseIn As String, ByVal startTimeIn As Integer, ByVal endTimeIn As Integer)
            ' Always marks the period as base.
            _signals = signalsIn
            _phase = phaseIn
            _startTime = startTimeIn
            _endTime = endTimeIn
            _startStage = Nothing
            _endStage = Nothing
            _isBaseGreenPeriod = True
        End Sub
        ''' <summary>
        ''' Constructor used when printing the stage timings.
        ''' </summary>
        ''' <param name="signalsIn">The signal settings object</param>
        ''' <param name="phaseIn">The phase that this green period controls</param>
        ''' <param name="startTimeIn">The green start time</param>
        ''' <param name="endTimeIn">the green end time</param>
        ''' <param name="startStageIn">The resultant stage that causes the green to start</param>
        ''' <param name="endStageIn">The resultant stage that causes the green to end</param>
        Public Sub New(ByVal signalsIn As SignalControllerModel, ByVal phaseIn As String, ByVal startTimeIn As Integer, ByVal endTimeIn As Integer, ByVal startStageIn As TransytSignals.Model.GuiResultantStage, ByVal endStageIn As TransytSignals.Model.GuiResultantStage)
            ' The base flag comes from the start stage, so startStageIn must not be Nothing.
            _signals = signalsIn
            _phase = phaseIn
            _startTime = startTimeIn
            _endTime = endTimeIn
            _startStage = startStageIn
            _endStage = endStageIn
            _isBaseGreenPeriod = StartStage.IsBaseStage
        End Sub

        ''' <summary>
        ''' Only the target changes. The times and base flag held here overwrite it on
        ''' SaveToGreenPeriod.
        ''' </summary>
        Public Sub AttachGreenPeriod(ByVal greenPeriodIn As TRANSYTDataModel.TRANSYTData.GreenPeriod)
            _xGreenPeriod = greenPeriodIn
        End Sub
        ''' <summary>
        ''' Duration is written from Length, so equal start and end store the full cycle time.
        ''' Stages and lags are not written here; TransytSync writes them.
        ''' </summary>
        Public Sub SaveToGreenPeriod()
            XGreenPeriod.StartTime.Value = StartTime
            XGreenPeriod.EndTime.Value = EndTime
            XGreenPeriod.Duration.Value = Length
            XGreenPeriod.IsBaseGreenPeriod.Value = IsBaseGreenPeriod
        End Sub
        ''' <summary>
        ''' Set the start stage
        ''' </summary>
        ''' <param name="stageIn">The stage that causes the green to start at <see cref="StartTime"/></param>
        Public Sub SetStartStage(ByVal stageIn As TransytSignals.Model.GuiResultantStage)
            _startStage = stageIn
        End Sub
        ''' <summary>
        ''' Set the end stage
        ''' </summary>
        ''' <param name="stageIn">The stage that causes the green to end at <see cref="EndTime"/></param>
        Public Sub SetEndStage(ByVal stageIn As TransytSignals.Model.GuiResultantStage)
            _endStage = stageIn
        End Sub

        ''' <summary>
        ''' Copies times, stages and base flag, but keeps this period's controller and XGreenPeriod.
        ''' The stage objects are shared, not copied.
        ''' </summary>
        Public Sub CopyFrom(ByVal other As PhaseGreenPeriod)
            'Checks to see if the green periods are of the same phase
            If Not other.Phase = Phase Then
                Throw New ArgumentException("Green Periods are on Different Phases!")
            Else
                _startTime = other.StartTime
                _endTime = other.EndTime
                _startStage = other.StartStage
                _endStage = other.EndStage
                _isBaseGreenPeriod = other.IsBaseGreenPeriod

            End If
        End Sub
        Public Overrides Function ToString() As String
            ' Translate runs on the format string before the values are inserted, so translations
            ' must keep the {0}..{3} placeholders.
            If IsBaseGreenPeriod Then

                Return String.Format(Translator.Translate("Phase {0}, Green Period (Start {1}s, End {2}s, Duration {3}s)"), Phase, StartTime, EndTime, Length)
            Else
                Return String.Format(Translator.Translate("Phase {0}, Green Period (Start {1}s, End {2}s, Duration {3}s - Non Base)"), Phase, StartTime, EndTime, Length)
            End If
        End Function
    End Class
End Namespace
