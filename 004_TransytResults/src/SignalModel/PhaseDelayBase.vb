Imports BendContracts

Namespace SignalModel
    ''' <summary>
    ''' Holds a phase id and the from and to stage ids for one delay. Subclasses write their own
    ''' lengths and type in Apply.
    ''' </summary>
    Public MustInherit Class PhaseDelayBase
        ''' <summary>
        ''' The Phase
        ''' </summary>
        ''' <remarks></remarks>
        Private _phase As String
        ''' <summary>
        ''' The stage that the phase start gaining delay from
        ''' </summary>
        ''' <remarks></remarks>
        Private _fromStage As String
        ''' <summary>
        ''' The stage that the phase finishes gaining delay from
        ''' </summary>
        ''' <remarks></remarks>
        Private _toStage As String
        ''' <summary>
        ''' The transyt phase delay 
        ''' </summary>
        ''' <remarks></remarks>
        Private _xDelay As TRANSYTDataModel.TRANSYTData.PhaseDelay
        ''' <summary>
        ''' Writes this delay to the transyt library
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub Apply()

#Region "get/set objects"
        ''' <summary>
        ''' The phase id.
        ''' </summary>
        Public ReadOnly Property Phase As String
            Get
                Return _phase
            End Get
        End Property
        ''' <summary>
        ''' The stage that the phase starts gaining delay from.
        ''' </summary>
        Public ReadOnly Property FromStage As String
            Get
                Return _fromStage
            End Get
        End Property
        ''' <summary>
        ''' The stage that the phase stops gaining delay to.
        ''' </summary>
        Public ReadOnly Property ToStage As String
            Get
                Return _toStage
            End Get
        End Property
        ''' <summary>
        ''' The phase delay in the xdata, if any.
        ''' </summary>
        Public ReadOnly Property XDelay As TRANSYTDataModel.TRANSYTData.PhaseDelay
            Get
                Return _xDelay
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Construct from a delay in the X-Data, usually for reading off the data.
        ''' </summary>
        ''' <param name="xDelayIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal xDelayIn As TRANSYTDataModel.TRANSYTData.PhaseDelay)
            ' The ids are copied once from xDelayIn. Later changes to that xdata are not seen by
            ' Phase, FromStage or ToStage. xDelayIn must not be Nothing.
            _xDelay = xDelayIn
            _phase = XDelay.Phase.Value
            _fromStage = XDelay.FromStage.Value
            _toStage = XDelay.ToStage.Value
        End Sub
        ''' <summary>
        ''' Construct from a phase and two stage id's, usually for writing the data.
        ''' </summary>
        ''' <param name="phaseIn"></param>
        ''' <param name="fromStageIn"></param>
        ''' <param name="toStageIn"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal phaseIn As String, ByVal fromStageIn As String, ByVal toStageIn As String)
            ' Leaves XDelay as Nothing. AttachDelay must be called before Apply, because
            ' SaveBaseFields dereferences XDelay.
            _phase = phaseIn
            _fromStage = fromStageIn
            _toStage = toStageIn
        End Sub

        ''' <summary>
        ''' Sets an x-delay as the delay.
        ''' </summary>
        ''' <param name="delayIn">the x-delay to set at this delay.</param>
        ''' <remarks></remarks>
        Public Sub AttachDelay(ByVal delayIn As TRANSYTDataModel.TRANSYTData.PhaseDelay)
            ' Only the target changes. The cached phase and stage ids stay, and Apply writes them
            ' over the attached delay's own ids.
            _xDelay = delayIn
        End Sub
        ''' <summary>
        ''' Sets predefined variables
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub SaveBaseFields()
            ' Needs an attached XDelay, or this line throws.
            XDelay.FromStage.Value = FromStage
            XDelay.ToStage.Value = ToStage
            XDelay.Phase.Value = Phase
        End Sub
        ''' <summary>
        ''' Extracts the <see cref="Rank"/> from a <see cref="TRANSYTDataModel.TRANSYTData.PhaseDelay"/>.
        ''' </summary>
        ''' <param name="delayIn"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDelayKind(ByVal delayIn As TRANSYTDataModel.TRANSYTData.PhaseDelay) As Rank
            'Determine Type
            Select Case delayIn.Type.Value
                Case LaneGainLoss.LaneGainLossValue.Losing
                    Return Rank.Losing
                Case LaneGainLoss.LaneGainLossValue.Gaining
                    Return Rank.Gaining
                Case Else
                    Throw New NotImplementedException("Unknown Delay Type")
            End Select
        End Function
    End Class
End Namespace
