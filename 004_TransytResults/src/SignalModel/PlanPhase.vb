Imports Framework.FrameworkData
Imports Signals.Timing.Merge

Namespace SignalModel
    ''' <summary>
    ''' The class which represents a signal phase, containing the data read in from the x-signal data and a list of green periods
    ''' for the phase.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PlanPhase
        ''' <summary>
        ''' The signal settings object
        ''' </summary>
        ''' <remarks></remarks>
        Private _signals As SignalControllerModel

        ''' <summary>
        ''' The signal phase which this object represents in the library.
        ''' </summary>
        ''' <remarks></remarks>
        Private _xPhase As TRANSYTDataModel.TRANSYTData.SignalPhase

        ''' <summary>
        ''' The string which identifies this phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _id As String = ""

        ''' <summary>
        ''' The minimum time for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _minimum As Integer = -1

        ''' <summary>
        ''' The controller minimum time (default minimum) for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _controllerMinimum As Integer = -1

        ''' <summary>
        ''' The maximum time for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _maximum As Integer = -1

        ''' <summary>
        ''' The green start displacement for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _relativeStartDisplacement As Integer = -1

        ''' <summary>
        ''' The green end displacement for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _relativeEndDisplacement As Integer = -1

        ''' <summary>
        ''' A list of green periods controlled by the phase.
        ''' </summary>
        ''' <remarks></remarks>
        Private _greenPeriods As List(Of PhaseGreenPeriod)

        ''' <summary>
        ''' The amber time for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _amber As Integer = -1

        ''' <summary>
        ''' The blackout time for the phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _blackoutTime As Integer = -1

        ''' <summary>
        ''' The length of time that red is maintained following the beginning of the preceding green.
        ''' </summary>
        ''' <remarks></remarks>
        Private _startingRedWithAmber As Integer = -1

        ''' <summary>
        ''' The phase type
        ''' </summary>
        ''' <remarks></remarks>
        Private _phaseType As MetaEnumerationPhaseTypes.MetaEnumPhaseTypes

#Region "get/set objects"
        ''' <summary>
        ''' The string which identifies this phase
        ''' </summary>
        Public ReadOnly Property Id() As String
            Get
                Return _id
            End Get
        End Property
        ''' <summary>
        ''' The minimum time for the phase
        ''' </summary>
        Public ReadOnly Property Minimum() As Integer
            Get
                Return _minimum
            End Get
        End Property
        ''' <summary>
        ''' The controller minimum time (default minimum) for the phase
        ''' </summary>
        Public Property ControllerMinimum() As Integer
            Get
                Return _controllerMinimum
            End Get
            Set(ByVal value As Integer)
                _controllerMinimum = value
            End Set
        End Property
        ''' <summary>
        ''' The maximum time for the phase
        ''' </summary>
        Public ReadOnly Property Maximum() As Integer
            Get
                Return _maximum
            End Get
        End Property
        ''' <summary>
        ''' The green start displacement for the phase.  If this is exactly the same for two different junctions then those 
        ''' junclets are added to the same phase
        ''' </summary>
        Public ReadOnly Property RelativeStartDisplacement() As Integer
            Get
                Return _relativeStartDisplacement
            End Get
        End Property
        ''' <summary>
        ''' The green end displacement for the phase.  If this is exactly the same for two different junctions then those 
        ''' junclets are added to the same phase
        ''' </summary>
        Public ReadOnly Property RelativeEndDisplacement() As Integer
            Get
                Return _relativeEndDisplacement
            End Get
        End Property
        ''' <summary>
        ''' A list of green periods controlled by the phase.
        ''' </summary>
        Public ReadOnly Property GreenPeriods() As IList(Of PhaseGreenPeriod)
            Get
                ' Returns the internal list, so callers' edits change this phase's green periods.
                Return _greenPeriods
            End Get
        End Property
        ''' <summary>
        ''' The signal phase which this phase represents in the library.
        ''' </summary>
        Public ReadOnly Property XPhase As TRANSYTDataModel.TRANSYTData.SignalPhase
            Get
                Return _xPhase
            End Get
        End Property
        ''' <summary>
        ''' The amber time for the phase
        ''' </summary>
        Public ReadOnly Property Amber() As Integer
            Get
                Return _amber
            End Get
        End Property
        ''' <summary>
        ''' The length of time that red is maintained following the beginning of the preceding green.
        ''' </summary>
        Public ReadOnly Property StartingRedWithAmber As Integer
            Get
                Return _startingRedWithAmber
            End Get
        End Property
        ''' <summary>
        ''' The phase type
        ''' </summary>
        Public ReadOnly Property PhaseType As MetaEnumerationPhaseTypes.MetaEnumPhaseTypes
            Get
                Return _phaseType
            End Get
        End Property
        ''' <summary>
        ''' The blackout time for the phase
        ''' </summary>
        Public ReadOnly Property BlackoutTime() As Integer
            Get
                Return _blackoutTime
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Standard constructor for setting data
        ''' </summary>
        ''' <param name="signals">the signal settings object to which this phase belongs.</param>
        ''' <param name="xPhaseIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal signals As SignalControllerModel, ByVal xPhaseIn As TRANSYTDataModel.TRANSYTData.SignalPhase)
            ' Every field is read once from xPhaseIn. Only ControllerMinimum can be changed
            ' afterwards, and only it is written back, by SaveControllerMinimum.
            _signals = signals
            _xPhase = xPhaseIn
            _id = xPhaseIn.UniqueID.Value
            _minimum = xPhaseIn.MinimumGreen.Value
            _controllerMinimum = xPhaseIn.ControllerMinimumGreen.Value
            _maximum = xPhaseIn.MaximumGreen.Value
            _relativeStartDisplacement = xPhaseIn.RelativeStartDisplacement.Value
            _relativeEndDisplacement = xPhaseIn.RelativeEndDisplacement.Value
            _greenPeriods = New List(Of PhaseGreenPeriod)
            ' Each green period shares this controller and phase id. Their start and end stages
            ' stay Nothing until they are set.
            For Each currentGreenPeriod In xPhaseIn.GreenPeriods.GreenPeriods
                _greenPeriods.Add(New PhaseGreenPeriod(signals, _id, currentGreenPeriod))
            Next
            _amber = xPhaseIn.AmberTime.Value
            ' The type must be read before the blackout test below, which depends on it.
            _phaseType = xPhaseIn.Type.Value
            _startingRedWithAmber = xPhaseIn.StartingRedWithAmber.Value
            If _phaseType = MetaEnumerationPhaseTypes.MetaEnumPhaseTypes.Pedestrian Then   'different if the phase is Pedestrian.
                _blackoutTime = xPhaseIn.BlackoutTime.Value
            Else
                ' PhaseGreenPeriod reads BlackoutTime only for pedestrian phases, so this -1 never
                ' enters a displacement.
                _blackoutTime = -1 'non designated value
            End If
        End Sub

        ''' <summary>
        ''' Calculate the green periods for this phase
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub SyncGreenPeriods()
            ' The field is reassigned to whatever MergeStages returns, so read GreenPeriods again
            ' after calling this.
            _greenPeriods = PhaseTimingMerger.MergeStages(_signals, Me, _greenPeriods)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Localisation.Translator.Translate("Phase {0}"), Id)
        End Function


        ''' <summary>
        ''' Needs XPhase, which the constructor always sets. Only the controller minimum is written
        ''' back to the xdata.
        ''' </summary>
        Public Sub SaveControllerMinimum()
            XPhase.ControllerMinimumGreen.Value = _controllerMinimum
        End Sub
    End Class

End Namespace
